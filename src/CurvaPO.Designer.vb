<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CurvaPO
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim ChartArea3 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Me.SelezioneCmb = New System.Windows.Forms.ComboBox()
        Me.DiagrammaChr = New System.Windows.Forms.DataVisualization.Charting.Chart()
        CType(Me.DiagrammaChr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SelezioneCmb
        '
        Me.SelezioneCmb.FormattingEnabled = True
        Me.SelezioneCmb.Items.AddRange(New Object() {"Vb-Dt", "Vb-ag", "Dt-ag"})
        Me.SelezioneCmb.Location = New System.Drawing.Point(299, 12)
        Me.SelezioneCmb.Name = "SelezioneCmb"
        Me.SelezioneCmb.Size = New System.Drawing.Size(140, 21)
        Me.SelezioneCmb.TabIndex = 5
        '
        'DiagrammaChr
        '
        ChartArea3.Name = "ChartArea1"
        Me.DiagrammaChr.ChartAreas.Add(ChartArea3)
        Me.DiagrammaChr.Location = New System.Drawing.Point(-1, 39)
        Me.DiagrammaChr.Name = "DiagrammaChr"
        Series1.ChartArea = "ChartArea1"
        Series1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine
        Series1.MarkerBorderColor = System.Drawing.Color.Red
        Series1.MarkerColor = System.Drawing.Color.Red
        Series1.MarkerSize = 15
        Series1.MarkerStyle = System.Windows.Forms.DataVisualization.Charting.MarkerStyle.Circle
        Series1.Name = "Series1"
        Series1.YValuesPerPoint = 2
        Me.DiagrammaChr.Series.Add(Series1)
        Me.DiagrammaChr.Size = New System.Drawing.Size(452, 300)
        Me.DiagrammaChr.TabIndex = 6
        Me.DiagrammaChr.Text = "Chart1"
        '
        'CurvaPO
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(451, 335)
        Me.Controls.Add(Me.DiagrammaChr)
        Me.Controls.Add(Me.SelezioneCmb)
        Me.Name = "CurvaPO"
        Me.Text = "Curva pushover"
        CType(Me.DiagrammaChr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SelezioneCmb As System.Windows.Forms.ComboBox
    Friend WithEvents DiagrammaChr As System.Windows.Forms.DataVisualization.Charting.Chart
End Class
