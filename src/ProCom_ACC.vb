' Reads section definitions and the measurement-system keyword from a tokenized input text,
' echoing each value read. It also supplies the numerical helpers of a plane frame analysis.
' MatRigStruttura calls MatAstaGlobale for each member that has a section and scatters the result
' through FormaMat, whose terms reach a split stiffness store of the kind Inserimento fills.
' MoltF_AstePO calls MoltF_SezPO on both ends of every member and keeps the largest ratio of load
' increment to remaining capacity, with IntersecaDominioMN handling M–N interaction domains.
' Errors are reported by a message box and by setting ER to 1, and arrays are used from index 1.
Partial Module ProCom

    '****************************************************************************************
    '* Procedure per la lettura delle sezioni 										                *
    '****************************************************************************************

    Public Sub InputSezioni(ByRef tInp As Testo, ByRef tEco As Testo, _
                            ByVal MatZ As Integer, ByVal LZ As Integer, _
                            ByRef FS() As String, ByRef ZB() As Double, ByRef ZH() As Double, _
                            ByRef ZA() As Double, ByRef ZI() As Double, ByRef ZAT() As Double, ByRef Zsigla() As String, ByRef Zmat() As Integer, _
                            ByRef ER As Integer)

        Dim I, kn, T As Short
        Dim Q As String

        kn = LZ

        For I = 1 To kn

            Q = PrelevaStringa(tInp, ER)

            ' The shape code is upper-cased, so "r" and "R" are both accepted.
            FS(I) = UCase(Q)
            EcoDati(tEco, "'--- tipo di sezione " & I & ":", ER <> 0)
            EcoDati(tEco, "'---    forma della sezione """ & FS(I) & """", ER <> 0)
            ' For a rectangle, B and H (metres, per the echo) give the area, the inertia about the
            ' H direction and a shear area of A/1.2; e.g. B = 0.3, H = 0.5 gives A = 0.15, I =
            ' 0.003125 and shear area 0.125.
            If FS(I) = "R" Then
                ZB(I) = Val(PrelevaStringa(tInp, ER))
                ZH(I) = Val(PrelevaStringa(tInp, ER))
                ZA(I) = ZB(I) * ZH(I)
                ZI(I) = ZB(I) * ZH(I) ^ 3 / 12
                ZAT(I) = ZA(I) / 1.2
                ' The label is in rounded centimetres: 0.3 and 0.5 give Int(30.5) = 30 and 50, so
                ' "30x50"; Trim removes the leading space that Str adds to positive numbers.
                Zsigla(I) = Trim(Str(Int(ZB(I) * 100 + 0.5))) & "x" & Trim(Str(Int(ZH(I) * 100 + 0.5)))
                EcoDati(tEco, "'---    sezione rettangolare     B = " & ZB(I) & " m    H = " & ZH(I) & " m", ER <> 0)
            ElseIf FS(I) = "G" Then
                ' Generic sections read area, shear area and inertia in that order, then a label
                ' only when materials are declared (MatZ > 0).
                ZA(I) = Val(PrelevaStringa(tInp, ER))
                ZAT(I) = Val(PrelevaStringa(tInp, ER))
                ZI(I) = Val(PrelevaStringa(tInp, ER))
                EcoDati(tEco, "'---    sezione generica     A = " & ZA(I) & " m2    A/Chi = " & ZAT(I) & " m2    I = " & ZI(I) & " m4", ER <> 0)
                If MatZ > 0 Then
                    Zsigla(I) = PrelevaStringa(tInp, ER)
                    EcoDati(tEco, "'---    sezione generica     sigla = """ & Zsigla(I) & """", ER <> 0)
                Else
                    Zsigla(I) = ""
                End If
            Else
                ' Any other shape code stops reading with ER = 1; sections already read keep their
                ' values.
                MsgBox("Esecuzione interrotta: Il codice che identifica la forma della sezione " & Str(I) & " non è ammissibile", MsgBoxStyle.Exclamation, "Errore nel file dati")
                ER = 1
                Exit Sub
            End If
            ' With materials declared, one material index follows each section; without them every
            ' section gets material 1.
            If MatZ > 0 Then
                Zmat(I) = Val(PrelevaStringa(tInp, ER))
                AggiungiRiga(TxtEco, "'---    materiale = " & Zmat(I))
                ' An index greater than the MatZ declared materials stops reading with ER = 1.
                If Zmat(I) > MatZ Then
                    MsgBox("Esecuzione interrotta: Il materiale della sezione " & Str(I) & " (" & Str(Zmat(I)) & ") non è ammissibile", MsgBoxStyle.Exclamation, "Errore nel file dati")
                    ER = 1
                    Exit Sub
                End If
            Else
                Zmat(I) = 1
            End If
        Next I

    End Sub

	'*****************************************************************************************
	'*  Procedure per la lettura del sistema di misura    									 *
	'*****************************************************************************************

    Public Sub InputSistMisura(ByRef tInp As Testo, ByRef tEco As Testo, ByRef SistInt As Boolean, ByRef ER As Integer)

        Dim Q As String
        Q = UCase(PrelevaStringa(tInp, ER))
        ' Val of a keyword is 0, so keywords go to the Select; a nonzero number means no keyword
        ' is present, and the line is pushed back so the next reader gets it, leaving SistInt as
        ' the caller set it. A token "0" falls into Case Else and stops the run.
        If Val(Q) = 0 Then
            Select Case Q
                Case "SISINT", "SISTINT"
                    EcoDati(tEco, "'--- si utilizza il sistema di misura internazionale", ER <> 0)
                    SistInt = True
                Case "SISTEC"
                    EcoDati(tEco, "'--- si utilizzano il sistema di misura tecnico", ER <> 0)
                    SistInt = False
                Case Else
                    MsgBox("Esecuzione interrotta: non è stato specificato correttamente il sistema di misura da adottare nel calcoli", MsgBoxStyle.Exclamation, "Errore durante l'esecuzione del calcolo")
                    ER = 1
            End Select
        Else
            DecrementaRiga(tInp, 1, ER)
        End If

    End Sub

    '*****************************************************************************************
    '*  Procedure per le funzioni varie										                *
    '*****************************************************************************************

    ' Inserisce terminee nella matrice adeguatamente compattata, nella giusta colonna e nella giusta riga

    Public Sub Inserimento(ByVal P As Integer, ByVal Q As Integer, ByVal V As Double, ByVal NL As Integer, ByVal SB As Integer, ByRef KTT As Double(,), ByRef KTA As Double(,), ByRef KAA As Double(,))


        ' Only terms with P <= Q are stored; lower-triangle terms are dropped because the matrix
        ' is symmetric.
        If P > Q Then Exit Sub

        ' Indices up to NL go to KTT in full storage, mixed pairs go to KTA with the column
        ' shifted by NL, and pairs both beyond NL go to KAA in band storage at row P - NL and
        ' column Q - P + 1, the diagonal being column 1. E.g. NL = 10, SB = 4, P = 12, Q = 14 adds
        ' into KAA(2, 3). Values are added, so repeated calls accumulate.
        If P <= NL And Q <= NL Then
            KTT(P, Q) = KTT(P, Q) + V
        Else : If P <= NL And Q > NL Then
                KTA(P, Q - NL) = KTA(P, Q - NL) + V
            Else : If P > NL And Q > NL Then
                    ' Terms at distance SB or more from the diagonal lie outside the band and are
                    ' not stored.
                    If Q - P < SB Then KAA(P - NL, Q - P + 1) = KAA(P - NL, Q - P + 1) + V
                End If
            End If
        End If

    End Sub

    'Determina i moltiplicatori di attivazione Dm e Rho dall'intersezione del dominio con la retta in questione

    Public Sub IntersecaDominioMN(ByVal nPun As Integer, ByVal M() As Single, ByVal N() As Single, _
                                  ByVal M0 As Single, ByVal N0 As Single, ByVal DM As Single, ByVal DN As Single, _
                                  ByRef MoltMin As Single, ByRef MoltMax As Single, ByRef RhoM As Double)

        Dim I As Short
        Dim aC, mLato As Single
        Dim Mac, Nac, Mrup, Nrup, Mrlow, Nrlow As Single

        ' The ±1E+09 sentinels are replaced by the nearest crossing found on each side of N0; if
        ' no edge is crossed they stay as they are.
        Nrup = 1.0E+09
        Nrlow = -1.0E+09

        ' aC is the slope dM/dN of the load path; a path with no N change is coded with the same
        ' 1E+09 slope given to vertical edges, so the parallel test below can match them.
        If DN = 0 Then
            aC = 1.0E+09
        Else
            aC = DM / DN
        End If

        For I = 0 To nPun - 1
            If N(I + 1) = N(I) Then
                mLato = 1.0E+09
            Else
                mLato = (M(I + 1) - M(I)) / (N(I + 1) - N(I))
            End If
            ' A parallel edge counts only if it lies on the load line (equal intercepts M -
            ' slope·N, compared exactly); its endpoints are then sorted below or above N0.
            If mLato = aC Then 'uno dei due lati del dominio giace parallelo alla direzione considerata
                If (M0 - aC * N0 = M(I) - mLato * N(I)) Then
                    If N(I) < N0 Then
                        Nrlow = Math.Max(Nrlow, N(I))
                        Mrlow = M(I)
                    Else
                        Nrup = Math.Min(Nrup, N(I))
                        Mrup = M(I)
                    End If
                    If N(I + 1) < N0 Then
                        Nrlow = Math.Max(Nrlow, N(I + 1))
                        Mrlow = M(I + 1)
                    Else
                        Nrup = Math.Min(Nrup, N(I + 1))
                        Mrup = M(I + 1)
                    End If
                End If
            Else
                ' N where the load line M = M0 + aC(N - N0) meets the edge line M = M(I) + mLato(N
                ' - N(I)); it counts only if it falls within the edge's N range.
                Nac = (aC * N0 - mLato * N(I) - M0 + M(I)) / (aC - mLato)
                If Nac >= Math.Min(N(I), N(I + 1)) And Nac <= Math.Max(N(I), N(I + 1)) Then
                    'intersezione effettiva
                    Mac = aC * (Nac - N0) + M0
                    ' Below N0 the largest crossing is kept, above it the smallest, so each bound
                    ' is the crossing nearest the current point.
                    If Nac < N0 Then    'intersezione da esprimere come coefficiente della retta passante per l'origine
                        Nrlow = Math.Max(Nrlow, Nac)
                        Mrlow = Mac
                    Else
                        Nrup = Math.Min(Nrup, Nac)
                        Mrup = Mac
                    End If
                End If
            End If
        Next I

        ' The multipliers are the steps along (DM, DN) reaching each bound, measured in N unless
        ' DN is 0. E.g. N0 = 0, DN = 10, Nrlow = -200, Nrup = 500 gives MoltMin = -20 and MoltMax
        ' = 50.
        If DN <> 0 Then
            MoltMin = (Nrlow - N0) / DN
            MoltMax = (Nrup - N0) / DN
        ElseIf DM <> 0 Then
            MoltMin = (Mrlow - M0) / DM
            MoltMax = (Mrup - M0) / DM
        Else
            MoltMin = -1.0E+09
            MoltMax = 1.0E+09
        End If

        ' The larger multiplier is the one in the direction of the increment whatever its sign:
        ' with DN = -10 the example above gives 20 and -50, so 20 is taken. RhoM is its
        ' reciprocal, e.g. 1/50 = 0.02, and a zero multiplier gives the large sentinel.
        mLato = Math.Max(MoltMin, MoltMax)
        If mLato = 0 Then
            RhoM = 9.99999999E+08
        Else : RhoM = 1 / mLato
        End If

    End Sub

    'Calcola la matrice di rigidezza globale dell'asta in funzione del suo tipo

    Public Sub MatAstaGlobale(ByVal TA As String, ByVal DefTag As Boolean, _
                              ByVal X1 As Double, ByVal X2 As Double, ByVal Y1 As Double, ByVal Y2 As Double, _
                              ByVal A As Double, ByVal At As Double, ByVal Iner As Double, ByVal Ki As Double, ByVal B As Double, _
                              ByVal TrRigSin As Double, ByVal TrRigDes As Double, ByVal Kr1 As Double, ByVal Kr2 As Double, _
                              ByVal E As Double, ByVal G As Double, _
                              ByRef Lun As Double, ByRef SnAl As Double, ByRef CsAl As Double, ByRef Ld As Double(,), ByRef Kg As Double(,))

        Dim Chi As Double
        Dim Tipo As Integer
        Dim RigSin, RigDes As Double

        ' Each member type code fills length, direction sine and cosine, Ld and Kg through the
        ' Asta routines; a code outside these cases sets none of the outputs.
        Select Case TA
            Case "T"
                If DefTag Then
                    Asta.Geometria(X1, X2, Y1, Y2, Lun, SnAl, CsAl, Ld)
                    ' When DefTag is set, the variant receiving G also receives Chi = A/At; for a
                    ' rectangle read by InputSezioni At = A/1.2, so Chi = 1.2.
                    Chi = A / At
                    Asta.KgIncTag(E, G, Chi, A, Iner, Lun, Ld, Kg)
                Else
                    Asta.AstaInc(X1, X2, Y1, Y2, E, A, Iner, Lun, SnAl, CsAl, Ld, Kg)
                End If
            Case "W"
                Asta.Geometria(X1, X2, Y1, Y2, Lun, SnAl, CsAl, Ld)
                Asta.KgWnk(Ki, B, E, A, Iner, Lun, Ld, Kg)
            ' C1, C2 and P map to Tipo 1, 2 and 3 for the Cer routines; M1, M2 and M map the same
            ' way for KgMol.
            Case "C1", "C2", "P"
                If TA = "C1" Then
                    Tipo = 1
                ElseIf TA = "C2" Then
                    Tipo = 2
                Else
                    Tipo = 3
                End If
                Asta.Geometria(X1, X2, Y1, Y2, Lun, SnAl, CsAl, Ld)
                If DefTag Then
                    Chi = A / At
                    Asta.KgCerTag(Tipo, E, G, Chi, A, Iner, Lun, Ld, Kg)
                Else
                    Asta.KgCer(Tipo, E, A, Iner, Lun, Ld, Kg)
                End If
            Case "M1", "M2", "M"
                If TA = "M1" Then
                    Tipo = 1
                ElseIf TA = "M2" Then
                    Tipo = 2
                Else
                    Tipo = 3
                End If
                Asta.Geometria(X1, X2, Y1, Y2, Lun, SnAl, CsAl, Ld)
                Asta.KgMol(Tipo, E, A, Iner, Lun, Kr1, Kr2, Ld, Kg)
            Case "TR"
                Asta.Geometria(X1, X2, Y1, Y2, Lun, SnAl, CsAl, Ld)
                ' The rigid end lengths become fractions of the member length, e.g. 0.5 on a
                ' length of 5 gives 0.1; Lun must be nonzero.
                RigSin = TrRigSin / Lun
                RigDes = TrRigDes / Lun
                If DefTag Then
                    Chi = A / At
                    Asta.KgRigTag(E, G, Chi, A, Iner, Lun, RigSin, RigDes, Ld, Kg)
                Else
                    Asta.KgRig(E, A, Iner, Lun, RigSin, RigDes, Ld, Kg)
                End If
            Case "WR"
                Asta.Geometria(X1, X2, Y1, Y2, Lun, SnAl, CsAl, Ld)
                RigSin = TrRigSin / Lun
                RigDes = TrRigDes / Lun
                Asta.KgWnkRig(Ki, B, E, A, Iner, Lun, RigSin, RigDes, Ld, Kg)
        End Select

    End Sub

    'Assembla la matrice di rigidezza della struttura

    Public Sub MatRigStruttura(ByVal DefTag As Boolean, ByVal VCed As Boolean, ByVal IZ As Integer, ByVal JZ As Integer, _
                               ByRef Estr As Integer(,), ByRef TipoAsta() As String, ByRef NT() As Integer, _
                               ByRef TrRig As Double(,), ByRef KrMol As Double(,), ByRef X() As Double, ByRef Y() As Double, ByRef KV As Double(,), _
                               ByRef ZA() As Double, ByRef ZAT() As Double, ByRef ZI() As Double, _
                               ByRef K() As Double, ByRef B() As Double, ByRef Easta() As Double, ByRef Gasta() As Double, _
                               ByRef N As Integer(,), ByRef NL As Integer, ByRef SB As Integer, _
                               ByRef KTT As Double(,), ByRef KTA As Double(,), ByRef KAA As Double(,))

        Dim Lun, SnAl, CsAl As Double
        Dim Nodo1, Nodo2, I As Integer
        Dim Sez As Integer
        Dim NE As Integer
        Dim Q As Integer
        Dim Nodi(1) As Integer
        Dim Ld(6, 6) As Double
        Dim Kg(6, 6) As Double

        ' Members with NT(I) = 0 have no section and add nothing to the matrices.
        For I = 1 To JZ
            Sez = NT(I)
            If Sez <> 0 Then
                Nodo1 = Estr(I, 1)
                Nodo2 = Estr(I, 2)
                ' Section properties are looked up through Sez, and K(I) is scaled by 1000 before
                ' being passed as the Ki argument.
                MatAstaGlobale(TipoAsta(I), DefTag, X(Nodo1), X(Nodo2), Y(Nodo1), Y(Nodo2), ZA(Sez), ZAT(Sez), ZI(Sez), K(I) * 1000, B(I), _
                               TrRig(I, 1), TrRig(I, 2), KrMol(I, 1), KrMol(I, 2), Easta(I), Gasta(I), Lun, SnAl, CsAl, Ld, Kg)
                ' Nodi is resized to hold the two end nodes at 1 and 2; FormaMat scatters Kg using
                ' the numbering in N, and Ld and Kg are overwritten by each member.
                NE = 2
                ReDim Nodi(NE)
                For Q = 1 To NE
                    Nodi(Q) = Estr(I, Q)
                Next Q
                FormaMat(NE, Nodi, N, Kg, NL, SB, KTT, KTA, KAA)
            End If
        Next I

        ' Support terms from KV are added only after every member, and only when VCed is set.
        If VCed Then VincoliCed(IZ, N, KV, NL, SB, KTT, KTA, KAA)

    End Sub

    'Determina il moltiplicatore dei carichi che porta alla crisi la prima sezione di estremità delle aste

    Public Sub MoltF_AstePO(ByVal JZ As Short, ByVal Res1() As Resistenza, ByVal Res2() As Resistenza, _
                            ByVal RisPr As RisultatiGen, ByVal RisF As RisultatiGen, ByVal Stato As StatoTelGen, _
                            ByRef MoltF As Double, ByRef TipoR As Short, _
                            ByRef RhoM As Double(,), ByRef RhoV As Double(,), ByRef RhoN As Double(,))

        ' ReDim discards the caller's contents; column 1 holds end 1 and column 2 end 2 of each
        ' member.
        ReDim RhoM(JZ, 2)
        ReDim RhoV(JZ, 2)
        ReDim RhoN(JZ, 2)

        Dim Cer, CrV As Boolean
        Dim I As Short
        ' RhoMax starts at 0, so only positive ratios count; if every ratio is zero, the Double
        ' division below yields positive infinity and TipoR stays 0.
        Dim RhoMax As Double = 0

        TipoR = 0

        Dim Snr As Boolean

        For I = 1 To JZ
            ' A non-negative state entry turns the matching flag on, which forces that ratio to 0
            ' in MoltF_SezPO.
            If Stato.Cer1(I) >= 0 Then Cer = True Else Cer = False
            If Stato.CrV1(I) >= 0 Then CrV = True Else CrV = False
            If Stato.Snr1(I) >= 0 Then Snr = True Else Snr = False
            ' RisPr supplies the current actions and RisF the increments used as DM, DV and DN.
            MoltF_SezPO(RisPr.M1(I), RisPr.V1(I), RisPr.N1(I), RisF.M1(I), RisF.V1(I), RisF.N1(I), Res1(I), Cer, CrV, Snr, RhoM(I, 1), RhoV(I, 1), RhoN(I, 1))
            Molf_AstePO_ChkMax(RhoM(I, 1), RhoV(I, 1), RhoN(I, 1), RhoMax, TipoR)

            If Stato.Cer2(I) >= 0 Then Cer = True Else Cer = False
            If Stato.CrV2(I) >= 0 Then CrV = True Else CrV = False
            If Stato.Snr2(I) >= 0 Then Snr = True Else Snr = False
            MoltF_SezPO(RisPr.M2(I), RisPr.V2(I), RisPr.N2(I), RisF.M2(I), RisF.V2(I), RisF.N2(I), Res2(I), Cer, CrV, Snr, RhoM(I, 2), RhoV(I, 2), RhoN(I, 2))
            Molf_AstePO_ChkMax(RhoM(I, 2), RhoV(I, 2), RhoN(I, 2), RhoMax, TipoR)
        Next I

        ' The multiplier is the reciprocal of the largest ratio; TipoR gives its kind, 1 for
        ' bending, 2 for shear, 3 for axial.
        MoltF = 1 / RhoMax

    End Sub

    ''' <summary>
    ''' Checks run M, V, N with strict comparisons, so on a tie the earlier kind, and the earlier
    ''' end, keeps TipoR.
    ''' </summary>
    Private Sub Molf_AstePO_ChkMax(ByVal RhoM As Double, ByVal RhoV As Double, ByVal RhoN As Double, ByRef RhoMax As Double, ByRef TipoR As Short)

        If RhoM > RhoMax Then
            RhoMax = RhoM
            TipoR = 1
        End If
        If RhoV > RhoMax Then
            RhoMax = RhoV
            TipoR = 2
        End If
        If RhoN > RhoMax Then
            RhoMax = RhoN
            TipoR = 3
        End If

    End Sub

    'Determina i moltiplicatori di crisi della sezione per flessione, taglio e sforzo normale

    Public Sub MoltF_SezPO(ByVal M1 As Double, ByVal V1 As Double, ByVal N1 As Double, _
                           ByVal DM As Double, ByVal DV As Double, ByVal DN As Double, _
                           ByVal Res As Resistenza, ByVal Cer As Boolean, ByVal CrV As Boolean, ByVal Snr As Boolean, _
                           ByRef RhoM As Double, ByRef RhoV As Double, ByRef RhoN As Double)

        Dim MoltMax, MoltMin As Single
        Dim Lim As Double
        Dim I As Short
        Dim Mp(), Np() As Single
        Dim nPun As Integer

        ' Each ratio is increment over remaining capacity toward the limit in the increment's
        ' direction; e.g. M1 = 20, MRdP = 100, DM = 10 gives RhoM = 10/80 = 0.125, a multiplier of
        ' 8. Flagged, unchecked or zero-increment cases give 0.
        If Cer Or Not Res.ChkM Or DM = 0 Then
            RhoM = 0
        ElseIf Res.MdaN = 0 Then
            ' The current moment must lie strictly inside the limits; otherwise the sentinel is
            ' set and the run is halted.
            If M1 > -Res.MRdN And M1 < Res.MRdP Then
                If DM > 0 Then
                    Lim = Res.MRdP
                Else
                    Lim = -Res.MRdN
                End If
                RhoM = DM / (Lim - M1)
            Else
                RhoM = 9.99999999E+08
                MsgBox("Esecuzione interrotta da Sub MoltF_SezPO, flessione: contattare autore programma", MsgBoxStyle.Exclamation, "Sub MoltF_SezPO")
                Stop
            End If
        ElseIf Res.MdaN = 1 Then
            ' DatiMN(0, 0) holds the point count, row 0 the N values and row 1 the M values; the
            ' polygon is closed and mirrored with M negated, e.g. a count of 4 gives nPun = 6 and
            ' points 0 to 6.
            nPun = 2 * (Res.DatiMN(0, 0) - 1)
            ReDim Mp(nPun)
            ReDim Np(nPun)
            Mp(0) = Res.DatiMN(1, 1)
            Np(0) = Res.DatiMN(0, 1)
            Mp(nPun) = Mp(0)
            Np(nPun) = Np(0)
            For I = 1 To Res.DatiMN(0, 0) - 1
                Mp(I) = Res.DatiMN(1, I + 1)
                Np(I) = Res.DatiMN(0, I + 1)
                Mp(nPun - I) = -Mp(I)
                Np(nPun - I) = Np(I)
            Next I
            ' Only RhoM is used from this call; an MdaN other than 0 or 1 leaves RhoM as the
            ' caller passed it.
            IntersecaDominioMN(nPun, Mp, Np, M1, N1, DM, DN, MoltMin, MoltMax, RhoM)
        End If

        ' Shear uses the symmetric limits ±VRd, with the same skip conditions and halt as bending.
        If CrV Or Not Res.ChkV Or DV = 0 Then
            RhoV = 0
        ElseIf Math.Abs(V1) >= Res.VRd Then
            RhoV = 9.99999999E+08
            MsgBox("Esecuzione interrotta da Sub MoltF_SezPO, taglio: contattare autore programma", MsgBoxStyle.Exclamation, "Sub MoltF_SezPO")
            Stop
        Else
            If DV > 0 Then
                Lim = Res.VRd
            Else
                Lim = -Res.VRd
            End If
            RhoV = DV / (Lim - V1)
        End If

        ' Axial uses NRdP for positive increments and -NRdN for negative ones; e.g. N1 = -100,
        ' NRdN = 500, DN = -50 gives RhoN = -50 / -400 = 0.125.
        If Snr Or Not Res.ChkN Or DN = 0 Then
            RhoN = 0
        ElseIf N1 > Res.NRdP Or N1 < -Res.NRdN Then
            RhoN = 9.99999999E+08
            MsgBox("Esecuzione interrotta da Sub MoltF_SezPO, sforzo normale: contattare autore programma", MsgBoxStyle.Exclamation, "Sub MoltF_SezPO")
            Stop
        Else
            If DN > 0 Then
                Lim = Res.NRdP
            Else
                Lim = -Res.NRdN
            End If
            RhoN = DN / (Lim - N1)
        End If

    End Sub

    'Restituisce le dimensioni o la sigla della sezione in un campo di 12 caratteri

    Public Function OutputBhSigla(ByVal FS As String, ByVal ZB As Double, ByVal ZH As Double, ByVal Zsigla As String) As String

        ' The result always has 12 characters for labels and empty labels; rectangles use the two
        ' numeric formats.
        Dim nCar, nSpazi As Short

        If FS = "R" Then
            Return InpOut.NumFormat(" ##.## ", ZB) & InpOut.NumFormat("##.##", ZH)
        Else
            nCar = Len(Zsigla)
            If nCar = 0 Then
                Return "  ----  ----"
            ElseIf nCar < 12 Then
                ' A shorter label is centred with one extra space on the left: 5 characters give 4
                ' spaces before and 3 after. Longer labels are cut to 12.
                nSpazi = Int((12 - nCar) / 2) + 1
                Return Space(nSpazi) & Zsigla & Space(12 - nCar - nSpazi)
            Else
                Return Left(Zsigla, 12)
            End If
        End If

    End Function


End Module
