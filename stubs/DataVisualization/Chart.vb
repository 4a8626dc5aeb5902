' Stand-in for the chart control of System.Windows.Forms.DataVisualization, which Mono does not
' implement. It holds only what CurvaPO uses and draws it with GDI+: the plot area, the axes with
' their ticks, labels and titles, FastLine series as polylines and Point series as markers.

Namespace System.Windows.Forms.DataVisualization.Charting

    Public Enum SeriesChartType
        Point
        FastLine
    End Enum

    Public Enum MarkerStyle
        None
        Circle
    End Enum

    Public Class LabelStyle
        Public Property Format As String = ""
    End Class

    Public Class Axis
        Public Property Title As String = ""
        Public Property Minimum As Double = Double.NaN
        Public Property Maximum As Double = Double.NaN
        Public Property Interval As Double = 0
        Public Property LabelStyle As New LabelStyle
    End Class

    Public Class ChartArea
        Public Property Name As String = ""
        Public Property AxisX As New Axis
        Public Property AxisY As New Axis
    End Class

    Public Class DataPoint
        Public Property XValue As Double
        Public Property YValues As Double()
    End Class

    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)

        Public Sub AddXY(ByVal X As Double, ByVal Y As Double)
            Add(New DataPoint With {.XValue = X, .YValues = New Double() {Y}})
        End Sub
    End Class

    Public Class Series
        Public Property Name As String = ""
        Public Property ChartArea As String = ""
        ''' <summary>
        ''' Defaults to FastLine here, while the library's Series defaults to Column, a type this
        ''' enum does not offer.
        ''' </summary>
        Public Property ChartType As SeriesChartType = SeriesChartType.FastLine
        Public Property MarkerColor As Color = Color.Empty
        Public Property MarkerBorderColor As Color = Color.Empty
        Public Property MarkerSize As Integer = 5
        Public Property MarkerStyle As MarkerStyle = MarkerStyle.None
        Public Property YValuesPerPoint As Integer = 1
        Public ReadOnly Property Points As New DataPointCollection
    End Class

    Public Class ChartAreaCollection
        Inherits Collection(Of ChartArea)
    End Class

    Public Class SeriesCollection
        Inherits Collection(Of Series)

        Public Overloads Function Add(ByVal Name As String) As Series
            Add = New Series With {.Name = Name}
            Add(Add)
        End Function

        Default Public Overloads ReadOnly Property Item(ByVal Name As String) As Series
            Get
                For Each Serie As Series In Me
                    If Serie.Name = Name Then Return Serie
                Next
                Throw New ArgumentException("Serie non trovata: " & Name)
            End Get
        End Property
    End Class

    Public Class Chart
        Inherits Control
        Implements Global.System.ComponentModel.ISupportInitialize

        Public ReadOnly Property ChartAreas As New ChartAreaCollection
        Public ReadOnly Property Series As New SeriesCollection

        ' The framework's chart redraws itself while its series change; CurvaPO counts on that,
        ' since its step buttons move the marker without touching the chart. A light timer keeps
        ' the drawing current instead, and nothing is invalidated while painting.
        Private WithEvents Aggiorna As New Timer With {.Interval = 250}

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
            Aggiorna.Start()
        End Sub

        Public Sub BeginInit() Implements Global.System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements Global.System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        Private Sub Aggiorna_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Aggiorna.Tick
            If Visible AndAlso IsHandleCreated Then Invalidate()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Aggiorna.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>Plot area, where CurvaPO's click mapping expects it.</summary>
        Public ReadOnly Property AreaGrafico As RectangleF
            Get
                Dim Sinistra As Single = 51 + 0.064 * Width, Alto As Single = 23 + 0.035 * Height
                Return RectangleF.FromLTRB(Sinistra, Alto, Width - 28, -12 + 0.91 * Height)
            End Get
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            ' The Paint handlers run first, since CurvaPO rebuilds its series there.
            MyBase.OnPaint(e)
            If ChartAreas.Count = 0 Then Exit Sub
            Dim Area As RectangleF = AreaGrafico
            If Area.Width <= 0 Or Area.Height <= 0 Then Exit Sub
            ' Only the first chart area is drawn, and every series is plotted on it whatever area
            ' it names; the library draws each area and places each series in the area it names.
            Dim AssiX As Axis = ChartAreas(0).AxisX, AssiY As Axis = ChartAreas(0).AxisY
            Dim X0, X1, Y0, Y1 As Double
            Estremi(AssiX, X0, X1)
            Estremi(AssiY, Y0, Y1)
            Dim G As Graphics = e.Graphics
            G.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Dim Pixel = Function(X As Double, Y As Double) New PointF(Area.Left + (X - X0) / (X1 - X0) * Area.Width, Area.Bottom - (Y - Y0) / (Y1 - Y0) * Area.Height)

            ' assi, tacche ed etichette
            Dim Centrato As New StringFormat With {.Alignment = StringAlignment.Center}
            Dim ADestra As New StringFormat With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center}
            G.DrawRectangle(Pens.Black, Area.X, Area.Y, Area.Width, Area.Height)
            For Each Tacca As Double In Tacche(AssiX, X0, X1)
                Dim P As PointF = Pixel(Tacca, Y0)
                G.DrawLine(Pens.LightGray, P.X, Area.Top, P.X, Area.Bottom)
                G.DrawLine(Pens.Black, P.X, Area.Bottom, P.X, Area.Bottom + 4)
                G.DrawString(Tacca.ToString(AssiX.LabelStyle.Format), Font, Brushes.Black, P.X, Area.Bottom + 5, Centrato)
            Next
            For Each Tacca As Double In Tacche(AssiY, Y0, Y1)
                Dim P As PointF = Pixel(X0, Tacca)
                G.DrawLine(Pens.LightGray, Area.Left, P.Y, Area.Right, P.Y)
                G.DrawLine(Pens.Black, Area.Left - 4, P.Y, Area.Left, P.Y)
                G.DrawString(Tacca.ToString(AssiY.LabelStyle.Format), Font, Brushes.Black, Area.Left - 5, P.Y, ADestra)
            Next
            G.DrawString(AssiX.Title, Font, Brushes.Black, Area.Left + Area.Width / 2, Area.Bottom + 8 + Font.Height, Centrato)
            Dim Stato As Drawing2D.GraphicsState = G.Save()
            G.TranslateTransform(4, Area.Top + Area.Height / 2)
            G.RotateTransform(-90)
            G.DrawString(AssiY.Title, Font, Brushes.Black, 0, 0, Centrato)
            G.Restore(Stato)

            ' serie
            G.SetClip(Area)
            For Each Serie As Series In Series
                Dim Punti As New List(Of PointF)
                For Each Punto As DataPoint In Serie.Points
                    Punti.Add(Pixel(Punto.XValue, Punto.YValues(0)))
                Next
                If Serie.ChartType = SeriesChartType.FastLine Then
                    If Punti.Count > 1 Then G.DrawLines(Pens.SteelBlue, Punti.ToArray())
                Else
                    ' Point series always get a filled circle, whatever their MarkerStyle, and
                    ' FastLine series are always drawn in SteelBlue; the library draws the chosen
                    ' marker style.
                    Dim Lato As Single = Serie.MarkerSize
                    Using Riempi As New SolidBrush(If(Serie.MarkerColor.IsEmpty, Color.SteelBlue, Serie.MarkerColor)), Bordo As New Pen(If(Serie.MarkerBorderColor.IsEmpty, Color.SteelBlue, Serie.MarkerBorderColor))
                        For Each P As PointF In Punti
                            G.FillEllipse(Riempi, P.X - Lato / 2, P.Y - Lato / 2, Lato, Lato)
                            G.DrawEllipse(Bordo, P.X - Lato / 2, P.Y - Lato / 2, Lato, Lato)
                        Next
                    End Using
                End If
            Next
            G.ResetClip()
        End Sub

        ' Limiti di un asse: quelli assegnati (CurvaPO li assegna insieme alle serie), altrimenti 0 e 1
        Private Sub Estremi(ByVal Asse As Axis, ByRef Minimo As Double, ByRef Massimo As Double)
            ' An unset (NaN) limit becomes 0 or 1 here, whereas the library scales an unset axis
            ' to the plotted data.
            Minimo = If(Double.IsNaN(Asse.Minimum), 0, Asse.Minimum)
            Massimo = If(Double.IsNaN(Asse.Maximum), 1, Asse.Maximum)
            If Massimo <= Minimo Then Massimo = Minimo + 1
        End Sub

        ' Tacche ogni Interval da Minimum a Maximum
        Private Function Tacche(ByVal Asse As Axis, ByVal Minimo As Double, ByVal Massimo As Double) As List(Of Double)
            Tacche = New List(Of Double)
            ' With Interval left at 0, no ticks, grid lines or labels are drawn; the library picks
            ' an interval on its own in that case.
            If Asse.Interval <= 0 Then Exit Function
            Dim n As Integer = Math.Floor((Massimo - Minimo) / Asse.Interval + 0.000001)
            For i As Integer = 0 To Math.Min(n, 1000)
                Tacche.Add(Minimo + i * Asse.Interval)
            Next
        End Function

    End Class

End Namespace
