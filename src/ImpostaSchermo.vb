''' <summary>
''' Dialog for the screen settings Info.ScalaPx and Info.ScalaPy, the millimetres of one screen pixel
''' across and down. It copies them in on load and writes them back only when Ok is clicked.
''' </summary>
Public Class ImpostaSchermo

    Private Sub ImpostaSchermo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TxtScalaPx.Text = Trim(Str(Definizioni.Info.ScalaPx))
        TxtScalaPy.Text = Trim(Str(Definizioni.Info.ScalaPy))
    End Sub

    ' Uscita dalla form cliccando ok
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.Click
        ' Un valore che non sia un numero maggiore di 0 lascia l'impostazione com'era, perché le
        ' due scale dividono le coordinate nel disegno.
        If IsNumeric(TxtScalaPx.Text) AndAlso Val(TxtScalaPx.Text) > 0 Then Definizioni.Info.ScalaPx = Val(TxtScalaPx.Text)
        If IsNumeric(TxtScalaPy.Text) AndAlso Val(TxtScalaPy.Text) > 0 Then Definizioni.Info.ScalaPy = Val(TxtScalaPy.Text)

        If SceltaVis >= 1 And SceltaVis <= 5 Then FormBase.AggiornaImmagine()
        Me.Close()

    End Sub

    Private Sub BtnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAnnulla.Click
        Me.Close()
    End Sub
End Class
