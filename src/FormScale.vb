''' <summary>
''' Dialog shared by the five scales. The FormBase handlers set its title, labels and the combo text
''' (the current value or "Auto") before showing it; Ok tells the scale by the title.
''' </summary>
Public Class FormScale

    ' Uscita dalla form cliccando ok
    Private Sub Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ok.Click
        Dim Auto As Boolean = (Trim(ComboBoxScala.Text) = "Auto")
        Dim Valore As Single = Val(ComboBoxScala.Text)

        Select Case Me.Text
            Case "Scala lunghezze"
                Scala.AutoLs = Auto
                If Not Auto Then Scala.Ls = Valore
            Case "Scala momento"
                Scala.AutoM = Auto
                If Not Auto Then Scala.M = Valore
            Case "Scala taglio"
                Scala.AutoV = Auto
                If Not Auto Then Scala.V = Valore
            Case "Scala sforzo normale"
                Scala.AutoN = Auto
                If Not Auto Then Scala.N = Valore
            Case "Scala deformata"
                Scala.AutoDef = Auto
                If Not Auto Then Scala.Def = Valore
        End Select

        ' Ridisegna solo se è mostrata una vista grafica (schema o diagrammi)
        If SceltaVis >= 1 And SceltaVis <= 5 Then FormBase.AggiornaImmagine()
        Me.Close()

    End Sub

    Private Sub Annulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Annulla.Click
        Me.Close()
    End Sub
End Class
