''' <summary>
''' File > Apri file dati, through the routine the menu calls once its dialog has given the name.
''' </summary>
Public Class DatiTest

    ''' <summary>
    ''' ApriFileDati reports failure only through its ByRef NoDati, so that flag is checked before
    ''' the view state. A successful open leaves SceltaVis at 1 with the schema item checked.
    ''' </summary>
    <Fact>
    Sub Apri_EcoDeiDatiEVistaSchema()
        FiloUI.Esegui(Sub()
                          Dim Base = FiloUI.Principale()
                          Dim NoDati As Boolean
                          Info.FI = FiloUI.FileDati("MENSOLA.TXT")
                          Base.ApriFileDati(NoDati)
                          Assert.False(NoDati)
                          Assert.Equal(1, SceltaVis)
                          Assert.True(Base.MnuVisSchema.Checked)
                          Base.MnuEcoDati.PerformClick()
                          Assert.True(Base.BoxOutput.Visible)
                          ' Assert.Contains on the Lines array compares whole lines, so the
                          ' spacing inside these echo lines must match exactly.
                          Assert.Contains("'--- nodo 2   x = 3   y = 0   vincolo 000", Base.BoxOutput.Lines)
                          Assert.Contains("'---    nodo 2   Fx = 0   Fy = -10   M = 0", Base.BoxOutput.Lines)
                      End Sub)
    End Sub

    <Fact>
    Sub Apri_ErroreLasciaDatiNonDefinitiEdEcoFinoAllErrore()
        Dim Dati As String = IO.Path.GetTempFileName()
        ' Editing the text makes the reader look for a node the file does not have, as the echo
        ' check below shows. The error then comes from reading a real file partway through.
        IO.File.WriteAllText(Dati, IO.File.ReadAllText(FiloUI.FileDati("MENSOLA.TXT")).Replace("2, 1, 0 ", "3, 1, 0 "))
        Try
            Dim Messaggi As New List(Of String)
            FiloUI.Esegui(Sub()
                              Dim Base = FiloUI.Principale()
                              Dim NoDati As Boolean
                              Info.FI = Dati
                              ' ApriFileDati blocks in the error MsgBox. The timer in
                              ' RispondiAiDialoghi records its text and closes it, so the call
                              ' returns.
                              FiloUI.RispondiAiDialoghi(Sub() Base.ApriFileDati(NoDati),
                                                        Sub(Messaggio)
                                                            Messaggi.Add(Messaggio.Text)
                                                            Messaggio.Close()
                                                        End Sub)
                              Assert.True(NoDati)
                              Assert.True(Base.LblOutput.Visible)
                              Assert.Equal("Dati non definiti", Base.LblOutput.Text)
                              Base.MnuEcoDati.PerformClick()
                              ' la lettura si è fermata al terzo nodo, che non c'è
                              Assert.Equal("'--- nodo 3   x = 0   y = 30000   vincolo 0.2", Base.BoxOutput.Lines.Last())
                          End Sub)
            ' Comparing the whole list fails if a second message box appeared or the text differs.
            Assert.Equal({"Errore durante la lettura dei dati"}, Messaggi)
        Finally
            ' The delete runs after Esegui has returned, so the UI thread has finished with the
            ' file, even when an assertion failed.
            IO.File.Delete(Dati)
        End Try
    End Sub

End Class
