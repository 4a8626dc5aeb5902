''' <summary>
''' Plots one of three pairings of the current element's per-step arrays, chosen by SelezioneCmb: Dt
''' relative to step 0 against Vb, ag against Vb, or ag against relative Dt. A red point marks step
''' CurrPasso. Clicking the chart selects the nearest matching step and refreshes FormBase.
''' VisualizzaCurvaPO builds the series and calls Visualizza_ParteComune, which scales both axes
''' through ValoriAsse_2 and ValoriAsse_1 and stores the limits in InfAx. The click handler reads
''' InfAx back to turn pixels into data values, so a plot must have been drawn before clicks give
''' meaningful steps.
''' </summary>
Public Class CurvaPO
    ''' <summary>
    ''' Holds the axis limits last applied to the chart, in data units, so a mouse position can be
    ''' mapped back to curve coordinates.
    ''' </summary>
    Structure InfoAssi
        Dim Xmin As Double
        Dim Xmax As Double
        Dim Ymin As Double
        Dim Ymax As Double
    End Structure
    ''' <summary>
    ''' Written only by Visualizza_ParteComune. Until a curve with more than one step is drawn, all
    ''' four limits are zero and every click maps to (0,0).
    ''' </summary>
    Dim InfAx As InfoAssi
    ''' <summary>
    ''' Resets the selector to the first plot type before the chart is sized and shown.
    ''' </summary>
    Private Sub CurvaPO_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FormBase.PicGrafico.Update()
        SelezioneCmb.SelectedIndex = 0
        ' SizeChanged first ran before the font autoscaling: size the chart from the scaled form.
        CurvaPO_SizeChanged(sender, e)
        DiagrammaChr.Visible = True
    End Sub

    ''' <summary>
    ''' Keeps the chart filling the form less fixed margins, and keeps the selector 175 pixels in
    ''' from the right edge.
    ''' </summary>
    Private Sub CurvaPO_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        DiagrammaChr.Width = Size.Width - 20
        DiagrammaChr.Height = Size.Height - 70
        SelezioneCmb.Location = New Point(Width - 175, 12)
        DiagrammaChr.Visible = True
    End Sub

    Private Sub SelezioneCmb_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelezioneCmb.SelectedIndexChanged
        DiagrammaChr.Visible = True
    End Sub

    ''' <summary>
    ''' Converts the click to data coordinates, rebuilds the same arrays the chart shows, lets
    ''' CercaPasso pick a step, then updates FormBase and redraws so the red marker moves.
    ''' </summary>
    Private Sub DiagrammaChr_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DiagrammaChr.MouseClick
        Dim x0, y0 As Double, DimDt, Root0, DimVb, Centro0 As Integer
        Dim DsV As Single
        Dim Dt(TelCorr.PO(CurrPO).Stato.Passo), Vb(TelCorr.PO(CurrPO).Stato.Passo) As Double

        Dim p As Point

        ' Cursor.Position is in screen coordinates. Subtracting the form location and fixed
        ' offsets gives a position relative to the chart.
        p = Cursor.Position
        Dim L, H, X0s, Y0s As Integer
        L = DiagrammaChr.Width
        H = DiagrammaChr.Height
        X0s = Location.X
        Y0s = Location.Y
        p.X += -Location.X - 4
        p.Y += -Location.Y - 54

        ' Centro0 and Root0 are estimated pixel columns of Xmin and Xmax, and x0 interpolates
        ' linearly between them. For example, with width 600, Centro0 is 89 and Root0 is 572, so
        ' p.X = 330 gives about halfway between Xmin and Xmax.
        Centro0 = 51 + 0.064 * DiagrammaChr.Width
        Root0 = DiagrammaChr.Width - 28
        x0 = InfAx.Xmin + (p.X - Centro0) / (Root0 - Centro0) * (InfAx.Xmax - InfAx.Xmin)
        ' Clamping makes a click outside the plot area act like one on the nearest axis limit.
        x0 = Math.Min(Math.Max(InfAx.Xmin, x0), InfAx.Xmax)

        ' Pixel rows grow downward, so DimVb (lower row) maps to Ymin and DimDt (upper row) to
        ' Ymax. With height 400, these are 352 and 37.
        DimVb = -12 + 0.91 * DiagrammaChr.Height
        DimDt = 23 + 0.035 * DiagrammaChr.Height
        y0 = InfAx.Ymin + (p.Y - DimVb) / (DimDt - DimVb) * (InfAx.Ymax - InfAx.Ymin)
        y0 = Math.Min(Math.Max(InfAx.Ymin, y0), InfAx.Ymax)

        ' Uses the same sign rule as VisualizzaCurvaPO, so the searched arrays match what is on
        ' screen.
        If TelCorr.PO(CurrPO).Dt(TelCorr.PO(CurrPO).Stato.Passo) >= 0 Then
            DsV = 1
        Else
            DsV = -1
        End If
        Select Case SelezioneCmb.SelectedIndex
            Case 0
                For Pas As Integer = 0 To TelCorr.PO(CurrPO).Stato.Passo
                    Dt(Pas) = (TelCorr.PO(CurrPO).Dt(Pas) - TelCorr.PO(CurrPO).Dt(0)) * Dsv
                    Vb(Pas) = TelCorr.PO(CurrPO).Vb(Pas) * Dsv
                Next
                ' The tolerance is a tenth of Ymax. If the click is farther than that from the
                ' curve vertically, CurrPasso keeps its old value.
                CercaPasso(x0, y0, TelCorr.PO(CurrPO).Stato.Passo, Dt, Vb, InfAx.Ymax / 10, CurrPasso)
            Case 1
                For Pas As Integer = 0 To TelCorr.PO(CurrPO).Stato.Passo
                    Dt(Pas) = TelCorr.PO(CurrPO).ag(Pas) * Dsv
                    Vb(Pas) = TelCorr.PO(CurrPO).Vb(Pas) * Dsv
                Next
                CercaPasso(x0, y0, TelCorr.PO(CurrPO).Stato.Passo, Dt, Vb, InfAx.Ymax / 10, CurrPasso)
            Case 2
                For Pas As Integer = 0 To TelCorr.PO(CurrPO).Stato.Passo
                    Dt(Pas) = TelCorr.PO(CurrPO).ag(Pas) * Dsv
                    Vb(Pas) = (TelCorr.PO(CurrPO).Dt(Pas) - TelCorr.PO(CurrPO).Dt(0)) * Dsv
                Next
                CercaPasso(x0, y0, TelCorr.PO(CurrPO).Stato.Passo, Dt, Vb, InfAx.Ymax / 10, CurrPasso)
        End Select
        FormBase.LblPasso.Text = "Passo " & Str(CurrPasso) & " - ag = " & FormatPlus("#.### g", TelCorr.PO(CurrPO).ag(CurrPasso), "", "", "", "", "", "", "")

        ' Disables step-forward at TelG's last step and step-back at step 0.
        If CurrPasso = TelG.PO(CurrPO).Stato.Passo Then
            FormBase.BtnPincr.Enabled = False
        Else
            FormBase.BtnPincr.Enabled = True
        End If
        If CurrPasso = 0 Then
            FormBase.BtnPdecr.Enabled = False
        Else
            FormBase.BtnPdecr.Enabled = True
        End If
        FormBase.MostraCC()
        FormBase.AggiornaImmagine()
        VisualizzaCurvaPO()
        FormBase.PicGrafico.Update()
        FormBase.LblPasso.Update()
    End Sub
    ''' <summary>
    ''' Redraws only while VisualizzaPO is set. Each redraw rebuilds the series from the data.
    ''' </summary>
    Private Sub DiagrammaChr_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles DiagrammaChr.Paint
        If VisualizzaPO Then
            VisualizzaCurvaPO()
        End If
    End Sub

    Sub VisualizzaCurvaPO()
        Dim ultimoPasso As Integer = TelCorr.PO(CurrPO).Stato.Passo
        Dim Dsv As System.Single
        ' When the final Dt is negative, both plotted quantities are multiplied by -1, and the
        ' axis titles gain a minus sign to say so.
        If TelCorr.PO(CurrPO).Dt(ultimoPasso) >= 0 Then
            Dsv = 1
        Else
            Dsv = -1
        End If
        Select Case SelezioneCmb.SelectedIndex
            Case 0
                If Dsv > 0 Then
                    DiagrammaChr.ChartAreas(0).AxisX.Title = "spostamento Dt [mm]"
                    DiagrammaChr.ChartAreas(0).AxisY.Title = "taglio Vb [kN]"
                Else
                    DiagrammaChr.ChartAreas(0).AxisX.Title = "spostamento -Dt [mm]"
                    DiagrammaChr.ChartAreas(0).AxisY.Title = "taglio -Vb [kN]"
                End If
            Case 1
                If Dsv > 0 Then
                    DiagrammaChr.ChartAreas(0).AxisX.Title = "accelerazione ag [g]"
                    DiagrammaChr.ChartAreas(0).AxisY.Title = "taglio Vb [kN]"
                Else
                    DiagrammaChr.ChartAreas(0).AxisX.Title = "accelerazione -ag [g]"
                    DiagrammaChr.ChartAreas(0).AxisY.Title = "taglio -Vb [kN]"
                End If
            Case 2
                If Dsv > 0 Then
                    DiagrammaChr.ChartAreas(0).AxisX.Title = "accelerazione ag [g]"
                    DiagrammaChr.ChartAreas(0).AxisY.Title = "spostamento Dt [mm]"
                Else
                    DiagrammaChr.ChartAreas(0).AxisX.Title = "accelerazione -ag [g]"
                    DiagrammaChr.ChartAreas(0).AxisY.Title = "spostamento -Dt [mm]"
                End If
        End Select

        ' Each array has ultimoPasso + 1 entries, one per step from 0.
        Dim x(ultimoPasso), y(ultimoPasso) As Double

        For Pas As Integer = 0 To ultimoPasso
            Select Case SelezioneCmb.SelectedIndex
                Case 0
                    ' Displacement is taken relative to step 0, so the curve starts at x = 0.
                    x(Pas) = (TelCorr.PO(CurrPO).Dt(Pas) - TelCorr.PO(CurrPO).Dt(0)) * Dsv
                    y(Pas) = TelCorr.PO(CurrPO).Vb(Pas) * Dsv
                Case 1
                    x(Pas) = TelCorr.PO(CurrPO).ag(Pas) * Dsv
                    y(Pas) = TelCorr.PO(CurrPO).Vb(Pas) * Dsv
                Case 2
                    x(Pas) = TelCorr.PO(CurrPO).ag(Pas) * Dsv
                    y(Pas) = (TelCorr.PO(CurrPO).Dt(Pas) - TelCorr.PO(CurrPO).Dt(0)) * Dsv
            End Select
        Next
        DiagrammaChr.Visible = True

        ' With no step past 0, the previous series and axis scaling are left as they were.
        If ultimoPasso <= 0 Then
            Exit Sub
        End If

        ' Both series are recreated on every call, so repeated paints do not accumulate points.
        DiagrammaChr.Series.Clear()
        DiagrammaChr.Series.Add("CurvaPO")
        DiagrammaChr.Series("CurvaPO").ChartType = DataVisualization.Charting.SeriesChartType.FastLine

        For Pas As Integer = 0 To ultimoPasso
            DiagrammaChr.Series("CurvaPO").Points.AddXY(x(Pas), y(Pas))
        Next
        DiagrammaChr.Series.Add("PuntoPO")
        DiagrammaChr.Series("PuntoPO").ChartType = DataVisualization.Charting.SeriesChartType.Point
        DiagrammaChr.Series("PuntoPO").MarkerColor = Color.Red
        DiagrammaChr.Series("PuntoPO").MarkerBorderColor = Color.Red

        DiagrammaChr.Series("PuntoPO").MarkerStyle = DataVisualization.Charting.MarkerStyle.Circle
        ' CurrPasso indexes x and y directly, so it must lie between 0 and ultimoPasso.
        DiagrammaChr.Series("PuntoPO").Points.AddXY(x(CurrPasso), y(CurrPasso))
        Visualizza_ParteComune(ultimoPasso, x, y, False)
    End Sub

    ''' <summary>
    ''' Scales each axis independently and stores the resulting limits in InfAx for click mapping.
    ''' Only the Y axis may be forced symmetric about zero.
    ''' </summary>
    Sub Visualizza_ParteComune(ByVal nPun As Integer, ByVal xPun As Double(), ByVal yPun As Double(), ByVal Ysimm As Boolean)
        Dim ValForm As String = ""
        Dim ValMin, ValMax, ValTic As Single
        ValoriAsse_2(nPun, xPun, False, ValMin, ValMax, ValTic, ValForm)
        InfAx.Xmin = ValMin
        InfAx.Xmax = ValMax
        DiagrammaChr.ChartAreas(0).AxisX.Minimum = ValMin
        DiagrammaChr.ChartAreas(0).AxisX.Maximum = ValMax
        DiagrammaChr.ChartAreas(0).AxisX.Interval = ValTic
        DiagrammaChr.ChartAreas(0).AxisX.LabelStyle.Format = ValForm

        ValoriAsse_2(nPun, yPun, Ysimm, ValMin, ValMax, ValTic, ValForm)
        InfAx.Ymin = ValMin
        InfAx.Ymax = ValMax
        DiagrammaChr.ChartAreas(0).AxisY.Minimum = ValMin
        DiagrammaChr.ChartAreas(0).AxisY.Maximum = ValMax
        DiagrammaChr.ChartAreas(0).AxisY.Interval = ValTic
        DiagrammaChr.ChartAreas(0).AxisY.LabelStyle.Format = ValForm
    End Sub

    ''' <summary>
    ''' Finds the first step whose x is at least x0 and accepts it only if its y is within dy of y0.
    ''' Otherwise Passo is unchanged. When x0 is beyond every x, the last step is tested.
    ''' </summary>
    Sub CercaPasso(ByVal x0 As Double, ByVal y0 As Double, ByVal nPun As Integer, ByVal x() As Double, ByVal y() As Double, ByVal dy As Double, ByRef Passo As Integer)
        If x0 <= x(0) Then
            If Math.Abs(y0 - y(0)) <= dy Then
                Passo = 0
            End If
        Else
            For Pas As Integer = 1 To nPun
                If x0 <= x(Pas) Then
                    If Math.Abs(y0 - y(Pas)) <= dy Then
                        Passo = Pas
                    End If
                    Exit Sub
                End If
            Next Pas
            If Math.Abs(y0 - y(nPun)) <= dy Then
                Passo = nPun
            End If
        End If
    End Sub



    ''' <summary>
    ''' Picks a tick of 1, 2 or 5 times a power of ten and a tick count covering ValP. For example,
    ''' 37 gives 4 ticks of 10, 7.3 gives 4 ticks of 2, and 1.2 gives 3 ticks of 0.5.
    ''' </summary>
    Public Sub ValoriAsse_1(ByVal ValP As Single, ByRef nTic As Short, ByRef ValTic As Single, ByRef ValForm As String)
        ' calcola per una variabile (asse delle ascisse o delle ordinate) 
        ' il valore di divisione in modo che la variabile sia compresa
        ' tra 0 e 9.99 da cui poi
        ' il numero totale di suddivisioni dell'asse
        ' il valore dell'incremento tra una tacca e l'altra
        ' la formattazione della stringa per l'etichetta (numero di zeri  )
        Dim mod2 As Integer, PotDec As Integer, Intero As Integer, Frazione As Single
        ' ValP must be positive, and ValoriAsse_2 only passes positive values. Int floors the
        ' logarithm, so 37 gives PotDec 1 and Frazione 3.7.
        PotDec = Int(Math.Log10(ValP))
        Frazione = ValP / (10 ^ PotDec)
        ' An exact power of ten is treated as 10 in the lower decade. So 100 becomes 5 ticks of 20
        ' rather than one tick of 100.
        If Frazione = 1 Then
            PotDec = PotDec - 1
            Frazione = 10
        End If
        If Int(Frazione) < Frazione Then
            Intero = Int(Frazione) + 1
        Else
            Intero = Int(Frazione)
        End If
        If Intero <= 2 Then
            PotDec = PotDec - 1
            If Frazione <= 1.5 Then
                nTic = 3
            Else
                nTic = 4
            End If
            ValTic = 5 * 10 ^ PotDec
        ElseIf Intero <= 5 Then
            nTic = Intero
            ValTic = 10 ^ PotDec
        Else
            ' An odd count is rounded up so it halves exactly into ticks of 2 × 10^PotDec.
            Math.DivRem(Intero, 2, mod2)
            If mod2 = 1 Then Intero = Intero + 1
            nTic = Intero / 2
            ValTic = 2 * 10 ^ PotDec
        End If
        ' Labels are integers for ticks of 10 or more. Otherwise they show max(1, -PotDec)
        ' decimals, for example " #0.0" for PotDec -1 and " #0.#0" for PotDec -2.
        If PotDec > 0 Then
            ValForm = " #####0"
        Else
            ValForm = " #0."
            For c1 As Integer = 1 To -PotDec - 1
                ValForm = ValForm & "#"
            Next c1
            ValForm = ValForm & "0"
        End If
    End Sub

    ''' <summary>
    ''' The positive and negative extents are scaled separately. The larger tick wins, and the other
    ''' side's tick count is rescaled upward to still cover its data. For data from -12 to 37, the
    ''' results are 4 ticks of 10 and 3 ticks of 5, which become an axis from -20 to about 40.
    ''' </summary>
    Public Sub ValoriAsse_2(ByVal nPun As Integer, ByVal ValPun As Double(), ByVal Simm As Boolean, ByRef ValMin As Single, ByRef ValMax As Single, ByRef ValTic As Single, ByRef ValForm As String)
        ' calcola per una variabile (asse delle ascisse o delle ordinate) 
        ' il valore di divisione in modo che la variabile sia compresa
        ' tra 0 e 9.99 da cui poi
        ' il numero totale di suddivisioni dell'asse
        ' il valore dell'incremento tra una tacca e l'altra
        ' la formattazione del numero per l'etichetta (numero di zeri  )
        Dim nTicPos, nTicNeg As Short
        Dim TicPos, TicNeg As Single
        Dim ValP, ValN As Single
        Dim ValFP, ValFN As String
        nTicPos = 0 : nTicNeg = 0
        TicPos = 0 : TicNeg = 0
        ValFP = "" : ValFN = ""
        ' ValP receives the minimum of the data and ValN the maximum.
        ValP = Funzioni.Min1D(0, nPun, ValPun)
        ValN = Funzioni.Max1D(0, nPun, ValPun)
        If Simm Then
            ' In symmetric mode, both sides take the larger magnitude.
            ValN = Math.Max(ValN, -ValP)
            ValP = -ValN
        End If
        ' All-zero data is given a nominal extent of 1, so the axis runs from 0 to about 1 with
        ' ticks of 0.2.
        If ValN = 0 And ValP = 0 Then ValN = 1 : ValP = 1
        If ValN > 0 Then ValoriAsse_1(ValN, nTicPos, TicPos, ValFP)
        If ValP < 0 Then ValoriAsse_1(-ValP, nTicNeg, TicNeg, ValFN)
        If TicNeg > TicPos Then
            ValTic = TicNeg
            nTicPos = RoundInt(nTicPos * TicPos / ValTic)
            ValForm = ValFN
        ElseIf TicNeg = TicPos Then
            ValTic = TicPos
            ValForm = ValFP
        Else
            ValTic = TicPos
            nTicNeg = RoundInt(nTicNeg * TicNeg / ValTic)
            ValForm = ValFP
        End If
        ValMin = -nTicNeg * ValTic
        ' Padding the maximum by a thousandth of a tick keeps the top tick value strictly inside
        ' the axis range.
        ValMax = (nTicPos + 0.001) * ValTic
    End Sub

    ''' <summary>
    ''' Returns the ceiling: any fractional part adds 1 to the floor. So 1.5 gives 2, and -1.5 gives
    ''' -1.
    ''' </summary>
    Function RoundInt(ByVal V As Double) As Integer
        Dim Intero As Integer, Frazione As Single
        Intero = Int(V)
        Frazione = V - Intero
        If Frazione = 0 Then
            RoundInt = Intero
        Else
            RoundInt = Intero + 1
        End If
    End Function


End Class
