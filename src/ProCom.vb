' Recovers a frame's member actions and node balances after a displacement solution, records when
' member ends first exceed their limits, and converts a capacity curve into ground-acceleration
' values. CarSoll takes the solved displacements R and rebuilds each member's matrices with
' MatAstaGlobale. It adds end actions from distributed loads (AzIncLocale) and point loads
' (AzIncLocaleF), then subtracts the member end forces from the applied nodal forces to get
' residuals and support reactions. CarSoll_OldToNew then splits each member into segments between
' its point loads. AggiornaStatoPO and AggiornaStatoPO_F stamp the current Stato.Passo on each end
' limit reached, and CalcoloAg derives Ag per curve point by one of three methods.
Partial Module ProCom


    ''' <summary>
    ''' Marks, for members 1 to JZ, each end quantity whose ratio in RhoM, RhoV or RhoN reaches
    ''' 1/MoltF, storing the current Stato.Passo in the matching Stato entry; column 1 is the first
    ''' end and column 2 the second. An entry below zero means not yet reached, and once set it is
    ''' not changed here, so each entry records only the first step. NewCer becomes True only for
    ''' the M and N entries.
    ''' </summary>
    Public Sub AggiornaStatoPO_F(ByVal JZ As Short, ByVal RhoM As Double(,), ByVal RhoV As Double(,), _
                        ByVal RhoN As Double(,), ByVal MoltF As Double, ByRef Stato As StatoTelGen, _
                        ByRef NewCer As Boolean)

        Dim J As Short
        Dim k As Double

        ' The tiny reduction lets a ratio equal to 1/MoltF up to rounding count as reached: with
        ' MoltF = 2, k is 0.49999995, so a ratio of exactly 0.5 passes the >= test.
        k = 1 / MoltF * 0.9999999

        ' Reset on every call, so it reports only entries stamped during this call.
        NewCer = False

        For J = 1 To JZ
            If Stato.Cer1(J) < 0 And RhoM(J, 1) >= k Then
                Stato.Cer1(J) = Stato.Passo
                NewCer = True
            End If

            ' Shear entries are stamped but never raise NewCer, so a new shear limit alone leaves
            ' it False.
            If Stato.CrV1(J) < 0 And RhoV(J, 1) >= k Then
                Stato.CrV1(J) = Stato.Passo
            End If

            If Stato.Snr1(J) < 0 And RhoN(J, 1) >= k Then
                Stato.Snr1(J) = Stato.Passo
                NewCer = True
            End If

            If Stato.Cer2(J) < 0 And RhoM(J, 2) >= k Then
                Stato.Cer2(J) = Stato.Passo
                NewCer = True
            End If

            If Stato.CrV2(J) < 0 And RhoV(J, 2) >= k Then
                Stato.CrV2(J) = Stato.Passo
            End If

            If Stato.Snr2(J) < 0 And RhoN(J, 2) >= k Then
                Stato.Snr2(J) = Stato.Passo
                NewCer = True
            End If

        Next J

    End Sub

    ''' <summary>
    ''' Moment-only variant using section resistances. For each end whose ChkM flag is set and whose
    ''' Cer entry is still negative, the moment is compared against the window from -MRdN to MRdP;
    ''' leaving the window records Stato.Passo and sets NewCer. Example: MRdP = 120, MRdN = 80, M1 =
    ''' -85 is below -80 and stamps the end, while M1 = 100 does not.
    ''' </summary>
    Public Sub AggiornaStatoPO(ByVal JZ As Short, ByVal M1 As Double(), ByVal M2 As Double(), _
                        ByVal Res1 As Resistenza(), ByVal Res2 As Resistenza(), ByRef Stato As StatoTelGen, _
                      ByRef NewCer As Boolean)

        Dim J As Short
        NewCer = False

        For J = 1 To JZ
            If Stato.Cer1(J) < 0 And Res1(J).ChkM Then
                If Res1(J).MdaN <> 0 Then Stop
                If M1(J) > Res1(J).MRdP Or M1(J) < -Res1(J).MRdN Then
                    Stato.Cer1(J) = Stato.Passo
                    NewCer = True
                End If
            End If

            If Stato.Cer2(J) < 0 And Res2(J).ChkM Then
                If Res2(J).MdaN <> 0 Then Stop
                If M2(J) > Res2(J).MRdP Or M2(J) < -Res2(J).MRdN Then
                    Stato.Cer2(J) = Stato.Passo
                    NewCer = True
                End If
            End If

        Next J

    End Sub


    ''' <summary>
    ''' Puts into S the member-end actions of a uniform load given by global components PX, PY,
    ''' after rotating it into member axes and passing it to the routine chosen by TA. Each case
    ''' reads only its own extra inputs: B and Ki for W/WR, KrMol1, KrMol2 and EI for the
    ''' elastic-hinge types, TrRigSin and TrRigDes for TR. A TA matching no case leaves S as it was
    ''' on entry.
    ''' </summary>
    Public Sub AzIncLocale(ByVal PX As Double, ByVal PY As Double, ByVal TA As String, _
                ByVal B As Double, ByVal Ki As Double, ByVal TrRigSin As Double, _
                ByVal TrRigDes As Double, ByVal KrMol1 As Double, ByVal KrMol2 As Double, _
                ByVal EI As Double, ByVal Lun As Double, ByVal SnAl As Double, _
                 ByVal CsAl As Double, ByRef Ld As Double(,), ByRef LdT As Double(,), _
                  ByRef Kg As Double(,), ByRef S As Double(,))

        Dim I As Integer
        Dim TipCb As Short

        'Dichiaro le matrici di lavoro
        Dim Pl(6, 6) As Double
        Dim Px1, Py1, KrThet0 As Double
        Dim KrThetR As Double

        ' Trasformo i two carichi dal sistema globale al sistema
        ' locale mediante le matrici di trasformazione

        Px1 = PX * CsAl + PY * SnAl
        ' Rotation to member axes: axial Px1 = PX·cos + PY·sin, transverse Py1 = PY·cos − PX·sin.
        ' For a vertical member (sin 1, cos 0), PX = 0 and PY = −5 give Px1 = −5 and Py1 = 0.
        Py1 = PY * CsAl - PX * SnAl

        ' The solver routines below take the transverse component first and the axial one second.
        Select Case TA

            Case "T"
                ' Caso Trave
                SlIncQunif(Py1, Px1, Lun, S)

            Case "W", "WR"

                ' Pl receives LdT·Kg and then that product times Ld, and it is handed on together
                ' with Ki and B.
                ProdottoMat(LdT, Kg, Pl, I)
                ProdottoMat(Pl, Ld, Pl, I)
                SlWnkQunif(Py1, Px1, Lun, Ki, B, Pl, S)

            Case "C1"
                ' Caso di Trave con CerniRel1 (sX)
                SlCerQunif(1, Py1, Px1, Lun, S)

            Case "C2"
                ' Caso di Trave con CerniRel2 (dx)
                SlCerQunif(2, Py1, Px1, Lun, S)

            Case "P"
                ' Caso di Trave con CerniRel1 e CerniRel2 (sX e dx)
                SlCerQunif(3, Py1, Px1, Lun, S)

            Case "M1", "M2", "M"
                ' Caso di Trave con Cernire Elastiche

                If TA = "M1" Then
                    TipCb = 1        ' Cerniera sx elastica
                ElseIf TA = "M2" Then
                    TipCb = 2        ' Cerniera dx elastica
                Else
                    TipCb = 3        ' Cerniere sx e dx elastiche
                End If

                SlMolQunif(TipCb, Py1, Px1, Lun, KrMol1, KrMol2, EI, S)

            Case "TR"
                ' Trave infinitamente rigida come elemento
                ' Traslazione e rotazione rigida
                KrThet0 = TrRigSin / Lun
                ' Both end offsets are divided by the member length; for example TrRigSin = 0.3
                ' with Lun = 6 gives 0.05.
                KrThetR = TrRigDes / Lun
                SlRigQunif(Py1, Px1, Lun, KrThet0, KrThetR, S)

        End Select

    End Sub


    ''' <summary>
    ''' Point-force counterpart of AzIncLocale. The global force FX, FY is rotated into member axes
    ''' with the same formula, MZ passes unchanged, and X0 gives the load position along the member.
    ''' Unlike AzIncLocale, the axial component goes first to the solver routines.
    ''' </summary>
    Public Sub AzIncLocaleF(ByVal FX As Double, ByVal FY As Double, ByVal MZ As Double, _
                                           ByVal X0 As Double, ByVal TA As String, _
                ByVal Lun As Double, ByVal SnAl As Double, ByVal CsAl As Double, ByRef Ld As Double(,), _
                ByRef LdT As Double(,), ByRef Kg As Double(,), ByRef S As Double(,))

        ' Routine per il calcolo del contributo delle Forze concentrate
        ' applicate nel tratto in coordinate
        ' locali dovute ad una Forza in Coord Globali

        Dim Fxl, Fyl As Double

        'Dichiaro le matrici di lavoro
        Dim Pl(6, 6) As Double

        Fxl = FX * CsAl + FY * SnAl
        Fyl = FY * CsAl - FX * SnAl

        Select Case TA
            Case "T"
                ' Caso Trave
                SlIncFM(Fxl, Fyl, MZ, X0, Lun, S)

            Case "C1"
                ' Caso di Trave con CerniRel1 (sX)
                SlCerFM(1, Fxl, Fyl, MZ, X0, Lun, S)

            Case "C2"
                ' Caso di Trave con CerniRel2 (dx)
                SlCerFM(2, Fxl, Fyl, MZ, X0, Lun, S)

            Case "P"
                ' Caso di Trave con CerniRel1 e CerniRel2 (sX e dx)
                SlCerFM(3, Fxl, Fyl, MZ, X0, Lun, S)

            Case Else
                ' Asta.vb has no point-load actions for W, WR, M, M1, M2 and TR members: S is
                ' cleared so that the caller does not add again what the previous call left in it.
                AzzeraMat(S)

        End Select

    End Sub


    ''' <summary>
    ''' Turns a capacity curve (base shear Vb against displacement Dt, with point 0 as origin) into
    ''' a value Ag(i) for each point i, with rigalast from Matrix.LimitiVet. Each point is replaced
    ''' by an equal-area bilinear curve with yield displacement tass, stiffness Caratt = Vb(i)/tass
    ''' and ductility nu. The three methods differ in how the period W and the demand term dividing
    ''' A·(Dt(i)−Dt(0)) are derived.
    ''' </summary>
    Public Sub CalcoloAg(ByVal MetVal As Integer, ByVal Traversi As Integer, ByVal Vb() As Double, ByVal Dt() As Double, _
                    ByVal Trif As Double, ByVal VbRif As Double, ByVal DtRif As Double, ByVal Spettro As DatiSpettro, _
                        ByVal F() As Double, ByVal mas() As Double, ByRef Ag() As Double)

        Dim rigalast, i As Short
        Dim Cdt, tass, Caratt, DXG, A, W As Double
        Dim T0, DXrif, FRma, FRum, kg As Double
        Dim nu As Double

        Dim masseg1, masseg2 As Double
        ' Initial stiffness from the curve's first segment; only method 3 reads it. Dt(1) must
        ' differ from Dt(0).
        Dim spos As Double = Vb(1) / (Dt(1) - Dt(0))
        Dim FRm As Double
        Dim sommam, sommam2, sommaf, sommaf2, masseg12, masseg22 As Double
        Dim gf() As Double
        Dim gr() As Double

        ' A scales every Ag, and T0 is the period threshold for the correction in methods 2 and 3.
        ' For a type 1 spectrum, A is the first ordinate and T0 the period of the highest
        ' ordinate; because of >=, a tie picks the later period.
        Select Case Spettro.TipoSpettro
            Case 1
                A = Spettro.Asp(1)
                Dim ldd As Double = 0
                For i = 1 To Spettro.nCop

                    If Spettro.Asp(i) >= ldd Then
                        T0 = Spettro.Tsp(i)
                        ldd = Spettro.Asp(i)
                    End If
                Next i
            Case Else
                A = Spettro.Alfa
                T0 = Spettro.TC
        End Select

        Select Case MetVal
            Case 1

                masseg1 = 0
                ReDim gf(Traversi)
                ' Shape ordinates are F/mas per level, so every mas(i) must be nonzero.
                For i = 1 To Traversi
                    gf(i) = F(i) / mas(i)
                    sommam = sommam + mas(i) * gf(i)
                    sommam2 = sommam2 + mas(i) * (gf(i)) ^ 2
                Next i
                ' Both masses are normalised to the last level: masseg1 = Σmφ/φtop and masseg2 =
                ' Σmφ/Σmφ²·φtop. Example: two levels with m = 1, 1 and φ = 1, 2 give Σmφ = 3, Σmφ²
                ' = 5, masseg1 = 1.5 and masseg2 = 1.2.
                masseg1 = sommam / gf(Traversi)
                masseg2 = sommam / sommam2 * gf(Traversi)
                Matrix.LimitiVet(Dt, rigalast)
                Cdt = 0
                For i = 1 To rigalast
                    ' Cdt accumulates the area under the curve from point 0 to point i by
                    ' trapezoids. tass is the yield displacement of an elastic-perfectly-plastic
                    ' line through the origin with that area and peak Vb(i). Example: Dt = 0, 1, 3
                    ' and Vb = 0, 10, 10 give at i = 2 Cdt = 5 + 20 = 25 and tass = (60 − 50)/10 =
                    ' 1, so Caratt = 10. Vb(i) must be nonzero.
                    Cdt = Cdt + (Vb(i) + Vb(i - 1)) * (Dt(i) - Dt(i - 1)) / 2
                    tass = (2 * Vb(i) * (Dt(i) - Dt(0)) - 2 * Cdt) / Vb(i)

                    Caratt = Vb(i) / tass
                    ' Period from mass and stiffness as 2π√(m/k), with the ratio scaled by 1/1000.
                    W = 2 * Math.PI * Math.Sqrt(masseg1 / Caratt / 1000)
                    nu = (Dt(i) - Dt(0)) / tass
                    ' A cubic in the ductility gives DXG, which feeds kg = √(10/(5+DXG)). For nu =
                    ' 1, DXG ≈ 5.078 and kg ≈ 0.996.
                    DXG = 1.064 * nu ^ 3 - 9.984 * nu ^ 2 + 31.41 * nu - 17.4122
                    kg = Math.Sqrt(10 / (5 + DXG))
                    FRma = Risposta(W, Spettro) * kg * W ^ 2 / 4 / Math.PI ^ 2 * masseg2 * 1000 * 9.81
                    Ag(i) = A * (Dt(i) - Dt(0)) / FRma
                Next i

            ' Repeats method 1's masses and bilinearisation in separate variables, but the demand
            ' term has no kg factor.
            Case 2

                masseg12 = 0
                ReDim gr(Traversi)
                For i = 1 To Traversi
                    gr(i) = F(i) / mas(i)
                    sommaf = sommaf + mas(i) * gr(i)
                    sommaf2 = sommaf2 + mas(i) * (gr(i)) ^ 2
                Next i
                masseg12 = sommaf / gr(Traversi)
                masseg22 = sommaf / sommaf2 * gr(Traversi)
                Matrix.LimitiVet(Dt, rigalast)
                Cdt = 0
                For i = 1 To rigalast
                    Cdt = Cdt + (Vb(i) + Vb(i - 1)) * (Dt(i) - Dt(i - 1)) / 2
                    tass = (2 * Vb(i) * (Dt(i) - Dt(0)) - 2 * Cdt) / Vb(i)
                    Caratt = Vb(i) / tass
                    W = 2 * Math.PI * Math.Sqrt(masseg12 / Caratt / 1000)
                    FRm = Risposta(W, Spettro) * W ^ 2 / 4 / Math.PI ^ 2 * masseg22 * 1000 * 9.81
                    Ag(i) = A * (Dt(i) - Dt(0)) / FRm
                    ' Below T0, Ag is multiplied by (1 + (nu − 1)·W/T0)/nu; for example nu = 3 and
                    ' W = T0/2 give (1 + 1)/3 = 2/3.
                    If W < T0 Then
                        nu = (Dt(i) - Dt(0)) / tass
                        Ag(i) = Ag(i) * 1 / nu * (1 + (nu - 1) * W / T0)
                    End If
                Next i

            Case 3
                ' Method 3 needs no masses: DXrif is the term at the reference period Trif. Each
                ' point's W scales Trif by √(spos/Caratt), so it lengthens as the bilinear
                ' stiffness falls; spos = 20 and Caratt = 5 give W = 2·Trif.
                DXrif = Risposta(Trif, Spettro) * (Trif / 2 / Math.PI) ^ 2
                Matrix.LimitiVet(Dt, rigalast)
                Cdt = 0
                For i = 1 To rigalast
                    Cdt = Cdt + (Vb(i) + Vb(i - 1)) * (Dt(i) - Dt(i - 1)) / 2
                    tass = (2 * Vb(i) * (Dt(i) - Dt(0)) - 2 * Cdt) / Vb(i)
                    Caratt = Vb(i) / tass
                    W = Trif * Math.Sqrt(spos / Caratt)
                    FRum = Risposta(W, Spettro) * (W / 2 / Math.PI) ^ 2
                    ' Ag(i) scales A by the displacement ratio to DtRif and by the ratio of the
                    ' reference term to the term at W.
                    Ag(i) = A * (Dt(i) - Dt(0)) / DtRif * DXrif / FRum
                    If W < T0 Then
                        nu = (Dt(i) - Dt(0)) / tass
                        ' Same correction as in method 2.
                        Ag(i) = Ag(i) * 1 / nu * (1 + (nu - 1) * W / T0)
                    End If
                Next i

        End Select


    End Sub


    ''' <summary>
    ''' Recovers member end actions and node balances from the solved displacements R. AzSquil
    ''' starts as the nodal forces F; each member's end actions and then the spring reactions are
    ''' subtracted from it. What remains is the residual, except at fixed directions, where it moves
    ''' to AzVfix as the reaction. N1..M2 receive each member's end actions, and CarSoll receives
    ''' the segment breakdown.
    ''' </summary>
    Public Sub CarSoll(ByVal DefTag As Boolean, ByVal TraRig As Integer, ByVal IZ As Integer, _
                    ByVal V() As String, ByVal KV As Double(,), ByVal JZ As Integer, _
                    ByVal X() As Double, ByVal Y() As Double, ByVal ZA() As Double, _
                    ByVal ZAT() As Double, ByVal ZI() As Double, ByVal Easta() As Double, _
                    ByVal Gasta() As Double, ByVal TA() As String, _
                    ByVal Estr(,) As Integer, ByVal NT() As Integer, ByVal K() As Double, _
                    ByVal B As Double(), ByVal TrRig As Double(,), ByVal KrMol As Double(,), ByVal N As Integer(,), _
                    ByVal CarAsta() As CarAstaGen, ByVal P As Double(,), ByVal Fast(,,) As Double, _
                    ByVal F As Double(,), ByVal R As Double(), ByRef AzSquil As Double(,), ByRef AzVel As Double(,), _
                    ByRef AzVfix As Double(,), ByRef N1() As Double, ByRef V1() As Double, ByRef M1() As Double, _
                    ByRef N2() As Double, ByRef V2() As Double, ByRef M2() As Double, ByRef CarSoll() As CarSollGen, _
                    ByRef MsquilMax As Double)


        Dim traccl, I, J, kTrav, I1, I2, Ig, Ier, rigalast As Integer
        Dim ut(6, 6), S(6, 6), Lun As Double
        Dim KrThet1, KrThet2, Kirsp, Spos, KrM1, KrM2 As Double
        Dim Ldef(6, 6) As Double
        Dim SdefGlo(6, 2) As Double
        Dim CoVa(6, 2) As Double
        Dim CoVaGlo(6, 2) As Double
        Dim CVGm As Double(,)
        ReDim CVGm(6, 2)
        ' ReDim discards earlier contents, so these outputs are rebuilt on every call; F itself is
        ' only read.
        ReDim AzSquil(IZ, 3)
        ReDim AzVel(IZ, 3)
        ReDim AzVfix(IZ, 3)

        For J = 1 To IZ
            AzSquil(J, 1) = F(J, 1)
            AzSquil(J, 2) = F(J, 2)
            AzSquil(J, 3) = F(J, 3)
        Next

        For kTrav = 1 To JZ

            ' NT selects the row of ZA, ZAT and ZI for the member. A member with 0 also adds
            ' nothing to the node balance.
            traccl = NT(kTrav)
            If traccl = 0 Then                   'Se asse mancante tratto scarico 
                N1(kTrav) = 0
                V1(kTrav) = 0
                M1(kTrav) = 0
                N2(kTrav) = 0
                V2(kTrav) = 0
                M2(kTrav) = 0
            Else
                '        Costruisco la matrice Trave sul tratto kTrav
                If TraRig <> 0 Then
                    KrThet1 = TrRig(kTrav, 1)
                    KrThet2 = TrRig(kTrav, 2)
                End If
                I1 = Estr(kTrav, 1)
                I2 = Estr(kTrav, 2)


                ' Lun, Spos, Kirsp, Ldef and S used below come from this call; K is multiplied by
                ' 1000 first.
                Call MatAstaGlobale(TA(kTrav), DefTag, X(I1), X(I2), Y(I1), Y(I2), ZA(traccl), ZAT(traccl), ZI(traccl), K(kTrav) * 1000, B(kTrav), KrThet1, KrThet2, KrMol(kTrav, 1), KrMol(kTrav, 2), _
                                    Easta(kTrav), Gasta(kTrav), Lun, Spos, Kirsp, Ldef, S)

                'Definizione spostamenti globali agli estremi dell'asta
                For I = 1 To 6
                    ' The first three end displacements come from node I1 and the last three from
                    ' I2. An equation number of 0 in N means a restrained direction with zero
                    ' displacement.
                    If I <= 3 Then
                        Ig = N(I1, I)
                    Else
                        Ig = N(I2, I - 3)
                    End If
                    If Ig = 0 Then
                        SdefGlo(I, 1) = 0
                    Else
                        SdefGlo(I, 1) = R(Ig)
                    End If
                Next
                'Definizione spostamenti (rotazioni) locali agli estremi
                ProdottoMat(S, SdefGlo, CoVa, Ier)
                ' S times the end displacements gives CoVa, and the transposed Ldef turns it into
                ' CoVaGlo, where the load terms below are added. ut is also passed later to
                ' AzIncLocale as its LdT.
                TrasponeMat(Ldef, ut, Ier)
                ProdottoMat(ut, CoVa, CoVaGlo, Ier)


                ' Distributed-load terms are added only for a nonzero component. Spos and Kirsp go
                ' in the places AzIncLocale uses as sine and cosine, and S goes in as its Kg.
                If P(kTrav, 1) <> 0 Or P(kTrav, 2) <> 0 Then
                    ' Se non è 0 allora si deve definire anche il carico uniforme equivalente dell'incastro
                    If TA(kTrav) = "M1" Or TA(kTrav) = "M" Then
                        KrM1 = Easta(kTrav) * ZI(traccl) / Lun / KrMol(kTrav, 1)
                    Else
                        KrM1 = 0
                    End If
                    If TA(kTrav) = "M2" Or TA(kTrav) = "M" Then
                        KrM2 = Easta(kTrav) * ZI(traccl) / Lun / KrMol(kTrav, 2)
                    Else
                        KrM2 = 0
                    End If
                    Call AzIncLocale(P(kTrav, 1), P(kTrav, 2), TA(kTrav), B(kTrav), K(kTrav) * 1000, KrThet1, KrThet2, _
                                    KrMol(kTrav, 1), KrMol(kTrav, 2), Easta(kTrav) * ZI(traccl), Lun, Spos, Kirsp, Ldef, ut, S, CVGm)

                    SommaMat(CVGm, CoVaGlo, CoVaGlo, Ier)

                End If
                ' Fast(kTrav,0,0) holds the number of point loads as a Double, rounded by Int(x +
                ' 0.5), so 2.9999 gives 3. Rows 1 to that number hold FX, FY, MZ and position in
                ' columns 1 to 4, and each load's term is added to CoVaGlo in turn.
                If Fast(kTrav, 0, 0) > 0 Then           ' Carico concentrato applicato all'asta
                    rigalast = Int(Fast(kTrav, 0, 0) + 0.5)
                    For J = 1 To rigalast
                        Call AzIncLocaleF(Fast(kTrav, J, 1), Fast(kTrav, J, 2), Fast(kTrav, J, 3), Fast(kTrav, J, 4), _
                                        TA(kTrav), Lun, Spos, Kirsp, Ldef, ut, S, CVGm)
                        SommaMat(CVGm, CoVaGlo, CoVaGlo, Ier)
                    Next J
                End If

                ' Ldef carries the summed end actions back to the frame of the nodal forces in
                ' AzSquil so they can be subtracted node by node.
                ProdottoMat(Ldef, CoVaGlo, CoVa, Ier)


                ' Each node accumulates minus the end actions of every member meeting there.
                For I = 1 To 3
                    AzSquil(I1, I) = AzSquil(I1, I) - CoVa(I, 1)
                    AzSquil(I2, I) = AzSquil(I2, I) - CoVa(I + 3, 1)
                Next
                ' The first end takes negated axial and moment terms and the second end a negated
                ' shear term, giving the stored N/V/M signs.
                N1(kTrav) = -CoVaGlo(1, 1)         ' Verificare Coerenza con 
                V1(kTrav) = CoVaGlo(2, 1)          ' i versi dello SLutil ADS 
                M1(kTrav) = -CoVaGlo(3, 1)
                N2(kTrav) = CoVaGlo(4, 1)
                V2(kTrav) = -CoVaGlo(5, 1)
                M2(kTrav) = CoVaGlo(6, 1)
            End If

        Next kTrav


        ' Must follow the member loop, since it reads the N1..M2 just computed.
        CarSoll_OldToNew(JZ, X, Y, Estr, CarAsta, N1, V1, M1, N2, V2, M2, CarSoll)

        ' A 'C' in position I1 of V(I) marks an elastic support: its reaction R·KV is stored in
        ' AzVel and removed from the balance. That direction needs a nonzero equation number in N.
        For I = 1 To IZ
            For I1 = 1 To 3
                If Mid(V(I), I1, 1) = "C" Then
                    AzVel(I, I1) = R(N(I, I1)) * KV(I, I1)
                    AzSquil(I, I1) = AzSquil(I, I1) - AzVel(I, I1)

                End If
            Next I1
        Next I

        ' A '1' marks a fixed direction: the imbalance left there is the support reaction, stored
        ' in AzVfix and cleared from AzSquil. A position holds one character, so no direction is
        ' handled by both passes.
        For I = 1 To IZ
            For I1 = 1 To 3
                If Mid(V(I), I1, 1) = "1" Then
                    AzVfix(I, I1) = AzSquil(I, I1)
                    AzSquil(I, I1) = 0
                End If
            Next I1
        Next I

        ' Largest absolute residual in the third column over all nodes; fixed directions are
        ' already zero and do not count.
        MsquilMax = 0
        For I = 1 To IZ
            MsquilMax = Math.Max(MsquilMax, Math.Abs(AzSquil(I, 3)))
        Next I
    End Sub


    ''' <summary>
    ''' Splits each member into nTratti + 1 segments separated by its nCarConc point loads. Index 0
    ''' holds the member start and index nTratti the end, both taken from N1..M2. With no point
    ''' loads, both ends share index 0 and x0(0) is the member length.
    ''' </summary>
    Public Sub CarSoll_OldToNew(ByVal JZ As Integer, ByVal X As Double(), ByVal Y As Double(), _
                             ByVal Estr As Integer(,), ByVal CarAsta As CarAstaGen(), ByRef N1 As Double(), _
                             ByRef V1 As Double(), ByRef M1 As Double(), ByRef N2 As Double(), _
                             ByRef V2 As Double(), ByRef M2 As Double(), ByRef CarSoll As CarSollGen())

        ReDim CarSoll(JZ)

        Dim alfa As Double
        Dim kTrav As Integer

        For kTrav = 1 To JZ
            CarSoll(kTrav).nTratti = CarAsta(kTrav).nCarConc

            ReDim CarSoll(kTrav).M1(CarSoll(kTrav).nTratti)
            ReDim CarSoll(kTrav).M2(CarSoll(kTrav).nTratti)
            ReDim CarSoll(kTrav).V1(CarSoll(kTrav).nTratti)
            ReDim CarSoll(kTrav).V2(CarSoll(kTrav).nTratti)
            ReDim CarSoll(kTrav).N1(CarSoll(kTrav).nTratti)
            ReDim CarSoll(kTrav).N2(CarSoll(kTrav).nTratti)
            ReDim CarSoll(kTrav).x0(CarSoll(kTrav).nTratti)

            CarSoll(kTrav).M1(0) = M1(kTrav)
            CarSoll(kTrav).M2(CarSoll(kTrav).nTratti) = M2(kTrav)
            CarSoll(kTrav).V1(0) = V1(kTrav)
            CarSoll(kTrav).V2(CarSoll(kTrav).nTratti) = V2(kTrav)
            CarSoll(kTrav).N1(0) = N1(kTrav)
            CarSoll(kTrav).N2(CarSoll(kTrav).nTratti) = N2(kTrav)

            Dim X1 As Double = X(Estr(kTrav, 1))
            Dim X2 As Double = X(Estr(kTrav, 2))
            Dim Y1 As Double = Y(Estr(kTrav, 1))
            Dim Y2 As Double = Y(Estr(kTrav, 2))

            ' Separati signifincativamente il contributo del peso proprio al taglio e allo 
            ' sforzo normale 

            CarSoll(kTrav).x0(CarSoll(kTrav).nTratti) = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
            ' alfa is the direction from the first to the second node; qv and qn are the uniform
            ' load components across and, negated, along the member.
            alfa = Math.Atan2(Y2 - Y1, X2 - X1)

            CarSoll(kTrav).qv = -CarAsta(kTrav).Px * Math.Sin(alfa) + CarAsta(kTrav).Py * Math.Cos(alfa)
            CarSoll(kTrav).qn = -(CarAsta(kTrav).Px * Math.Cos(alfa) + CarAsta(kTrav).Py * Math.Sin(alfa))

            If CarAsta(kTrav).nCarConc > 0 Then
                Dim M01 As Double = CarSoll(kTrav).V1(0)
                Dim x01 As Double = 0
                Dim qv As Double = CarSoll(kTrav).qv
                Dim qn As Double = CarSoll(kTrav).qn
                ' Walks the loads in order: each segment end adds the uniform-load increment over
                ' dx to its start values, and the next start jumps by the point load. M01 carries
                ' the shear at the segment start, so M grows by V·dx + qv·dx²/2. Example: M1 = 5,
                ' V1 = 10, qv = −3, dx = 2 give V2 = 4 and M2 = 19. The last segment keeps the end
                ' values set from M2, V2 and N2.
                For i As Short = 0 To CarSoll(kTrav).nTratti - 1
                    ' CarAsta.x0 is indexed from 1, and dx is the distance from the previous load
                    ' position, which is 0 for the first load.
                    CarSoll(kTrav).x0(i) = CarAsta(kTrav).x0(i + 1)
                    Dim dx As Double = CarSoll(kTrav).x0(i) - x01
                    CarSoll(kTrav).V2(i) = CarSoll(kTrav).V1(i) + qv * dx
                    CarSoll(kTrav).M2(i) = CarSoll(kTrav).M1(i) + M01 * dx + qv * dx ^ 2 / 2
                    CarSoll(kTrav).N2(i) = CarSoll(kTrav).N1(i) + qn * dx
                    ' The point force is rotated into member axes like the uniform load, and Mz
                    ' changes M directly.
                    CarSoll(kTrav).V1(i + 1) = CarSoll(kTrav).V2(i) - CarAsta(kTrav).Fx(i + 1) * Math.Sin(alfa) + CarAsta(kTrav).Fy(i + 1) * Math.Cos(alfa)
                    CarSoll(kTrav).M1(i + 1) = CarSoll(kTrav).M2(i) - CarAsta(kTrav).Mz(i + 1)
                    CarSoll(kTrav).N1(i + 1) = CarSoll(kTrav).N2(i) - (CarAsta(kTrav).Fx(i + 1) * Math.Cos(alfa) + CarAsta(kTrav).Fy(i + 1) * Math.Sin(alfa))
                    x01 = CarSoll(kTrav).x0(i)
                    M01 = CarSoll(kTrav).V1(i + 1)
                Next i
            End If
        Next kTrav
    End Sub


    ''' <summary>
    ''' Same member recovery as CarSoll, but end actions and spring reactions are subtracted
    ''' directly from F, which therefore changes in place. It produces no AzVel, AzVfix, segment
    ''' data or residual maximum, and fixed directions keep their value. Calling it twice on the
    ''' same F subtracts twice.
    ''' </summary>
    Public Sub CarSoll___(ByVal DefTag As Boolean, ByVal TraRig As Integer, ByVal IZ As Integer, _
                    ByVal V() As String, ByVal KV As Double(,), ByVal JZ As Integer, _
                    ByRef X() As Double, ByRef Y() As Double, ByRef ZA() As Double, _
                    ByRef ZAT() As Double, ByRef ZI() As Double, ByRef Easta() As Double, _
                    ByRef Gasta() As Double, ByRef TA() As String, _
                    ByRef Estr(,) As Integer, ByRef NT() As Integer, ByRef K() As Double, _
                    ByRef B As Double(), ByRef TrRig As Double(,), ByRef KrMol As Double(,), ByRef N As Integer(,), _
                    ByRef P As Double(,), ByRef Fast(,,) As Double, _
                    ByRef F As Double(,), ByRef R As Double(), _
                    ByRef N1() As Double, ByRef V1() As Double, ByRef M1() As Double, _
                    ByRef N2() As Double, ByRef V2() As Double, ByRef M2() As Double)


        Dim traccl, I, J, kTrav, I1, I2, Ig, Ier, rigalast As Integer
        Dim ut(6, 6), S(6, 6), Lun As Double
        Dim KrThet1, KrThet2, Kirsp, Spos, KrM1, KrM2 As Double
        Dim Ldef(6, 6) As Double
        Dim SdefGlo(6, 2) As Double
        Dim CoVa(6, 2) As Double
        Dim CoVaGlo(6, 2) As Double
        Dim CVGm As Double(,)
        ReDim CVGm(6, 2)

        For kTrav = 1 To JZ

            traccl = NT(kTrav)
            If traccl = 0 Then                   'Se asse mancante tratto scarico 
                N1(kTrav) = 0
                V1(kTrav) = 0
                M1(kTrav) = 0
                N2(kTrav) = 0
                V2(kTrav) = 0
                M2(kTrav) = 0
            Else
                '        Costruisco la matrice Trave sul tratto kTrav
                If TraRig <> 0 Then
                    KrThet1 = TrRig(kTrav, 1)
                    KrThet2 = TrRig(kTrav, 2)
                End If
                I1 = Estr(kTrav, 1)
                I2 = Estr(kTrav, 2)


                Call MatAstaGlobale(TA(kTrav), DefTag, X(I1), X(I2), Y(I1), Y(I2), ZA(traccl), ZAT(traccl), ZI(traccl), K(kTrav) * 1000, B(kTrav), KrThet1, KrThet2, KrMol(kTrav, 1), KrMol(kTrav, 2), _
                                    Easta(kTrav), Gasta(kTrav), Lun, Spos, Kirsp, Ldef, S)

                'Definizione spostamenti globali agli estremi dell'asta
                For I = 1 To 6
                    If I <= 3 Then
                        Ig = N(I1, I)
                    Else
                        Ig = N(I2, I - 3)
                    End If
                    If Ig = 0 Then
                        SdefGlo(I, 1) = 0
                    Else
                        SdefGlo(I, 1) = R(Ig)
                    End If
                Next
                'Definizione spostamenti (rotazioni) locali agli estremi
                ProdottoMat(S, SdefGlo, CoVa, Ier)
                TrasponeMat(Ldef, ut, Ier)
                ProdottoMat(ut, CoVa, CoVaGlo, Ier)


                If P(kTrav, 1) <> 0 Or P(kTrav, 2) <> 0 Then
                    ' Se non è 0 allora si deve definire anche il carico uniforme equivalente dell'incastro
                    If TA(kTrav) = "M1" Or TA(kTrav) = "M" Then
                        KrM1 = Easta(kTrav) * ZI(traccl) / Lun / KrMol(kTrav, 1)
                    Else
                        KrM1 = 0
                    End If
                    If TA(kTrav) = "M2" Or TA(kTrav) = "M" Then
                        KrM2 = Easta(kTrav) * ZI(traccl) / Lun / KrMol(kTrav, 2)
                    Else
                        KrM2 = 0
                    End If
                    Call AzIncLocale(P(kTrav, 1), P(kTrav, 2), TA(kTrav), B(kTrav), K(kTrav) * 1000, KrThet1, KrThet2, _
                                    KrMol(kTrav, 1), KrMol(kTrav, 2), Easta(kTrav) * ZI(traccl), Lun, Spos, Kirsp, Ldef, ut, S, CVGm)

                    SommaMat(CVGm, CoVaGlo, CoVaGlo, Ier)

                End If
                If Fast(kTrav, 0, 0) > 0 Then           ' Carico concentrato applicato all'asta
                    rigalast = Int(Fast(kTrav, 0, 0) + 0.5)
                    For J = 1 To rigalast
                        Call AzIncLocaleF(Fast(kTrav, J, 1), Fast(kTrav, J, 2), Fast(kTrav, J, 3), Fast(kTrav, J, 4), _
                                        TA(kTrav), Lun, Spos, Kirsp, Ldef, ut, S, CVGm)
                        SommaMat(CVGm, CoVaGlo, CoVaGlo, Ier)
                    Next J
                End If

                ProdottoMat(Ldef, CoVaGlo, CoVa, Ier)


                ' Here the caller's F accumulates the subtraction, whereas CarSoll works on its
                ' copy in AzSquil.
                For I = 1 To 3
                    F(I1, I) = F(I1, I) - CoVa(I, 1)
                    F(I2, I) = F(I2, I) - CoVa(I + 3, 1)
                Next
                N1(kTrav) = -CoVaGlo(1, 1)
                V1(kTrav) = CoVaGlo(2, 1)
                M1(kTrav) = -CoVaGlo(3, 1)
                N2(kTrav) = CoVaGlo(4, 1)
                V2(kTrav) = -CoVaGlo(5, 1)
                M2(kTrav) = CoVaGlo(6, 1)
            End If

        Next kTrav

        ' Spring reactions leave F as in CarSoll, and no separate output keeps them.
        For I = 1 To IZ
            For I1 = 1 To 3
                If Mid(V(I), I1, 1) = "C" Then
                    F(I, I1) = F(I, I1) - R(N(I, I1)) * KV(I, I1)
                End If
            Next I1
        Next I

    End Sub

End Module
