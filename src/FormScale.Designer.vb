<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormScale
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
        Me.LblScala = New System.Windows.Forms.Label()
        Me.ComboBoxScala = New System.Windows.Forms.ComboBox()
        Me.LblUnit = New System.Windows.Forms.Label()
        Me.Ok = New System.Windows.Forms.Button()
        Me.Annulla = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LblScala
        '
        Me.LblScala.Location = New System.Drawing.Point(7, 15)
        Me.LblScala.Name = "LblScala"
        Me.LblScala.Size = New System.Drawing.Size(80, 13)
        Me.LblScala.TabIndex = 0
        Me.LblScala.Text = "1 :"
        Me.LblScala.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ComboBoxScala
        '
        Me.ComboBoxScala.FormattingEnabled = True
        Me.ComboBoxScala.Items.AddRange(New Object() {"Auto"})
        Me.ComboBoxScala.Location = New System.Drawing.Point(93, 12)
        Me.ComboBoxScala.Name = "ComboBoxScala"
        Me.ComboBoxScala.Size = New System.Drawing.Size(90, 21)
        Me.ComboBoxScala.TabIndex = 1
        '
        'LblUnit
        '
        Me.LblUnit.AutoSize = True
        Me.LblUnit.Location = New System.Drawing.Point(189, 15)
        Me.LblUnit.Name = "LblUnit"
        Me.LblUnit.Size = New System.Drawing.Size(0, 13)
        Me.LblUnit.TabIndex = 2
        '
        'Ok
        '
        Me.Ok.Location = New System.Drawing.Point(39, 45)
        Me.Ok.Name = "Ok"
        Me.Ok.Size = New System.Drawing.Size(90, 30)
        Me.Ok.TabIndex = 3
        Me.Ok.Text = "Ok"
        Me.Ok.UseVisualStyleBackColor = True
        '
        'Annulla
        '
        Me.Annulla.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Annulla.Location = New System.Drawing.Point(135, 45)
        Me.Annulla.Name = "Annulla"
        Me.Annulla.Size = New System.Drawing.Size(90, 30)
        Me.Annulla.TabIndex = 4
        Me.Annulla.Text = "Annulla"
        Me.Annulla.UseVisualStyleBackColor = True
        '
        'FormScale
        '
        Me.AcceptButton = Me.Ok
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Annulla
        Me.ClientSize = New System.Drawing.Size(240, 82)
        Me.Controls.Add(Me.LblScala)
        Me.Controls.Add(Me.ComboBoxScala)
        Me.Controls.Add(Me.LblUnit)
        Me.Controls.Add(Me.Ok)
        Me.Controls.Add(Me.Annulla)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FormScale"
        Me.Text = "Scala"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblScala As System.Windows.Forms.Label
    Friend WithEvents ComboBoxScala As System.Windows.Forms.ComboBox
    Friend WithEvents LblUnit As System.Windows.Forms.Label
    Friend WithEvents Ok As System.Windows.Forms.Button
    Friend WithEvents Annulla As System.Windows.Forms.Button
End Class
