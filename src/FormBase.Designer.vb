<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormBase
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PicGrafico = New System.Windows.Forms.PictureBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApriDatiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuEseguiCalcolo = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuSalvaRis = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuSalvaExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuSalvaImpost = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuEsci = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImpostazioniToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuImpostazioniCalcolo = New System.Windows.Forms.ToolStripMenuItem()
        Me.SchermoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SchemaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConNodiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConVincoliToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScalaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuScalaL = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuScalaM = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuScalaV = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuScalaN = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuScalaDef = New System.Windows.Forms.ToolStripMenuItem()
        Me.VisualizzaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuVisSchema = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuDiagrM = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuDiagrV = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuDiagrN = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuDeformata = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuEcoDati = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuRisultati = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuInfoTel = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuInfoGenerali = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuInfoCondizioni = New System.Windows.Forms.ToolStripMenuItem()
        Me.LblOutput = New System.Windows.Forms.Label()
        Me.LblScale = New System.Windows.Forms.Label()
        Me.BoxOutput = New System.Windows.Forms.TextBox()
        Me.LblCondCar = New System.Windows.Forms.Label()
        Me.BtnCCincr = New System.Windows.Forms.Button()
        Me.BtnCCdecr = New System.Windows.Forms.Button()
        Me.LblToolTip = New System.Windows.Forms.Label()
        Me.LblTelaio = New System.Windows.Forms.Label()
        Me.BtnTincr = New System.Windows.Forms.Button()
        Me.BtnTdecr = New System.Windows.Forms.Button()
        Me.BtnPdecr = New System.Windows.Forms.Button()
        Me.BtnPincr = New System.Windows.Forms.Button()
        Me.LblPasso = New System.Windows.Forms.Label()
        CType(Me.PicGrafico, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PicGrafico
        '
        Me.PicGrafico.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PicGrafico.Location = New System.Drawing.Point(0, 24)
        Me.PicGrafico.Name = "PicGrafico"
        Me.PicGrafico.Size = New System.Drawing.Size(592, 342)
        Me.PicGrafico.TabIndex = 0
        Me.PicGrafico.TabStop = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ImpostazioniToolStripMenuItem, Me.VisualizzaToolStripMenuItem, Me.MnuInfo})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(592, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ApriDatiToolStripMenuItem, Me.MnuEseguiCalcolo, Me.MnuSalvaRis, Me.MnuSalvaExcel, Me.MnuSalvaImpost, Me.MnuEsci})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'ApriDatiToolStripMenuItem
        '
        Me.ApriDatiToolStripMenuItem.Name = "ApriDatiToolStripMenuItem"
        Me.ApriDatiToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.ApriDatiToolStripMenuItem.Text = "Apri file dati"
        '
        'MnuEseguiCalcolo
        '
        Me.MnuEseguiCalcolo.Name = "MnuEseguiCalcolo"
        Me.MnuEseguiCalcolo.Size = New System.Drawing.Size(192, 22)
        Me.MnuEseguiCalcolo.Text = "Esegui calcolo"
        '
        'MnuSalvaRis
        '
        Me.MnuSalvaRis.Name = "MnuSalvaRis"
        Me.MnuSalvaRis.Size = New System.Drawing.Size(192, 22)
        Me.MnuSalvaRis.Text = "Salva risultati"
        '
        'MnuSalvaExcel
        '
        Me.MnuSalvaExcel.Name = "MnuSalvaExcel"
        Me.MnuSalvaExcel.Size = New System.Drawing.Size(192, 22)
        Me.MnuSalvaExcel.Text = "Salva risultati per Excel"
        '
        'MnuSalvaImpost
        '
        Me.MnuSalvaImpost.Name = "MnuSalvaImpost"
        Me.MnuSalvaImpost.Size = New System.Drawing.Size(192, 22)
        Me.MnuSalvaImpost.Text = "Salva impostazioni"
        '
        'MnuEsci
        '
        Me.MnuEsci.Name = "MnuEsci"
        Me.MnuEsci.Size = New System.Drawing.Size(192, 22)
        Me.MnuEsci.Text = "Esci"
        '
        'ImpostazioniToolStripMenuItem
        '
        Me.ImpostazioniToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuImpostazioniCalcolo, Me.SchermoToolStripMenuItem, Me.SchemaToolStripMenuItem, Me.ScalaToolStripMenuItem})
        Me.ImpostazioniToolStripMenuItem.Name = "ImpostazioniToolStripMenuItem"
        Me.ImpostazioniToolStripMenuItem.Size = New System.Drawing.Size(87, 20)
        Me.ImpostazioniToolStripMenuItem.Text = "Impostazioni"
        '
        'MnuImpostazioniCalcolo
        '
        Me.MnuImpostazioniCalcolo.Name = "MnuImpostazioniCalcolo"
        Me.MnuImpostazioniCalcolo.Size = New System.Drawing.Size(152, 22)
        Me.MnuImpostazioniCalcolo.Text = "Calcolo"
        '
        'SchermoToolStripMenuItem
        '
        Me.SchermoToolStripMenuItem.Name = "SchermoToolStripMenuItem"
        Me.SchermoToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.SchermoToolStripMenuItem.Text = "Schermo"
        '
        'SchemaToolStripMenuItem
        '
        Me.SchemaToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConNodiToolStripMenuItem, Me.ConVincoliToolStripMenuItem})
        Me.SchemaToolStripMenuItem.Name = "SchemaToolStripMenuItem"
        Me.SchemaToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.SchemaToolStripMenuItem.Text = "Schema"
        '
        'ConNodiToolStripMenuItem
        '
        Me.ConNodiToolStripMenuItem.Checked = True
        Me.ConNodiToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ConNodiToolStripMenuItem.Name = "ConNodiToolStripMenuItem"
        Me.ConNodiToolStripMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.ConNodiToolStripMenuItem.Text = "con nodi"
        '
        'ConVincoliToolStripMenuItem
        '
        Me.ConVincoliToolStripMenuItem.Name = "ConVincoliToolStripMenuItem"
        Me.ConVincoliToolStripMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.ConVincoliToolStripMenuItem.Text = "con vincoli"
        '
        'ScalaToolStripMenuItem
        '
        Me.ScalaToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuScalaL, Me.MnuScalaM, Me.MnuScalaV, Me.MnuScalaN, Me.MnuScalaDef})
        Me.ScalaToolStripMenuItem.Name = "ScalaToolStripMenuItem"
        Me.ScalaToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ScalaToolStripMenuItem.Text = "Scala"
        '
        'MnuScalaL
        '
        Me.MnuScalaL.Name = "MnuScalaL"
        Me.MnuScalaL.Size = New System.Drawing.Size(154, 22)
        Me.MnuScalaL.Text = "Lunghezze"
        '
        'MnuScalaM
        '
        Me.MnuScalaM.Name = "MnuScalaM"
        Me.MnuScalaM.Size = New System.Drawing.Size(154, 22)
        Me.MnuScalaM.Text = "Momento"
        '
        'MnuScalaV
        '
        Me.MnuScalaV.Name = "MnuScalaV"
        Me.MnuScalaV.Size = New System.Drawing.Size(154, 22)
        Me.MnuScalaV.Text = "Taglio"
        '
        'MnuScalaN
        '
        Me.MnuScalaN.Name = "MnuScalaN"
        Me.MnuScalaN.Size = New System.Drawing.Size(154, 22)
        Me.MnuScalaN.Text = "Sforzo normale"
        '
        'MnuScalaDef
        '
        Me.MnuScalaDef.Name = "MnuScalaDef"
        Me.MnuScalaDef.Size = New System.Drawing.Size(154, 22)
        Me.MnuScalaDef.Text = "Deformata"
        '
        'VisualizzaToolStripMenuItem
        '
        Me.VisualizzaToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuVisSchema, Me.MnuDiagrM, Me.MnuDiagrV, Me.MnuDiagrN, Me.MnuDeformata, Me.MnuEcoDati, Me.MnuRisultati})
        Me.VisualizzaToolStripMenuItem.Name = "VisualizzaToolStripMenuItem"
        Me.VisualizzaToolStripMenuItem.Size = New System.Drawing.Size(69, 20)
        Me.VisualizzaToolStripMenuItem.Text = "Visualizza"
        '
        'MnuVisSchema
        '
        Me.MnuVisSchema.Name = "MnuVisSchema"
        Me.MnuVisSchema.Size = New System.Drawing.Size(230, 22)
        Me.MnuVisSchema.Text = "Schema"
        '
        'MnuDiagrM
        '
        Me.MnuDiagrM.Name = "MnuDiagrM"
        Me.MnuDiagrM.Size = New System.Drawing.Size(230, 22)
        Me.MnuDiagrM.Text = "Diagramma momento M"
        '
        'MnuDiagrV
        '
        Me.MnuDiagrV.Name = "MnuDiagrV"
        Me.MnuDiagrV.Size = New System.Drawing.Size(230, 22)
        Me.MnuDiagrV.Text = "Diagramma taglio V"
        '
        'MnuDiagrN
        '
        Me.MnuDiagrN.Name = "MnuDiagrN"
        Me.MnuDiagrN.Size = New System.Drawing.Size(230, 22)
        Me.MnuDiagrN.Text = "Diagramma sforzo normale N"
        '
        'MnuDeformata
        '
        Me.MnuDeformata.Name = "MnuDeformata"
        Me.MnuDeformata.Size = New System.Drawing.Size(230, 22)
        Me.MnuDeformata.Text = "Deformata (rigida)"
        '
        'MnuEcoDati
        '
        Me.MnuEcoDati.Name = "MnuEcoDati"
        Me.MnuEcoDati.Size = New System.Drawing.Size(230, 22)
        Me.MnuEcoDati.Text = "Eco dei dati"
        '
        'MnuRisultati
        '
        Me.MnuRisultati.Name = "MnuRisultati"
        Me.MnuRisultati.Size = New System.Drawing.Size(230, 22)
        Me.MnuRisultati.Text = "Risultati"
        '
        'MnuInfo
        '
        Me.MnuInfo.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuInfoTel, Me.MnuInfoGenerali, Me.MnuInfoCondizioni})
        Me.MnuInfo.Name = "MnuInfo"
        Me.MnuInfo.Size = New System.Drawing.Size(24, 20)
        Me.MnuInfo.Text = "?"
        '
        'MnuInfoTel
        '
        Me.MnuInfoTel.Name = "MnuInfoTel"
        Me.MnuInfoTel.Size = New System.Drawing.Size(189, 22)
        Me.MnuInfoTel.Text = "Il programma Tel2016"
        '
        'MnuInfoGenerali
        '
        Me.MnuInfoGenerali.Name = "MnuInfoGenerali"
        Me.MnuInfoGenerali.Size = New System.Drawing.Size(189, 22)
        Me.MnuInfoGenerali.Text = "Manuale d'uso"
        '
        'MnuInfoCondizioni
        '
        Me.MnuInfoCondizioni.Name = "MnuInfoCondizioni"
        Me.MnuInfoCondizioni.Size = New System.Drawing.Size(189, 22)
        Me.MnuInfoCondizioni.Text = "Condizioni d'uso"
        '
        'LblOutput
        '
        Me.LblOutput.BackColor = System.Drawing.SystemColors.Info
        Me.LblOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblOutput.Location = New System.Drawing.Point(0, 24)
        Me.LblOutput.Name = "LblOutput"
        Me.LblOutput.Size = New System.Drawing.Size(592, 342)
        Me.LblOutput.TabIndex = 2
        Me.LblOutput.Text = "Output"
        Me.LblOutput.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'LblScale
        '
        Me.LblScale.AutoSize = True
        Me.LblScale.Location = New System.Drawing.Point(0, 24)
        Me.LblScale.Name = "LblScale"
        Me.LblScale.Size = New System.Drawing.Size(34, 13)
        Me.LblScale.TabIndex = 3
        Me.LblScale.Text = "Scala"
        '
        'BoxOutput
        '
        Me.BoxOutput.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BoxOutput.Location = New System.Drawing.Point(147, 165)
        Me.BoxOutput.Multiline = True
        Me.BoxOutput.Name = "BoxOutput"
        Me.BoxOutput.ReadOnly = True
        Me.BoxOutput.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.BoxOutput.Size = New System.Drawing.Size(131, 129)
        Me.BoxOutput.TabIndex = 4
        '
        'LblCondCar
        '
        Me.LblCondCar.AutoSize = True
        Me.LblCondCar.Location = New System.Drawing.Point(0, 94)
        Me.LblCondCar.Name = "LblCondCar"
        Me.LblCondCar.Size = New System.Drawing.Size(105, 13)
        Me.LblCondCar.TabIndex = 5
        Me.LblCondCar.Text = "Condizione di carico "
        '
        'BtnCCincr
        '
        Me.BtnCCincr.Location = New System.Drawing.Point(158, 93)
        Me.BtnCCincr.Name = "BtnCCincr"
        Me.BtnCCincr.Size = New System.Drawing.Size(25, 20)
        Me.BtnCCincr.TabIndex = 6
        Me.BtnCCincr.Text = "+"
        Me.BtnCCincr.UseVisualStyleBackColor = True
        '
        'BtnCCdecr
        '
        Me.BtnCCdecr.Location = New System.Drawing.Point(126, 94)
        Me.BtnCCdecr.Name = "BtnCCdecr"
        Me.BtnCCdecr.Size = New System.Drawing.Size(25, 20)
        Me.BtnCCdecr.TabIndex = 7
        Me.BtnCCdecr.Text = "–"
        Me.BtnCCdecr.UseVisualStyleBackColor = True
        '
        'LblToolTip
        '
        Me.LblToolTip.AutoSize = True
        Me.LblToolTip.ForeColor = System.Drawing.Color.Red
        Me.LblToolTip.Location = New System.Drawing.Point(346, 125)
        Me.LblToolTip.Name = "LblToolTip"
        Me.LblToolTip.Size = New System.Drawing.Size(31, 13)
        Me.LblToolTip.TabIndex = 8
        Me.LblToolTip.Text = "nodo"
        Me.LblToolTip.Visible = False
        '
        'LblTelaio
        '
        Me.LblTelaio.AutoSize = True
        Me.LblTelaio.Location = New System.Drawing.Point(0, 66)
        Me.LblTelaio.Name = "LblTelaio"
        Me.LblTelaio.Size = New System.Drawing.Size(39, 13)
        Me.LblTelaio.TabIndex = 9
        Me.LblTelaio.Text = "Telaio "
        '
        'BtnTincr
        '
        Me.BtnTincr.Location = New System.Drawing.Point(158, 65)
        Me.BtnTincr.Name = "BtnTincr"
        Me.BtnTincr.Size = New System.Drawing.Size(25, 20)
        Me.BtnTincr.TabIndex = 10
        Me.BtnTincr.Text = "+"
        Me.BtnTincr.UseVisualStyleBackColor = True
        '
        'BtnTdecr
        '
        Me.BtnTdecr.Location = New System.Drawing.Point(126, 66)
        Me.BtnTdecr.Name = "BtnTdecr"
        Me.BtnTdecr.Size = New System.Drawing.Size(25, 20)
        Me.BtnTdecr.TabIndex = 11
        Me.BtnTdecr.Text = "–"
        Me.BtnTdecr.UseVisualStyleBackColor = True
        '
        'BtnPdecr
        '
        Me.BtnPdecr.Location = New System.Drawing.Point(349, 94)
        Me.BtnPdecr.Name = "BtnPdecr"
        Me.BtnPdecr.Size = New System.Drawing.Size(25, 20)
        Me.BtnPdecr.TabIndex = 14
        Me.BtnPdecr.Text = "–"
        Me.BtnPdecr.UseVisualStyleBackColor = True
        '
        'BtnPincr
        '
        Me.BtnPincr.Location = New System.Drawing.Point(381, 93)
        Me.BtnPincr.Name = "BtnPincr"
        Me.BtnPincr.Size = New System.Drawing.Size(25, 20)
        Me.BtnPincr.TabIndex = 13
        Me.BtnPincr.Text = "+"
        Me.BtnPincr.UseVisualStyleBackColor = True
        '
        'LblPasso
        '
        Me.LblPasso.AutoSize = True
        Me.LblPasso.Location = New System.Drawing.Point(223, 94)
        Me.LblPasso.Name = "LblPasso"
        Me.LblPasso.Size = New System.Drawing.Size(36, 13)
        Me.LblPasso.TabIndex = 12
        Me.LblPasso.Text = "Passo"
        '
        'FormBase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(592, 366)
        Me.Controls.Add(Me.BtnPdecr)
        Me.Controls.Add(Me.BtnPincr)
        Me.Controls.Add(Me.LblPasso)
        Me.Controls.Add(Me.BtnTdecr)
        Me.Controls.Add(Me.BtnTincr)
        Me.Controls.Add(Me.LblTelaio)
        Me.Controls.Add(Me.LblToolTip)
        Me.Controls.Add(Me.BtnCCdecr)
        Me.Controls.Add(Me.BtnCCincr)
        Me.Controls.Add(Me.LblCondCar)
        Me.Controls.Add(Me.BoxOutput)
        Me.Controls.Add(Me.LblScale)
        Me.Controls.Add(Me.LblOutput)
        Me.Controls.Add(Me.PicGrafico)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "FormBase"
        Me.Text = "Tel2008 - versione 5.2.f IN PREPARAZIONE"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.PicGrafico, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PicGrafico As System.Windows.Forms.PictureBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ApriDatiToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuEsci As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImpostazioniToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SchermoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SchemaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConNodiToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConVincoliToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScalaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuScalaL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuScalaM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuScalaV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuScalaN As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VisualizzaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuVisSchema As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuDiagrM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuDiagrV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuDiagrN As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuEseguiCalcolo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LblOutput As System.Windows.Forms.Label
    Friend WithEvents LblScale As System.Windows.Forms.Label
    Friend WithEvents MnuEcoDati As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuRisultati As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BoxOutput As System.Windows.Forms.TextBox
    Friend WithEvents MnuSalvaRis As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuImpostazioniCalcolo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LblCondCar As System.Windows.Forms.Label
    Friend WithEvents BtnCCincr As System.Windows.Forms.Button
    Friend WithEvents BtnCCdecr As System.Windows.Forms.Button
    Friend WithEvents MnuSalvaImpost As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuInfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuInfoTel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuInfoGenerali As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuInfoCondizioni As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LblToolTip As System.Windows.Forms.Label
    Friend WithEvents LblTelaio As System.Windows.Forms.Label
    Friend WithEvents BtnTincr As System.Windows.Forms.Button
    Friend WithEvents BtnTdecr As System.Windows.Forms.Button
    Friend WithEvents MnuSalvaExcel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BtnPdecr As System.Windows.Forms.Button
    Friend WithEvents BtnPincr As System.Windows.Forms.Button
    Friend WithEvents LblPasso As System.Windows.Forms.Label
    Friend WithEvents MnuDeformata As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuScalaDef As System.Windows.Forms.ToolStripMenuItem

End Class
