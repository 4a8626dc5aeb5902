' Runs the modal analysis of a structure and looks up the response-spectrum ordinate that the
' modes are checked against. AnalisiModale takes storey masses on a diagonal, and AnalisiModale3D
' takes a full mass matrix with three degrees of freedom per floor. Both call Jacobi for
' mass-normalised eigenpairs. They then turn each of the first nMod modes into a period, a
' participation factor, a percentage of modal mass, modal forces and a modal energy, writing into
' 1-based caller arrays. CoeffInvMod builds CQC correlation coefficients from circular
' frequencies, and OutputModi3D appends one mode to a Testo report. Risposta and Risposta2
' evaluate the normalised spectrum stored in a DatiSpettro for a given period.
Partial Module MoAna


    ' ............................ AnalisiModale ...................... '
    Sub AnalisiModale(ByRef Klat(,) As Double, ByRef MA() As Double, ByVal MassaTot As Double,
                      ByVal KZ As Integer, ByVal nMod As Integer, ByVal MostraEr As Boolean,
                      ByRef EigVal() As Double, ByRef EigVet(,) As Double,
                      ByRef Periodo() As Double, ByRef Part() As Double, ByRef MasMod() As Double,
                      ByRef Forze(,) As Double, ByRef Energia() As Double,
                      ByRef ErCod As Integer)

        ' Den ends as the generalised mass Σ m·φ² of the mode and TiP as the sum Σ m·φ of its
        ' modal forces; both are reset for every mode.
        Dim Den, TiP As Double
        Dim j, k As Integer
        ' Only the diagonal entries 1..KZ are filled below; the off-diagonal entries keep the zero
        ' that VB gives new arrays, and row and column 0 are never used.
        Dim MM(KZ, KZ) As Double


        For j = 1 To KZ
            MM(j, j) = MA(j)
        Next

        ' Passing zeros makes Jacobi fall back to its defaults: relative tolerance 1E-12, 15
        ' iterations and no iteration log.
        Call Jacobi(Klat, MM, KZ, 0, 0, 0, EigVet, EigVal, ErCod)

        If ErCod <> 0 Then
            ' Only code 2 produces a message, and only when MostraEr is set; any other nonzero
            ' code goes back to the caller through ErCod alone.
            If ErCod = 2 And MostraEr Then MsgBox("ERRORE - " &
                                                  "le matrici non sono definite positive " &
                                                  "(lo schema è labile)")
            Exit Sub
        End If

        For k = 1 To nMod

            ' calcolo del valore del periodo
            Periodo(k) = 2 * PiGr / Math.Sqrt(EigVal(k))

            ' evita gli schemi labili
            If Periodo(k) > 10000 Then
                ' An eigenvalue of zero gives Sqrt(0) = 0 and an infinite period, so it is also
                ' stopped here; modes already processed keep the values written into the output
                ' arrays.
                ErCod = 12
                If MostraEr Then MsgBox("ERRORE - " &
                                        "un periodo è estrememente alto, " &
                                        "questo indica che lo schema è labile")
                Exit Sub
            End If

            ' calcolo delle forze modali, dei fattori di partecipazione
            ' e della massa modale
            TiP = 0
            Den = 0
            For j = 1 To KZ
                ' After Jacobi's mass normalisation, Den should come out close to 1, so Part is
                ' roughly TiP.
                Forze(j, k) = MA(j) * EigVet(j, k)
                TiP = TiP + Forze(j, k)
                Den = Den + Forze(j, k) * EigVet(j, k)
            Next
            ' Example: masses (2, 2) and mode (0.5, 0.5) give forces (1, 1), TiP = 2, Den = 1,
            ' Part = 2 and MasMod = 2·2/4·100 = 100 %.
            Part(k) = TiP / Den
            MasMod(k) = Part(k) * TiP / MassaTot * 100

            ' energia modale
            Energia(k) = Den
        Next

    End Sub

    ' ............................ AnalisiModale3D ...................... '
    Sub AnalisiModale3D(ByRef Klat(,) As Double, ByRef Mas(,) As Double, ByVal MassaTot As Double,
                        ByVal PSZ As Integer, ByVal nMod As Integer, ByVal AngSisma As Double,
                        ByRef EigVal() As Double, ByRef EigVet(,) As Double,
                        ByRef Periodo() As Double, ByRef Part() As Double, ByRef MasMod() As Double,
                        ByRef Forze(,) As Double, ByRef Energia() As Double,
                        ByRef ER As Boolean)

        Dim ErCod As Integer
        Dim CosA, SinA As Double
        Dim i, j, k As Integer
        ' The degrees of freedom come in three blocks of PSZ entries: x translations, then y
        ' translations, then floor rotations (the order OutputModi3D prints them in).
        Dim nDof As Integer = 3 * PSZ

        Dim VetT(1, nDof) As Double
        Dim Vet(nDof, 1) As Double
        Dim VetTM(1, nDof) As Double
        Dim Num(1, 1) As Double
        Dim Den(1, 1) As Double
        Dim Dir(nDof, 1) As Double

        ' vettore di direzione del sisma
        CosA = Math.Cos(AngSisma / 180 * PiGr)
        SinA = Math.Sin(AngSisma / 180 * PiGr)
        ' Only the two translational blocks get a direction component, and the rotation block of
        ' Dir stays zero. For example, AngSisma = 0 gives 1 on the x entries and 0 on the y
        ' entries, so only x motion participates.
        For i = 1 To PSZ
            Dir(i, 1) = CosA
            Dir(i + PSZ, 1) = SinA
        Next

        Call Jacobi(Klat, Mas, nDof, 0, 0, 0, EigVet, EigVal, ErCod)

        If ErCod = 0 Then
            ER = False
        Else
            ' Unlike AnalisiModale, the message for code 2 is always shown, and any nonzero code
            ' ends the routine with ER = True.
            If ErCod = 2 Then MsgBox("ERRORE - " &
                                     "le matrici non sono definite positive " &
                                     "(lo schema è labile)")
            ER = True
            Exit Sub
        End If

        For k = 1 To nMod

            ' calcolo del valore del periodo
            Periodo(k) = 2 * PiGr / Math.Sqrt(EigVal(k))

            ' ReDim allocates fresh zero-filled work arrays for every mode, so no product from the
            ' previous mode is carried into ProdottoMat.
            ReDim VetT(1, nDof)
            ReDim Vet(nDof, 1)
            ReDim VetTM(1, nDof)
            ReDim Num(1, 1)
            ReDim Den(1, 1)

            For j = 1 To nDof
                VetT(1, j) = EigVet(j, k)
                Vet(j, 1) = VetT(1, j)
            Next

            ' fattore di partecipazione e massa modale
            ProdottoMat(VetT, Mas, VetTM, ErCod)
            If ErCod > 0 Then
                ER = True
                Exit Sub
            End If
            ProdottoMat(VetTM, Dir, Num, ErCod)
            If ErCod > 0 Then
                ER = True
                Exit Sub
            End If
            ProdottoMat(VetTM, Vet, Den, ErCod)
            If ErCod > 0 Then
                ER = True
                Exit Sub
            End If

            ' With mass-normalised φ, Den is about 1, and MasMod = Num²/(Den·MassaTot)·100 is the
            ' share of total mass excited in direction AngSisma.
            Part(k) = Num(1, 1) / Den(1, 1)
            MasMod(k) = Part(k) * Num(1, 1) / MassaTot * 100

            ' forze modali
            For j = 1 To nDof
                ' The modal forces are the components of the row φᵀ·Mas, one per degree of
                ' freedom.
                Forze(j, k) = VetTM(1, j)
            Next

            ' energia modale
            Energia(k) = Den(1, 1)
        Next

    End Sub

    Sub CoeffInvMod(ByRef nMod As Integer, ByRef Omega() As Double, ByRef zita As Double,
                    ByRef Rgrec(,) As Double)
        'Coefficienti della formula di Der Kiureghian per il calcolo
        'della risposta secondo lo spettro di risposta con la
        'combinazione modale CQC.
        'Viene costruita la matrice che contiene un coefficiente
        'Rgrec(m,n) per ogni coppia di frequenze Omega(m) e Omega(n)

        'input:
        '   Omega(),nMod  vettore delle pulsazioni e numero di modi
        '   zita          coefficiente di smorzamento (adimensionato)
        'output:
        '   Rgrec         coefficienti di correlazione modale

        Dim i, j As Integer
        Dim r, Num, Den As Double

        ' The matrix is nMod×nMod and symmetric in form. On the diagonal r = 1, so Num = 16·zita²
        ' = Den and the coefficient is exactly 1 whenever zita is nonzero.
        For j = 1 To nMod
            For i = 1 To nMod
                ' Example: zita = 0.05 and r = 0.5 give Num = 8·0.0025·1.5·0.3536 ≈ 0.01061 and
                ' Den = 0.5625 + 0.01125 = 0.57375, so the coefficient is ≈ 0.0185. Well-separated
                ' frequencies correlate weakly.
                r = Omega(j) / Omega(i)
                Num = 8 * zita ^ 2 * (1 + r) * r ^ 1.5
                Den = (1 - r ^ 2) ^ 2 + 4 * zita ^ 2 * r * (1 + r) ^ 2
                Rgrec(j, i) = Num / Den
            Next
        Next

    End Sub

    ' ............................ OutputModi3D ...................... '
    Sub OutputModi3D(ByRef Txt As Testo, ByRef SistInt As Boolean, ByRef PSZ As Integer, ByRef J As Integer,
                   ByRef EigVal() As Double, ByRef EigVet(,) As Double,
                   ByRef Periodo() As Double, ByRef Beta() As Double, ByRef Part() As Double,
                   ByRef MasMod() As Double, ByRef EnIso As Double, ByRef EnTot As Double,
                   ByRef Smorz As Double)


        Dim tt, UMis, Str As String

        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "ANALISI MODALE - modo" & J)
        AggiungiRiga(Txt, "")

        tt = NumFormat("T =##.#### s          ", Periodo(J)) &
             NumFormat("omega2 =#####.####         ", EigVal(J)) &
             NumFormat("p =####.####", Part(J))
        AggiungiRiga(Txt, tt)
        AggiungiRiga(Txt, NumFormat("Massa modale =#####.#### %", MasMod(J)))

        AggiungiRiga(Txt, "")
        ' The unit string labels the energies and depends only on whether the input is in SI
        ' units.
        If SistInt Then
            UMis = "kNm     "
        Else
            UMis = "tm      "
        End If
        ' A zero EnTot skips the whole energy line, which also avoids dividing by it in the ratio.
        If EnTot <> 0 Then
            tt = NumFormat("energia - isol. ##.####^^^^ ", EnIso) & UMis
            tt = tt & NumFormat("tot. ##.####^^^^ ", EnTot) & UMis
            AggiungiRiga(Txt, tt & NumFormat("rapporto ##.####", EnIso / EnTot))
            AggiungiRiga(Txt, "")
        End If

        tt = ""
        ' The damping text is only prefixed when Smorz is nonzero, but the spectral ordinate line
        ' is always written.
        If Smorz <> 0 Then tt = tt & NumFormat("smorzamento   ##.### %              ", Smorz)
        AggiungiRiga(Txt, tt & NumFormat("ordinata spettrale  beta =##.####       ", Beta(J)))

        AggiungiRiga(Txt, "")

        AggiungiRiga(Txt, "impalcato                deformata modale")
        AggiungiRiga(Txt, "                   Vx            Vy          rotaz.")
        AggiungiRiga(Txt, "")
        ' Floors are listed from the top (PSZ) down to 1, and each row picks the x, y and rotation
        ' components at offsets 0, PSZ and 2·PSZ of mode J.
        For k = PSZ To 1 Step -1
            Str = NumFormat("   ##          ", k) &
                  NumFormat("###.######    ", EigVet(k, J)) &
                  NumFormat("###.######    ", EigVet(k + PSZ, J)) &
                  NumFormat("###.######", EigVet(k + 2 * PSZ, J))
            AggiungiRiga(Txt, Str)
        Next

    End Sub

    ' ............................ Risposta .............................. '
    Function Risposta(ByRef T As Double, ByRef S As DatiSpettro) As Double
        ' valore dello spettro di risposta normalizzato:
        ' la funzione ritorna A(T)/g (se occorre A(T), basta moltiplicare per g)
        Risposta = 0

        ' Tabulated spectra are interpolated by Risposta2 and are returned without the Rmin floor
        ' applied to the coded spectra below.
        If S.TipoSpettro = 1 Then

            Risposta = Risposta2(T, S.nCop, S.Tsp, S.Asp)

        Else

            ' The branches are chosen by the first bound that T stays under, so T exactly equal to
            ' TB, TC, ... falls into the next branch. Example (type 3, soil A, Alfa 0.25, q 2): T
            ' = 0.8 gives 0.25·2.5/2·(0.4/0.8)^0.667 ≈ 0.197, above the floor 0.05.
            If T < S.TB Then
                Risposta = S.Alfa * S.S * (1 + (T / S.TB) * (S.Eta * S.Fo / S.q - 1))
            ElseIf T < S.TC Then
                Risposta = S.Alfa * S.Eta * S.S * S.Fo / S.q
            ElseIf T < S.TD Then
                Risposta = S.Alfa * S.Eta * S.S * S.Fo / S.q * (S.TC / T) ^ S.K1
            ElseIf T < S.TE Then
                Risposta = S.Alfa * S.Eta * S.S * S.Fo / S.q * (S.TC / S.TD) ^ S.K1 * (S.TD / T) ^ S.K2

            ElseIf T < S.TF Then

                ' The last two branches are only reached when T ≥ TE. InputSpettro reads TE and TF
                ' from the input only for type 9 and sets them to 1E+06 for every other type.
                Risposta = 0.9869604401089358 * S.Alfa * S.S * S.TC * S.TD / T ^ 2 *
                               (S.Fo * S.Eta + (1 - S.Fo * S.Eta) * (T - S.TE) / (S.TF - S.TE))
            Else
                Risposta = 0.9869604401089358 * S.Alfa * S.S * S.TC * S.TD / T ^ 2
            End If

            ' rispetta i minimi previsti dalla norma
            If Risposta < S.Rmin * S.Alfa Then Risposta = S.Rmin * S.Alfa

        End If

    End Function

    ' ............................ Risposta2 .............................. '
    ' risposta dello spettro di tipo 1 (cioè con coppie T-R)
    Function Risposta2(ByVal T As Double, ByVal nCop As Integer,
                       ByVal SpeT As Double(), ByVal SpeR As Double()) As Double

        Dim T1, R1, T2, R2 As Double
        Dim i As Integer
        ' i serves as a flag: it stays 0 unless some tabulated period above T was found, and then
        ' it becomes -1.
        i = 0
        ' The periods are assumed ascending, because the first SpeT(j) greater than T closes the
        ' interval. Example: pairs (0, 0.1), (0.5, 0.3), (2, 0.1) and T = 1 give 0.3 − 0.2·0.5/1.5
        ' ≈ 0.233.
        For j = 2 To nCop
            If T < SpeT(j) Then
                i = -1
                T1 = SpeT(j - 1)
                R1 = SpeR(j - 1)
                T2 = SpeT(j)
                R2 = SpeR(j)
                Exit For
            End If
        Next
        If i <> 0 Then
            Risposta2 = R1 + (R2 - R1) * (T - T1) / (T2 - T1)
        Else
            ' Periods at or beyond the last tabulated one, and any table with a single pair, keep
            ' the last ordinate constant.
            Risposta2 = SpeR(nCop)
        End If

    End Function


End Module
