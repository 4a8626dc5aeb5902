<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSceltaProgramma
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
        Me.FrmProgramma = New System.Windows.Forms.GroupBox()
        Me.BtnTelgen = New System.Windows.Forms.RadioButton()
        Me.BtnTelret = New System.Windows.Forms.RadioButton()
        Me.BtnTelspa = New System.Windows.Forms.RadioButton()
        Me.BtnOk = New System.Windows.Forms.Button()
        Me.BtnAnnulla = New System.Windows.Forms.Button()
        Me.FrmProgramma.SuspendLayout()
        Me.SuspendLayout()
        '
        'FrmProgramma
        '
        Me.FrmProgramma.Controls.Add(Me.BtnTelgen)
        Me.FrmProgramma.Controls.Add(Me.BtnTelret)
        Me.FrmProgramma.Controls.Add(Me.BtnTelspa)
        Me.FrmProgramma.Location = New System.Drawing.Point(7, 6)
        Me.FrmProgramma.Name = "FrmProgramma"
        Me.FrmProgramma.Size = New System.Drawing.Size(330, 90)
        Me.FrmProgramma.TabIndex = 0
        Me.FrmProgramma.TabStop = False
        Me.FrmProgramma.Text = "Programma cui si riferisce il file di input"
        '
        'BtnTelgen
        '
        Me.BtnTelgen.AutoSize = True
        Me.BtnTelgen.Checked = True
        Me.BtnTelgen.Location = New System.Drawing.Point(10, 19)
        Me.BtnTelgen.Name = "BtnTelgen"
        Me.BtnTelgen.Size = New System.Drawing.Size(200, 17)
        Me.BtnTelgen.TabIndex = 1
        Me.BtnTelgen.TabStop = True
        Me.BtnTelgen.Text = "TELGEN (telaio piano generico)"
        Me.BtnTelgen.UseVisualStyleBackColor = True
        '
        'BtnTelret
        '
        Me.BtnTelret.AutoSize = True
        Me.BtnTelret.Location = New System.Drawing.Point(10, 42)
        Me.BtnTelret.Name = "BtnTelret"
        Me.BtnTelret.Size = New System.Drawing.Size(300, 17)
        Me.BtnTelret.TabIndex = 2
        Me.BtnTelret.Text = "TELRET (telaio piano a maglie rettangolari)"
        Me.BtnTelret.UseVisualStyleBackColor = True
        '
        'BtnTelspa
        '
        Me.BtnTelspa.AutoSize = True
        Me.BtnTelspa.Location = New System.Drawing.Point(10, 65)
        Me.BtnTelspa.Name = "BtnTelspa"
        Me.BtnTelspa.Size = New System.Drawing.Size(200, 17)
        Me.BtnTelspa.TabIndex = 3
        Me.BtnTelspa.Text = "TELSPA (telaio spaziale)"
        Me.BtnTelspa.UseVisualStyleBackColor = True
        '
        'BtnOk
        '
        Me.BtnOk.Location = New System.Drawing.Point(151, 102)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(90, 30)
        Me.BtnOk.TabIndex = 4
        Me.BtnOk.Text = "Ok"
        Me.BtnOk.UseVisualStyleBackColor = True
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnAnnulla.Location = New System.Drawing.Point(247, 102)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(90, 30)
        Me.BtnAnnulla.TabIndex = 5
        Me.BtnAnnulla.Text = "Annulla"
        Me.BtnAnnulla.UseVisualStyleBackColor = True
        '
        'FormSceltaProgramma
        '
        Me.AcceptButton = Me.BtnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnAnnulla
        Me.ClientSize = New System.Drawing.Size(344, 139)
        Me.Controls.Add(Me.FrmProgramma)
        Me.Controls.Add(Me.BtnOk)
        Me.Controls.Add(Me.BtnAnnulla)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FormSceltaProgramma"
        Me.Text = "Scelta del programma"
        Me.FrmProgramma.ResumeLayout(False)
        Me.FrmProgramma.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FrmProgramma As System.Windows.Forms.GroupBox
    Friend WithEvents BtnTelgen As System.Windows.Forms.RadioButton
    Friend WithEvents BtnTelret As System.Windows.Forms.RadioButton
    Friend WithEvents BtnTelspa As System.Windows.Forms.RadioButton
    Friend WithEvents BtnOk As System.Windows.Forms.Button
    Friend WithEvents BtnAnnulla As System.Windows.Forms.Button
End Class
