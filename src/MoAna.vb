' Reads the seismic response-spectrum data from the input text into a DatiSpettro, echoes it, and
' prints it back in the report. The same record is later evaluated by Risposta. Tabulated,
' generalised EC8, EC8 1993, DM 1986, DM 2005 and DM 2008 spectra are each reduced to the same set
' of corner periods, exponents, amplifications and floor, with soil and topography coefficients
' for DM 2008 computed by Parametro_Ss and Parametro_Cc. Jacobi solves the generalised
' stiffness–mass eigenproblem by sweeps of plane rotations, CheckConverg decides when to stop
' sweeping, and OutputModi appends one plane-frame mode to the report. On any rejected input the
' readers set ER = 1 and return early, leaving the record partly filled.
Partial Module MoAna
    ''' <summary>
    ''' Used both for angle conversion (degrees × PiGr/180) and for periods T = 2·PiGr/ω.
    ''' </summary>
    Const PiGr As Double = 3.14159265358979

    ' ----------------------------- Procedure varie ----------------------------

    ' ............................ InputSpettro ............................. '
    Sub InputSpettro(ByRef tInp As Testo, ByRef tEco As Testo, ByVal PO As Boolean,
                     ByRef S As DatiSpettro, ByRef ER As Integer)

        ' j and k receive the 1-based positions returned by InStr when soil and topographic codes
        ' are matched; 0 means no match.
        Dim j, k As Short
        With S
            ' tipo di spettro
            .TipoSpettro = Val(PrelevaStringa(tInp, ER))
            AggiungiRiga(TxtEco, "'--- tipo di spettro " & S.TipoSpettro)


            ' dati relativi allo spettro
            If PO And Not (S.TipoSpettro = 1 Or S.TipoSpettro = 2 Or
                           S.TipoSpettro = 8 Or S.TipoSpettro = 9) Then
                MsgBox("Esecuzione interrotta: tipo di spettro non accettato " &
                       "per analisi pushover",
                       Buttons:=MsgBoxStyle.Exclamation,
                       Title:="Errore durante la lettura dei dati")
                ER = 1
                Exit Sub
            End If

            Select Case S.TipoSpettro

                Case 1 ' spettro di risposta assegnato con coppie T-R

                    ' The third argument tells EcoDati whether ER is nonzero after the preceding
                    ' reads.
                    EcoDati(tEco, "'--- spettro di risposta assegnato con coppie T-R", ER <> 0)

                    ' legge numero di coppie T-R
                    .nCop = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- numero coppie = " & S.nCop, ER <> 0)
                    ' A table needs at least one pair, because Risposta2 falls back on SpeR(nCop).
                    If S.nCop < 1 Then
                        MsgBox("Esecuzione interrotta: " &
                               "numero di coppie T-R non ammissibile",
                               Buttons:=MsgBoxStyle.Exclamation,
                               Title:="Errore durante la lettura dei dati")
                        ER = 1
                        Exit Sub
                    End If

                    ' The arrays are sized nCop + 1 and used from index 1; index 0 stays unused.
                    ReDim S.Tsp(S.nCop)
                    ReDim S.Asp(S.nCop)
                    For j = 1 To S.nCop
                        S.Tsp(j) = Val(PrelevaStringa(tInp, ER))
                        S.Asp(j) = Val(PrelevaStringa(tInp, ER))
                        EcoDati(tEco, "'--- T = " & S.Tsp(j) & "     R = " & S.Asp(j), ER <> 0)
                    Next

                Case 2 ' spettro di progetto EC8 generalizzato

                    EcoDati(tEco, "'--- spettro tipo EC8 generalizzato", ER <> 0)

                    .Alfa = Val(PrelevaStringa(tInp, ER))
                    .q = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- alfa = " & S.Alfa & "     q = " & S.q, ER <> 0)

                    .S = Val(PrelevaStringa(tInp, ER))
                    .Fo = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- S = " & S.S & "     beta0 = " & S.Fo, ER <> 0)

                    .TB = Val(PrelevaStringa(tInp, ER))
                    .TC = Val(PrelevaStringa(tInp, ER))
                    .TD = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- periodi    TB = " & S.TB & "     TC = " & S.TC & "     TD = " & S.TD, ER <> 0)

                    .K1 = Val(PrelevaStringa(tInp, ER))
                    .K2 = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- esponenti  k1 = " & S.K1 & "     k2 = " & S.K2, ER <> 0)

                    .Rmin = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- R minimo = " & S.Rmin, ER <> 0)

                    .Smorz = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- smorzamento del telaio = " & S.Smorz & " %", ER <> 0)

                    ' Setting TE and TF far beyond any realistic period keeps Risposta out of its
                    ' two long-period branches for this type.
                    S.TE = 1.0E+06
                    S.TF = 1.0E+06

                    ' The damping correction never drops below 0.7. Example: Smorz = 5 gives
                    ' sqrt(7/7) = 1 and Smorz = 10 gives sqrt(7/12) ≈ 0.764.
                    S.Eta = Math.Sqrt(7 / (2 + S.Smorz))
                    If S.Eta < 0.7 Then S.Eta = 0.7

                    ' For pushover the generalised spectrum must be elastic, so any behaviour
                    ' factor other than 1 stops the reading.
                    If PO And Not (S.q = 1) Then
                        MsgBox("Esecuzione interrotta: " &
                               "per la pushover occorre indicare q=1",
                               Buttons:=MsgBoxStyle.Exclamation,
                               Title:="Errore durante la lettura dei dati")
                        ER = 1
                        Exit Sub
                    End If

                Case 3 ' spettro di progetto delle norme EC8 ottobre 1993


                    EcoDati(tEco, "'--- EC8 (ottobre 1993) - spettro di progetto", ER <> 0)

                    .Alfa = Val(PrelevaStringa(tInp, ER))
                    .q = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- alfa = " & S.Alfa & "     q = " & S.q, ER <> 0)

                    .Suolo = UCase$(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- tipo di suolo: " & .Suolo, ER <> 0)
                    ' Only the first letter of the uppercased soil code is tested, and its
                    ' position in "ABC" picks one of the three fixed parameter sets below.
                    j = InStr("ABC", Left$(S.Suolo, 1), vbBinaryCompare)
                    If j = 0 Then
                        MsgBox("Esecuzione interrotta: il tipo di suolo """ & S.Suolo & """" &
                               " non è ammissibile",
                               Buttons:=MsgBoxStyle.Exclamation,
                               Title:="Errore durante la lettura dei dati")
                        ER = 1
                        ' Exit Select leads straight to End Select, and nothing follows it, so
                        ' this has the same effect as leaving the routine with ER = 1.
                        Exit Select
                    End If

                    If j = 1 Then
                        S.S = 1
                        S.TB = 0.1
                        S.TC = 0.4
                    ElseIf j = 2 Then
                        S.S = 1
                        S.TB = 0.15
                        S.TC = 0.6
                    Else
                        S.S = 0.9
                        S.TB = 0.2
                        S.TC = 0.8
                    End If
                    S.Fo = 2.5
                    S.Eta = 1
                    S.TD = 3
                    S.K1 = 0.6666667
                    S.K2 = 1.6666667
                    S.Rmin = 0.2
                    S.TE = 1.0E+06
                    S.TF = 1.0E+06

                Case 4 ' spettro di progetto della vecchia norma italiana (DM86)

                    EcoDati(tEco, "'--- DM 1986 - spettro di progetto", ER <> 0)

                    .CoeffS = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- grado di sismicita' S = " & S.CoeffS, ER <> 0)
                    .S = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- coefficiente di fondazione epsilon = " & S.S, ER <> 0)
                    .Beta = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- coefficiente di struttura beta = " & S.Beta, ER <> 0)
                    .I = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- coefficiente di destinazione I = " & S.I, ER <> 0)

                    ' The seismicity degree maps to an acceleration fraction. Example: CoeffS = 12
                    ' gives Alfa = 0.10.
                    S.Alfa = (S.CoeffS - 2) / 100
                    S.q = 1
                    S.Eta = 1
                    S.Fo = S.Beta * S.I
                    ' With TB = 0 the rising branch of Risposta is never used for positive
                    ' periods. The plateau lasts up to 0.8 s and then decays with exponent 2/3 up
                    ' to TD = 100 s.
                    S.TB = 0
                    S.TC = 0.8
                    S.TD = 100
                    S.K1 = 0.6666667
                    S.K2 = 1.6666667
                    S.Rmin = 0
                    S.TE = 1.0E+06
                    S.TF = 1.0E+06

                Case 5 ' spettro di progetto per SLU secondo DM 2005

                    EcoDati(tEco, "'--- DM 2005 - spettro di progetto per stato limite ultimo", ER <> 0)

                    .Alfa = Val(PrelevaStringa(tInp, ER))
                    .q = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- ag = " & S.Alfa & "     q = " & S.q, ER <> 0)

                    .Suolo = UCase$(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- tipo di suolo: " & .Suolo, ER <> 0)
                    j = InStr("ABCDE", Left$(S.Suolo, 1), vbBinaryCompare)
                    Select Case j
                        Case 0
                            MsgBox("Esecuzione interrotta: il tipo di suolo """ & S.Suolo & """" &
                                   " non è ammissibile",
                                   Buttons:=MsgBoxStyle.Exclamation,
                                   Title:="Errore durante la lettura dei dati")
                            ER = 1
                            Exit Sub
                        Case 1
                            S.S = 1
                            S.TB = 0.15
                            S.TC = 0.4
                        ' Soils B, C and E share one parameter set, and D has its own.
                        Case 2, 3, 5
                            S.S = 1.25
                            S.TB = 0.15
                            S.TC = 0.5
                        Case 4
                            S.S = 1.35
                            S.TB = 0.2
                            S.TC = 0.8
                    End Select
                    S.Fo = 2.5
                    S.Eta = 1
                    S.TD = 2
                    S.TE = 1.0E+06
                    S.TF = 1.0E+06
                    S.K1 = 1.0#
                    S.K2 = 2.0#
                    S.Rmin = 0.2

                Case 6 ' spettro di progetto per SLD secondo DM 2005

                    EcoDati(tEco, "'--- DM 2005 - spettro per stato limite di danno", ER <> 0)

                    .Alfa = Val(PrelevaStringa(tInp, ER))
                    .Smorz = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- ag = " & S.Alfa & "     smorzamento = " & S.Smorz, ER <> 0)

                    .Suolo = UCase$(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- tipo di suolo: " & .Suolo, ER <> 0)
                    j = InStr("ABCDE", Left$(S.Suolo, 1), vbBinaryCompare)
                    Select Case j
                        Case 0
                            MsgBox("Esecuzione interrotta: il tipo di suolo """ & S.Suolo & """" &
                                   " non è ammissibile",
                                   Buttons:=MsgBoxStyle.Exclamation,
                                   Title:="Errore durante la lettura dei dati")
                            ER = 1
                            Exit Sub
                        Case 1
                            S.S = 1.0#
                            S.TB = 0.05
                            S.TC = 0.25
                        Case 2, 3, 5
                            S.S = 1.5
                            S.TB = 0.05
                            S.TC = 0.25
                        Case 4
                            S.S = 1.8
                            S.TB = 0.1
                            S.TC = 0.3
                    End Select
                    ' Here the damping factor has no lower bound. Example: Smorz = 5 gives 1 and
                    ' Smorz = 15 gives ≈ 0.707.
                    S.Eta = Math.Sqrt(10 / (5 + S.Smorz))
                    S.q = 1
                    S.Fo = 2.5
                    S.TD = 2.0#
                    S.TE = 1.0E+06
                    S.TF = 1.0E+06
                    S.K1 = 1.0
                    S.K2 = 2.0
                    S.Rmin = 0.0#

                Case 7 ' spettro di progetto per SLU secondo DM 2008

                    EcoDati(tEco, "'--- DM 2008 - spettro di progetto per stato limite ultimo", ER <> 0)

                    .Alfa = Val(PrelevaStringa(tInp, ER))
                    .Fo = Val(PrelevaStringa(tInp, ER))
                    .TC_star = Val(PrelevaStringa(tInp, ER))
                    .q = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- ag = " & S.Alfa & "     Fo = " & S.Fo &
                            "     TC* = " & S.TC_star & "     q = " & S.q, ER <> 0)

                    .Suolo = UCase$(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- tipo di suolo: """ & S.Suolo & """", ER <> 0)
                    ' The soil position is kept in k because j is reused just below for the
                    ' topographic category.
                    k = InStr("ABCDE", Left$(S.Suolo, 1), vbBinaryCompare)

                    .CatTop = UCase$(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- categoria topografica: """ & S.CatTop & """", ER <> 0)
                    ' A topographic code must start with "T", and only its last character is
                    ' matched against "1234".
                    If Left$(S.CatTop, 1) <> "T" Then
                        j = 0
                    Else
                        j = InStr("1234", Right$(S.CatTop, 1), vbBinaryCompare)
                    End If

                    If k = 0 Then
                        MsgBox("Esecuzione interrotta: il tipo di suolo """ & S.Suolo & """" &
                               " non è ammissibile",
                               Buttons:=MsgBoxStyle.Exclamation,
                               Title:="Errore durante la lettura dei dati")
                        ER = 1
                        Exit Sub
                    ElseIf j = 0 Then
                        MsgBox("Esecuzione interrotta: la categoria topografica """ & S.CatTop & """" &
                               " non è ammissibile",
                               Buttons:=MsgBoxStyle.Exclamation,
                               Title:="Errore durante la lettura dei dati")
                        ER = 1
                        Exit Sub
                    End If

                    ' Parametro_Ss and Parametro_Cc compare the whole uppercased soil string with
                    ' "A".."E", so only a one-letter code yields a nonzero coefficient.
                    S.S = Parametro_Ss(S.Suolo, S.Alfa, S.Fo)
                    ' Topographic amplification: category 1 leaves S unchanged, categories 2 and 3
                    ' multiply it by 1.2, and category 4 by 1.4.
                    If j = 2 Or j = 3 Then
                        S.S = S.S * 1.2
                    ElseIf j = 4 Then
                        S.S = S.S * 1.4
                    End If

                    S.Smorz = 0
                    S.Eta = 1
                    ' Example: soil A with TC* = 0.3 gives Cc = 1, TC = 0.3 s and TB = 0.1 s. With
                    ' ag = 0.2 the corner TD = 4·0.2 + 1.6 = 2.4 s.
                    S.TC = S.TC_star * Parametro_Cc(S.Suolo, S.TC_star)
                    S.TB = S.TC / 3
                    S.TD = 4.0 * S.Alfa + 1.6
                    S.TE = 1.0E+06
                    S.TF = 1.0E+06
                    S.K1 = 1.0
                    S.K2 = 2.0
                    S.Rmin = 0.2
                    If PO And Not (S.q = 1) Then
                        MsgBox("Esecuzione interrotta: " &
                               "per la pushover occorre indicare q=1",
                               Buttons:=MsgBoxStyle.Exclamation,
                               Title:="Errore durante la lettura dei dati")
                        ER = 1
                        Exit Sub
                    End If

                Case 8 ' spettro di progetto per SLD secondo DM 2008

                    EcoDati(tEco, "'--- DM 2008 - spettro di progetto per stato limite di danno", ER <> 0)

                    .Alfa = Val(PrelevaStringa(tInp, ER))
                    .Fo = Val(PrelevaStringa(tInp, ER))
                    .TC_star = Val(PrelevaStringa(tInp, ER))
                    .Smorz = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- ag = " & S.Alfa & "     Fo = " & S.Fo &
                            "     TC* = " & S.TC_star & "     smorz = " & S.Smorz & " %", ER <> 0)

                    .Suolo = UCase$(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- tipo di suolo: """ & S.Suolo & """", ER <> 0)
                    k = InStr("ABCDE", Left$(S.Suolo, 1), vbBinaryCompare)

                    .CatTop = UCase$(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- categoria topografica: """ & S.CatTop & """", ER <> 0)
                    If Left(S.CatTop, 1) <> "T" Then
                        j = 0
                    Else
                        j = InStr("1234", Right(S.CatTop, 1), vbBinaryCompare)
                    End If

                    If k = 0 Then
                        MsgBox("Esecuzione interrotta: il tipo di suolo """ & S.Suolo & """" &
                               " non è ammissibile",
                               Buttons:=MsgBoxStyle.Exclamation,
                               Title:="Errore durante la lettura dei dati")
                        ER = 1
                        Exit Sub
                    ElseIf j = 0 Then
                        MsgBox("Esecuzione interrotta: la categoria topografica """ & S.CatTop & """" &
                               " non è ammissibile",
                               Buttons:=MsgBoxStyle.Exclamation,
                               Title:="Errore durante la lettura dei dati")
                        ER = 1
                        Exit Sub
                    End If

                    S.S = Parametro_Ss(S.Suolo, S.Alfa, S.Fo)

                    If j = 2 Or j = 3 Then
                        S.S = S.S * 1.2
                    ElseIf j = 4 Then
                        S.S = S.S * 1.4
                    End If

                    S.q = 1
                    ' The damping factor is floored at 0.55. Example: Smorz = 10 gives sqrt(10/15)
                    ' ≈ 0.816.
                    S.Eta = Math.Sqrt(10 / (5 + S.Smorz))
                    If S.Eta < 0.55 Then S.Eta = 0.55

                    S.TC = S.TC_star * Parametro_Cc(S.Suolo, S.TC_star)
                    S.TB = S.TC / 3
                    S.TD = 4.0 * S.Alfa + 1.6
                    S.TE = 1.0E+06
                    S.TF = 1.0E+06
                    S.K1 = 1.0
                    S.K2 = 2.0
                    S.Rmin = 0.0#

                Case 9 ' spettro di progetto della norma EC8 (2005) esteso
                    ' anche alle strutture flessibili

                    EcoDati(tEco, "'--- spettro elastico tipo EC8 (2005) esteso ad alti periodi", ER <> 0)

                    .Alfa = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- alfa = " & S.Alfa, ER <> 0)

                    .S = Val(PrelevaStringa(tInp, ER))
                    .Fo = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- S = " & S.S & "     Fo = " & S.Fo, ER <> 0)

                    .TB = Val(PrelevaStringa(tInp, ER))
                    .TC = Val(PrelevaStringa(tInp, ER))
                    .TD = Val(PrelevaStringa(tInp, ER))
                    ' This is the only type that reads TE and TF from the input, so only here can
                    ' Risposta reach its long-period branches.
                    .TE = Val(PrelevaStringa(tInp, ER))
                    .TF = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- periodi    TB = " & S.TB & "     TC = " & S.TC & "     TD = " & S.TD & "     TE = " & S.TE & "     TF = " & S.TF, ER <> 0)

                    .Smorz = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- smorzamento del telaio = " & S.Smorz & " %", ER <> 0)

                    S.q = 1
                    S.K1 = 1.0
                    S.K2 = 2.0
                    S.Rmin = 0.0

                    ' The same damping correction and 0.55 floor as the DM 2008 damage-limit
                    ' spectrum.
                    S.Eta = Math.Sqrt(10 / (5 + S.Smorz))
                    If S.Eta < 0.55 Then S.Eta = 0.55

                    If PO And Not (S.q = 1) Then
                        MsgBox("Esecuzione interrotta: " &
                               "per la pushover occorre indicare q=1",
                               Buttons:=MsgBoxStyle.Exclamation,
                               Title:="Errore durante la lettura dei dati")
                        ER = 1
                        Exit Sub
                    End If

                Case Else

                    MsgBox("Esecuzione interrotta: " &
                           "il tipo di spettro " & S.TipoSpettro & " non è ammissibile",
                           Buttons:=MsgBoxStyle.Exclamation,
                           Title:="Errore durante la lettura dei dati")
                    ER = 1
                    Exit Sub

            End Select
        End With
    End Sub

    ' ............................ OutputSpettro ............................. '
    Sub OutputSpettro(ByRef Txt As Testo, ByVal S As DatiSpettro)

        Dim i As Short

        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        ' Only the parameters relevant to each type are printed, and Fo is labelled beta0, molt or
        ' Fo depending on the code. A type outside 1..9 prints just the two blank lines.
        Select Case S.TipoSpettro

            Case 1

                AggiungiRiga(Txt, "SPETTRO DI RISPOSTA DEFINITO CON COPPIE T-R")
                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, "  T (s)   R (a meno di g)")
                AggiungiRiga(Txt, "")
                ' The table is printed in stored order, from index 1 to nCop.
                For i = 1 To S.nCop
                    AggiungiRiga(Txt, NumFormat("###.###     ", S.Tsp(i)) &
                                 NumFormat("##.####", S.Asp(i)))
                Next

            Case 2
                AggiungiRiga(Txt, "SPETTRO TIPO EC8 GENERALIZZATO")
                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("alfa =##.### g           ", S.Alfa) &
                             NumFormat("q =##.##", S.q))

                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("s =##.###         ", S.S) &
                             NumFormat("beta0 =##.##", S.Fo))

                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("TB =##.## s       ", S.TB) &
                             NumFormat("TC =##.## s       ", S.TC) &
                             NumFormat("TD =##.## s", S.TD))

                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("k1 =##.######     ", S.K1) &
                             NumFormat("k2 =##.######     ", S.K2) &
                             NumFormat("Rmin =##.###", S.Rmin))

                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("smorzamento del telaio =###.## %", S.Smorz))

            Case 3
                AggiungiRiga(Txt, "SPETTRO DI PROGETTO DELL'EC8 (1993)")
                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, "suolo """ & S.Suolo & """" &
                             NumFormat("           alfa =##.### g           ", S.Alfa) &
                             NumFormat("q =##.##", S.q))

                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("s =##.###         ", S.S) &
                             NumFormat("beta0 =##.##", S.Fo))

                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("TB =##.## s       ", S.TB) &
                             NumFormat("TC =##.## s       ", S.TC) &
                             NumFormat("TD =##.## s", S.TD))

                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("kd1 =##.######    ", S.K1) &
                             NumFormat("kd2 =##.######    ", S.K2) &
                             NumFormat("Rmin =##.###", S.Rmin))

            Case 4
                AggiungiRiga(Txt, "SPETTRO DI PROGETTO DELLA NORMA ITALIANA (DM 86)")
                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("grado di sismicita'  S =###", S.CoeffS))
                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("epsilon =##.##     ", S.S) &
                             NumFormat("beta =##.##     ", S.Beta) &
                             NumFormat("I =##.##", S.I))

            Case 5
                AggiungiRiga(Txt, "SPETTRO DI PROGETTO PER SLU, DM 2005")
                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("ag =##.### g           ", S.Alfa) &
                             NumFormat("q =##.##", S.q))
                AggiungiRiga(Txt, "suolo = """ & S.Suolo & """")

                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("s =##.###         ", S.S) &
                             NumFormat("molt =##.##", S.Fo))

                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("TB =##.## s       ", S.TB) &
                             NumFormat("TC =##.## s       ", S.TC) &
                             NumFormat("TD =##.## s", S.TD))

                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("esp1 =##.######     ", S.K1) &
                             NumFormat("esp2 =##.######     ", S.K2) &
                             NumFormat("Rmin =##.###", S.Rmin))

            Case 6
                AggiungiRiga(Txt, "SPETTRO PER SLD, DM 2005")
                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("ag =##.### g           ", S.Alfa) &
                             NumFormat("smorzamento del telaio =###.## %", S.Smorz))
                AggiungiRiga(Txt, "suolo = """ & S.Suolo & """")

                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("s =##.###         ", S.S) &
                             NumFormat("molt =##.##", S.Fo))

                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("TB =##.## s       ", S.TB) &
                             NumFormat("TC =##.## s       ", S.TC) &
                             NumFormat("TD =##.## s", S.TD))

                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("esp1 =##.######     ", S.K1) &
                             NumFormat("esp2 =##.######     ", S.K2) &
                             NumFormat("Rmin =##.###", S.Rmin))

            Case 7
                AggiungiRiga(Txt, "SPETTRO DI PROGETTO PER SLU, DM 2008")
                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("ag =##.### g           ", S.Alfa) &
                             NumFormat("q =##.##", S.q))
                AggiungiRiga(Txt, "suolo = """ & S.Suolo & """" &
                             "    categoria topografica = """ & S.CatTop & """")
                AggiungiRiga(Txt, NumFormat("Fo =##.###         ", S.Fo) &
                             NumFormat("TC* =##.###", S.TC_star))
                AggiungiRiga(Txt, "dati derivati:")
                AggiungiRiga(Txt, NumFormat("s =##.###         ", S.S))
                AggiungiRiga(Txt, NumFormat("TB =##.## s       ", S.TB) &
                             NumFormat("TC =##.## s       ", S.TC) &
                             NumFormat("TD =##.## s", S.TD))

            Case 8
                AggiungiRiga(Txt, "SPETTRO ELASTICO PER SLD, DM 2008")
                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("ag =##.### g           ", S.Alfa) &
                             NumFormat("smorzamento del telaio =###.## %", S.Smorz))
                AggiungiRiga(Txt, "suolo = """ & S.Suolo & """" &
                             "    categoria topografica = """ & S.CatTop & """")
                AggiungiRiga(Txt, NumFormat("Fo =##.###         ", S.Fo) &
                             NumFormat("TC* =##.###", S.TC_star))
                AggiungiRiga(Txt, "dati derivati:")
                AggiungiRiga(Txt, NumFormat("s =##.###         ", S.S))
                AggiungiRiga(Txt, NumFormat("TB =##.## s       ", S.TB) &
                             NumFormat("TC =##.## s       ", S.TC) &
                             NumFormat("TD =##.## s", S.TD))

            Case 9
                AggiungiRiga(Txt, "SPETTRO ELASTICO TIPO EC8 (2005) ESTESO AD ALTI PERIODI")
                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("alfa =##.### g           ", S.Alfa))

                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("s =##.###         ", S.S) &
                             NumFormat("Fo =##.##", S.Fo))

                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("TB =##.## s       ", S.TB) &
                             NumFormat("TC =##.## s       ", S.TC) &
                             NumFormat("TD =##.## s", S.TD))

                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("TE =##.######     ", S.TE) &
                             NumFormat("TF =##.######     ", S.TF))

                AggiungiRiga(Txt, "")
                AggiungiRiga(Txt, NumFormat("smorzamento del telaio =###.## %", S.Smorz))

        End Select
    End Sub


    ' ........................... Parametro_Ss .............................. '
    '    Determinazione del coefficiente di amplificazione stratigrafica SS
    Private Function Parametro_Ss(ByVal suolo As String, ByVal ag As Double, ByVal Fo As Double) As Double

        ' Each soil class is a straight line in Fo·ag clamped to a band. Example: soil B with Fo =
        ' 2.5 and ag = 0.3 gives 1.4 − 0.3 = 1.1, inside [1.0, 1.2]. A code matching no case
        ' returns 0.
        Select Case suolo
            Case "A"
                Parametro_Ss = 1.0
            Case "B"
                Parametro_Ss = 1.4 - 0.4 * Fo * ag
                If Parametro_Ss < 1.0 Then Parametro_Ss = 1.0
                If Parametro_Ss > 1.2 Then Parametro_Ss = 1.2
            Case "C"
                Parametro_Ss = 1.7 - 0.6 * Fo * ag
                If Parametro_Ss < 1.0 Then Parametro_Ss = 1.0
                If Parametro_Ss > 1.5 Then Parametro_Ss = 1.5
            Case "D"
                Parametro_Ss = 2.4 - 1.5 * Fo * ag
                If Parametro_Ss < 0.9 Then Parametro_Ss = 0.9
                If Parametro_Ss > 1.8 Then Parametro_Ss = 1.8
            Case "E"
                Parametro_Ss = 2.0 - 1.1 * Fo * ag
                If Parametro_Ss < 1.0 Then Parametro_Ss = 1.0
                If Parametro_Ss > 1.6 Then Parametro_Ss = 1.6
        End Select
    End Function

    ' ........................... Parametro_Cc .............................. '
    '    Determinazione del coefficiente Cc in funzione del tipo di suolo
    Private Function Parametro_Cc(ByVal suolo As String, ByVal TC_star As Double) As Double

        ' Cc grows as TC* shrinks because of the negative exponents. Example: soil C with TC* =
        ' 0.3 gives 1.05·0.3^−0.33 ≈ 1.56. A code matching no case returns 0.
        Select Case suolo
            Case "A"
                Parametro_Cc = 1
            Case "B"
                Parametro_Cc = 1.1 * TC_star ^ (-0.2)
            Case "C"
                Parametro_Cc = 1.05 * TC_star ^ (-0.33)
            Case "D"
                Parametro_Cc = 1.25 * TC_star ^ (-0.5)
            Case "E"
                Parametro_Cc = 1.15 * TC_star ^ (-0.4)
        End Select
    End Function

    ' ................................ JACOBI ................................ '
    Sub Jacobi(ByRef Rig(,) As Double, ByRef Mas(,) As Double, ByRef N As Integer,
               ByRef RTol As Double, ByRef ItMax As Integer, ByRef F As Integer,
               ByRef EigVet(,) As Double, ByRef EigVal() As Double, ByRef ErCod As Integer)
        ' Calcola autovettori ed autovalori del problema generalizzato
        ' mediante la procedura di Jacobi.
        '
        ' Input:     Rig, Mas     matrice di rigidezza e matrice di massa
        '            N            numero di gradi di libertà
        '            RTol         tolleranza relativa (1E-12 se nulla)
        '            ItMax        massimo numero di iterazioni (15 se nullo)
        '            F            numero del file per il resoconto delle iterazioni
        '                         (nessun resoconto se F=0)
        '
        ' Output   : EigVet(,), EigVal()  autovettori e autovalori, ordinati per
        '                                 valore crescente dell'autovalore
        '            ErCod: =0   nessun errore
        '                   =2   matrice(i) non definita(e) positiva(e)
        '                   >0   altri errori da DuplicaMat
        '
        ' Riferimenti:
        '   Press, Flannery, Teukolsky, Vetterling 'Numerical Recipes',
        '   Cambridge University Press, 1986

        If ItMax = 0 Then ItMax = 15
        ' RTol and ItMax are ByRef, so when the caller passes variables holding 0, those variables
        ' come back holding the defaults.
        If RTol = 0 Then RTol = 1.0E-12

        ' gestione iniziale
        Dim KK(N, N), MM(N, N) As Double
        Dim TempEig(N, N) As Double
        Dim TempVal(N) As Double
        Dim NewVal(N) As Double

        ' The rotations below write only KK and MM, and the upper triangle is what they maintain.
        DuplicaMat(Rig, KK, ErCod)
        If ErCod > 0 Then Exit Sub
        DuplicaMat(Mas, MM, ErCod)
        If ErCod > 0 Then Exit Sub

        ' controllo che le matrici siano definite positive
        Dim I As Integer
        ' Every diagonal term must be positive both for the initial ratios and for the coupling
        ' ratios, which divide by products of diagonals.
        For I = 1 To N
            If KK(I, I) <= 0 Or MM(I, I) <= 0 Then
                ErCod = 2
                Exit Sub
            End If
        Next

        ' inizializzo autovalori e matrice autovettori
        For I = 1 To N
            ' The starting eigenvalue estimates are the diagonal ratios k_ii/m_ii. TempVal keeps
            ' the previous sweep's values for the convergence test, and TempEig starts as the
            ' identity and accumulates the rotations.
            TempVal(I) = KK(I, I) / MM(I, I)
            NewVal(I) = TempVal(I)
        Next
        For I = 1 To N
            TempEig(I, I) = 1.0#
        Next

        ' caso di un solo grado di libertà
        If N = 1 Then
            ' With one degree of freedom there is nothing to rotate, and ω² = k/m directly. The
            ' vector is mass-normalised as in the general case below.
            EigVal(1) = NewVal(1)
            EigVet(1, 1) = TempEig(1, 1) / Math.Sqrt(MM(1, 1))
            Exit Sub
        End If

        ' AVVIO PROCEDURA ITERATIVA
        Dim SP, SM, AO, G As Double ' radici e coefficienti di rotazione
        Dim SE, SD, TK, TM As Double ' valori provvisori durante l'aggiornamento
        Dim AA, BB, CC As Double ' coefficienti dell'equazione per la rotazione
        Dim XX As Double ' radice scelta
        Dim VetM, VetK As Double ' componenti provvisorie degli autovettori
        Dim M, K As Integer ' indici delle matrici
        Dim NColpi As Integer ' contatore numero iterazioni
        Dim Converg As Integer

        ' Each pass of the loop is one sweep over all pairs M < K. Because NColpi is tested after
        ' being incremented, at most ItMax + 1 sweeps run (16 with the default). Reaching that
        ' limit sets no error code; the current estimates are returned.
        NColpi = 0
        Do
            NColpi = NColpi + 1

            ' stampa su file dell'avanzamento della procedura
            If F <> 0 Then PrintLine(F, "Procedura Jacobi - iterazione" & NColpi)

            ' soglia di azzeramento per l'iterazione corrente
            Dim rtol_2n As Double
            Dim TempSquad1, TempSquad2 As Double
            ' The threshold tightens by a factor 1E-4 per sweep (1E-4, 1E-8, 1E-12, ...), so early
            ' sweeps only rotate strongly coupled pairs.
            rtol_2n = Math.Pow(0.01, 2 * NColpi)


            For M = 1 To N - 1

                ' scansione dei coefficienti al di fuori della diagonale
                For K = M + 1 To N

                    ' Coupling is measured scale-free as the squared off-diagonal term divided by
                    ' the product of its two diagonals, separately for stiffness and mass. A pair
                    ' is rotated if either ratio reaches the threshold.
                    TempSquad1 = Math.Pow(KK(M, K), 2.0) / (KK(M, M) * KK(K, K))
                    TempSquad2 = Math.Pow(MM(M, K), 2.0) / (MM(M, M) * MM(K, K))

                    If (TempSquad1 >= rtol_2n) Or (TempSquad2 >= rtol_2n) Then

                        ' il coefficiente va annullato: calcolo della rotazione

                        BB = KK(K, K) * MM(M, K) - MM(K, K) * KK(M, K)
                        ' These are the coefficients of the quadratic whose roots give the two
                        ' rotation factors that zero KK(M,K) and MM(M,K) at the same time.
                        AA = KK(M, M) * MM(M, K) - MM(M, M) * KK(M, K)
                        CC = KK(M, M) * MM(K, K) - KK(K, K) * MM(M, M)


                        ' determina le radici
                        Dim RadiceQuad As Double
                        RadiceQuad = ((Math.Pow(CC, 2.0)) / 4) + (BB * AA)


                        ' A negative discriminant means no real rotation exists for this pair, and
                        ' it is reported with the same code as a non-positive-definite matrix.
                        If RadiceQuad < 0 Then
                            ' matrice mal condizionata
                            ErCod = 2
                            Exit Sub

                        End If

                        Dim RadiceQuadRADQ As Double
                        RadiceQuadRADQ = Math.Sqrt(RadiceQuad)

                        SP = (CC / 2) + (RadiceQuadRADQ)
                        SM = (CC / 2) - (RadiceQuadRADQ)


                        ' sceglie la radice di modulo maggiore
                        XX = SP
                        ' Using the root of larger modulus keeps the denominator of G and AO as
                        ' far from zero as possible.
                        If Math.Abs(SM) > Math.Abs(SP) Then XX = SM

                        ' caso di denominatore nullo
                        If XX = 0 Then
                            ' Both roots are zero only when CC = 0 and the discriminant is 0. The
                            ' fallback then rotates only column K into M, scaled by the stiffness
                            ' terms.
                            G = 0.0#
                            AO = -KK(M, K) / KK(K, K)
                        Else
                            G = BB / XX
                            AO = -AA / XX
                        End If


                        ' aggiornamento delle righe e colonne M e K
                        If N <> 2 Then
                            If (M - 1) >= 1 Then
                                For I = 1 To M - 1
                                    SE = KK(I, M)
                                    SD = MM(I, M)
                                    TK = KK(I, K)
                                    TM = MM(I, K)
                                    KK(I, M) = SE + (AO * TK)
                                    MM(I, M) = SD + (AO * TM)
                                    KK(I, K) = TK + (G * SE)
                                    MM(I, K) = TM + (G * SD)
                                Next
                            End If

                            If (K + 1) <= N Then
                                For I = K + 1 To N
                                    SE = KK(M, I)
                                    SD = MM(M, I)
                                    TK = KK(K, I)
                                    TM = MM(K, I)
                                    KK(M, I) = SE + (AO * TK)
                                    MM(M, I) = SD + (AO * TM)
                                    KK(K, I) = TK + (G * SE)
                                    MM(K, I) = TM + (G * SD)
                                Next
                            End If

                            If (M + 1) <= (K - 1) Then
                                For I = M + 1 To K - 1
                                    SE = KK(M, I)
                                    SD = MM(M, I)
                                    TK = KK(I, K)
                                    TM = MM(I, K)
                                    KK(M, I) = SE + (AO * TK)
                                    MM(M, I) = SD + (AO * TM)
                                    KK(I, K) = TK + (G * SE)
                                    MM(I, K) = TM + (G * SD)
                                Next
                            End If
                        End If

                        ' aggiornamento dei coefficienti diagonali (K,K) e (M,M)
                        ' e annullamento del coefficiente (M,K)
                        TK = KK(K, K)
                        TM = MM(K, K)
                        ' The order matters. KK(K,K) is updated while KK(M,M) is still the old
                        ' value, KK(M,M) then uses the saved old KK(K,K) in TK, and KK(M,K) is
                        ' read by both formulas before it is zeroed.
                        KK(K, K) = TK + (2 * G * KK(M, K)) + (Math.Pow(G, 2.0) * KK(M, M))
                        MM(K, K) = TM + (2 * G * MM(M, K)) + (Math.Pow(G, 2.0) * MM(M, M))
                        KK(M, M) = KK(M, M) + (2 * AO * KK(M, K)) + (Math.Pow(AO, 2.0) * TK)
                        MM(M, M) = MM(M, M) + (2 * AO * MM(M, K)) + (Math.Pow(AO, 2.0) * TM)
                        ' A later rotation of another pair can make this term nonzero again, which
                        ' is why sweeps repeat until CheckConverg also sees small off-diagonal
                        ' terms.
                        KK(M, K) = 0.0#
                        MM(M, K) = 0.0#

                        ' aggiornamento degli autovettori
                        For I = 1 To N
                            ' Columns M and K of TempEig receive the same combination, so TempEig
                            ' remains the product of all rotations applied so far.
                            VetM = TempEig(I, M)
                            VetK = TempEig(I, K)
                            TempEig(I, M) = VetM + (AO * VetK)
                            TempEig(I, K) = VetK + (G * VetM)
                        Next
                    End If
                Next
            Next


            ' nuovi autovalori
            For I = 1 To N
                ' A diagonal term that turns non-positive during the sweeps stops the solution
                ' with code 2 instead of producing a negative or infinite eigenvalue.
                If KK(I, I) <= 0 Or MM(I, I) <= 0 Then
                    ErCod = 2
                    Exit Sub
                End If
                NewVal(I) = KK(I, I) / MM(I, I)
            Next

            If F <> 0 Then
                PrintLine(F, "I correnti autovalori sono:")
                For I = 1 To N
                    Print(F, NewVal(I), TAB)
                Next
                PrintLine(F)
                PrintLine(F)
            End If

            ' controllo della convergenza
            CheckConverg(N, RTol, TempVal, NewVal, KK, MM, Converg)
            ' TempVal advances only when not converged, so on exit it still holds the eigenvalues
            ' of the sweep before the last.
            If Not Converg Then
                For I = 1 To N
                    TempVal(I) = NewVal(I)
                Next
            End If

        Loop Until Converg Or NColpi > ItMax

        ' OUTPUT
        ' copia il triangolo superiore delle matrici in quello inferiore
        For I = 1 To N
            For M = 1 To N
                KK(M, I) = KK(I, M)
                MM(M, I) = MM(I, M)
            Next
        Next

        ' rinormalizza gli autovettori
        For M = 1 To N
            Dim Temp As Double
            ' Dividing each column by the square root of its transformed mass diagonal makes
            ' φᵀ·M·φ ≈ 1. Example: MM(M,M) = 4 halves the column.
            Temp = Math.Sqrt(MM(M, M))

            For K = 1 To N
                TempEig(K, M) = TempEig(K, M) / Temp
            Next
        Next

        ' restituisce autovettori e autovalori
        For I = 1 To N
            For M = 1 To N
                EigVet(I, M) = TempEig(I, M)
            Next
            EigVal(I) = NewVal(I)
        Next

        ' ordina gli autovalori in ordine crescente
        For I = 1 To N - 1
            Dim tmp As Double
            Dim i1 As Integer
            tmp = EigVal(I)
            i1 = I
            For K = I + 1 To N
                If EigVal(K) < tmp Then
                    tmp = EigVal(K)
                    i1 = K
                End If
            Next
            If i1 <> I Then
                Swap(EigVal(I), EigVal(i1))
                For M = 1 To N
                    Swap(EigVet(M, I), EigVet(M, i1))
                Next
            End If
        Next
    End Sub

    ' ............................. CheckConverg ............................ '
    '   Controlla convergenza della procedura di Jacobi
    '
    '   Input:    N           numero di gradi di libertà del problema
    '             RTol        tolleranza di convergenza
    '             D           autovalori dell'iterazione precedente
    '             EIGV        autovalori correnti
    '             A           matrice di rigidezza trasformata
    '             B           matrice di massa trasformata
    '  Output:    Converg     -1 se la procedura è convergente, 0 altrimenti
    Private Sub CheckConverg(ByRef N As Integer, ByRef RTol As Double,
                             ByRef D() As Double, ByRef EIGV() As Double,
                             ByRef A(,) As Double, ByRef B(,) As Double,
                             ByRef Converg As Integer)

        ' controllo che gli autovalori siano sufficientemente stabili
        ' cioè lo scarto relativo di ciascuno di essi non superi la
        ' tolleranza relativa data
        For I = 1 To N
            Dim Temp, Delta As Double
            ' Eigenvalue stability is tested first and relative to the previous value. Example:
            ' with RTol 1E-12 and D = 100, a change above 1E-10 keeps the sweeps going.
            Temp = RTol * D(I)
            Delta = Math.Abs(EIGV(I) - D(I))
            If Delta > Temp Then
                ' Converg is an Integer used with Not and as a loop condition, so "true" is −1.
                ' Not −1 gives 0, whereas Not 1 would give −2, which still counts as true.
                Converg = 0
                Exit Sub
            End If
        Next

        ' lo schema è convergente quando i coefficienti dell'ultima
        ' iterazione, tutti al di fuori della diagonale principale,
        ' sono sufficientemente vicini allo zero
        Dim Temp1, Temp2, Tolle2 As Double
        ' Off-diagonal coupling uses the same ratio as the sweep threshold, but against RTol²,
        ' i.e. 1E-24 with the default tolerance.
        Tolle2 = RTol ^ 2

        For I = 1 To N - 1
            For J = I + 1 To N

                ' controllo per le matrici A e B
                Temp1 = Math.Pow(A(I, J), 2.0) / (A(I, I) * A(J, J))
                ' All pairs I < J must pass for both matrices, and the first failing pair stops
                ' the check.
                Temp2 = Math.Pow(B(I, J), 2.0) / (B(I, I) * B(J, J))
                If Temp1 >= Tolle2 Or Temp2 >= Tolle2 Then
                    ' lo schema non è convergente
                    Converg = 0
                    Exit Sub
                End If
            Next
        Next
        ' lo schema è convergente
        Converg = -1
    End Sub

    ' ................................... OutputModi ................................. '
    Sub OutputModi(ByRef Txt As Testo, ByRef SistInt As Boolean, ByRef KZ As Integer, ByRef J As Integer,
                   ByRef EigVal() As Double, ByRef EigVet(,) As Double,
                   ByRef Periodo() As Double, ByRef Beta() As Double, ByRef Part() As Double,
                   ByRef MasMod() As Double, ByRef Forza(,) As Double)

        Dim tt, UMis, Str As String

        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "ANALISI MODALE - modo " & J)
        AggiungiRiga(Txt, "")

        tt = NumFormat("T =##.#### s          ", Periodo(J)) &
             NumFormat("omega2 =#####.####         ", EigVal(J)) &
             NumFormat("p =####.####", Part(J))
        AggiungiRiga(Txt, tt)

        AggiungiRiga(Txt, NumFormat("Massa modale =#####.#### %", MasMod(J)))

        AggiungiRiga(Txt, "")
        ' The unit string is chosen here but is not used in any line this routine writes; the
        ' force header and format below choose their own units.
        If SistInt Then
            UMis = "kNm     "
        Else
            UMis = "tm      "
        End If

        AggiungiRiga(Txt, NumFormat("ordinata spettrale  beta =##.####       ", Beta(J)))

        AggiungiRiga(Txt, "")
        If SistInt Then
            AggiungiRiga(Txt, " traverso       def.modale    forze (kN)")
        Else
            AggiungiRiga(Txt, " traverso       def.modale     forze (t)")
        End If

        AggiungiRiga(Txt, "")
        ' Storeys are listed from the top (KZ) down to 1, each with its mode component and its
        ' modal force. The force format has two decimals for kN and three for tonnes.
        For k = KZ To 1 Step -1
            Str = NumFormat("   ##          ", k) &
                  NumFormat("###.######     ", EigVet(k, J))
            If SistInt Then
                Str = Str & NumFormat("#####.##", Forza(k, J))
            Else
                Str = Str & NumFormat("####.###", Forza(k, J))
            End If
            AggiungiRiga(Txt, Str)
        Next

    End Sub


End Module
