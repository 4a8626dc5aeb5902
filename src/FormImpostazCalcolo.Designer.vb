<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormImpostazCalcolo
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
		Me.FrmAnMod = New System.Windows.Forms.GroupBox()
		Me.LblPercento = New System.Windows.Forms.Label()
		Me.LblOutMod = New System.Windows.Forms.Label()
		Me.TxtOutMod = New System.Windows.Forms.TextBox()
		Me.BtnCQC = New System.Windows.Forms.RadioButton()
		Me.BtnSRSS = New System.Windows.Forms.RadioButton()
		Me.FrmOutput = New System.Windows.Forms.GroupBox()
		Me.ChkStampaRig = New System.Windows.Forms.CheckBox()
		Me.FrmMisura = New System.Windows.Forms.GroupBox()
		Me.BtnST = New System.Windows.Forms.RadioButton()
		Me.BtnSI = New System.Windows.Forms.RadioButton()
		Me.FrmModOp = New System.Windows.Forms.GroupBox()
		Me.ChkNoRotaz = New System.Windows.Forms.CheckBox()
		Me.ChkDefTag = New System.Windows.Forms.CheckBox()
		Me.ChkDefEst = New System.Windows.Forms.CheckBox()
		Me.BtnAnnulla = New System.Windows.Forms.Button()
		Me.BtnOk = New System.Windows.Forms.Button()
		Me.FrmAnMod.SuspendLayout()
		Me.FrmOutput.SuspendLayout()
		Me.FrmMisura.SuspendLayout()
		Me.FrmModOp.SuspendLayout()
		Me.SuspendLayout()
		'
		'FrmAnMod
		'
		Me.FrmAnMod.Controls.Add(Me.LblPercento)
		Me.FrmAnMod.Controls.Add(Me.LblOutMod)
		Me.FrmAnMod.Controls.Add(Me.TxtOutMod)
		Me.FrmAnMod.Controls.Add(Me.BtnCQC)
		Me.FrmAnMod.Controls.Add(Me.BtnSRSS)
		Me.FrmAnMod.Location = New System.Drawing.Point(201, 51)
		Me.FrmAnMod.Name = "FrmAnMod"
		Me.FrmAnMod.Size = New System.Drawing.Size(184, 98)
		Me.FrmAnMod.TabIndex = 15
		Me.FrmAnMod.TabStop = False
		Me.FrmAnMod.Text = "Opzioni analisi modale"
		'
		'LblPercento
		'
		Me.LblPercento.AutoSize = True
		Me.LblPercento.Location = New System.Drawing.Point(163, 75)
		Me.LblPercento.Name = "LblPercento"
		Me.LblPercento.Size = New System.Drawing.Size(15, 13)
		Me.LblPercento.TabIndex = 5
		Me.LblPercento.Text = "%"
		'
		'LblOutMod
		'
		Me.LblOutMod.AutoSize = True
		Me.LblOutMod.Location = New System.Drawing.Point(13, 62)
		Me.LblOutMod.Name = "LblOutMod"
		Me.LblOutMod.Size = New System.Drawing.Size(103, 26)
		Me.LblOutMod.TabIndex = 4
		Me.LblOutMod.Text = "Output per modi con" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "massa superiore al"
		'
		'TxtOutMod
		'
		Me.TxtOutMod.Location = New System.Drawing.Point(122, 72)
		Me.TxtOutMod.Name = "TxtOutMod"
		Me.TxtOutMod.Size = New System.Drawing.Size(40, 20)
		Me.TxtOutMod.TabIndex = 3
		'
		'BtnCQC
		'
		Me.BtnCQC.AutoSize = True
		Me.BtnCQC.Location = New System.Drawing.Point(16, 38)
		Me.BtnCQC.Name = "BtnCQC"
		Me.BtnCQC.Size = New System.Drawing.Size(128, 17)
		Me.BtnCQC.TabIndex = 1
		Me.BtnCQC.TabStop = True
		Me.BtnCQC.Text = "Sovrapposizione CQC"
		Me.BtnCQC.UseVisualStyleBackColor = True
		'
		'BtnSRSS
		'
		Me.BtnSRSS.AutoSize = True
		Me.BtnSRSS.Location = New System.Drawing.Point(16, 19)
		Me.BtnSRSS.Name = "BtnSRSS"
		Me.BtnSRSS.Size = New System.Drawing.Size(135, 17)
		Me.BtnSRSS.TabIndex = 0
		Me.BtnSRSS.TabStop = True
		Me.BtnSRSS.Text = "Sovrapposizione SRSS"
		Me.BtnSRSS.UseVisualStyleBackColor = True
		'
		'FrmOutput
		'
		Me.FrmOutput.Controls.Add(Me.ChkStampaRig)
		Me.FrmOutput.Location = New System.Drawing.Point(201, 6)
		Me.FrmOutput.Name = "FrmOutput"
		Me.FrmOutput.Size = New System.Drawing.Size(184, 42)
		Me.FrmOutput.TabIndex = 14
		Me.FrmOutput.TabStop = False
		Me.FrmOutput.Text = "Opzioni di output"
		'
		'ChkStampaRig
		'
		Me.ChkStampaRig.AutoSize = True
		Me.ChkStampaRig.Location = New System.Drawing.Point(16, 16)
		Me.ChkStampaRig.Name = "ChkStampaRig"
		Me.ChkStampaRig.Size = New System.Drawing.Size(106, 17)
		Me.ChkStampaRig.TabIndex = 1
		Me.ChkStampaRig.Text = "Stampa rigidezze"
		Me.ChkStampaRig.UseVisualStyleBackColor = True
		'
		'FrmMisura
		'
		Me.FrmMisura.Controls.Add(Me.BtnST)
		Me.FrmMisura.Controls.Add(Me.BtnSI)
		Me.FrmMisura.Location = New System.Drawing.Point(7, 89)
		Me.FrmMisura.Name = "FrmMisura"
		Me.FrmMisura.Size = New System.Drawing.Size(184, 60)
		Me.FrmMisura.TabIndex = 13
		Me.FrmMisura.TabStop = False
		Me.FrmMisura.Text = "Sistema di misura"
		'
		'BtnST
		'
		Me.BtnST.AutoSize = True
		Me.BtnST.Location = New System.Drawing.Point(10, 37)
		Me.BtnST.Name = "BtnST"
		Me.BtnST.Size = New System.Drawing.Size(100, 17)
		Me.BtnST.TabIndex = 2
		Me.BtnST.TabStop = True
		Me.BtnST.Text = "Sistema tecnico"
		Me.BtnST.UseVisualStyleBackColor = True
		'
		'BtnSI
		'
		Me.BtnSI.AutoSize = True
		Me.BtnSI.Location = New System.Drawing.Point(10, 19)
		Me.BtnSI.Name = "BtnSI"
		Me.BtnSI.Size = New System.Drawing.Size(130, 17)
		Me.BtnSI.TabIndex = 1
		Me.BtnSI.TabStop = True
		Me.BtnSI.Text = "Sistema internazionale"
		Me.BtnSI.UseVisualStyleBackColor = True
		'
		'FrmModOp
		'
		Me.FrmModOp.Controls.Add(Me.ChkNoRotaz)
		Me.FrmModOp.Controls.Add(Me.ChkDefTag)
		Me.FrmModOp.Controls.Add(Me.ChkDefEst)
		Me.FrmModOp.Location = New System.Drawing.Point(7, 6)
		Me.FrmModOp.Name = "FrmModOp"
		Me.FrmModOp.Size = New System.Drawing.Size(184, 80)
		Me.FrmModOp.TabIndex = 12
		Me.FrmModOp.TabStop = False
		Me.FrmModOp.Text = "Modalità operative"
		'
		'ChkNoRotaz
		'
		Me.ChkNoRotaz.AutoSize = True
		Me.ChkNoRotaz.Location = New System.Drawing.Point(10, 57)
		Me.ChkNoRotaz.Name = "ChkNoRotaz"
		Me.ChkNoRotaz.Size = New System.Drawing.Size(164, 17)
		Me.ChkNoRotaz.TabIndex = 6
		Me.ChkNoRotaz.Text = "Rotazione impalcato impedita"
		Me.ChkNoRotaz.UseVisualStyleBackColor = True
		'
		'ChkDefTag
		'
		Me.ChkDefTag.AutoSize = True
		Me.ChkDefTag.Location = New System.Drawing.Point(10, 36)
		Me.ChkDefTag.Name = "ChkDefTag"
		Me.ChkDefTag.Size = New System.Drawing.Size(124, 17)
		Me.ChkDefTag.TabIndex = 5
		Me.ChkDefTag.Text = "Deformabilità a taglio"
		Me.ChkDefTag.UseVisualStyleBackColor = True
		'
		'ChkDefEst
		'
		Me.ChkDefEst.AutoSize = True
		Me.ChkDefEst.Location = New System.Drawing.Point(10, 16)
		Me.ChkDefEst.Name = "ChkDefEst"
		Me.ChkDefEst.Size = New System.Drawing.Size(149, 17)
		Me.ChkDefEst.TabIndex = 4
		Me.ChkDefEst.Text = "Deformabilità estensionale"
		Me.ChkDefEst.UseVisualStyleBackColor = True
		'
		'BtnAnnulla
		'
		Me.BtnAnnulla.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.BtnAnnulla.Location = New System.Drawing.Point(295, 155)
		Me.BtnAnnulla.Name = "BtnAnnulla"
		Me.BtnAnnulla.Size = New System.Drawing.Size(90, 30)
		Me.BtnAnnulla.TabIndex = 7
		Me.BtnAnnulla.Text = "Annulla"
		Me.BtnAnnulla.UseVisualStyleBackColor = True
		'
		'BtnOk
		'
		Me.BtnOk.Location = New System.Drawing.Point(199, 155)
		Me.BtnOk.Name = "BtnOk"
		Me.BtnOk.Size = New System.Drawing.Size(90, 30)
		Me.BtnOk.TabIndex = 6
		Me.BtnOk.Text = "Ok"
		Me.BtnOk.UseVisualStyleBackColor = True
		'
		'FormImpostazCalcolo
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(392, 191)
		Me.Controls.Add(Me.BtnAnnulla)
		Me.Controls.Add(Me.FrmAnMod)
		Me.Controls.Add(Me.BtnOk)
		Me.Controls.Add(Me.FrmOutput)
		Me.Controls.Add(Me.FrmMisura)
		Me.Controls.Add(Me.FrmModOp)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
		Me.Name = "FormImpostazCalcolo"
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
		Me.Text = "Impostazioni calcolo"
		Me.FrmAnMod.ResumeLayout(False)
		Me.FrmAnMod.PerformLayout()
		Me.FrmOutput.ResumeLayout(False)
		Me.FrmOutput.PerformLayout()
		Me.FrmMisura.ResumeLayout(False)
		Me.FrmMisura.PerformLayout()
		Me.FrmModOp.ResumeLayout(False)
		Me.FrmModOp.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
    Friend WithEvents FrmAnMod As System.Windows.Forms.GroupBox
    Friend WithEvents LblPercento As System.Windows.Forms.Label
    Friend WithEvents LblOutMod As System.Windows.Forms.Label
    Friend WithEvents TxtOutMod As System.Windows.Forms.TextBox
    Friend WithEvents BtnCQC As System.Windows.Forms.RadioButton
    Friend WithEvents BtnSRSS As System.Windows.Forms.RadioButton
    Friend WithEvents FrmOutput As System.Windows.Forms.GroupBox
    Friend WithEvents ChkStampaRig As System.Windows.Forms.CheckBox
    Friend WithEvents FrmMisura As System.Windows.Forms.GroupBox
    Friend WithEvents BtnST As System.Windows.Forms.RadioButton
    Friend WithEvents BtnSI As System.Windows.Forms.RadioButton
    Friend WithEvents FrmModOp As System.Windows.Forms.GroupBox
    Friend WithEvents ChkNoRotaz As System.Windows.Forms.CheckBox
    Friend WithEvents ChkDefTag As System.Windows.Forms.CheckBox
    Friend WithEvents ChkDefEst As System.Windows.Forms.CheckBox
    Friend WithEvents BtnAnnulla As System.Windows.Forms.Button
    Friend WithEvents BtnOk As System.Windows.Forms.Button
End Class
