Namespace My

    ' Avvio del programma: la finestra principale è l'istanza predefinita di FormBase, a cui moduli
    ' e CurvaPO si rivolgono come FormBase.
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Tel2016.FormBase
        End Sub
    End Class

End Namespace
