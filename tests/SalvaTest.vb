''' <summary>
''' File > Salva risultati and Salva risultati per Excel, on a data file in a folder of its own, named with and without its folder.
''' </summary>
Public Class SalvaTest

    <Fact>
    Sub Salva_RelazioneETabelleAccantoAiDati()
        Dim Cartella As String = IO.Path.Combine(IO.Path.GetTempPath(), "tel2016-" & Guid.NewGuid().ToString("N"))
        Dim Tabelle = {"Telaio.AST", "Telaio.SPN", "Telaio.SPO", "Telaio-PO1.AST", "Telaio-PO1.SPN", "Telaio-PO1.SPO"}
        Dim Corrente As String = Environment.CurrentDirectory
        IO.Directory.CreateDirectory(Cartella)
        Try
            Dim Dati As String = IO.Path.Combine(Cartella, "Telaio.dat")
            IO.File.Copy(FiloUI.FileDati("PUSHOVER.TXT"), Dati)
            FiloUI.Esegui(Sub()
                              Dim Base = FiloUI.Principale()
                              Dim NoDati As Boolean
                              Info.FI = Dati
                              Base.ApriFileDati(NoDati)
                              Base.MnuEseguiCalcolo.PerformClick()
                              ' il nome che il dialogo di Salva risultati darebbe, poi la routine che il menu chiama
                              Info.FO = IO.Path.Combine(Cartella, "Relazione.out")
                              InpOut.SalvaOutput(TxtOut, Info.FO)
                              Base.MnuSalvaExcel.PerformClick()
                              For Each Tabella As String In Tabelle
                                  Assert.True(IO.File.Exists(IO.Path.Combine(Cartella, Tabella)), Tabella)
                                  IO.File.Delete(IO.Path.Combine(Cartella, Tabella))
                              Next
                              ' un file dati nominato senza cartella, dalla sua cartella
                              Environment.CurrentDirectory = Cartella
                              Info.FI = "Telaio.dat"
                              Base.MnuSalvaExcel.PerformClick()
                          End Sub)
            Assert.Contains("COPPIE - TAGLIO ALLA BASE - SPOSTAMENTO IN TESTA", IO.File.ReadAllText(IO.Path.Combine(Cartella, "Relazione.out")))
            For Each Tabella As String In Tabelle
                Assert.True(IO.File.Exists(IO.Path.Combine(Cartella, Tabella)), Tabella)
            Next
        Finally
            Environment.CurrentDirectory = Corrente
            IO.Directory.Delete(Cartella, True)
        End Try
    End Sub

End Class
