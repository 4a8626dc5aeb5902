''' <summary>
''' Shown with ShowDialog by VerificaProg when the first line of a data file names no program. Ok
''' puts the chosen name in TmpProg; Annulla, or closing the window, leaves TmpProg empty.
''' </summary>
Public Class FormSceltaProgramma

    Private Sub FormSceltaProgramma_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' Ad ogni apertura nessuna scelta è ancora fatta
        If Me.Visible Then TmpProg = ""
    End Sub

    ' Uscita dalla form cliccando ok
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.Click
        If BtnTelgen.Checked Then
            TmpProg = "TELGEN"
        ElseIf BtnTelret.Checked Then
            TmpProg = "TELRET"
        ElseIf BtnTelspa.Checked Then
            TmpProg = "TELSPA"
        End If
        Me.Close()
    End Sub

    Private Sub BtnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAnnulla.Click
        Me.Close()
    End Sub
End Class
