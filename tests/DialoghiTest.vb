''' <summary>
''' The three dialogs the program was missing, opened as FormBase and VerificaProg open them.
''' </summary>
Public Class DialoghiTest

    ''' <summary>
    ''' A number typed in the scale dialog fixes the moment scale and turns AutoM off. "Auto" turns
    ''' it back on.
    ''' </summary>
    <Fact>
    Sub ScalaMomento_NumeroPoiAuto()
        FiloUI.Esegui(Sub()
                          Dim Base = FiloUI.Principale()
                          Base.MnuScalaM.PerformClick()
                          Dim Dialogo = Global.Tel2016.My.MyProject.Forms.FormScale
                          Assert.Equal("Scala momento", Dialogo.Text)
                          Dialogo.ComboBoxScala.Text = "25"
                          Dialogo.Ok.PerformClick()
                          Assert.False(Scala.AutoM)
                          Assert.Equal(25.0F, Scala.M)

                          Base.MnuScalaM.PerformClick()
                          Dialogo = Global.Tel2016.My.MyProject.Forms.FormScale
                          ' The reopened dialog shows " 25" with a leading space, so it formats
                          ' the stored Scala.M rather than keeping the typed text.
                          Assert.Equal(" 25", Dialogo.ComboBoxScala.Text)
                          Dialogo.ComboBoxScala.Text = "Auto"
                          Dialogo.Ok.PerformClick()
                          Assert.True(Scala.AutoM)
                      End Sub)
    End Sub

    <Fact>
    Sub Schermo_ValoreValidoPresoVuotoIgnorato()
        FiloUI.Esegui(Sub()
                          Dim Base = FiloUI.Principale()
                          Info.ScalaPx = 0.2 : Info.ScalaPy = 0.2
                          Base.SchermoToolStripMenuItem.PerformClick()
                          Dim Dialogo = Global.Tel2016.My.MyProject.Forms.ImpostaSchermo
                          ' Val always reads '.' as the decimal point. Comparing to 6 places
                          ' allows for the Single shown in the box.
                          Assert.Equal(0.2, Val(Dialogo.TxtScalaPx.Text), 6)
                          Dialogo.TxtScalaPx.Text = "0.25"
                          Dialogo.TxtScalaPy.Text = ""
                          Dialogo.BtnOk.PerformClick()
                          Assert.Equal(0.25F, Info.ScalaPx)
                          ' An empty Py box is ignored: ScalaPy keeps 0.2 while ScalaPx takes
                          ' 0.25.
                          Assert.Equal(0.2F, Info.ScalaPy)
                          ' Info lives in module variables shared by every test, so the changed
                          ' ScalaPx is put back.
                          Info.ScalaPx = 0.2
                      End Sub)
    End Sub

    <Fact>
    Sub SceltaProgramma_TelgenOppureAnnullato()
        ' Un file la cui prima riga non nomina il programma apre la scelta con ShowDialog.
        Dim Dati As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(Dati, "Telaio senza nome del programma" & vbCrLf)
        Try
            For Each Pulsante As String In {"BtnOk", "BtnAnnulla"}
                ' Prog starts as "?", so the TELGEN check passes only if VerificaProg wrote it.
                Dim Prog As String = "?", Vers As String = "?"
                Dim Esito As Boolean
                ' VerificaProg blocks in ShowDialog. The timer finds the modal form and clicks the
                ' button by its control name, once per pass of the loop.
                FiloUI.Esegui(Sub() FiloUI.RispondiAiDialoghi(Sub() Esito = Tel2016.VerificaProg(Dati, Prog, Vers),
                                                               Sub(Dialogo) CType(Dialogo.Controls(Pulsante), Button).PerformClick()))
                If Pulsante = "BtnOk" Then
                    Assert.True(Esito)
                    Assert.Equal("TELGEN", Prog)
                Else
                    Assert.False(Esito)
                    ' On cancel the result is read from the module variable TmpProg, which must be
                    ' left empty.
                    Assert.Equal("", TmpProg)
                End If
            Next
        Finally
            IO.File.Delete(Dati)
        End Try
    End Sub

End Class
