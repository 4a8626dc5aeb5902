''' <summary>
''' The analyses, run through File > Esegui calcolo on the data files under Dati.
''' </summary>
Public Class AnalisiTest

    <Fact>
    Sub Statica_MensolaSpostamentoInPuntaEMomentoDIncastro()
        FiloUI.Esegui(Sub()
                          Dim Base = FiloUI.ApriECalcola("MENSOLA.TXT")
                          Assert.Equal(-0.556, TelG.Ris(1).vy(2), 3)
                          Assert.Equal(-0.625, TelG.Ris(2).vy(2), 3)
                          Assert.Equal(-45.0, TelG.Ris(2).M1(1), 3)
                          Base.MnuRisultati.PerformClick()
                          Assert.Contains("  2           0.000      -0.625      -0.278", Base.BoxOutput.Lines)
                      End Sub)
    End Sub

    <Fact>
    Sub SpostamentoImposto_TaglioAllaBasePariARigidezzaDelPortale()
        FiloUI.Esegui(Sub()
                          FiloUI.ApriECalcola("CEDIMENTO.TXT")
                          Assert.Equal(1.0, TelG.Ris(1).vx(2), 6)
                          Assert.Equal(92.28, TelG.Ris(1).V1(1) + TelG.Ris(1).V1(2), 2)
                      End Sub)
    End Sub

    <Fact>
    Sub Modale_PeriodoDellaMensolaVerticale()
        FiloUI.Esegui(Sub()
                          FiloUI.ApriECalcola("MODALE.TXT")
                          ' la seconda condizione di carico è l'analisi modale
                          Assert.Equal(0.1987, TelG.FMod(2).T(1), 4)
                          Assert.Equal(100.0, TelG.FMod(2).MasMod(1), 1)
                      End Sub)
    End Sub

    <Fact>
    Sub Pushover_PassiAPassoCostanteTengonoAgERisultatiDelProprioPasso()
        FiloUI.Esegui(Sub()
                          FiloUI.ApriECalcola("PUSHOVER.TXT")
                          Dim PO As Pushover = TelG.PO(1)
                          Assert.Equal(6, PO.Stato.Passo)
                          For Passo As Integer = 1 To PO.Stato.Passo
                              Assert.Equal(0.5 * Passo, PO.Dt(Passo), 3)
                              Assert.Equal(PO.Dt(Passo), PO.Ris(Passo).vx(2), 6)
                          Next
                          ' ag a Dt = 1 mm, dalla formula di CalcoloAg sulla curva completa
                          Assert.Equal(0.5954, PO.ag(2), 3)
                          ' cerniere al piede dei pilastri (estremo 1 delle aste 1 e 2), non nella trave
                          Assert.True(PO.Stato.Cer1(1) > 0 And PO.Stato.Cer1(2) > 0)
                          Assert.True(PO.Stato.Cer1(3) < 0 And PO.Stato.Cer2(3) < 0)
                      End Sub)
    End Sub

    <Fact>
    Sub Modale_SogliaOutModInPercentualeDellaMassaModale()
        Dim OutModPrima As Single
        Try
            FiloUI.Esegui(Sub()
                              FiloUI.Principale()
                              OutModPrima = Info.OutMod   ' dopo l'avvio, che carica le impostazioni
                              Info.OutMod = 0.1
                              FiloUI.ApriECalcola("TREPIANI.TXT")
                              Dim Relazione As String = Join(TxtOut.a, vbLf)
                              Dim Modi() As String = Split(Relazione, "ANALISI MODALE - modo ")
                              Assert.Equal(4, Modi.Length)
                              ' modi 1 e 2 (72.67 % e 21.54 %) stampati, modo 3 (5.79 %) no
                              Assert.Contains("SPOSTAMENTI E ROTAZIONI DEI NODI", Modi(1))
                              Assert.Contains("SPOSTAMENTI E ROTAZIONI DEI NODI", Modi(2))
                              Assert.DoesNotContain("SPOSTAMENTI E ROTAZIONI DEI NODI", Split(Modi(3), "Sovrapposizione")(0))
                              Assert.Contains("presi in considerazione ma non stampati", Modi(3))
                          End Sub)
        Finally
            Info.OutMod = OutModPrima
        End Try
    End Sub

End Class
