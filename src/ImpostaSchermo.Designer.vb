<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImpostaSchermo
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LblScalaPx = New System.Windows.Forms.Label()
        Me.TxtScalaPx = New System.Windows.Forms.TextBox()
        Me.LblScalaPy = New System.Windows.Forms.Label()
        Me.TxtScalaPy = New System.Windows.Forms.TextBox()
        Me.BtnOk = New System.Windows.Forms.Button()
        Me.BtnAnnulla = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LblScalaPx
        '
        Me.LblScalaPx.AutoSize = True
        Me.LblScalaPx.Location = New System.Drawing.Point(10, 15)
        Me.LblScalaPx.Name = "LblScalaPx"
        Me.LblScalaPx.Size = New System.Drawing.Size(150, 13)
        Me.LblScalaPx.TabIndex = 0
        Me.LblScalaPx.Text = "Pixel orizzontale (mm)"
        '
        'TxtScalaPx
        '
        Me.TxtScalaPx.Location = New System.Drawing.Point(165, 12)
        Me.TxtScalaPx.Name = "TxtScalaPx"
        Me.TxtScalaPx.Size = New System.Drawing.Size(60, 20)
        Me.TxtScalaPx.TabIndex = 1
        '
        'LblScalaPy
        '
        Me.LblScalaPy.AutoSize = True
        Me.LblScalaPy.Location = New System.Drawing.Point(10, 41)
        Me.LblScalaPy.Name = "LblScalaPy"
        Me.LblScalaPy.Size = New System.Drawing.Size(150, 13)
        Me.LblScalaPy.TabIndex = 2
        Me.LblScalaPy.Text = "Pixel verticale (mm)"
        '
        'TxtScalaPy
        '
        Me.TxtScalaPy.Location = New System.Drawing.Point(165, 38)
        Me.TxtScalaPy.Name = "TxtScalaPy"
        Me.TxtScalaPy.Size = New System.Drawing.Size(60, 20)
        Me.TxtScalaPy.TabIndex = 3
        '
        'BtnOk
        '
        Me.BtnOk.Location = New System.Drawing.Point(39, 70)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(90, 30)
        Me.BtnOk.TabIndex = 4
        Me.BtnOk.Text = "Ok"
        Me.BtnOk.UseVisualStyleBackColor = True
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnAnnulla.Location = New System.Drawing.Point(135, 70)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(90, 30)
        Me.BtnAnnulla.TabIndex = 5
        Me.BtnAnnulla.Text = "Annulla"
        Me.BtnAnnulla.UseVisualStyleBackColor = True
        '
        'ImpostaSchermo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(240, 107)
        Me.Controls.Add(Me.LblScalaPx)
        Me.Controls.Add(Me.TxtScalaPx)
        Me.Controls.Add(Me.LblScalaPy)
        Me.Controls.Add(Me.TxtScalaPy)
        Me.Controls.Add(Me.BtnOk)
        Me.Controls.Add(Me.BtnAnnulla)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "ImpostaSchermo"
        Me.Text = "Impostazioni schermo"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblScalaPx As System.Windows.Forms.Label
    Friend WithEvents TxtScalaPx As System.Windows.Forms.TextBox
    Friend WithEvents LblScalaPy As System.Windows.Forms.Label
    Friend WithEvents TxtScalaPy As System.Windows.Forms.TextBox
    Friend WithEvents BtnOk As System.Windows.Forms.Button
    Friend WithEvents BtnAnnulla As System.Windows.Forms.Button
End Class
