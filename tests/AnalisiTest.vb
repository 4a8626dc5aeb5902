''' <summary>
''' The analyses, run through File > Esegui calcolo on the data files under Dati.
''' </summary>
Public Class AnalisiTest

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
                      End Sub)
    End Sub

    <Fact>
    Sub Modale_SogliaOutModInPercentualeDellaMassaModale()
        Dim OutModPrima As Single = Info.OutMod
        Try
            FiloUI.Esegui(Sub()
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
