''' <summary>
''' Reads frame data (nodes, members, loads, traversi, resistance domains, pushover settings) token
''' by token with PrelevaStringa, echoes each value through EcoDati, and writes matching report
''' sections with AggiungiRiga and NumFormat. Input errors raise a MsgBox and set ER to 1. For a
''' pushover step, resistance domains are mapped onto both member ends, end moments and axial forces
''' beyond them become corrective loads, and the frame is re-solved until the hinge state settles.
''' Some layouts recur: NI lists traverso nodes as zero-terminated groups, Fast(j,0,0) counts member
''' actions stored as Fx, Fy, Mz and x0, and Stato arrays record the event step for each member end.
''' </summary>
Module ProGen
    ''' <summary>
    ''' Builds one Resistenza for each member end from the domain numbers in Dom. Both output arrays
    ''' are re-dimensioned to Aste, so earlier contents are lost. Members are numbered from 1, so
    ''' index 0 stays unused.
    ''' </summary>
    Public Sub AssegnaDomini(ByVal Aste As Short, ByVal Dom(,) As Integer, ByVal DatiR() As DatiResistenza, ByRef Res1() As Resistenza, ByRef Res2() As Resistenza)
        ReDim Res1(Aste)
        ReDim Res2(Aste)

        ' Dom(i,1) belongs to end 1 and fills Res1, and Dom(i,2) belongs to end 2 and fills Res2.
        ' The excess checks later read Res1 and Res2 with the same split.
        For i = 1 To Aste
            AssegnaDominio_estr(Dom(i, 1), DatiR, Res1(i))
            AssegnaDominio_estr(Dom(i, 2), DatiR, Res2(i))
        Next i

    End Sub

    ''' <summary>
    ''' Fills Res from domain number Dom. Dom = 0 means the end has no domain: all three check flags
    ''' go False and MdaN goes to 0, and nothing else is set. A TipoDom other than the four handled
    ''' leaves Res unchanged. The Dati array is read by position, and its layout depends on TipoDom.
    ''' </summary>
    Private Sub AssegnaDominio_estr(ByVal Dom As Integer, ByVal DatiR() As DatiResistenza, ByRef Res As Resistenza)
        If Dom = 0 Then
            Res.ChkM = False
            Res.ChkN = False
            Res.ChkV = False
            Res.MdaN = 0
        Else
            Select Case DatiR(Dom).TipoDom
                ' MV stores the negative moment, positive moment and shear resistance in Dati(0),
                ' Dati(1) and Dati(2). A zero entry means that resistance is not given.
                Case "MV"
                    Res.MRdN = DatiR(Dom).Dati(0)
                    Res.MRdP = DatiR(Dom).Dati(1)
                    Res.VRd = DatiR(Dom).Dati(2)
                    Res.ChkM = True
                    Res.ChkN = False
                    Res.ChkV = True
                    Res.MdaN = 0
                    ' A zero moment resistance is replaced by 999999999. ChkAzioniCorr and
                    ' DefinisciAzioniCorr compare the end moment with MRdP or -MRdN, so they then
                    ' register an excess only beyond that value. When both moment resistances are
                    ' zero the moment check is switched off. When only one is zero, ChkM stays
                    ' True and only that sign is lifted. Example: Dati = 0, 150, 80 gives MRdN =
                    ' 999999999, MRdP = 150 and ChkM True.
                    If Res.MRdN = 0 And Res.MRdP = 0 Then
                        Res.ChkM = False
                        Res.MRdN = 999999999
                        Res.MRdP = 999999999
                    ElseIf Res.MRdN = 0 Then
                        Res.MRdN = 999999999
                    ElseIf Res.MRdP = 0 Then
                        Res.MRdP = 999999999
                    End If
                    ' Shear follows the same rule: a zero VRd turns ChkV off and lifts VRd to the
                    ' same large value.
                    If Res.VRd = 0 Then
                        Res.ChkV = False
                        Res.VRd = 999999999
                    End If
                ' MNV1 keeps nSegm in Dati(0), then nSegm pairs, then the shear resistance.
                ' Example: nSegm = 2 reads the pairs Dati(1),Dati(2) and Dati(3),Dati(4), and
                ' takes VRd from Dati(5). DatiMN(0,0) keeps the pair count next to the pairs.
                Case "MNV1"
                    Dim nSegm As Short = DatiR(Dom).Dati(0)
                    ReDim Res.DatiMN(1, nSegm)
                    Res.DatiMN(0, 0) = nSegm
                    For k = 1 To nSegm
                        Res.DatiMN(0, k) = DatiR(Dom).Dati(2 * k - 1)
                        Res.DatiMN(1, k) = DatiR(Dom).Dati(2 * k)
                    Next k
                    Res.VRd = DatiR(Dom).Dati(2 * nSegm + 1)
                    Res.ChkM = True
                    Res.ChkN = False
                    Res.ChkV = True
                    ' MdaN is set to 1 only here. MV and Dom = 0 set it to 0, and N1 and N2 leave
                    ' it as it was.
                    Res.MdaN = 1
                ' N1 gives one positive and one negative axial resistance, Dati(0) and Dati(1). It
                ' copies them into NuP and NuN, the values the axial excess tests compare against.
                ' Only the axial check is on.
                Case "N1"
                    Res.NRdP = DatiR(Dom).Dati(0)
                    Res.NRdN = DatiR(Dom).Dati(1)
                    Res.NuN = Res.NRdN
                    Res.NuP = Res.NRdP
                    Res.ChkM = False
                    Res.ChkN = True
                    Res.ChkV = False
                ' N2 reads two design resistances plus separate NuP and NuN, in the order NRdP,
                ' NuP, NRdN, NuN from Dati(0) to Dati(3).
                Case "N2"
                    Res.NRdP = DatiR(Dom).Dati(0)
                    Res.NuP = DatiR(Dom).Dati(1)
                    Res.NRdN = DatiR(Dom).Dati(2)
                    Res.NuN = DatiR(Dom).Dati(3)
                    Res.ChkM = False
                    Res.ChkN = True
                    Res.ChkV = False
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Sums the horizontal nodal forces F(node,1) of each traverso into Forza(1..KZ). NI is walked
    ''' with one running index k across all traversi. The first entry of each group is read without
    ''' a zero test, so every group must start with a node number. Example: NI = 3,4,0,7,8,0 with
    ''' F(3,1)=10, F(4,1)=5, F(7,1)=2 and F(8,1)=2 gives Forza(1)=15 and Forza(2)=4.
    ''' </summary>
    Public Sub CalcolaForzeTraversi(ByVal KZ As Integer, ByVal NI() As Integer, ByVal F(,) As Double, ByRef Forza() As Double)

        Dim i As Short
        Dim k, p As Short

        k = 0
        For i = 1 To KZ
            k = k + 1
            p = p + 1
            F(NI(k), 1) = F(NI(k), 1)
            Forza(p) = F(NI(k), 1)
            ' The terminating zero fails the test, so it adds nothing, and it also stops the loop.
            ' This leaves k on the terminator, so the next outer pass starts on the first node of
            ' the following group.
            Do
                k = k + 1
                If Not NI(k) = 0 Then
                    Forza(p) = Forza(p) + F(NI(k), 1)
                End If
            Loop Until NI(k) = 0
        Next i

    End Sub
    ''' <summary>
    ''' Keeps only the pushover steps whose top displacement Dt equals the next multiple of DtAssegn
    ''' within 0.001. The kept steps are moved down to 1, 2, 3… and Passo is set to their count.
    ''' Multiples are matched in order: while the sub waits for n·DtAssegn, every other step is
    ''' dropped. Dt, Vb, ag, Ris and the event step indices are compacted, and index 0 is left as it is.
    ''' </summary>
    Public Sub CancellaPassi(ByVal DtAssegn As Single, ByVal nAste As Short, ByRef PO As Pushover)
        Dim k, kn, ke As Integer

        k = 0
        kn = 0

        For k = 1 To PO.Stato.Passo
            ' Example: DtAssegn = 10 and Dt(1..4) = 3, 10, 14, 20 keep steps 2 and 4 as new steps
            ' 1 and 2. A push towards negative x (SegnoPO 2) is measured by its size.
            If Math.Abs(Math.Abs(PO.Dt(k)) - DtAssegn * (kn + 1)) < 0.001 Then
                kn = kn + 1
                ' When k equals kn no earlier step has been dropped, so the data and event indices
                ' are already in place.
                If Not k = kn Then
                    PO.Dt(kn) = PO.Dt(k)
                    PO.Vb(kn) = PO.Vb(k)
                    PO.ag(kn) = PO.ag(k)
                    PO.Ris(kn) = PO.Ris(k)
                    For ke = 1 To nAste
                        If PO.Stato.Cer1(ke) = k Then PO.Stato.Cer1(ke) = kn
                        If PO.Stato.Cer2(ke) = k Then PO.Stato.Cer2(ke) = kn
                        If PO.Stato.CrV1(ke) = k Then PO.Stato.CrV1(ke) = kn
                        If PO.Stato.CrV2(ke) = k Then PO.Stato.CrV2(ke) = kn
                        If PO.Stato.Snr1(ke) = k Then PO.Stato.Snr1(ke) = kn
                        If PO.Stato.Snr2(ke) = k Then PO.Stato.Snr2(ke) = kn
                    Next ke
                End If
            Else
                ' The events of a dropped step are moved to step k+1. They are then examined again
                ' on the next pass, where they are either mapped onto a kept step or moved on
                ' again. Example: step 1 is dropped and step 2 is kept as new step 1. An event
                ' recorded at step 1 becomes 2 here, and then 1 when step 2 is kept.
                For ke = 1 To nAste
                    If PO.Stato.Cer1(ke) = k Then PO.Stato.Cer1(ke) = k + 1
                    If PO.Stato.Cer2(ke) = k Then PO.Stato.Cer2(ke) = k + 1
                    If PO.Stato.CrV1(ke) = k Then PO.Stato.CrV1(ke) = k + 1
                    If PO.Stato.CrV2(ke) = k Then PO.Stato.CrV2(ke) = k + 1
                    If PO.Stato.Snr1(ke) = k Then PO.Stato.Snr1(ke) = k + 1
                    If PO.Stato.Snr2(ke) = k Then PO.Stato.Snr2(ke) = k + 1
                Next ke
            End If
        Next k

        ' Entries beyond the new Passo keep their old values; only this count marks where the
        ' valid data ends.
        PO.Stato.Passo = kn
    End Sub
    ''' <summary>
    ''' Returns True when any checked member end has an end moment or axial force beyond its
    ''' resistance. It uses the same tests as DefinisciAzioniCorr but builds no loads. It does not
    ''' stop at the first hit, so the loop always covers every member.
    ''' </summary>
    Public Function ChkAzioniCorr(ByVal JZ As Short, ByVal Stato As StatoTelGen, ByVal Ris As RisultatiGen, ByVal Res1() As Resistenza, ByVal Res2() As Resistenza) As Boolean
        Dim M1, M2, N1, N2, ResN As Double

        ChkAzioniCorr = False

        For j = 1 To JZ
            ' A moment excess is measured only at ends whose Cer value is not negative, meaning a
            ' hinge event is recorded there. Example: M1 = 150 with MRdP = 120 gives an excess of
            ' 30, M1 = -90 with MRdN = 80 gives -10, and M1 = 100 gives 0.
            If Stato.Cer1(j) >= 0 Then
                M1 = 0
                If Ris.M1(j) > 0 And Ris.M1(j) > Res1(j).MRdP Then
                    M1 = Ris.M1(j) - Res1(j).MRdP
                ElseIf Ris.M1(j) < 0 And Ris.M1(j) < -Res1(j).MRdN Then
                    M1 = Ris.M1(j) + Res1(j).MRdN
                End If
                If Not M1 = 0 Then
                    ChkAzioniCorr = True
                End If
            End If

            If Stato.Cer2(j) >= 0 Then
                M2 = 0
                If Ris.M2(j) > 0 And Ris.M2(j) > Res2(j).MRdP Then
                    M2 = Ris.M2(j) - Res2(j).MRdP
                ElseIf Ris.M2(j) < 0 And Ris.M2(j) < -Res2(j).MRdN Then
                    M2 = Ris.M2(j) + Res2(j).MRdN
                End If
                If Not M2 = 0 Then
                    ChkAzioniCorr = True
                End If
            End If

            ' The axial part runs when either end has an axial event. An end without one
            ' contributes 0 to the comparison below.
            If Stato.Snr1(j) >= 0 Or Stato.Snr2(j) >= 0 Then
                N1 = 0
                If Stato.Snr1(j) >= 0 Then
                    If Ris.N1(j) > 0 And Ris.N1(j) > Res1(j).NuP Then
                        N1 = Ris.N1(j) - Res1(j).NuP
                    ElseIf Ris.N1(j) < 0 And Ris.N1(j) < -Res1(j).NuN Then
                        N1 = Ris.N1(j) + Res1(j).NuN
                    End If
                End If

                N2 = 0
                If Stato.Snr2(j) >= 0 Then
                    If Ris.N2(j) > 0 And Ris.N2(j) > Res2(j).NuP Then
                        N2 = Ris.N2(j) - Res2(j).NuP
                    ElseIf Ris.N2(j) < 0 And Ris.N2(j) < -Res2(j).NuN Then
                        N2 = Ris.N2(j) + Res2(j).NuN
                    End If
                End If

                ' When both ends exceed, the excess smaller in magnitude is taken. Here only
                ' whether ResN is non-zero matters for the result.
                ResN = N1
                If Not N2 = 0 And (ResN = 0 Or Math.Abs(N2) < Math.Abs(ResN)) Then ResN = N2

                If Not ResN = 0 Then
                    ChkAzioniCorr = True
                End If
            End If

        Next j

    End Function
    ''' <summary>
    ''' Subtracts from a set of member end results the actions that DefinisciAzioniCorr stored in
    ''' Fast as corrective loads, changing M1, M2, N1 and N2 in place.
    ''' </summary>
    Public Sub CorreggiMNAzioniCorr(ByVal JZ As Short, ByVal X() As Double, ByVal Y() As Double, ByVal Estr(,) As Integer, ByVal Fast(,,) As Double, ByRef M1() As Double, ByRef M2() As Double, ByRef N1() As Double, ByRef N2() As Double)
        Dim x1, y1, x2, y2, LL, co, si, ResN As Double

        For j = 1 To JZ
            ' Fast(j,1,3) holds the end-1 moment excess and Fast(j,2,3) the negated end-2 excess,
            ' so both lines lower the end moment by its excess. Example: an end-2 excess of 30 is
            ' stored as -30, so M2 = 160 becomes 130.
            If Not Fast(j, 1, 3) = 0 Then M1(j) = M1(j) - Fast(j, 1, 3)
            If Not Fast(j, 2, 3) = 0 Then M2(j) = M2(j) + Fast(j, 2, 3)
            x1 = X(Estr(j, 1))
            y1 = Y(Estr(j, 1))
            x2 = X(Estr(j, 2))
            y2 = Y(Estr(j, 2))
            ' The two end nodes must have different coordinates, because LL divides si and co.
            LL = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
            si = (y2 - y1) / LL
            co = (x2 - x1) / LL
            ' Projecting the end-1 force components onto the member axis gives back ResN.
            ' Fast(j,1,1) = ResN·Dx/LL and Fast(j,1,2) = ResN·Dy/LL, so the projection is
            ' ResN·(Dx²+Dy²)/LL² = ResN. End 2 holds the opposite force, so adding its projection
            ' also subtracts ResN.
            ResN = Fast(j, 1, 1) * co + Fast(j, 1, 2) * si
            If Not ResN = 0 Then
                N1(j) = N1(j) - ResN
            End If
            ResN = Fast(j, 2, 1) * co + Fast(j, 2, 2) * si
            If Not ResN = 0 Then
                N2(j) = N2(j) + ResN
            End If
        Next j

    End Sub
    ''' <summary>
    ''' Corrects one pushover step whose result PO.Ris(Passo) has end actions beyond resistance. The
    ''' excesses become corrective loads, and the frame is re-solved with member types taken from a
    ''' working copy of the hinge state. The response is added to the step result and corrected.
    ''' This repeats while AggiornaStatoPO sets AC2, up to nIterMax passes. Afterwards the corrected
    ''' results, top displacement and state are written back into PO. ER is set, and the sub exits,
    ''' if building the stiffness or solving fails.
    ''' </summary>
    Public Sub CorrezionePassoPO_Gen(ByVal Passo As Short, ByVal TelG As TelaioGen, ByVal TipoAsta_ini() As String, ByVal KrMol_ini(,) As Double, ByVal NodoTop As Short, ByVal FM As FormaModaleGen, ByVal nIterMax As Short, ByRef PO As Pushover, ByRef ER As Boolean)
        Dim AC As Boolean
        Dim CarVert As CarGen
        Dim RisP, RisN As RisultatiGen
        Dim StatoCor As StatoTelGen
        Dim nIter As Short

        ' CarVert is built from scratch as a load case whose only loads are the nodal forces F and
        ' the member actions Fast, both filled by DefinisciAzioniCorr. Every member gets CarAsta
        ' arrays of bound 3, the same bound as the second index of Fast.
        ReDim CarVert.F(TelG.Nodi, 3)
        ReDim CarVert.Mas(0)
        ReDim CarVert.SpoTrav(0)
        ReDim CarVert.Fast(TelG.Aste, 3, 4)
        ReDim CarVert.P(TelG.Aste, 2)
        ReDim CarVert.CarAsta(TelG.Aste)
        For j = 1 To TelG.Aste
            ReDim CarVert.CarAsta(j).x0(3)
            ReDim CarVert.CarAsta(j).Fx(3)
            ReDim CarVert.CarAsta(j).Fy(3)
            ReDim CarVert.CarAsta(j).Mz(3)
        Next j

        CarVert.Spettro = PO.Spettro

        ' TipoAna 1 is the code InputTipoAnalisi assigns to force loads ("FO"). QN and QAf are set
        ' to the full node and member counts because corrective loads can fall on any of them.
        CarVert.TipoAna = 1
        CarVert.QN = TelG.Nodi
        CarVert.QAf = TelG.Aste

        ' The first excess check uses the state and result already stored for this step in PO.
        DefinisciAzioniCorr(TelG.Aste, TelG.Estr, TelG.X, TelG.Y, PO.Stato, PO.Ris(Passo), TelG.Res1, TelG.Res2, CarVert.F, CarVert.Fast, AC)

        ' With no excess, the step result and PO.Stato are left exactly as they were.
        If AC Then
            Dim AC2 As Boolean = False

            ' StatoCor is a separate working copy. The iterations add events to it, and PO.Stato
            ' is overwritten only after the loop.
            ReDim StatoCor.Cer1(TelG.Aste)
            ReDim StatoCor.CrV1(TelG.Aste)
            ReDim StatoCor.Snr1(TelG.Aste)
            ReDim StatoCor.Cer2(TelG.Aste)
            ReDim StatoCor.CrV2(TelG.Aste)
            ReDim StatoCor.Snr2(TelG.Aste)

            For j = 1 To TelG.Aste
                StatoCor.Cer1(j) = PO.Stato.Cer1(j)
                StatoCor.CrV1(j) = PO.Stato.CrV1(j)
                StatoCor.Snr1(j) = PO.Stato.Snr1(j)
                StatoCor.Cer2(j) = PO.Stato.Cer2(j)
                StatoCor.CrV2(j) = PO.Stato.CrV2(j)
                StatoCor.Snr2(j) = PO.Stato.Snr2(j)
            Next j

            StatoCor.Passo = Passo

            nIter = 0

            Do
                nIter = nIter + 1
                ' Member types and end springs are rebuilt from the input types on every pass.
                ' Events added by the previous AggiornaStatoPO call therefore take effect in the
                ' stiffness assembled next.
                DefinisciAsta_PO(TelG.Aste, StatoCor, TipoAsta_ini, KrMol_ini, TelG.TipoAsta, TelG.NT, TelG.KrMol)

                Dim K As Integer

                K = 0
                ' A non-zero K means the stiffness step failed. Code 5 is reported as a zero on
                ' the main diagonal of the stiffness matrix, which the message calls an unstable
                ' (labile) structure.
                CalcoloGen_1_MatRig(TelG, "", K)
                If K <> 0 Then
                    If K = 5 Then MsgBox("ERRORE 5 in TriangK2 - valore 0 nella diagonale principale di KAA (lo schema è labile)")
                    ER = True
                    Exit Sub
                End If
                '-------------------------------------------------------------------------------------
                ReDim RisP.R(0)
                ' RisP and RisN are reset to bound 0 before each solve. RisultatiFinePassoPO sizes
                ' R from UBound(RisP.R) and reads RisP by node and member index, so the solve must
                ' fill RisP to those sizes.
                ReDim RisP.SpAs(0)
                ReDim RisP.SpRe(0)
                ReDim RisP.ForPia(0)
                ReDim RisP.TagPia(0)
                ReDim RisP.AzSquil(0, 3)
                ReDim RisP.AzVel(0, 3)
                ReDim RisP.AzVfix(0, 3)
                ReDim RisP.vx(0)
                ReDim RisP.vy(0)
                ReDim RisP.rot(0)
                ReDim RisP.M1(0)
                ReDim RisP.M2(0)
                ReDim RisP.V1(0)
                ReDim RisP.V2(0)
                ReDim RisP.N1(0)
                ReDim RisP.N2(0)
                ReDim RisP.CarSoll(0)
                ReDim RisP.fi1(0)
                ReDim RisP.fi2(0)
                ReDim RisP.Delta(0)
                '-------------------------------------------------------------------------------------
                CalcoloGen_2_Risol(Info, TelG, CarVert, RisP, FM, True, K)
                If K <> 0 Then
                    ER = True
                    Exit Sub
                End If
                ReDim RisN.R(0)
                ReDim RisN.SpAs(0)
                ReDim RisN.SpRe(0)
                ReDim RisN.ForPia(0)
                ReDim RisN.TagPia(0)
                ReDim RisN.AzSquil(0, 3)
                ReDim RisN.AzVel(0, 3)
                ReDim RisN.AzVfix(0, 3)
                ReDim RisN.vx(0)
                ReDim RisN.vy(0)
                ReDim RisN.rot(0)
                ReDim RisN.M1(0)
                ReDim RisN.M2(0)
                ReDim RisN.V1(0)
                ReDim RisN.V2(0)
                ReDim RisN.N1(0)
                ReDim RisN.N2(0)
                ReDim RisN.CarSoll(0)
                ReDim RisN.fi1(0)
                ReDim RisN.fi2(0)
                ReDim RisN.Delta(0)
                '-------------------------------------------------------------------------------------
                RisultatiFinePassoPO(TelG.Nodi, TelG.Aste, TelG.Traversi, TelG.X, TelG.Y, TelG.Estr, PO.CarV.CarAsta, 1, PO.Ris(Passo), RisP, RisN)
                CorreggiMNAzioniCorr(TelG.Aste, TelG.X, TelG.Y, TelG.Estr, CarVert.Fast, RisN.M1, RisN.M2, RisN.N1, RisN.N2)
                AggiornaStatoPO(TelG.Aste, RisN.M1, RisN.M2, TelG.Res1, TelG.Res2, StatoCor, AC2)

                ' New corrective loads come from the updated StatoCor but always from the original
                ' step result PO.Ris(Passo), not from RisN. Each pass therefore corrects the same
                ' starting result with more events active.
                If AC2 And nIter < nIterMax Then
                    ' F, Fast and P are re-dimensioned to clear them, because DefinisciAzioniCorr
                    ' adds into F rather than overwriting it.
                    ReDim CarVert.F(TelG.Nodi, 3)
                    ReDim CarVert.Fast(TelG.Aste, 3, 4)
                    ReDim CarVert.P(TelG.Aste, 2)
                    ReDim CarVert.Mas(0)
                    ReDim CarVert.SpoTrav(0)

                    CarVert.Spettro = PO.Spettro

                    CarVert.TipoAna = 1
                    CarVert.QN = TelG.Nodi
                    CarVert.QAf = TelG.Aste

                    DefinisciAzioniCorr(TelG.Aste, TelG.Estr, TelG.X, TelG.Y, StatoCor, PO.Ris(Passo), TelG.Res1, TelG.Res2, CarVert.F, CarVert.Fast, AC)

                End If

            Loop Until Not AC2 Or nIter = nIterMax

            ' The final combination uses RisP from the last pass and writes straight into
            ' PO.Ris(Passo). It is then corrected in the same way as RisN.
            RisultatiFinePassoPO(TelG.Nodi, TelG.Aste, TelG.Traversi, TelG.X, TelG.Y, TelG.Estr, PO.CarV.CarAsta, 1, PO.Ris(Passo), RisP, PO.Ris(Passo))
            CorreggiMNAzioniCorr(TelG.Aste, TelG.X, TelG.Y, TelG.Estr, CarVert.Fast, PO.Ris(Passo).M1, PO.Ris(Passo).M2, PO.Ris(Passo).N1, PO.Ris(Passo).N2)

            ' Dt for the step is the horizontal displacement of the reference node in the
            ' corrected result.
            PO.Dt(Passo) = PO.Ris(Passo).vx(NodoTop)

            For j = 1 To TelG.Aste
                PO.Stato.Cer1(j) = StatoCor.Cer1(j)
                PO.Stato.CrV1(j) = StatoCor.CrV1(j)
                PO.Stato.Snr1(j) = StatoCor.Snr1(j)
                PO.Stato.Cer2(j) = StatoCor.Cer2(j)
                PO.Stato.CrV2(j) = StatoCor.CrV2(j)
                PO.Stato.Snr2(j) = StatoCor.Snr2(j)
            Next j

            ' Passo is stored so that PO.Stato describes the state reached at this step.
            PO.Stato.Passo = Passo

        End If

    End Sub
    ''' <summary>
    ''' Labels nodes and members for the report. A node gets a level from the traverso it belongs to
    ''' and a label from SiglaN. Members become "T" when both ends share a positive level, "P" when
    ''' both ends share a label, and "" otherwise.
    ''' </summary>
    Public Sub DefinisciCarpenteria(ByVal IZ As Short, ByVal JZ As Short, ByVal KZ As Short, ByVal X() As Double, ByVal NI() As Integer, ByVal SiglaN() As String, ByVal Estr(,) As Integer, ByRef SN() As SiglaNodo, ByRef SA() As SiglaAsta)

        For i = 1 To IZ
            SN(i).Sigla = ""
            SN(i).Livello = -1
        Next i

        ' InputNodiGen keeps only labels that start with P. A labelled node gets level 0 and
        ' passes its label, without the leading character, to every node with exactly the same X.
        ' Example: SiglaN(5) = "P12" at X = 4.0 gives label "12" to every node at X = 4.0. A later
        ' label at the same X overwrites an earlier one.
        For i = 1 To IZ
            If Not SiglaN(i) = "" Then
                SN(i).Livello = 0
                Dim T As String = Right(SiglaN(i), Len(SiglaN(i)) - 1)
                For j As Short = 1 To IZ
                    If X(j) = X(i) Then SN(j).Sigla = T
                Next j
            End If
        Next i

        Dim k As Short = 0

        ' Levels follow the group order in NI: nodes of the first traverso get 1, those of the
        ' second get 2, and so on. This overrides the level 0 given to labelled nodes.
        For livello As Short = 1 To KZ
            Do
                k = k + 1
                If Not NI(k) = 0 Then SN(NI(k)).Livello = livello
            Loop Until NI(k) = 0
        Next livello

        For j = 1 To JZ

            ' A member with both ends on the same positive level is a beam. Otherwise, matching
            ' labels make it a column whose level is the higher of its two end levels. Ends that
            ' both have an empty label also compare equal here.
            If SN(Estr(j, 1)).Livello = SN(Estr(j, 2)).Livello And SN(Estr(j, 1)).Livello > 0 Then
                SA(j).Tipo = "T"
                SA(j).Sigla1 = SN(Estr(j, 1)).Sigla
                SA(j).Sigla2 = SN(Estr(j, 2)).Sigla
                SA(j).Livello = SN(Estr(j, 1)).Livello
            ElseIf SN(Estr(j, 1)).Sigla = SN(Estr(j, 2)).Sigla Then
                SA(j).Tipo = "P"
                SA(j).Sigla1 = SN(Estr(j, 1)).Sigla
                SA(j).Livello = Math.Max(SN(Estr(j, 1)).Livello, SN(Estr(j, 2)).Livello)
            Else
                SA(j).Tipo = ""
            End If
        Next j


    End Sub
    ''' <summary>
    ''' Turns each end excess into a corrective load. The excess is added to the nodal load F at the
    ''' end node and recorded in Fast as an action at that end of the member, with x0 = 0 for end 1
    ''' and x0 = LL for end 2. AzioniCorr reports whether any excess was found. F is added into and
    ''' Fast slots are overwritten; neither is cleared here.
    ''' </summary>
    Public Sub DefinisciAzioniCorr(ByVal JZ As Short, ByVal Estr(,) As Integer, ByVal X() As Double, ByVal Y() As Double, ByVal Stato As StatoTelGen, ByVal Ris As RisultatiGen, ByVal Res1() As Resistenza, ByVal Res2() As Resistenza, ByRef F(,) As Double, ByRef Fast(,,) As Double, ByRef AzioniCorr As Boolean)
        Dim M1, M2, N1, N2, ResN, Dx, Dy, LL As Double
        AzioniCorr = False

        For j = 1 To JZ
            If Stato.Cer1(j) >= 0 Then
                M1 = 0
                If Ris.M1(j) > 0 And Ris.M1(j) > Res1(j).MRdP Then
                    M1 = Ris.M1(j) - Res1(j).MRdP
                ElseIf Ris.M1(j) < 0 And Ris.M1(j) < -Res1(j).MRdN Then
                    M1 = Ris.M1(j) + Res1(j).MRdN
                End If
                If Not M1 = 0 Then
                    AzioniCorr = True
                    Fast(j, 1, 3) = M1
                    Fast(j, 1, 4) = 0
                    ' End 1: the nodal moment is lowered by the excess and Fast stores +M1 at x0 =
                    ' 0. Example: M1 = 150 with MRdP = 120 gives F(node,3) -= 30 and Fast(j,1,3) =
                    ' 30.
                    F(Estr(j, 1), 3) = F(Estr(j, 1), 3) - M1
                    ' Fast(j,0,0) is the action count read by RotazioneEstremi and OutputCarGen.
                    ' It becomes 2 whenever end 2 or an axial correction is set, because those use
                    ' slot 2. It stays 1 only when end 1 alone has a moment excess.
                    Fast(j, 0, 0) = 1
                End If
            End If

            If Stato.Cer2(j) >= 0 Then
                M2 = 0
                If Ris.M2(j) > 0 And Ris.M2(j) > Res2(j).MRdP Then
                    M2 = Ris.M2(j) - Res2(j).MRdP
                ElseIf Ris.M2(j) < 0 And Ris.M2(j) < -Res2(j).MRdN Then
                    M2 = Ris.M2(j) + Res2(j).MRdN
                End If
                If Not M2 = 0 Then
                    AzioniCorr = True
                    ' End 2 uses the opposite signs: Fast stores -M2 at x0 = LL, and the nodal
                    ' moment at the end node grows by M2.
                    Fast(j, 2, 3) = -M2
                    Dx = X(Estr(j, 2)) - X(Estr(j, 1))
                    Dy = Y(Estr(j, 2)) - Y(Estr(j, 1))
                    LL = Math.Sqrt(Dy ^ 2 + Dx ^ 2)
                    Fast(j, 2, 4) = LL
                    F(Estr(j, 2), 3) = F(Estr(j, 2), 3) + M2
                    Fast(j, 0, 0) = 2
                End If
            End If

            ' An axial excess is applied as one force along the member axis at both ends, so it is
            ' measured once per member. ResN starts from the end-1 excess and takes N2 when N2 is
            ' non-zero and either end 1 has no excess or N2 is smaller in magnitude.
            If Stato.Snr1(j) >= 0 Or Stato.Snr2(j) >= 0 Then
                N1 = 0
                If Stato.Snr1(j) >= 0 Then
                    If Ris.N1(j) > 0 And Ris.N1(j) > Res1(j).NuP Then
                        N1 = Ris.N1(j) - Res1(j).NuP
                    ElseIf Ris.N1(j) < 0 And Ris.N1(j) < -Res1(j).NuN Then
                        N1 = Ris.N1(j) + Res1(j).NuN
                    End If
                End If

                N2 = 0
                If Stato.Snr2(j) >= 0 Then
                    If Ris.N2(j) > 0 And Ris.N2(j) > Res2(j).NuP Then
                        N2 = Ris.N2(j) - Res2(j).NuP
                    ElseIf Ris.N2(j) < 0 And Ris.N2(j) < -Res2(j).NuN Then
                        N2 = Ris.N2(j) + Res2(j).NuN
                    End If
                End If

                ResN = N1
                If Not N2 = 0 And (ResN = 0 Or Math.Abs(N2) < Math.Abs(ResN)) Then ResN = N2

                If Not ResN = 0 Then
                    AzioniCorr = True
                    Dx = X(Estr(j, 2)) - X(Estr(j, 1))
                    Dy = Y(Estr(j, 2)) - Y(Estr(j, 1))
                    LL = Math.Sqrt(Dy ^ 2 + Dx ^ 2)
                    ' The axial excess is split into x and y components along the axis from end 1
                    ' to end 2. Slot 1 gets +ResN at end 1 and slot 2 gets -ResN at end 2, and the
                    ' nodal loads take the opposite signs. These slots are shared with the moment
                    ' excess, which uses component 3. Example: Dx = 5, Dy = 0 and ResN = 20 give
                    ' Fast(j,1,1) = 20, Fast(j,2,1) = -20, F(end1,1) -= 20 and F(end2,1) += 20.
                    Fast(j, 1, 1) = ResN * Dx / LL
                    Fast(j, 1, 2) = ResN * Dy / LL
                    Fast(j, 1, 4) = 0
                    Fast(j, 2, 1) = -ResN * Dx / LL
                    Fast(j, 2, 2) = -ResN * Dy / LL
                    Fast(j, 2, 4) = LL
                    F(Estr(j, 1), 1) = F(Estr(j, 1), 1) - ResN * Dx / LL
                    F(Estr(j, 1), 2) = F(Estr(j, 1), 2) - ResN * Dy / LL
                    F(Estr(j, 2), 1) = F(Estr(j, 2), 1) + ResN * Dx / LL
                    F(Estr(j, 2), 2) = F(Estr(j, 2), 2) + ResN * Dy / LL
                    Fast(j, 0, 0) = 2
                End If
            End If
        Next j

    End Sub
    ''' <summary>
    ''' Sets member type, section type and end springs from the event state. It starts each time
    ''' from the input values TipoAsta_ini and KrMol_ini, so it can be rerun on any state. A hinge
    ''' at both ends gives "P" and a hinge at one end gives "C1" or "C2"; a member with a spring at
    ''' the other end (M, or M2 hinged at end 1, M1 hinged at end 2) becomes "M" instead, with the
    ''' hinged end's spring set to 0.
    ''' </summary>
    Public Sub DefinisciAsta_PO(ByVal JZ As Short, ByVal Stato As StatoTelGen, ByVal TipoAsta_ini() As String, ByVal KrMol_ini(,) As Double, ByRef TipoAsta() As String, ByRef NT() As Integer, ByRef KrMol(,) As Double)
        For j = 1 To JZ
            If Stato.Cer1(j) >= 0 And Stato.Cer2(j) >= 0 Then
                TipoAsta(j) = "P"
            ElseIf Stato.Cer1(j) >= 0 Then
                If TipoAsta_ini(j) = "M" Or TipoAsta_ini(j) = "M2" Then
                    TipoAsta(j) = "M"
                    KrMol(j, 1) = 0
                Else
                    TipoAsta(j) = "C1"
                End If
            ElseIf Stato.Cer2(j) >= 0 Then
                If TipoAsta_ini(j) = "M" Or TipoAsta_ini(j) = "M1" Then
                    TipoAsta(j) = "M"
                    KrMol(j, 2) = 0
                Else
                    TipoAsta(j) = "C2"
                End If
            Else
                ' With no hinge at either end, the member returns to its input type and its input
                ' springs are restored. This undoes a 0 written by an earlier call on a different
                ' state.
                TipoAsta(j) = TipoAsta_ini(j)
                If TipoAsta_ini(j) = "M" Or TipoAsta_ini(j) = "M1" Then
                    KrMol(j, 1) = KrMol_ini(j, 1)
                End If
                If TipoAsta_ini(j) = "M" Or TipoAsta_ini(j) = "M2" Then
                    KrMol(j, 2) = KrMol_ini(j, 2)
                End If
            End If
            ' An axial event at either end sets NT to 0 for that member, whatever its hinge state.
            If Stato.Snr1(j) >= 0 Or Stato.Snr2(j) >= 0 Then
                NT(j) = 0
            End If
        Next j

    End Sub
    ''' <summary>
    ''' Reads JZ member records. A record may start with the type code, followed by the two end
    ''' nodes and a section number. It may instead start with the two end nodes, followed by type
    ''' and section. After validation, extra values follow in a fixed order: B and K for types
    ''' starting with W, two rigid lengths for types ending with R, spring constants for M1, M2 and
    ''' M, and two domain numbers when nDom &gt; 0. Wnkl, TraRig and MolRot are reset here and set
    ''' by any member that needs them.
    ''' </summary>
    Public Sub InputAsteGen(ByRef tInp As Testo, ByRef tEco As Testo, ByVal IZ As Integer, ByVal JZ As Integer, ByVal LZ As Integer, ByVal nDom As Integer, ByRef Estr(,) As Integer, ByRef NT() As Integer, ByRef TA() As String, ByRef Wnkl As Boolean, ByRef B() As Double, ByRef K() As Double, ByRef TraRig As Boolean, ByRef TrRig(,) As Double, ByRef MolRot As Boolean, ByRef KrMol(,) As Double, ByRef Dom(,) As Integer, ByRef ER As Integer)
        Dim S1, C As String
        Dim i, j, nEstr As Short
        Wnkl = False
        TraRig = False
        MolRot = False

        For i = 1 To JZ
            C = UCase(PrelevaStringa(tInp, ER))
            If C = "R" Then C = "TR"
            S1 = "'--- asta " & i
            ' A token that is not a type code is taken as the first end node. Val of a non-numeric
            ' token gives 0, which then fails the node range check below.
            If C = "T" Or C = "W" Or C = "C1" Or C = "C2" Or C = "P" Or C = "M1" Or C = "M2" Or C = "M" Or C = "TR" Or C = "WR" Then
                S1 = S1 & "   tipo asta " & Chr(34) & C & Chr(34) & "  - estremi:  "
                TA(i) = C
                nEstr = 2
                For j = 1 To nEstr
                    Estr(i, j) = Val(PrelevaStringa(tInp, ER))
                    S1 = S1 & Str(Estr(i, j))
                Next j
                NT(i) = Val(PrelevaStringa(tInp, ER))
                S1 = S1 & "    tipo di sezione " & NT(i)
            Else
                nEstr = 2
                Estr(i, 1) = Val(C)
                Estr(i, 2) = Val(PrelevaStringa(tInp, ER))
                TA(i) = UCase(PrelevaStringa(tInp, ER))
                NT(i) = Val(PrelevaStringa(tInp, ER))
                If TA(i) = "R" Then TA(i) = "TR"
                S1 = S1 & "    estremi:  " & Str(Estr(i, 1)) & Str(Estr(i, 2)) & "  - tipo asta " & Chr(34) & TA(i) & Chr(34)
                S1 = S1 & "    tipo di sezione " & NT(i)
            End If
            EcoDati(tEco, S1, ER <> 0)

            ' The echo line is written before these checks, so a rejected record still appears in
            ' the echo text.
            If Not TA(i) = "T" And Not TA(i) = "W" And Not TA(i) = "C1" And Not TA(i) = "C2" And Not TA(i) = "P" And Not TA(i) = "M1" And Not TA(i) = "M2" And Not TA(i) = "M" And Not TA(i) = "TR" And Not TA(i) = "WR" Then
                MsgBox("Esecuzione interrotta: Il codice che identifica il tipo di asta per l'asta " & Str(i) & " non è ammissibile", MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                ER = 1
                Exit Sub
            End If
            If Estr(i, 1) < 1 Or Estr(i, 1) > IZ Or Estr(i, 2) < 1 Or Estr(i, 2) > IZ Then
                MsgBox("Esecuzione interrotta: Numero di nodo inaccettabile per l'asta " & Str(i), MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                ER = 1
                Exit Sub
            End If
            ' Section 0 is accepted; the allowed range is 0 to LZ.
            Dim T As Short = NT(i)
            If T < 0 Or T > LZ Then
                MsgBox("Esecuzione interrotta: Tipo di sezione inaccettabile per la trave " & Str(i), MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                ER = 1
                Exit Sub
            End If
            ' Types W and WR both read B and K. WR then also reads two rigid lengths in the next
            ' block, because it ends with R.
            If Left(TA(i), 1) = "W" Then
                Wnkl = True
                B(i) = Val(PrelevaStringa(tInp, ER))
                K(i) = Val(PrelevaStringa(tInp, ER))
                EcoDati(tEco, "'---    asta su suolo alla Winkler    B = " & B(i) & "   K = " & K(i), ER <> 0)
            End If
            If Right(TA(i), 1) = "R" Then
                TraRig = True
                TrRig(i, 1) = Val(PrelevaStringa(tInp, ER))
                TrRig(i, 2) = Val(PrelevaStringa(tInp, ER))
                EcoDati(tEco, "'---    asta con tratti rigidi       sl = " & TrRig(i, 1) & "  tl = " & TrRig(i, 2), ER <> 0)
            End If
            ' Type M reads both spring constants, end 1 first, then end 2.
            If TA(i) = "M1" Or TA(i) = "M" Then
                MolRot = True
                KrMol(i, 1) = Val(PrelevaStringa(tInp, ER))
                EcoDati(tEco, "'---    asta con molla rotazionale al primo estremo       kr = " & KrMol(i, 1), ER <> 0)
            End If
            If TA(i) = "M2" Or TA(i) = "M" Then
                MolRot = True
                KrMol(i, 2) = Val(PrelevaStringa(tInp, ER))
                EcoDati(tEco, "'---    asta con molla rotazionale al secondo estremo       kr = " & KrMol(i, 2), ER <> 0)
            End If

            ' Domain 0 is allowed and means no domain at that end, which AssegnaDominio_estr
            ' treats as no checks. The upper bound nDom keeps DatiR(Dom) within range.
            If nDom > 0 Then
                Dom(i, 1) = Val(PrelevaStringa(tInp, ER))
                EcoDati(tEco, "'---    dominio di resistenza per il primo estremo dell'asta: " & Dom(i, 1), ER <> 0)
                If Dom(i, 1) < 0 Or Dom(i, 1) > nDom Then
                    MsgBox("Esecuzione interrotta: dominio inaccettabile per l'estremo dell'asta " & Str(i), MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                    ER = 1
                    Exit Sub
                End If
                Dom(i, 2) = Val(PrelevaStringa(tInp, ER))
                EcoDati(tEco, "'---    dominio di resistenza per il secondo estremo dell'asta: " & Dom(i, 2), ER <> 0)
                If Dom(i, 2) < 0 Or Dom(i, 2) > nDom Then
                    MsgBox("Esecuzione interrotta: dominio inaccettabile per l'estremo dell'asta " & Str(i), MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                    ER = 1
                    Exit Sub
                End If
            Else
                ' Without domains in the file, both ends get 0.
                Dom(i, 1) = 0
                Dom(i, 2) = 0

            End If

        Next i
    End Sub
    ''' <summary>
    ''' Reads the load data for analysis kind TipoAna. Kind 1 reads three counts (nodal,
    ''' concentrated member, distributed member), then the loads in that same order. Kind 2 reads
    ''' the mode count, floor masses and spectrum. Kind 3 reads imposed traverso displacements. Kind
    ''' 4 reads nothing. In kind 1 an error leaves the Select with ER set, so the remaining load
    ''' groups are not read.
    ''' </summary>
    Public Sub InputCarGen(ByRef tInp As Testo, ByRef tEco As Testo, ByVal TipoAna As Short, ByVal IZ As Integer, ByVal JZ As Integer, ByVal KZ As Integer, ByVal SistInt As Boolean, ByVal TA() As String, ByRef QN As Integer, ByRef QA As Integer, ByRef QAf As Integer, ByRef F(,) As Double, ByRef CarAsta() As CarAstaGen, ByRef Fast(,,) As Double, ByRef P(,) As Double, ByRef nMod As Integer, ByRef Mas() As Double, ByRef Spettro As DatiSpettro, ByRef SpoTrav() As Double, ByRef ER As Integer)
        Dim i, j, k, L, n, k1, k2 As Integer
        Dim x0, Fx, Fy, Mz, Px, Py As Double
        Dim Dx(3) As Double
        Dim Ta2(3, 4) As Double
        Dim ST() As String
        Dim ii() As Integer

        Select Case TipoAna
            Case 1
                QN = Val(PrelevaStringa(tInp, ER))
                EcoDati(tEco, "'--- carichi concentrati su " & QN & " nodi", ER <> 0)
                QAf = Val(PrelevaStringa(tInp, ER))
                EcoDati(tEco, "'--- " & QAf & " carichi concentrati su aste", ER <> 0)
                QA = Val(PrelevaStringa(tInp, ER))
                EcoDati(tEco, "'--- carichi distribuiti su " & QA & " aste", ER <> 0)

                ' Every load array is cleared first, so only the values read below remain.
                AzzeraMat(F)

                AzzeraMat3(Fast)

                AzzeraMat(P)

                For i = 1 To JZ
                    CarAsta(i).Px = 0
                    CarAsta(i).Py = 0
                    CarAsta(i).nCarConc = 0
                    AzzeraVet(CarAsta(i).x0)
                    AzzeraVet(CarAsta(i).Fx)
                    AzzeraVet(CarAsta(i).Fy)
                    AzzeraVet(CarAsta(i).Mz)
                Next i

                If Not QN = 0 Then
                    EcoDati(tEco, "'--- " & QN & " carichi nodali", ER <> 0)
                    For k = 1 To QN
                        j = Val(PrelevaStringa(tInp, ER))
                        If j < 1 Or j > IZ Then
                            MsgBox("Esecuzione interrotta: Carico inaccettabile perchè applicato al nodo " & Str(j), MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                            ER = 1
                            Exit Select
                        End If
                        Fx = Val(PrelevaStringa(tInp, ER))
                        Fy = Val(PrelevaStringa(tInp, ER))
                        Mz = Val(PrelevaStringa(tInp, ER))
                        If ER <> 0 Then
                            MsgBox("Esecuzione interrotta: valori mancanti", MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                            Exit Select
                        End If
                        ' A node listed twice keeps only the values of its last line.
                        F(j, 1) = Fx
                        F(j, 2) = Fy
                        F(j, 3) = Mz
                        EcoDati(tEco, "'---    nodo " & j & "   Fx = " & Fx & "   Fy = " & Fy & "   M = " & Mz, ER <> 0)
                    Next k
                End If

                If Not QAf = 0 Then
                    EcoDati(tEco, "'--- " & QAf & " carichi concentrati sulle aste", ER <> 0)
                    For k = 1 To QAf
                        j = Val(PrelevaStringa(tInp, ER))
                        If j < 1 Or j > JZ Then
                            MsgBox("Esecuzione interrotta: Carico inaccettabile perché applicato all'asta " & Str(j), MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                            ER = 1
                            Exit Select
                        End If
                        ' Concentrated loads are accepted only on member types T, C1, C2 and P.
                        If Not (TA(j) = "T" Or TA(j) = "C1" Or TA(j) = "C2" Or TA(j) = "P") Then
                            MsgBox("Esecuzione interrotta: Carico inaccettabile perché applicato a un'asta di tipo " & TA(j), MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                            ER = 1
                            Exit Select
                        End If
                        Fx = Val(PrelevaStringa(tInp, ER))
                        Fy = Val(PrelevaStringa(tInp, ER))
                        Mz = Val(PrelevaStringa(tInp, ER))
                        x0 = Val(PrelevaStringa(tInp, ER))
                        If ER <> 0 Then
                            MsgBox("Esecuzione interrotta: valori mancanti", MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                            Exit Select
                        End If
                        ' Fast(j,0,0) is the running load count. At most three loads are stored
                        ' per member; further ones are only noted in the echo. Example: a fourth
                        ' load on the same member leaves the count at 3.
                        L = Fast(j, 0, 0)
                        If L < 3 Then
                            L = L + 1
                            Fast(j, 0, 0) = L
                            Fast(j, L, 1) = Fx
                            Fast(j, L, 2) = Fy
                            Fast(j, L, 3) = Mz
                            Fast(j, L, 4) = x0
                            EcoDati(tEco, "'---    asta " & j & "   Fx = " & Fx & "   Fy = " & Fy & "   M = " & Mz & "   X0 = " & x0, ER <> 0)
                        Else
                            EcoDati(tEco, "'---    asta " & j & "ATTENZIONE: carico concentrato non considerato (ammessi max " & 3 & " carichi)", ER <> 0)
                        End If
                    Next k

                    ' For members with two or three loads, the slots are rewritten in the order of
                    ' the indices ii that TrovaOrdine gives for the positions x0 in Dx. The copy
                    ' goes through Ta2, so no slot is overwritten before it has been read.
                    For j = 1 To JZ
                        If Fast(j, 0, 0) > 1 Then
                            ReDim ii(Fast(j, 0, 0))
                            For i = 1 To Fast(j, 0, 0)
                                Dx(i) = Fast(j, i, 4)
                            Next i
                            TrovaOrdine(Dx, ii)
                            For i = 1 To Fast(j, 0, 0)
                                Ta2(i, 1) = Fast(j, ii(i), 1)
                                Ta2(i, 2) = Fast(j, ii(i), 2)
                                Ta2(i, 3) = Fast(j, ii(i), 3)
                                Ta2(i, 4) = Fast(j, ii(i), 4)
                            Next i
                            For i = 1 To Fast(j, 0, 0)
                                Fast(j, i, 1) = Ta2(i, 1)
                                Fast(j, i, 2) = Ta2(i, 2)
                                Fast(j, i, 3) = Ta2(i, 3)
                                Fast(j, i, 4) = Ta2(i, 4)
                            Next i
                        End If
                        ' When QAf is non-zero, the CarAsta arrays of every member are re-sized to
                        ' its load count, so a member with no concentrated load gets bound 0.
                        CarAsta(j).nCarConc = Fast(j, 0, 0)
                        ReDim CarAsta(j).Fx(CarAsta(j).nCarConc)
                        ReDim CarAsta(j).Fy(CarAsta(j).nCarConc)
                        ReDim CarAsta(j).Mz(CarAsta(j).nCarConc)
                        ReDim CarAsta(j).x0(CarAsta(j).nCarConc)
                        If CarAsta(j).nCarConc > 0 Then
                            For i = 1 To CarAsta(j).nCarConc
                                CarAsta(j).Fx(i) = Fast(j, i, 1)
                                CarAsta(j).Fy(i) = Fast(j, i, 2)
                                CarAsta(j).Mz(i) = Fast(j, i, 3)
                                CarAsta(j).x0(i) = Fast(j, i, 4)
                            Next i
                        End If
                    Next j
                End If

                If Not QA = 0 Then
                    EcoDati(tEco, "'--- " & QA & " carichi distribuiti sulle aste", ER <> 0)
                    For k = 1 To QA
                        j = Val(PrelevaStringa(tInp, ER))
                        If j < 1 Or j > JZ Then
                            MsgBox("Esecuzione interrotta: Carico inaccettabile perché applicato all'asta " & Str(j), MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                            ER = 1
                            Exit Select
                        End If
                        Px = Val(PrelevaStringa(tInp, ER))
                        Py = Val(PrelevaStringa(tInp, ER))
                        If ER <> 0 Then
                            MsgBox("Esecuzione interrotta: valori mancanti", MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                            Exit Select
                        End If
                        ' A member listed twice keeps only its last values. The echo notes the
                        ' replacement when the earlier values were non-zero.
                        If Not P(j, 1) = 0 Or Not P(j, 2) = 0 Then EcoDati(tEco, "'---    asta " & j & "   i valori che seguono sostituiscono i precedenti", ER <> 0)
                        P(j, 1) = Px
                        P(j, 2) = Py
                        EcoDati(tEco, "'---    asta " & j & "   px = " & Px & "   py = " & Py, ER <> 0)
                    Next k
                    ' CarAsta takes the final value for each member only after all lines have been
                    ' read.
                    For j = 1 To JZ
                        CarAsta(j).Px = P(j, 1)
                        CarAsta(j).Py = P(j, 2)
                    Next j
                End If

            Case 2
                EcoDati(tEco, "'--- dati per analisi modale:", ER <> 0)
                nMod = Val(PrelevaStringa(tInp, ER))
                EcoDati(tEco, "'---    richiesti " & nMod & " modi", ER <> 0)
                ' A mode count below 1 sets ER, but reading still goes on with the masses and the
                ' spectrum.
                If nMod < 1 Then
                    MsgBox("Esecuzione interrotta: analisi modale richiesta con " & Str(nMod) & " modi  (non accettabile)", MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                    ER = 1
                End If
                InputMasseGen(tInp, tEco, KZ, Mas, ER)
                ' Only ER = -1 from these readers ends the sub early.
                If ER = -1 Then Exit Sub
                InputSpettro(tInp, tEco, False, Spettro, ER)
                If ER = -1 Then Exit Sub

            Case 3
                InputSpoTrav(tInp, tEco, KZ, SpoTrav, ER)
                If ER = -1 Then Exit Sub
            Case 4
        End Select

    End Sub
    ''' <summary>
    ''' Reads loads in the older format: QN nodal loads and QA distributed member loads. Each line's
    ''' values are read before its index is checked, and a bad index stops the sub at once. Modal
    ''' analysis cannot be combined with any such load. When MoAn is set, the floor masses and the
    ''' spectrum follow.
    ''' </summary>
    Public Sub InputCarGen51(ByRef tInp As Testo, ByRef tEco As Testo, ByVal MoAn As Boolean, ByVal IZ As Integer, ByVal JZ As Integer, ByVal KZ As Integer, ByVal SistInt As Boolean, ByRef QN As Integer, ByRef QA As Integer, ByRef F(,) As Double, ByRef P(,) As Double, ByRef Mas() As Double, ByRef Spettro As DatiSpettro, ByRef ER As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim x0, Fx, Fy, Mz, Px, Py As Double

        QN = Val(PrelevaStringa(tInp, ER))
        QA = Val(PrelevaStringa(tInp, ER))
        EcoDati(tEco, "'--- carichi concentrati su " & QN & " nodi", ER <> 0)
        EcoDati(tEco, "'--- carichi concentrati su " & QA & " aste", ER <> 0)

        ' Loads of either kind together with MoAn are rejected before any load line is read.
        If MoAn And (QN + QA) > 0 Then
            MsgBox("Esecuzione interrotta: non è prevista analisi modale contemporaneamente a carichi in nodi o aste", MsgBoxStyle.Exclamation, "Errore durante l'esecuzione del calcolo")
            ER = 1
            Exit Sub
        End If

        AzzeraMat(F)

        AzzeraMat(P)

        If Not QN = 0 Then
            EcoDati(tEco, "'--- " & QN & " carichi nodali", ER <> 0)
            For i = 1 To QN
                j = Val(PrelevaStringa(tInp, ER))
                Fx = Val(PrelevaStringa(tInp, ER))
                Fy = Val(PrelevaStringa(tInp, ER))
                Mz = Val(PrelevaStringa(tInp, ER))
                If j < 1 Or j > IZ Then
                    MsgBox("Esecuzione interrotta: Carico inaccettabile perchè applicato al nodo " & Str(j), MsgBoxStyle.Exclamation, "Errore durante l'esecuzione del calcolo")
                    ER = 1
                    Exit Sub
                End If
                F(j, 1) = Fx
                F(j, 2) = Fy
                F(j, 3) = Mz
                EcoDati(tEco, "'---    nodo " & j & "   Fx = " & Fx & "   Fy = " & Fy & "   M = " & Mz, ER <> 0)
            Next i
        End If

        If Not QA = 0 Then
            EcoDati(tEco, "'--- " & QA & " carichi distribuiti sulle aste", ER <> 0)
            For i = 1 To QA
                j = Val(PrelevaStringa(tInp, ER))
                Px = Val(PrelevaStringa(tInp, ER))
                Py = Val(PrelevaStringa(tInp, ER))
                If j < 1 Or j > JZ Then
                    MsgBox("Esecuzione interrotta: Carico inaccettabile perché applicato all'asta " & Str(j), MsgBoxStyle.Exclamation, "Errore durante l'esecuzione del calcolo")
                    ER = 1
                    Exit Sub
                End If
                P(j, 1) = Px
                P(j, 2) = Py
                EcoDati(tEco, "'---    asta " & j & "   px = " & Px & "   py = " & Py, ER <> 0)
            Next i
        End If

        If MoAn Then
            EcoDati(tEco, "'--- dati per analisi modale:", ER <> 0)
            InputMasseGen(tInp, tEco, KZ, Mas, ER)
            If ER = -1 Then Exit Sub
            InputSpettro(tInp, tEco, False, Spettro, ER)
            If ER = -1 Then Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Reads the pushover settings in a fixed order: TipoPO, then MetVal for type 1 or SegnoPO and
    ''' nModiPO for types 2 and 3, then ModPO, then PassoPO unless ModPO is 0, then NodoRif and
    ''' SpoMax. Each invalid value stops the read with ER = 1.
    ''' </summary>
    Public Sub InputDatiPO(ByVal nNodi As Integer, ByRef tInp As Testo, ByRef tEco As Testo, ByRef TipoPO As Short, ByRef MetVal As Short, ByRef SegnoPO As Short, ByRef nModiPO As Short, ByRef ModPO As Short, ByRef PassoPO As Single, ByRef NodoRif As Integer, ByRef SpoMax As Single, ByRef ER As Integer)
        TipoPO = Val(PrelevaStringa(tInp, ER))
        EcoDati(tEco, "'--- tipo di analisi pushover: " & TipoPO, ER <> 0)
        If Not TipoPO = 1 And Not TipoPO = 2 And Not TipoPO = 3 Then
            MsgBox("Esecuzione interrotta: tipo di analisi pushover non ammissibile", MsgBoxStyle.Exclamation, "Errore nel file dati")
            ER = 1
            Exit Sub
        End If
        If TipoPO = 1 Then
            MetVal = Val(PrelevaStringa(tInp, ER))
            EcoDati(tEco, "'--- metodo per la valutazione delle accelerazioni: " & MetVal, ER <> 0)
            MetVal = Int(MetVal)
            If MetVal <= 0 Or MetVal > 3 Then
                MsgBox("Esecuzione interrotta: il metodo per la valutazione delle accelerazioni deve essere 1, 2 o 3", MsgBoxStyle.Exclamation, "Errore nel file dati")
                ER = 1
                Exit Sub
            End If
        ElseIf TipoPO = 2 Or TipoPO = 3 Then
            SegnoPO = Val(PrelevaStringa(tInp, ER))
            EcoDati(tEco, "'--- segno da assegnare ai risultati dell'analisi modale: " & SegnoPO, ER <> 0)
            If SegnoPO = 1 Then
                EcoDati(tEco, "'---    segno positivo ", ER <> 0)
            ElseIf SegnoPO = 2 Then
                EcoDati(tEco, "'---    segno negativo ", ER <> 0)
            Else
                MsgBox("Esecuzione interrotta: per definire il segno da assegnare ai risultati dell'analisi modale si deve indicare 1 o 2", MsgBoxStyle.Exclamation, "Errore nel file dati")
                ER = 1
                Exit Sub
            End If
            nModiPO = Val(PrelevaStringa(tInp, ER))
            EcoDati(tEco, "'--- numero di modi dell'analisi modale da considerare: " & nModiPO, ER <> 0)
            ' A mode count of 0 is taken as 1; a negative count is rejected.
            If nModiPO = 0 Then
                nModiPO = 1
                EcoDati(tEco, "'---    si assume numero di modi = 1", ER <> 0)
            ElseIf nModiPO < 0 Then
                MsgBox("Esecuzione interrotta: il numero di modi da considerare non può essere negativo", MsgBoxStyle.Exclamation, "Errore nel file dati")
                ER = 1
                Exit Sub
            End If
        End If
        ModPO = Val(PrelevaStringa(tInp, ER))
        EcoDati(tEco, "'--- modalità operativa per l’analisi pushover: " & ModPO, ER <> 0)
        If ModPO = 0 Then
            EcoDati(tEco, "'---    individuazione esatta delle singole cerniere", ER <> 0)
        ElseIf ModPO = 1 Then
            EcoDati(tEco, "'---    passo costante, come spostamento in testa", ER <> 0)
        ElseIf ModPO = 2 Then
            EcoDati(tEco, "'---    individuazione esatta delle singole cerniere e output con passo costante, come spostamento in testa", ER <> 0)
        ElseIf ModPO = 3 Then
            EcoDati(tEco, "'---    passo costante, come taglio alla base", ER <> 0)
        Else
            MsgBox("Esecuzione interrotta: modalità operativa per l’analisi pushover non ammissibile", MsgBoxStyle.Exclamation, "Errore nel file dati")
            ER = 1
            Exit Sub
        End If
        ' Mode 0 locates each hinge exactly and reads no step size. Modes 1 and 2 use a step in
        ' top displacement and mode 3 a step in base shear, and the step must be positive.
        If Not ModPO = 0 Then
            PassoPO = Val(PrelevaStringa(tInp, ER))
            EcoDati(tEco, "'--- passo per l’analisi pushover: " & PassoPO, ER <> 0)
            If PassoPO <= 0 Then
                MsgBox("Esecuzione interrotta: il passo per l’analisi pushover deve essere maggiore di zero", MsgBoxStyle.Exclamation, "Errore nel file dati")
                ER = 1
                Exit Sub
            End If
        End If
        NodoRif = Val(PrelevaStringa(tInp, ER))
        EcoDati(tEco, "'--- nodo di riferimento per la valutazione degli spostamenti: " & NodoRif, ER <> 0)
        If Not Int(NodoRif) = NodoRif Then
            NodoRif = Int(NodoRif)
            EcoDati(tEco, "'---    ATTENZIONE: il numero fornito non è intero; si considera: " & NodoRif, ER <> 0)
        End If
        ' NodoRif 0 asks for the node with the greatest y to be chosen automatically. Any other
        ' value must be an existing node.
        If NodoRif = 0 Then
            EcoDati(tEco, "'---    individuato automaticamente, come nodo con ymax", ER <> 0)
        ElseIf NodoRif < 0 Or NodoRif > nNodi Then
            MsgBox("Esecuzione interrotta: numero di nodo non esistente", MsgBoxStyle.Exclamation, "Errore nel file dati")
            ER = 1
            Exit Sub
        End If
        SpoMax = Val(PrelevaStringa(tInp, ER))
        EcoDati(tEco, "'--- spostamento massimo del nodo di riferimento: " & SpoMax, ER <> 0)
        ' SpoMax 0 means no limit and is replaced by 1000 * 10. A negative value is taken by its
        ' magnitude. Example: -50 becomes 50.
        If SpoMax = 0 Then
            EcoDati(tEco, "'---    nessun limite per lo spostamento (in realtà, si assume un limite pari a " & 1000 * 10 & " mm)", ER <> 0)
            SpoMax = 1000 * 10
        ElseIf SpoMax < 0 Then
            SpoMax = -SpoMax
            EcoDati(tEco, "'---    lo spostamento limite è considerato in valore assoluto", ER <> 0)
        End If

    End Sub
    ''' <summary>
    ''' Reads a horizontal force distribution: a count, then for each listed node its index and Fx.
    ''' CarF.F is re-sized to IZ by 3 and cleared, so only Fx of the listed nodes is non-zero. A
    ''' repeated node keeps its last value.
    ''' </summary>
    Public Sub InputForPO(ByRef tInp As Testo, ByRef tEco As Testo, ByVal IZ As Integer, ByRef CarF As CarGen, ByRef ER As Integer)

        CarF.QN = Val(PrelevaStringa(tInp, ER))
        EcoDati(tEco, "'--- forze orizzontali su " & CarF.QN & " nodi", ER <> 0)

        If CarF.QN <= 0 Then
            MsgBox("Esecuzione interrotta: il numero di forze deve essere maggiore di zero", MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
            ER = 1
            Exit Sub
        End If

        ReDim CarF.F(IZ, 3)
        AzzeraMat(CarF.F)

        EcoDati(tEco, "'--- " & CarF.QN & " carichi nodali", ER <> 0)

        Dim j As Short

        For i As Short = 1 To CarF.QN
            j = Val(PrelevaStringa(tInp, ER))
            If j < 1 Or j > IZ Then
                MsgBox("Esecuzione interrotta: Carico inaccettabile perchè applicato al nodo " & Str(j), MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                ER = 1
                Exit Sub
            End If
            CarF.F(j, 1) = Val(PrelevaStringa(tInp, ER))
            If ER <> 0 Then
                MsgBox("Esecuzione interrotta: valori mancanti", MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                Exit Sub
            End If
            EcoDati(tEco, "'---    nodo " & j & "   Fx = " & CarF.F(j, 1), ER <> 0)
        Next i


    End Sub
    ''' <summary>
    ''' Reads the node, member and traverso counts. Only IZ and JZ must be positive, so KZ = 0 means
    ''' no traversi.
    ''' </summary>
    Public Sub InputIndGen(ByRef tInp As Testo, ByRef tEco As Testo, ByRef IZ As Integer, ByRef JZ As Integer, ByRef KZ As Integer, ByRef ER As Integer)
        IZ = Val(PrelevaStringa(tInp, ER))
        JZ = Val(PrelevaStringa(tInp, ER))
        KZ = Val(PrelevaStringa(tInp, ER))

        EcoDati(tEco, "'--- numero di nodi: " & IZ, ER <> 0)
        EcoDati(tEco, "'--- numero di aste: " & JZ, ER <> 0)
        EcoDati(tEco, "'--- numero di traversi orizzontali inestensibili: " & KZ, ER <> 0)

        If IZ <= 0 Or JZ <= 0 Then
            MsgBox("Esecuzione interrotta: numero di nodi o aste non ammissibile", MsgBoxStyle.Exclamation, "Errore nel file dati")
            ER = 1
        End If

    End Sub
    ''' <summary>
    ''' Reads one mass per traverso into Mas(1..KZ), re-sizing Mas so index 0 is unused.
    ''' </summary>
    Public Sub InputMasseGen(ByRef tInp As Testo, ByRef tEco As Testo, ByVal KZ As Integer, ByRef Mas() As Double, ByRef ER As Integer)
        ReDim Mas(KZ)
        For i = 1 To KZ
            Mas(i) = Val(PrelevaStringa(tInp, ER))
            EcoDati(tEco, "'--- traverso " & i & "   m = " & Mas(i), ER <> 0)
        Next i
    End Sub
    ''' <summary>
    ''' Reads IZ node records, each with x, y, a three-character constraint code, a spring constant
    ''' for each C in the code, and an optional label.
    ''' </summary>
    Public Sub InputNodiGen(ByRef tInp As Testo, ByRef tEco As Testo, ByVal IZ As Integer, ByRef X() As Double, ByRef Y() As Double, ByRef V() As String, ByRef VCed As Boolean, ByRef KV(,) As Double, ByRef SiglaN() As String, ByRef Carp As Boolean, ByRef ER As Integer)
        Dim j, k, m As Integer
        Dim S As String

        VCed = False

        For k = 1 To IZ
            X(k) = Val(PrelevaStringa(tInp, ER))
            Y(k) = Val(PrelevaStringa(tInp, ER))
            V(k) = UCase(PrelevaStringa(tInp, ER))
            EcoDati(tEco, "'--- nodo " & k & "   x = " & X(k) & "   y = " & Y(k) & "   vincolo " & V(k), ER <> 0)
            m = 1
            ' Each position in the code is one degree of freedom, in the order x, y, rotation. "1"
            ' and "0" give KV = 0, and "C" reads its spring constant straight away. A code shorter
            ' than three characters fails, because Mid past the end returns an empty string.
            ' Example: "1C0" reads one constant into KV(k,2).
            Do
                S = Mid(V(k), m, 1)
                If S = "1" Or S = "0" Then
                    KV(k, m) = 0
                ElseIf S = "C" Then
                    VCed = True
                    KV(k, m) = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'---       costante elastica " & m & " = " & KV(k, m), ER <> 0)
                Else
                    MsgBox("Esecuzione interrotta: Elemento " & Str(m) & " del codice vincolo nodo " & Str(k) & " non ammissibile ", MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                    ER = 1
                    Exit Sub
                End If
                m = m + 1
            Loop Until m > 3
            ' The label is optional. A token not starting with P is cleared from SiglaN, and
            ' DecrementaRiga is called before the next node is read. Carp is only set to True here
            ' and is never reset.
            SiglaN(k) = UCase(PrelevaStringa(tInp, ER))
            If Left(SiglaN(k), 1) = "P" Then
                Carp = True
            Else
                SiglaN(k) = ""
                DecrementaRiga(tInp, 1, ER)
            End If
        Next k

    End Sub
    ''' <summary>
    ''' Reads one imposed displacement per traverso into SpoTrav(1..KZ), re-sizing the array.
    ''' </summary>
    Public Sub InputSpoTrav(ByRef tInp As Testo, ByRef tEco As Testo, ByVal KZ As Integer, ByRef SpoTrav() As Double, ByRef ER As Integer)
        ReDim SpoTrav(KZ)
        For i = 1 To KZ
            SpoTrav(i) = Val(PrelevaStringa(tInp, ER))
            EcoDati(tEco, "'--- traverso " & i & "   spostamento imposto = " & SpoTrav(i), ER <> 0)
        Next i
    End Sub
    ''' <summary>
    ''' Reads the analysis kind. Files with Vers up to 5.1 have no keyword unless modal analysis is
    ''' requested, with a token starting with M that carries the mode count after "="; any other
    ''' token is handed back with DecrementaRiga. Newer files use FO, MO, SP, CO or PO, which give
    ''' TipoAna 1 to 4 or set the pushover flag.
    ''' </summary>
    Public Sub InputTipoAnalisi(ByRef tInp As Testo, ByRef tEco As Testo, ByRef TipoAna As Short, ByRef PushOv As Boolean, ByRef MoAn As Boolean, ByRef nMod As Integer, ByVal Vers As String, ByRef ER As Integer)
        Dim k As Integer
        Dim S, S1 As String
        S = UCase(PrelevaStringa(tInp, ER))
        ' Val turns Vers into a number, so "5.1" and any lower version take the old branch.
        If Val(Vers) <= 5.1 Then
            If Not Left(S, 1) = "M" Then
                TipoAna = 1
                PushOv = False
                MoAn = False
                DecrementaRiga(tInp, 1, ER)
            Else
                ' Prevista analisi modale
                TipoAna = 2
                PushOv = False
                MoAn = True
                EcoDati(tEco, "'--- richiesta di analisi modale: " & Chr(34) & S & Chr(34), ER <> 0)
                ' Example: "MODI=3" gives k = 5 and nMod = 3. Without "=", k is 0 and Val reads
                ' the whole token. That gives 0 for text starting with M, so the mode count check
                ' fails.
                k = InStr(S, "=")
                nMod = Val(Right(S, Len(S) - k))
                EcoDati(tEco, "'---    richiesti " & nMod & " modi", ER <> 0)
                If nMod < 1 Then
                    MsgBox("Esecuzione interrotta: analisi modale richiesta con " & Str(nMod) & " modi  (non accettabile)", MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                    ER = 1
                End If
            End If
        Else
            PushOv = False
            MoAn = False
            If S = "FO" Then
                TipoAna = 1
                EcoDati(tEco, "'--- richiesta di analisi con forze concentrate o carichi distribuiti", ER <> 0)
            ElseIf S = "MO" Then
                TipoAna = 2
                MoAn = True
                EcoDati(tEco, "'--- richiesta di analisi modale con spettro di risposta", ER <> 0)
            ElseIf S = "SP" Then
                TipoAna = 3
                EcoDati(tEco, "'--- richiesta di analisi con spostamenti dei traversi imposti", ER <> 0)
            ElseIf S = "CO" Then
                TipoAna = 4
                EcoDati(tEco, "'--- richiesta di combinazione di condizioni di carico", ER <> 0)
            ElseIf S = "PO" Then
                PushOv = True
                EcoDati(tEco, "'--- richiesta di analisi pushover", ER <> 0)
            Else
                MsgBox("Esecuzione interrotta: tipo di analisi richiesta (" & S & ") non accettabile", MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                ER = 1
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads KZ traversi into the flat NI array with one running index, so the groups follow each
    ''' other, each ended by 0. A node above IZ sets ER, but reading goes on to that group's
    ''' terminator, and the sub stops after echoing the group.
    ''' </summary>
    Public Sub InputTraversiGen(ByRef tInp As Testo, ByRef tEco As Testo, ByVal KZ As Integer, ByVal IZ As Integer, ByRef NI() As Integer, ByRef ER As Integer)
        Dim k, i As Integer
        Dim S As String
        If Not KZ = 0 Then
            k = 0
            For i = 1 To KZ
                S = "'--- traverso orizzontale inestensibile " & i & " :  "
                Do
                    k = k + 1
                    NI(k) = Val(PrelevaStringa(tInp, ER))
                    If Not NI(k) = 0 Then S = S & Str(NI(k))
                    If NI(k) > IZ Then
                        MsgBox("Esecuzione interrotta: numero di nodo non accettabile", MsgBoxStyle.Exclamation, "Errore durante la lettura dei dati")
                        ER = 1
                    End If
                Loop Until NI(k) = 0
                EcoDati(tEco, S, ER <> 0)
                If ER <> 0 Then Exit Sub
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Writes the member table. Optional columns for shear area, Winkler data, rigid ends, springs,
    ''' domains and report labels appear only when their flag is set. Both header lines are built
    ''' with the same conditions, so the columns line up.
    ''' </summary>
    Public Sub OutputAsteGen(ByRef Txt As Testo, ByRef SistInt As Boolean, ByRef DefTag As Boolean, ByRef Wnkl As Boolean, ByRef TraRig As Boolean, ByRef MolRot As Boolean, ByRef JZ As Integer, ByRef NT() As Integer, ByRef TA() As String, ByRef Estr(,) As Integer, ByRef FS() As String, ByRef ZB() As Double, ByRef ZH() As Double, ByRef ZA() As Double, ByRef ZAT() As Double, ByRef ZI() As Double, ByRef Zsigla() As String, ByRef Zmat() As Integer, ByRef B() As Double, ByRef K() As Double, ByRef TrRig(,) As Double, ByRef KrMol(,) As Double, ByVal Carp As Boolean, ByVal SA() As SiglaAsta, ByVal nDom As Integer, ByVal Dom(,) As Integer)
        Dim i, j, L, nEstr, N As Integer
        Dim y, Fo As String
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "DATI RELATIVI ALLE TRAVI")
        AggiungiRiga(Txt, "")
        y = "                              b     h     area "
        If DefTag Then
            y = y & "   A/Chi "
        End If
        y = y & "   inerzia "
        If Wnkl Then
            y = y & "   B      K  "
        End If
        If TraRig Then
            y = y & "  tr. rig (m)"
        End If
        If MolRot Then
            y = y & " K molle(kNm)"
        End If
        y = y & "   materiale"
        If nDom > 0 Then y = y & "  resistenza  "
        AggiungiRiga(Txt, y)
        y = "asta  tipo  estremi  forma    m     m      m2  "
        If DefTag Then
            y = y & "     m2  "
        End If
        y = y & "      m4   "
        If Wnkl Then
            If SistInt Then
                y = y & "   m    N/cm3"
            Else
                y = y & "   m    kg/cm3"
            End If
        End If
        If TraRig Then
            y = y & "  sin.   des."
        End If
        If MolRot Then
            y = y & "  sin.   des."
        End If
        If nDom > 0 Then y = y & "             estr.1  estr.2"
        AggiungiRiga(Txt, y)
        AggiungiRiga(Txt, "")
        For i = 1 To JZ
            L = NT(i)
            nEstr = 2
            y = NumFormat("###     ", i) & TA(i) & " "
            ' Type codes whose length is not 2 get an extra space, so the following columns stay
            ' aligned.
            If Not Len(TA(i)) = 2 Then y = y & " "
            For j = 1 To nEstr
                y = y & NumFormat(" ###", Estr(i, j))
            Next j
            y = y & "    " & FS(L) & "  "
            y = y & OutputBhSigla(FS(L), ZB(L), ZH(L), Zsigla(L))
            y = y & NumFormat(" ###.####", ZA(L))
            If DefTag Then
                If Left(TA(i), 1) = "W" Then
                    y = y & "    ---- "
                Else
                    y = y & NumFormat(" ###.####", ZAT(L))
                End If
            End If
            y = y & NumFormat(" ###.######", ZI(L))
            If Wnkl Then
                If Left(TA(i), 1) = "W" Then
                    If SistInt Then
                        y = y & NumFormat(" ##.##  ", B(i))
                        y = y & NumFormat("###.#", K(i))
                    Else
                        y = y & NumFormat(" ##.##  ", B(i))
                        y = y & NumFormat("##.##", K(i))
                    End If
                Else
                    y = y & "  ----   ----"
                End If
            End If
            If TraRig Then
                If Right(TA(i), 1) = "R" Then
                    y = y & NumFormat(" ##.##  ", TrRig(i, 1))
                    y = y & NumFormat("##.##", TrRig(i, 2))
                Else
                    y = y & "  ----   ----"
                End If
            End If
            If MolRot Then
                If TA(i) = "M1" Or TA(i) = "M" Then
                    y = y & NumFormat(" ##### ", KrMol(i, 1))
                Else
                    y = y & "  ---- "
                End If
                If TA(i) = "M2" Or TA(i) = "M" Then
                    y = y & NumFormat(" #####", KrMol(i, 2))
                Else
                    y = y & "  ----"
                End If
            End If
            y = y & NumFormat("      ##    ", Zmat(L))
            If nDom > 0 Then
                y = y & NumFormat(" ####  ", Dom(i, 1)) & NumFormat(" ####  ", Dom(i, 2))
            End If
            ' With labels on, beams print both end labels padded to three characters, and columns
            ' print one label padded to seven; each is followed by its level.
            If Carp Then
                If SA(i).Tipo = "T" Then

                    y = y & "   T " & Left(SA(i).Sigla1 & "   ", 3) & "-" & Left(SA(i).Sigla2 & "   ", 3) & SA(i).Livello
                ElseIf SA(i).Tipo = "P" Then
                    y = y & "   P " & Left(SA(i).Sigla1 & "       ", 7) & SA(i).Livello
                End If
            End If
            AggiungiRiga(Txt, y)
        Next i
    End Sub
    ''' <summary>
    ''' Writes the load tables. Each table appears only when its count is non-zero and lists only
    ''' nodes or members with a non-zero value. S sets the number format for SI units or the older
    ''' units.
    ''' </summary>
    Public Sub OutputCarGen(ByRef Txt As Testo, ByRef SistInt As Boolean, ByRef IZ As Integer, ByRef JZ As Integer, ByRef QN As Integer, ByRef QAf As Integer, ByRef QA As Integer, ByRef F(,) As Double, ByRef Fast(,,) As Double, ByRef P(,) As Double)
        Dim k, j, i, n, L As Integer
        Dim S, S1 As String
        Dim V(3) As String

        If SistInt Then
            S = "    ######.##"
        Else
            S = "    #####.###"
        End If

        If Not QN = 0 Then
            AggiungiRiga(Txt, "")
            AggiungiRiga(Txt, "")
            AggiungiRiga(Txt, "CARICHI NODALI")
            AggiungiRiga(Txt, "")
            If SistInt Then
                AggiungiRiga(Txt, "nodo        Fx (kN)      Fy (kN)      M (kNm)")
                AggiungiRiga(Txt, "")
            Else
                AggiungiRiga(Txt, "nodo        Fx (t)       Fy (t)       M (tm)")
                AggiungiRiga(Txt, "")
            End If
            For k = 1 To IZ
                If Not F(k, 1) = 0 Or Not F(k, 2) = 0 Or Not F(k, 3) = 0 Then
                    AggiungiRiga(Txt, NumFormat("###  ", k) & NumFormat(S, F(k, 1)) & NumFormat(S, F(k, 2)) & NumFormat(S, F(k, 3)))
                End If
            Next k
        End If

        If Not QAf = 0 Then
            AggiungiRiga(Txt, "")
            AggiungiRiga(Txt, "")
            AggiungiRiga(Txt, "CARICHI CONCENTRATI SULLE ASTE")
            AggiungiRiga(Txt, "")
            If SistInt Then
                AggiungiRiga(Txt, "asta        Fx (kN)      Fy (kN)      M (kNm)      x0 (m)")
                AggiungiRiga(Txt, "")
            Else
                AggiungiRiga(Txt, "asta        Fx (t)       Fy (t)       M (tm)       x0 (m)")
                AggiungiRiga(Txt, "")
            End If
            For j = 1 To JZ
                ' The stored load count is a Double, so it is rounded to the nearest integer
                ' before it is used.
                L = Int(Fast(j, 0, 0) + 0.5)
                If Not L = 0 Then
                    For i = 1 To L
                        AggiungiRiga(Txt, NumFormat("###  ", j) & NumFormat(S, Fast(j, i, 1)) & NumFormat(S, Fast(j, i, 2)) & NumFormat(S, Fast(j, i, 3)) & NumFormat(S, Fast(j, i, 4)))
                    Next i
                End If
            Next j
        End If

        If Not QA = 0 Then
            AggiungiRiga(Txt, "")
            AggiungiRiga(Txt, "")
            AggiungiRiga(Txt, "CARICHI DISTRIBUITI SULLE ASTE")
            AggiungiRiga(Txt, "")
            If SistInt Then
                AggiungiRiga(Txt, "asta       px (kN/m)    py (kN/m)")
                AggiungiRiga(Txt, "")
            Else
                AggiungiRiga(Txt, "asta       px (t/m)     py (t/m)")
                AggiungiRiga(Txt, "")
            End If
            For j = 1 To JZ
                If Not P(j, 1) = 0 Or Not P(j, 2) = 0 Then
                    AggiungiRiga(Txt, NumFormat("###  ", j) & NumFormat(S, P(j, 1)) & NumFormat(S, P(j, 2)))
                End If
            Next j
        End If

    End Sub
    ''' <summary>
    ''' Writes the pushover settings as four text lines: analysis type, operating mode with its step
    ''' PassoPO, reference node, and acceleration method.
    ''' </summary>
    Public Sub OutputDatiPO(ByRef Txt As Testo, ByVal TipoPO As Short, ByVal ModPO As Short, ByVal PassoPO As Single, ByVal NodoTop As Integer, ByVal MetVal As Short)
        Dim S As String = ""
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        Select Case TipoPO
            Case 1
                S = "Analisi pushover tipo 1 - carichi verticali + distribuzione di forze crescenti"
            Case 2
                S = "Analisi pushover tipo 2 - carichi verticali + analisi adattiva modale - MAP"
            Case 3
                S = "Analisi pushover tipo 3 - carichi verticali + analisi adattiva modale - DAP(GL)"
        End Select
        AggiungiRiga(Txt, S)
        Select Case ModPO
            Case 0
                S = "Modalità di analisi pushover 0 - individuazione delle singole cerniere"
            Case 1
                S = "Modalità di analisi pushover 1 - spostamento in testa incrementato con passo " & Str(CSng(PassoPO)) & " mm"
            Case 2
                S = "Modalità di analisi pushover 2 - individuazione delle singole cerniere e output con spostamento in testa incrementato con passo " & Str(CSng(PassoPO)) & " mm"
            Case 3
                S = "Modalità di analisi pushover 3 - taglio alla base incrementato con passo " & Str(CSng(PassoPO)) & " kN"
        End Select
        AggiungiRiga(Txt, S)
        S = "Nodo di riferimento per gli spostamenti in testa: " & Str(NodoTop)
        AggiungiRiga(Txt, S)
        S = "Metodo per la valutazione dell'accelerazione: "
        Select Case MetVal
            Case 1
                S = S & "metodo di Freeman"
            Case 2
                S = S & "metodo N2 (Fajfar)"
            Case 3
                S = S & "metodo N1 (Bosco, Ghersi, Marino)"
        End Select
        AggiungiRiga(Txt, S)

    End Sub
    ''' <summary>
    ''' Writes one line per domain, with columns chosen by type to match the Dati layouts that
    ''' AssegnaDominio_estr reads.
    ''' </summary>
    Public Sub OutputDomini(ByRef Txt As Testo, ByVal nDom As Short, ByVal DatiR() As DatiResistenza)
        Dim i As Short
        Dim Str As String = ""
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "DOMINI DI RESISTENZA")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "dominio tipo     MRd-    MRd+    VRd    NRd+    Nu+     NRd-    Nu-     altri dati")
        AggiungiRiga(Txt, "                (kNm)   (kNm)   (kN)    (kN)    (kN)    (kN)    (kN)")
        AggiungiRiga(Txt, "")
        For i = 1 To nDom
            Str = NumFormat("###     ", i) & Left(DatiR(i).TipoDom & "      ", 6)
            Select Case DatiR(i).TipoDom
                Case "MV"
                    ' For MV a zero resistance prints as inf, the same case AssegnaDominio_estr
                    ' treats as no limit.
                    Str = Str & OutputDval_inf("####.#  ", DatiR(i).Dati(0)) & OutputDval_inf("####.#  ", DatiR(i).Dati(1)) & OutputDval_inf("####.#  ", DatiR(i).Dati(2))
                    Str = Str & "   inf     inf     inf     inf  "
                Case "MNV1"
                    Dim nSegm As Short = DatiR(i).Dati(0)
                    ' For MNV1 the NRd+ and NRd- columns take the first value of the first and of
                    ' the last pair, Dati(1) and Dati(2·nSegm - 1). Then the pair count and every
                    ' pair follow. Example: nSegm = 3 prints Dati(1) and Dati(5).
                    Str = Str & "   var     var  " & OutputDval_inf("####.#  ", DatiR(i).Dati(2 * nSegm + 1))
                    Str = Str & NumFormat("######  ", DatiR(i).Dati(1)) & "        " & NumFormat("######  ", DatiR(i).Dati(2 * nSegm - 1)) & "        " & NumFormat("####  ", nSegm)
                    For k As Short = 1 To nSegm
                        Str = Str & NumFormat("######  ", DatiR(i).Dati(2 * k - 1)) & NumFormat("####.#  ", DatiR(i).Dati(2 * k))
                    Next k
                Case "N1"
                    Str = Str & "   inf     inf     inf  "
                    Str = Str & NumFormat("####.#  ", DatiR(i).Dati(0)) & "   ===  " & NumFormat("####.#  ", DatiR(i).Dati(1)) & "   ===  "
                Case "N2"
                    Str = Str & "   inf     inf     inf  "
                    Str = Str & NumFormat("####.#  ", DatiR(i).Dati(0)) & NumFormat("####.#  ", DatiR(i).Dati(1))
                    Str = Str & NumFormat("####.#  ", DatiR(i).Dati(2)) & NumFormat("####.#  ", DatiR(i).Dati(3))
            End Select
            AggiungiRiga(Txt, Str)
        Next i
    End Sub
    ''' <summary>
    ''' Formats V1 with F, except that exactly zero prints as inf.
    ''' </summary>
    Private Function OutputDval_inf(ByVal F As String, ByVal V1 As Double) As String
        If V1 = 0 Then
            OutputDval_inf = "   inf  "
        Else
            OutputDval_inf = NumFormat(F, V1)
        End If
    End Function
    ''' <summary>
    ''' Lists the non-zero horizontal forces Fx per node in kN.
    ''' </summary>
    Public Sub OutputForPO(ByRef Txt As Testo, ByVal IZ As Short, ByVal F(,) As Double)
        Dim S As String
        Dim SistInt As Boolean = True
        Dim i As Short
        If SistInt Then
            S = "    ######.##"
        Else
            S = "    #####.###"
        End If
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "DISTRIBUZIONE DI FORZE ORIZZONTALI")
        AggiungiRiga(Txt, "")

        If SistInt Then
            AggiungiRiga(Txt, "nodo        Fx (kN)")
            AggiungiRiga(Txt, "")
        Else
            AggiungiRiga(Txt, "nodo        Fx (t)")
            AggiungiRiga(Txt, "")
        End If

        For i = 1 To IZ
            If Not F(i, 1) = 0 Then
                AggiungiRiga(Txt, NumFormat("###  ", i) & NumFormat(S, F(i, 1)))
            End If
        Next i


    End Sub
    ''' <summary>
    ''' Writes the modelling assumptions. The Winkler note is added only when shear deformation is
    ''' included and Wnkl is non-zero.
    ''' </summary>
    Public Sub OutputIpotesiGen(ByRef Txt As Testo, ByVal DefTag As Boolean, ByVal Wnkl As Integer)
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "Il calcolo e' stato eseguito :")
        AggiungiRiga(Txt, "- tenendo conto della deformazione estensionale delle aste")
        If DefTag Then
            AggiungiRiga(Txt, "- tenendo conto della deformazione a taglio delle aste")
            If Wnkl Then AggiungiRiga(Txt, "- trascurando la deformazione a taglio delle aste su suolo alla Winkler")
        Else
            AggiungiRiga(Txt, "- trascurando la deformazione a taglio delle aste")
        End If
    End Sub
    ''' <summary>
    ''' Lists the masses from the top traverso KZ down to 1.
    ''' </summary>
    Public Sub OutputMasseGen(ByRef Txt As Testo, ByRef KZ As Integer, ByRef Mas() As Double)
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "MASSE DI PIANO   ")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "  traverso    massa (t)")
        AggiungiRiga(Txt, "")
        For k = KZ To 1 Step -1
            AggiungiRiga(Txt, NumFormat("     ##    ", k) & NumFormat("######.###", Mas(k)))
        Next k
    End Sub
    ''' <summary>
    ''' When labels exist, the traverso column shows the level and label from DefinisciCarpenteria.
    ''' Otherwise it shows N(i,1) only when that number lies between 1 and Ntr.
    ''' </summary>
    Public Sub OutputNodiGen(ByRef Txt As Testo, ByVal IZ As Integer, ByVal X() As Double, ByVal YNodi() As Double, ByVal V() As String, ByVal VCed As Boolean, ByVal KV(,) As Double, ByVal Ntr As Integer, ByVal N(,) As Integer, ByVal Carp As Boolean, ByVal SN() As SiglaNodo)
        AggiungiRiga(Txt, "COORDINATE E VINCOLI DEI NODI")
        AggiungiRiga(Txt, "")
        Dim y As String = "nodo      x (m)       y (m)     vincolo"
        If Ntr > 0 Then y = y & "  traverso  "
        If VCed Then y = y & "      rigidezza del vincolo         "
        AggiungiRiga(Txt, y)
        AggiungiRiga(Txt, "")
        For i = 1 To IZ
            y = NumFormat("###    ", i)
            y = y & NumFormat("#####.##    ", X(i))
            y = y & NumFormat("#####.##       ", YNodi(i))
            y = y & V(i) & "  "
            If Carp Then
                If SN(i).Livello >= 0 Then
                    y = y & NumFormat("####", SN(i).Livello)
                Else
                    y = y & "    "
                End If
                If Not SN(i).Sigla = "" Then
                    y = y & Left("  p " & SN(i).Sigla & "    ", 8)
                Else
                    y = y & "      "
                End If
            Else
                If Ntr > 0 Then
                    If N(i, 1) > 0 And N(i, 1) <= Ntr Then
                        y = y & NumFormat("    ####    ", N(i, 1))
                    Else
                        y = y & "            "
                    End If
                End If
            End If
            If VCed Then
                For j = 1 To 3
                    If Not KV(i, j) = 0 Then
                        ' Non-zero spring constants print in exponent format; zero prints a dash.
                        y = y & NumFormat(" ##.####^^^^", KV(i, j))
                    Else
                        y = y & "       -    "
                    End If
                Next j
            End If
            AggiungiRiga(Txt, y)
        Next i
    End Sub
    ''' <summary>
    ''' Writes the results in sections: node displacements, member end forces, actions on elastic
    ''' supports, actions on fixed supports, node unbalances, and forces on the traversi. A section
    ''' whose rows would all be empty is omitted.
    ''' </summary>
    Public Sub OutputRisGen(ByRef Txt As Testo, ByVal SistInt As Boolean, ByVal IZ As Integer, ByVal JZ As Integer, ByVal KZ As Integer, ByVal NL As Integer, ByVal V() As String, ByVal KV(,) As Double, ByVal NI() As Integer, ByRef PI() As Integer, ByVal N(,) As Integer, ByVal R() As Double, ByVal vx() As Double, ByVal vy() As Double, ByVal rot() As Double, ByVal M1() As Double, ByVal M2() As Double, ByVal T1() As Double, ByVal T2() As Double, ByVal N1() As Double, ByVal N2() As Double, ByVal AzSquil(,) As Double, ByVal AzVel(,) As Double, ByVal AzVfix(,) As Double, ByVal InvMod As Boolean)
        Dim k, i, j, ntr, i1, i2, k1, k2, k3, k4, kk, nnTr As Integer
        Dim S, CF As String
        Dim Ma(3), squ As Double

        ' CF is the force format, with two decimals in SI units and three otherwise.
        If SistInt Then
            CF = " #######.##"
        Else
            CF = " ######.###"
        End If
        'stampa degli spostamenti
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "SPOSTAMENTI E ROTAZIONI DEI NODI")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "nodo         vx (mm)     vy (mm)   rotaz.x1000")
        AggiungiRiga(Txt, "")

        For i = 1 To IZ
            S = NumFormat("###       ", i)
            S = S & NumFormat("#####.###   ", vx(i))
            S = S & NumFormat("#####.###   ", vy(i))
            S = S & NumFormat("#####.###", rot(i))
            AggiungiRiga(Txt, S)
        Next i
        'stampa delle caratteristiche delle sollecitazioni sulle aste
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "CARATTERISTICHE DI SOLLECITAZIONE NELLE ASTE")
        AggiungiRiga(Txt, "")
        If SistInt Then
            AggiungiRiga(Txt, "asta      M1 (kNm)   M2 (kNm)    V1 (kN)    V2 (kN)    N1 (kN)    N2 (kN)")
        Else
            AggiungiRiga(Txt, "asta      M1 (tm)    M2 (tm)     V1 (t)     V2 (t)     N1 (t)     N2 (t)")
        End If
        AggiungiRiga(Txt, "")
        For i = 1 To JZ
            S = NumFormat("###   ", i)
            S = S & NumFormat(CF, M1(i))
            S = S & NumFormat(CF, M2(i))
            S = S & NumFormat(CF, T1(i))
            S = S & NumFormat(CF, T2(i))
            S = S & NumFormat(CF, N1(i))
            S = S & NumFormat(CF, N2(i))
            AggiungiRiga(Txt, S)
        Next i
        'stampa azioni sui vincoli elastici
        kk = 0
        For i = 1 To IZ
            k = 0
            For j = 1 To 3
                ' For each "C" component, the action on the elastic support is the displacement R
                ' of that degree of freedom times its spring constant KV.
                If Mid(V(i), j, 1) = "C" Then
                    Ma(j) = 1
                Else
                    Ma(j) = 0
                End If
                k += Ma(j)

            Next j
            ' Nodes without any C component are skipped. kk makes sure the section header is
            ' printed only once, before the first such node.
            If k = 0 Then Continue For
            If kk = 0 Then
                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, "AZIONI SUI VINCOLI ELASTICI")
                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, "nodo        Fx (kN)      Fy (kN)      M (kNm)")
                AggiungiRiga(Txt, "")
                kk = 1
            End If
            S = NumFormat("###  ", i)
            For j = 1 To 3
                If Ma(j) = 0 Then
                    S = S & "         ----"
                Else
                    S = S & NumFormat("  " & CF, R(N(i, j)) * KV(i, j))
                End If
            Next
            AggiungiRiga(Txt, S)
        Next
        If SistInt Then
            CF = " #######.##"
        Else
            CF = " ######.###"
        End If
        kk = 0
        For i = 1 To IZ
            k = 0
            For j = 1 To 3
                ' Fixed supports list AzVfix for each "1" component and a dash for the other
                ' components.
                If Mid(V(i), j, 1) = "1" Then
                    Ma(j) = 1
                Else
                    Ma(j) = 0
                End If
                k += Ma(j)
            Next
            If Not k = 0 Then
                If kk = 0 Then
                    AggiungiRiga(Txt, "")
                    AggiungiRiga(Txt, "")
                    AggiungiRiga(Txt, "AZIONI SUI VINCOLI ESTERNI")
                    AggiungiRiga(Txt, "")
                    If SistInt Then
                        AggiungiRiga(Txt, "nodo        Fx (kN)      Fy (kN)      M (kNm)")
                        AggiungiRiga(Txt, "")
                    Else
                        AggiungiRiga(Txt, "nodo        Fx (t)       Fy (t)       M (tm)")
                        AggiungiRiga(Txt, "")
                    End If
                    kk = 1
                End If
                S = NumFormat("###  ", i)
                For j = 1 To 3
                    If Ma(j) = 0 Then
                        S = S & "         ----"
                    Else
                        S = S & NumFormat("  " & CF, AzVfix(i, j))
                    End If
                Next
                AggiungiRiga(Txt, S)
            End If
        Next
        kk = 0
        For i = 1 To IZ
            squ = 0
            For j = 1 To 3
                ' A node is listed when any of its degrees of freedom is numbered above NL and
                ' carries more than 0.01 in magnitude.
                If N(i, j) > NL And Math.Abs(AzSquil(i, j)) > 0.01 Then squ = 1
            Next
            If Not squ = 0 Then
                If kk = 0 Then
                    AggiungiRiga(Txt, "")
                    AggiungiRiga(Txt, "")
                    AggiungiRiga(Txt, "SQUILIBRIO NEI NODI")
                    AggiungiRiga(Txt, "")
                    If SistInt Then
                        AggiungiRiga(Txt, "nodo        Fx (kN)      Fy (kN)      M (kNm)")
                        AggiungiRiga(Txt, "")
                    Else
                        AggiungiRiga(Txt, "nodo        Fx (t)       Fy (t)       M (tm)")
                        AggiungiRiga(Txt, "")
                    End If
                    kk = 1
                End If
                S = NumFormat("###  ", i)
                For j = 1 To 3
                    If Math.Abs(AzSquil(i, j)) <= 0.01 Then
                        S = S & "         ----"
                    Else
                        S = S & NumFormat("  " & CF, AzSquil(i, j))
                    End If
                Next
                AggiungiRiga(Txt, S)
            End If
        Next

        If KZ > 0 Then
            AggiungiRiga(Txt, "")
            AggiungiRiga(Txt, "")
            AggiungiRiga(Txt, "AZIONI SUI VINCOLI MUTUI (TRAVERSI ORIZZONTALI)")
            AggiungiRiga(Txt, "")
            nnTr = 0
            k = 0
            ' This first pass only finds the largest node count of any traverso, to size the
            ' header. k3 starts at -1 so the terminating zero is not counted. Example: group 3,4,0
            ' gives k3 = 2. At most four node columns are headed.
            For ntr = 1 To KZ
                k3 = -1
                Do
                    k = k + 1
                    k3 = k3 + 1
                Loop Until NI(k) = 0
                If k3 > nnTr Then nnTr = k3
            Next
            S = "traverso"
            For k4 = 1 To Math.Min(nnTr, 4)
                If SistInt Then
                    S = S & "   nodo   Fx (kN)"
                Else
                    S = S & "   nodo   Fx (t) "
                End If
            Next k4
            AggiungiRiga(Txt, S)
            AggiungiRiga(Txt, "")
            For ntr = 1 To KZ
                ' Traversi whose PI is not positive get no row.
                If PI(ntr) > 0 Then
                    squ = 0
                    k3 = 0
                    For kk = 1 To IZ
                        ' A node belongs to traverso ntr when its first degree of freedom equals
                        ' PI(ntr). After four nodes the row is written and continued on an
                        ' indented line, with k3 restarted at 1.
                        If N(kk, 1) = PI(ntr) Then
                            If k3 = 0 Then S = NumFormat("  ###      ", ntr)
                            k3 = k3 + 1
                            If k3 = 5 Then
                                AggiungiRiga(Txt, S)
                                S = "           "
                                k3 = 1
                            End If
                            squ = squ + AzSquil(kk, 1)
                            S = S & NumFormat("###", kk)
                            S = S & NumFormat(CF & "   ", AzSquil(kk, 1))
                        End If
                    Next
                    AggiungiRiga(Txt, S)
                    ' The sum of horizontal unbalance over the traverso is printed when it exceeds
                    ' 0.01, unless InvMod is set.
                    If Math.Abs(squ) > 0.01 And Not InvMod Then
                        If SistInt Then
                            AggiungiRiga(Txt, NumFormat("           squilibrio =######.## kN", squ))
                        Else
                            AggiungiRiga(Txt, NumFormat("           squilibrio =#####.### t", squ))
                        End If
                    End If
                End If
            Next

        End If



    End Sub
    ''' <summary>
    ''' Lists the imposed displacements from the top traverso KZ down to 1.
    ''' </summary>
    Public Sub OutputSpoTrav(ByRef Txt As Testo, ByRef KZ As Integer, ByRef SpoTrav() As Double)
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "SPOSTAMENTI IMPOSTI AI TRAVERSI")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "  traverso    spostamento (mm)")
        AggiungiRiga(Txt, "")
        For k = KZ To 1 Step -1
            AggiungiRiga(Txt, NumFormat("     ##    ", k) & NumFormat("######.###", SpoTrav(k)))
        Next k
    End Sub
    ''' <summary>
    ''' Writes one row per step from 0 to nPassi with ag/g, base shear, top displacement and every
    ''' event recorded at that step.
    ''' </summary>
    Public Sub OutputVbDt(ByRef Txt As Testo, ByVal nPassi As Short, ByVal Vb() As Double, ByVal Dt() As Double, ByVal ag() As Double, ByVal Stato As StatoTelGen, ByVal TipoAsta() As String)
        Dim S1 As String
        Dim i, j, nj As Short
        ' The member count is taken from the upper bound of Stato.Cer1.
        nj = UBound(Stato.Cer1)
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "COPPIE - TAGLIO ALLA BASE - SPOSTAMENTO IN TESTA")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "passo      ag/g          Vb (kN)       Dt (mm)      sequenza eventi")
        For i = 0 To nPassi
            S1 = NumFormat("####", i) & NumFormat("      ###.####", ag(i)) & NumFormat("    #######.##", Vb(i)) & NumFormat("   #######.###    ", Dt(i))
            For j = 1 To nj
                ' Hinge events are not listed for ends already hinged by their member type: both
                ' ends for P, end 1 for C1, end 2 for C2.
                If Not TipoAsta(j) = "P" And Not TipoAsta(j) = "C1" And Stato.Cer1(j) = i Then S1 = S1 & NumFormat("  cer ####-1", j)
                If Stato.CrV1(j) = i Then S1 = S1 & NumFormat("  crV ####-1", j)
                If Stato.Snr1(j) = i Then S1 = S1 & NumFormat("  snr ####-1", j)
                If Not TipoAsta(j) = "P" And Not TipoAsta(j) = "C2" And Stato.Cer2(j) = i Then S1 = S1 & NumFormat("  cer ####-2", j)
                If Stato.CrV2(j) = i Then S1 = S1 & NumFormat("  crV ####-2", j)
                If Stato.Snr2(j) = i Then S1 = S1 & NumFormat("  snr ####-2", j)
            Next j
            AggiungiRiga(Txt, S1)
        Next i
    End Sub
    ''' <summary>
    ''' Builds Ris2 as Ris1 plus RisF scaled by MoltF, for displacements, unbalances, end forces,
    ''' end rotations, traverso values and R. Every Ris2 array is re-sized first from IZ, JZ, KZ and
    ''' UBound(RisF.R), so Ris1 and RisF must have at least those bounds.
    ''' </summary>
    Public Sub RisultatiFinePassoPO(ByVal IZ As Short, ByVal JZ As Short, ByVal KZ As Short, ByVal X() As Double, ByVal Y() As Double, ByVal Estr(,) As Integer, ByVal CarAsta() As CarAstaGen, ByVal MoltF As Double, ByVal Ris1 As RisultatiGen, ByVal RisF As RisultatiGen, ByRef Ris2 As RisultatiGen)
        Dim i, j, k, L, m, N As Short
        Dim My, Ty, Ny, ResMy, ResT, ResN As Double

        N = UBound(RisF.R)

        ReDim Ris2.vx(IZ)
        ReDim Ris2.vy(IZ)
        ReDim Ris2.rot(IZ)
        ReDim Ris2.M1(JZ)
        ReDim Ris2.M2(JZ)
        ReDim Ris2.V1(JZ)
        ReDim Ris2.V2(JZ)
        ReDim Ris2.N1(JZ)
        ReDim Ris2.N2(JZ)
        ReDim Ris2.CarSoll(JZ)
        ReDim Ris2.fi1(JZ)
        ReDim Ris2.fi2(JZ)
        ReDim Ris2.Delta(JZ)
        ReDim Ris2.ForPia(KZ)
        ReDim Ris2.TagPia(KZ)
        ReDim Ris2.SpAs(KZ)
        ReDim Ris2.SpRe(KZ)
        ReDim Ris2.AzSquil(IZ, 3)
        ReDim Ris2.R(N)

        For i = 1 To IZ
            Ris2.vx(i) = Ris1.vx(i) + RisF.vx(i) * MoltF
            Ris2.vy(i) = Ris1.vy(i) + RisF.vy(i) * MoltF
            Ris2.rot(i) = Ris1.rot(i) + RisF.rot(i) * MoltF
            For k = 1 To 3
                Ris2.AzSquil(i, k) = Ris1.AzSquil(i, k) + RisF.AzSquil(i, k) * MoltF
            Next k
        Next i

        For j = 1 To JZ
            Ris2.M1(j) = Ris1.M1(j) + RisF.M1(j) * MoltF
            Ris2.M2(j) = Ris1.M2(j) + RisF.M2(j) * MoltF
            Ris2.V1(j) = Ris1.V1(j) + RisF.V1(j) * MoltF
            Ris2.V2(j) = Ris1.V2(j) + RisF.V2(j) * MoltF
            Ris2.N1(j) = Ris1.N1(j) + RisF.N1(j) * MoltF
            Ris2.N2(j) = Ris1.N2(j) + RisF.N2(j) * MoltF
            Ris2.fi1(j) = Ris1.fi1(j) + RisF.fi1(j) * MoltF
            Ris2.fi2(j) = Ris1.fi2(j) + RisF.fi2(j) * MoltF
            ' The internal diagram points keep Ris1's stretch count m and positions x0. The end
            ' points take the combined end forces computed above.
            m = Ris1.CarSoll(j).nTratti
            ReDim Ris2.CarSoll(j).M1(m)
            ReDim Ris2.CarSoll(j).M2(m)
            ReDim Ris2.CarSoll(j).V1(m)
            ReDim Ris2.CarSoll(j).V2(m)
            ReDim Ris2.CarSoll(j).N1(m)
            ReDim Ris2.CarSoll(j).N2(m)
            ReDim Ris2.CarSoll(j).x0(m)
            Ris2.CarSoll(j).qn = Ris1.CarSoll(j).qn
            Ris2.CarSoll(j).qv = Ris1.CarSoll(j).qv
            For i = 0 To m
                Ris2.CarSoll(j).x0 = Ris1.CarSoll(j).x0
            Next i
            Ris2.CarSoll(j).M1(0) = Ris2.M1(j)
            Ris2.CarSoll(j).M2(m) = Ris2.M2(j)
            Ris2.CarSoll(j).V1(0) = Ris2.V1(j)
            Ris2.CarSoll(j).V2(m) = Ris2.V2(j)
            Ris2.CarSoll(j).N1(0) = Ris2.N1(j)
            Ris2.CarSoll(j).N2(m) = Ris2.N2(j)
            If m > 0 Then
                ' The RisF increment is spread linearly between its end values, with x0(i) as the
                ' parameter. It is added on both sides of each internal boundary: M2(i) closes
                ' stretch i and M1(i+1) opens the next, so both get the same increment. Example:
                ' RisF.M1 = 10, RisF.M2 = 30, x0(i) = 0.5 and MoltF = 1 add 20.
                My = RisF.M2(j) - RisF.M1(j)
                Ty = RisF.V2(j) - RisF.V1(j)
                Ny = RisF.N2(j) - RisF.N1(j)
                For i = 0 To m - 1
                    Ris2.CarSoll(j).M2(i) = Ris1.CarSoll(j).M2(i) + (RisF.M1(j) + My * Ris2.CarSoll(j).x0(i)) * MoltF
                    Ris2.CarSoll(j).V2(i) = Ris1.CarSoll(j).V2(i) + (RisF.V1(j) + Ty * Ris2.CarSoll(j).x0(i)) * MoltF
                    Ris2.CarSoll(j).N2(i) = Ris1.CarSoll(j).N2(i) + (RisF.N1(j) + Ny * Ris2.CarSoll(j).x0(i)) * MoltF
                    Ris2.CarSoll(j).M1(i + 1) = Ris1.CarSoll(j).M1(i + 1) + (RisF.M1(j) + My * Ris2.CarSoll(j).x0(i)) * MoltF
                    Ris2.CarSoll(j).V1(i + 1) = Ris1.CarSoll(j).V1(i + 1) + (RisF.V1(j) + Ty * Ris2.CarSoll(j).x0(i)) * MoltF
                    Ris2.CarSoll(j).N1(i + 1) = Ris1.CarSoll(j).N1(i + 1) + (RisF.N1(j) + Ny * Ris2.CarSoll(j).x0(i)) * MoltF
                Next i
            End If
        Next j

        For k = 1 To KZ
            Ris2.ForPia(k) = Ris1.ForPia(k) + RisF.ForPia(k) * MoltF
            Ris2.TagPia(k) = Ris1.TagPia(k) + RisF.TagPia(k) * MoltF
            Ris2.SpAs(k) = Ris1.SpAs(k) + RisF.SpAs(k) * MoltF
            Ris2.SpRe(k) = Ris1.SpRe(k) + RisF.SpRe(k) * MoltF
        Next k

        ' R is combined from index 1 up to the bound of RisF.R; index 0 is left at 0.
        For L = 1 To N
            Ris2.R(L) = Ris1.R(L) + RisF.R(L) * MoltF
        Next L

    End Sub
    ''' <summary>
    ''' Computes the end rotations fi1 and fi2 and the value Delta for each member. Each is the sum
    ''' of App(1..3,1) returned by sfMN for the end moments and axial force, by sfQunif for the
    ''' distributed load, and by sfFM for each concentrated action. The sum is then scaled by 1000
    ''' and the chord rotation is added.
    ''' </summary>
    Public Sub RotazioneEstremi(ByVal Aste As Short, ByVal Estr(,) As Integer, ByVal X() As Double, ByVal Y() As Double, ByVal NT() As Integer, ByVal ZA() As Double, ByVal ZI() As Double, ByVal Easta() As Double, ByVal vx() As Double, ByVal vy() As Double, ByVal M1() As Double, ByVal M2() As Double, ByVal N2() As Double, ByVal P(,) As Double, ByVal Fast(,,) As Double, ByRef fi1() As Double, ByRef fi2() As Double, ByRef Delta() As Double)

        Dim x1, y1, x2, y2, Lu, si, co As Single
        Dim i, L, J1, nn As Short
        Dim flex, flext As Single
        Dim App(3, 2) As Double


        For i = 1 To Aste
            x1 = X(Estr(i, 1))
            y1 = Y(Estr(i, 1))
            x2 = X(Estr(i, 2))
            y2 = Y(Estr(i, 2))
            Lu = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
            si = (y2 - y1) / Lu
            co = (x2 - x1) / Lu
            J1 = NT(i)

            sfMN(M1(i), M2(i), N2(i), Lu, Easta(i), ZA(J1), ZI(J1), App)
            fi1(i) = App(1, 1)
            fi2(i) = App(2, 1)
            Delta(i) = App(3, 1)

            ' The global loads px and py are projected onto the member's perpendicular and axial
            ' directions using si and co.
            sfQunif((P(i, 2) * co - P(i, 1) * si), (P(i, 2) * si + P(i, 1) * co), Lu, Easta(i), ZA(J1), ZI(J1), App)
            fi1(i) = fi1(i) + App(1, 1)
            fi2(i) = fi2(i) + App(2, 1)
            Delta(i) = Delta(i) + App(3, 1)

            nn = Fast(i, 0, 0)
            For L = 1 To nn
                ' Each concentrated action in Fast is projected the same way, axial component
                ' first, and passed with its moment and position x0.
                sfFM(Fast(i, L, 2) * si + Fast(i, L, 1) * co, Fast(i, L, 2) * co - Fast(i, L, 1) * si, Fast(i, L, 3), Fast(i, L, 4), Lu, Easta(i), ZA(J1), ZI(J1), App)
                fi1(i) = fi1(i) + App(1, 1)
                fi2(i) = fi2(i) + App(2, 1)
                Delta(i) = Delta(i) + App(3, 1)
            Next L

            ' flext is the chord rotation: the relative displacement of the two ends perpendicular
            ' to the axis, divided by the length. It is added unscaled, while the member terms are
            ' multiplied by 1000.
            flext = ((vy(Estr(i, 2)) - vy(Estr(i, 1))) * co - (vx(Estr(i, 2)) - vx(Estr(i, 1))) * si) / Lu
            fi1(i) = fi1(i) * 1000 + flext
            fi2(i) = fi2(i) * 1000 + flext
            Delta(i) = Delta(i) * 1000

        Next i

    End Sub
    ''' <summary>
    ''' Combines modal results as the square root of the sum of squares, across several calls. Oper
    ''' 0 clears the stored sums and adds the first mode, and Oper 1 adds another mode. Any larger
    ''' value takes the roots and writes them back into R, M1, M2, T1, T2, N1 and N2. The sums live
    ''' in Static arrays, so the calls must go 0, then 1 for each further mode, then the final one.
    ''' Example: M1 of 3 and 4 in two modes gives 5.
    ''' </summary>
    Public Sub SommaModiGen(ByRef Oper As Integer, ByRef JZ As Integer, ByRef NZ As Integer, ByRef R() As Double, ByRef M1() As Double, ByRef M2() As Double, ByRef T1() As Double, ByRef T2() As Double, ByRef N1() As Double, ByRef N2() As Double)

        'inizializzazione
        Dim i, j, c, d As Integer
        Static RiS(), RiM2(), RiT1(), RiT2(), RiN1(), RiN2(), RiM1() As Double

        If Oper = 0 Then
            ReDim RiS(NZ)
            ReDim RiM1(JZ)
            ReDim RiM2(JZ)
            ReDim RiT1(JZ)
            ReDim RiT2(JZ)
            ReDim RiN1(JZ)
            ReDim RiN2(JZ)
        End If

        If Oper <= 1 Then
            'terminologia:la portanza della trave è stata indicata con S
            For j = 1 To NZ
                RiS(j) = RiS(j) + R(j) ^ 2
            Next j
            For j = 1 To JZ
                RiM1(j) = RiM1(j) + M1(j) ^ 2
                RiM2(j) = RiM2(j) + M2(j) ^ 2
                RiT1(j) = RiT1(j) + T1(j) ^ 2
                RiT2(j) = RiT2(j) + T2(j) ^ 2
                RiN1(j) = RiN1(j) + N1(j) ^ 2
                RiN2(j) = RiN2(j) + N2(j) ^ 2
            Next j
        Else
            For j = 1 To NZ
                RiS(j) = Math.Sqrt(RiS(j))
                R(j) = RiS(j)
            Next j
            For j = 1 To JZ
                RiM1(j) = Math.Sqrt(RiM1(j))
                RiM2(j) = Math.Sqrt(RiM2(j))
                RiT1(j) = Math.Sqrt(RiT1(j))
                RiT2(j) = Math.Sqrt(RiT2(j))
                RiN1(j) = Math.Sqrt(RiN1(j))
                RiN2(j) = Math.Sqrt(RiN2(j))
                M1(j) = RiM1(j)
                M2(j) = RiM2(j)
                T1(j) = RiT1(j)
                T2(j) = RiT2(j)
                N1(j) = RiN1(j)
                N2(j) = RiN2(j)
            Next j
        End If

    End Sub
    ''' <summary>
    ''' Gives each node's x, y and rotation from the solution vector R, through its
    ''' degree-of-freedom numbers N(it,1..3). A number 0 means that component is fixed and gives 0.
    ''' Values are multiplied by 1000, matching the mm and rotation ×1000 columns of OutputRisGen.
    ''' </summary>
    Public Sub SpostamentiNodiGen(ByVal IZ As Integer, ByVal N(,) As Integer, ByVal R() As Double, ByRef vx() As Double, ByRef vy() As Double, ByRef rot() As Double)
        Dim it, k As Short
        Dim SP(3) As Double
        For it = 1 To IZ
            For k = 1 To 3
                If N(it, k) = 0 Then
                    SP(k) = 0
                Else
                    SP(k) = R(N(it, k)) * 1000
                End If
            Next k
            vx(it) = SP(1)
            vy(it) = SP(2)
            rot(it) = SP(3)
        Next it
    End Sub


End Module
