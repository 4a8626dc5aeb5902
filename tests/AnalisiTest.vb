''' <summary>
''' The analyses, run through File > Esegui calcolo on the data files under Dati.
''' </summary>
Public Class AnalisiTest

    <Fact>
    Sub Statica_MensolaSpostamentoInPuntaEMomentoDIncastro()
        FiloUI.Esegui(Sub()
                          Dim Base = FiloUI.ApriECalcola("MENSOLA.TXT")
                          ' Precision 3 compares values rounded to three decimals; -0.556 and
                          ' -0.625 are the same vy index read from the first and second result
                          ' sets.
                          Assert.Equal(-0.556, TelG.Ris(1).vy(2), 3)
                          Assert.Equal(-0.625, TelG.Ris(2).vy(2), 3)
                          Assert.Equal(-45.0, TelG.Ris(2).M1(1), 3)
                          Base.MnuRisultati.PerformClick()
                          ' Assert.Contains on the array of lines needs one whole line equal to
                          ' this text, leading spaces included, so any change to the report's
                          ' column widths fails it; -0.625 is the case 2 value asserted above.
                          Assert.Contains("  2           0.000      -0.625      -0.278", Base.BoxOutput.Lines)
                      End Sub)
    End Sub

    <Fact>
    Sub SpostamentoImposto_TaglioAllaBasePariARigidezzaDelPortale()
        FiloUI.Esegui(Sub()
                          FiloUI.ApriECalcola("CEDIMENTO.TXT")
                          Assert.Equal(1.0, TelG.Ris(1).vx(2), 6)
                          ' Under the imposed vx = 1.0 the summed V1 equals the stiffness itself,
                          ' 92.28 × 1.0 = 92.28, checked to two decimals.
                          Assert.Equal(92.28, TelG.Ris(1).V1(1) + TelG.Ris(1).V1(2), 2)
                      End Sub)
    End Sub

    <Fact>
    Sub Modale_PeriodoDellaMensolaVerticale()
        FiloUI.Esegui(Sub()
                          Dim Base = FiloUI.ApriECalcola("MODALE.TXT")
                          ' la seconda condizione di carico è l'analisi modale
                          Assert.Equal(0.1987, TelG.FMod(2).T(1), 4)
                          Assert.Equal(100.0, TelG.FMod(2).MasMod(1), 1)
                          ' un solo grado di libertà: autovettore normalizzato alla massa (18 t), come con più modi
                          Assert.Equal(Math.Sqrt(18), TelG.FMod(2).Part(1), 4)
                          ' il diagramma del momento della condizione modale legge le ascisse del modo principale
                          Base.MnuDiagrM.PerformClick()
                          Base.BtnCCincr.PerformClick()
                          ' The redraw runs before LblScale is read; the substring check ignores
                          ' the scale value itself.
                          FiloUI.Ridisegna(Base.PicGrafico)
                          Assert.Contains("Scala momento 1 mm =", Base.LblScale.Text)
                      End Sub)
    End Sub

    <Fact>
    Sub Modale_CQCDaAlleRotazioniIlSegnoDelModoPrincipale()
        ' Info.SovrCQC is shared state, so the Finally block puts back the value read after
        ' startup and the CQC choice does not carry over into other tests.
        Dim SovrCQCPrima As Boolean
        Try
            FiloUI.Esegui(Sub()
                              FiloUI.Principale()
                              SovrCQCPrima = Info.SovrCQC   ' dopo l'avvio, che carica le impostazioni
                              Info.SovrCQC = True
                              FiloUI.ApriECalcola("TREPIANI.TXT")
                              Dim Principale As RisultatiGen = TelG.FMod(1).RMod(TelG.FMod(1).ModPrinc)
                              For Asta As Integer = 1 To 3
                                  ' A CQC combination alone gives a non-negative magnitude, so a
                                  ' negative combined fi2 for each bar shows it took the sign of
                                  ' the principal mode, which is itself required to be negative.
                                  Assert.True(Principale.fi2(Asta) < 0)
                                  Assert.True(TelG.Ris(1).fi2(Asta) < 0)
                              Next
                          End Sub)
        Finally
            Info.SovrCQC = SovrCQCPrima
        End Try
    End Sub

    <Fact>
    Sub Pushover_PassiAPassoCostanteTengonoAgERisultatiDelProprioPasso()
        FiloUI.Esegui(Sub()
                          FiloUI.ApriECalcola("PUSHOVER.TXT")
                          Dim PO As Pushover = TelG.PO(1)
                          ' The loop below expects Dt = 0.5 × step, so the six steps end at Dt =
                          ' 3.0.
                          Assert.Equal(6, PO.Stato.Passo)
                          For Passo As Integer = 1 To PO.Stato.Passo
                              Assert.Equal(0.5 * Passo, PO.Dt(Passo), 3)
                              ' Comparing to six decimals catches a step that holds another step's
                              ' displacement, since any two steps differ by at least 0.5.
                              Assert.Equal(PO.Dt(Passo), PO.Ris(Passo).vx(2), 6)
                          Next
                          ' ag a Dt = 1 mm, dalla formula di CalcoloAg sulla curva completa
                          Assert.Equal(0.5954, PO.ag(2), 3)
                          ' cerniere al piede dei pilastri (estremo 1 delle aste 1 e 2), non nella trave
                          Assert.True(PO.Stato.Cer1(1) > 0 And PO.Stato.Cer1(2) > 0)
                          ' The test reads a Cer flag above zero as a hinge and below zero as
                          ' none, so bar 3 must have no hinge at either end.
                          Assert.True(PO.Stato.Cer1(3) < 0 And PO.Stato.Cer2(3) < 0)
                      End Sub)
    End Sub

    <Fact>
    Sub Pushover_ModaleASegnoRovesciatoEMetodo3()
        Dim Originale As String = IO.File.ReadAllText(FiloUI.FileDati("PUSHOVER.TXT"))
        Dim Metodo = "1                ' metodo per la valutazione delle accelerazioni" & vbLf
        Dim Forze = "1                ' forze orizzontali su 1 nodo" & vbLf & "2, 1             ' nodo, Fx" & vbLf
        ' Replace leaves the text unchanged when the pattern is absent, so these edits need the
        ' data file to hold these lines exactly, spacing and LF endings included. Variant 0 sets
        ' the type line to 2, writes 2 then 1 for the method and drops the force block. Variant 1
        ' sets method 3.
        Dim Varianti = {Originale.Replace("1                ' tipo pushover: distribuzione di forze assegnata", "2").Replace(Metodo, "2" & vbLf & "1" & vbLf).Replace(Forze, ""),
                        Originale.Replace(Metodo, "3" & vbLf)}
        ' One temporary file is rewritten for each variant and deleted in Finally even when an
        ' assertion fails.
        Dim Dati As String = IO.Path.GetTempFileName()
        Dim Messaggi As New List(Of String)
        Try
            For k As Integer = 0 To 1
                IO.File.WriteAllText(Dati, Varianti(k))
                FiloUI.Esegui(Sub()
                                  Info.FI = Dati
                                  ' The second delegate keeps the text of each window handed to it
                                  ' and closes it, so a message box cannot stop the run. Messaggi
                                  ' must be empty only after both variants have run.
                                  FiloUI.RispondiAiDialoghi(Sub()
                                                                Dim NoDati As Boolean
                                                                FiloUI.Principale().ApriFileDati(NoDati)
                                                                Assert.False(NoDati)
                                                                FiloUI.Principale().MnuEseguiCalcolo.PerformClick()
                                                            End Sub,
                                                            Sub(Messaggio)
                                                                Messaggi.Add(Messaggio.Text)
                                                                Messaggio.Close()
                                                            End Sub)
                              End Sub)
                Dim PO As Pushover = TelG.PO(1)
                If k = 0 Then
                    ' tipo 2 col segno 2: la spinta va verso x negative fino a 3 mm
                    Assert.Equal(6S, PO.Stato.Passo)
                    ' Six steps of 0.5 towards negative x give 6 × -0.5 = -3.0 at the last step.
                    Assert.Equal(-3.0, PO.Dt(PO.Stato.Passo), 3)
                Else
                    ' metodo 3 con spettro per punti (TC non dato): accelerazioni finite
                    Assert.True(PO.ag(PO.Stato.Passo) > PO.ag(1) And PO.ag(1) > 0)
                End If
            Next
            Assert.Empty(Messaggi)
        Finally
            IO.File.Delete(Dati)
        End Try
    End Sub

    <Fact>
    Sub Pushover_CerniereSulleAsteConMolleEdEccessoAssialeAlSecondoEstremo()
        ' cerniera all'estremo 1 di un'asta con la sola molla all'estremo 2: diventa "M" con molla 1 nulla
        Dim Stato As StatoTelGen
        Stato.Cer1 = {0, 3} : Stato.Cer2 = {0, -1} : Stato.CrV1 = {0, -1} : Stato.CrV2 = {0, -1}
        Stato.Snr1 = {0, -1} : Stato.Snr2 = {0, -1}
        ' Index 0 of each array is unused. Row 1 of KrMol holds 5000 only in column 2, the spring
        ' at end 2. The clone goes in as the input, while KrMol itself receives the result.
        Dim TipoAsta(1) As String, NT(1) As Integer, KrMol As Double(,) = {{0, 0, 0}, {0, 0, 5000}}
        ProGen.DefinisciAsta_PO(1, Stato, {"", "M2"}, KrMol.Clone(), TipoAsta, NT, KrMol)
        Assert.Equal("M", TipoAsta(1))
        Assert.Equal(0.0, KrMol(1, 1))
        Assert.Equal(5000.0, KrMol(1, 2))

        ' eccesso di sforzo normale al solo estremo 2 (N2 = 120, NuP = 100) di un'asta verticale
        Stato.Cer1(1) = -1 : Stato.Snr2(1) = 2
        Dim Ris As RisultatiGen
        ' N2 = 120 against NuP = 100 leaves an excess of 120 - 100 = 20, the value expected both
        ' in Fast(1, 1, 2) and in F(2, 2).
        Ris.M1 = {0, 0} : Ris.M2 = {0, 0} : Ris.N1 = {0, 0} : Ris.N2 = {0, 120}
        Dim Res(1) As Resistenza
        Res(1).NuP = 100 : Res(1).NuN = 100
        Dim F(2, 3), Fast(1, 3, 4) As Double, Correzione As Boolean
        ProGen.DefinisciAzioniCorr(1, New Integer(1, 2) {{0, 0, 0}, {0, 1, 2}}, {0, 0, 0}, {0, 0, 3}, Stato, Ris, Res, Res, F, Fast, Correzione)
        Assert.True(Correzione)
        Assert.Equal(20.0, Fast(1, 1, 2), 6)
        Assert.Equal(20.0, F(2, 2), 6)
    End Sub

    <Fact>
    Sub Modale_SogliaOutModInPercentualeDellaMassaModale()
        Dim OutModPrima As Single
        Try
            FiloUI.Esegui(Sub()
                              FiloUI.Principale()
                              OutModPrima = Info.OutMod   ' dopo l'avvio, che carica le impostazioni
                              ' 0.1 is read as 10 % of the modal mass, which lies between the
                              ' second and third mode shares noted below.
                              Info.OutMod = 0.1
                              FiloUI.ApriECalcola("TREPIANI.TXT")
                              Dim Relazione As String = Join(TxtOut.a, vbLf)
                              Dim Modi() As String = Split(Relazione, "ANALISI MODALE - modo ")
                              ' Splitting on the mode header gives the text before the first
                              ' header plus one piece per mode, so 4 pieces mean 3 modes.
                              Assert.Equal(4, Modi.Length)
                              ' modi 1 e 2 (72.67 % e 21.54 %) stampati, modo 3 (5.79 %) no
                              Assert.Contains("SPOSTAMENTI E ROTAZIONI DEI NODI", Modi(1))
                              Assert.Contains("SPOSTAMENTI E ROTAZIONI DEI NODI", Modi(2))
                              ' Cutting mode 3's piece at Sovrapposizione keeps the superposition
                              ' section that follows it from supplying the displacement heading.
                              Assert.DoesNotContain("SPOSTAMENTI E ROTAZIONI DEI NODI", Split(Modi(3), "Sovrapposizione")(0))
                              Assert.Contains("presi in considerazione ma non stampati", Modi(3))
                          End Sub)
        Finally
            Info.OutMod = OutModPrima
        End Try
    End Sub

End Class
