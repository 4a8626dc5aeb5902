Public Class Form1
    ' in tutta l'applicazione la leggenda 0 mi serve da dato in input
    ' Variabili modulari
    Public NxC As Integer          ' Numero di colonne globali (costante)

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Main()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim Errore As Boolean

        ' Lets pending window messages, such as the button redraw, be handled before Results
        ' runs and holds the interface.
        Application.DoEvents()

        Results()

        ' ______
        '__[ ]__  per redirezionare l'output
        Errore = False

        ' tutti i LeggiScrivi

        ' tutti i SalvaOutput
        Errore = False
    End Sub

End Class
