Module Grafica

	''' <summary>
	''' Picks a diagram scale from the larger of two end-value arrays, both read over members 1 to
	''' JZ. ValoriToDiagramma divides values by this scale, so a larger result draws a smaller
	''' diagram.
	''' </summary>
	Function AutoScale(ByVal JZ As Integer, ByVal CS1() As Double, ByVal CS2() As Double)

		Dim Lim1 As Double, Lim2 As Double, CSmax As Double

		Lim1 = Math.Max(Max1D(1, JZ, CS1), (-Min1D(1, JZ, CS1)))
		Lim2 = Math.Max(Max1D(1, JZ, CS2), (-Min1D(1, JZ, CS2)))
		CSmax = Math.Max(Lim1, Lim2)

		' The peak value is mapped onto a tenth of the drawing height and rounded half up. For
		' example, a peak of 250 with PixH * ScalaPy = 500 gives 250 / 50 = 5.
		AutoScale = Int(CSmax / (PixH * Info.ScalaPy / 10) + 0.5)

		' A zero scale would make ValoriToDiagramma divide by zero, so 1 is the floor.
		If AutoScale = 0 Then AutoScale = 1

	End Function

	''' <summary>
	''' Picks the deformation magnification. The largest X displacement, drawn at Scala.Def / 1000
	''' per unit, is held to a tenth of the Y extent, and the largest Y displacement to a tenth of
	''' the X extent.
	''' </summary>
	Function AutoScaleDef(ByVal IZ As Integer, ByVal X() As Double, ByVal Y() As Double, ByVal vx() As Double, ByVal vy() As Double)

		Dim DX As Double    'lunghezza caratteristica in direzione X
		Dim DY As Double    'lunghezza caratteristica in direzione Y
		Dim Lim1 As Double
		Dim Lim2 As Double
		Dim Spost As Double

		DX = Max1D(1, TelCorr.Nodi, X) - Min1D(1, TelCorr.Nodi, X)
		DY = Max1D(1, TelCorr.Nodi, Y) - Min1D(1, TelCorr.Nodi, Y)
		Dim VXmax As Double = Math.Max(Max1D(1, IZ, vx), (-Min1D(1, IZ, vx)))
		Dim VYmax As Double = Math.Max(Max1D(1, IZ, vy), (-Min1D(1, IZ, vy)))
		'spostamento adimensionalizzato massimo ammesso in direzione X e Y
		Lim1 = DY / (10.0 * VXmax) * 1000.0
		' For example, DY = 6 and VXmax = 0.02 give 6 / 0.2 * 1000 = 30000, and 0.02 * 30000 /
		' 1000 = 0.6 = DY / 10.
		Lim2 = DX / (10.0 * VYmax) * 1000.0
		'spostamento massimo che compare nelle figure (una direzione senza estensione né spostamento, 0 / 0, non pone limiti):
		Spost = Math.Min(If(Double.IsNaN(Lim1), Lim2, Lim1), If(Double.IsNaN(Lim2), Lim1, Lim2))
		'nessuno spostamento (es. passo 0 della pushover): la deformata coincide con lo schema, scala 1 come in AutoScale
		If Double.IsInfinity(Spost) Then Spost = 1

		AutoScaleDef = Int(Spost + 0.5)

	End Function

	''' <summary>
	''' Picks the length scale Ls so the frame fills at most about 80% of the drawing area in each
	''' direction. Punto draws X * 1000 / Ls / ScalaPx pixels.
	''' </summary>
	Function AutoScaleL()

		Dim DXmin As Double
		Dim DXmax As Double
		Dim DYmin As Double
		Dim DYmax As Double
		Dim Lim1 As Double
		Dim Lim2 As Double
		Dim Lima As Double

		DXmin = Min1D(1, TelCorr.Nodi, TelCorr.X)
		DXmax = Max1D(1, TelCorr.Nodi, TelCorr.X)
		DYmin = Min1D(1, TelCorr.Nodi, TelCorr.Y)
		DYmax = Max1D(1, TelCorr.Nodi, TelCorr.Y)

		Lim1 = (DXmax - DXmin) * 1000.0 / (0.8 * PixW * Info.ScalaPx)
		Lim2 = (DYmax - DYmin) * 1000.0 / (0.8 * PixH * Info.ScalaPy)
		' The larger limit is taken so both directions fit. For example, DX = 20, PixW = 800 and
		' ScalaPx = 0.25 give 20000 / 160 = 125. Rounding to nearest can land slightly under the
		' limit.
		Lima = Math.Max(Lim1, Lim2)

		AutoScaleL = Int(Lima + 0.5)

	End Function

	Private Sub CoordinateP(ByVal Xi As Double, ByVal Yi As Double, ByVal Ang As Double, _
	 ByVal Dist As Double, ByRef XP As Double, ByRef YP As Double)

		XP = Xi + Dist * Math.Cos(Ang)
		YP = Yi + Dist * Math.Sin(Ang)

	End Sub

	Public Sub DisegnaCerniere(ByVal e As System.Windows.Forms.PaintEventArgs, _
	 ByVal IZ As Integer, ByVal X() As Double, ByVal Y() As Double, ByVal JZ As Integer, _
	 ByVal TipoAsta() As String, ByVal Estr(,) As Integer, ByVal Cer1() As Short, _
	 ByVal Cer2() As Short, ByVal CrV1() As Short, ByVal CrV2() As Short, _
	 ByVal nPassi As Integer, ByVal Passo As Integer, ByVal Op As Point)

		'subroutine che disegna tutte le cerniere presenti

		Dim J As Short
		Dim C1 As Point, C2 As Point
		Dim P1 As Point, P2 As Point, P3 As Point, P4 As Point
		Dim Dx As Double, Dy As Double
		Dim Lung As Double
		Dim FillBlue As New Pen(Color.Blue)
		Dim FillRed As New Pen(Color.Red)
		Dim S As Integer = 10 : Dim Shalf As Integer = S \ 2 'cerniera
		Dim T As Integer = 12 : Dim Thalf As Integer = T \ 2 'incastro
		Dim SM As Single = 0.2 : Dim TM As Single = 0.15

		Dim X1 As Double, Y1 As Double, X2 As Double, Y2 As Double

		For J = 1 To JZ

			X1 = X(Estr(J, 1)) : Y1 = Y(Estr(J, 1))
			X2 = X(Estr(J, 2)) : Y2 = Y(Estr(J, 2))
			Dx = X2 - X1
			Dy = Y2 - Y1
			Dim Ang As Double = Math.Atan2(Dy, Dx)
			Lung = Math.Sqrt(Dy ^ 2 + Dx ^ 2)

			' The pens are widened to 3 further down for the same member, so the width must be
			' reset at the start of each member.
			FillBlue.Width = 1.0
			FillRed.Width = 1.0

			' An end hinge is drawn only if it exists (not -1) and appeared at or before step
			' Passo. It is blue for earlier steps and red when it appears at the current step.
			' Types "P", and "C1" or "C2" for the matching end, get no hinge circle.
			If Not TipoAsta(J) = "P" And Not TipoAsta(J) = "C1" And Cer1(J) <= Passo And Cer1(J) <> -1 Then
				' The offset SM / (100 / Ls) grows with Ls, and Punto divides by Ls, so the circle
				' sits a fixed number of pixels inside the member end whatever the scale.
				C1 = Punto(Op, X1 + SM / (100 / Scala.Ls) * Math.Cos(Ang), Y1 + SM / (100 / Scala.Ls) * Math.Sin(Ang))
				If Cer1(J) < Passo Then
					e.Graphics.DrawEllipse(FillBlue, C1.X - Shalf, C1.Y - Shalf, S, S)
					e.Graphics.FillEllipse(Brushes.Blue, C1.X - Shalf, C1.Y - Shalf, S, S)
				Else
					e.Graphics.DrawEllipse(FillRed, C1.X - Shalf, C1.Y - Shalf, S, S)
					e.Graphics.FillEllipse(Brushes.Red, C1.X - Shalf, C1.Y - Shalf, S, S)
				End If
			End If
			If Not TipoAsta(J) = "P" And Not TipoAsta(J) = "C2" And Cer2(J) <= Passo And Cer2(J) <> -1 Then
				C2 = Punto(Op, X2 - SM / (100 / Scala.Ls) * Math.Cos(Ang), Y2 - SM / (100 / Scala.Ls) * Math.Sin(Ang))
				If Cer2(J) < Passo Then
					e.Graphics.DrawEllipse(FillBlue, C2.X - Shalf, C2.Y - Shalf, S, S)
					e.Graphics.FillEllipse(Brushes.Blue, C2.X - Shalf, C2.Y - Shalf, S, S)
				Else
					e.Graphics.DrawEllipse(FillRed, C2.X - Shalf, C2.Y - Shalf, S, S)
					e.Graphics.FillEllipse(Brushes.Red, C2.X - Shalf, C2.Y - Shalf, S, S)
				End If
			End If

			FillBlue.Width = 3.0
			FillRed.Width = 3.0

			If CrV1(J) <= Passo And CrV1(J) <> -1 Then
				C1 = Punto(Op, X1 + TM / (100 / Scala.Ls) * Math.Cos(Ang), Y1 + TM / (100 / Scala.Ls) * Math.Sin(Ang))
				' P1-P2 and P3-P4 are perpendicular diagonals of equal length centred on C1 and
				' turned with the member, so they form a cross.
				P1.X = C1.X - Thalf * (Math.Sin(Ang) + Math.Cos(Ang)) : P1.Y = C1.Y - Thalf * (Math.Sin(Ang) - Math.Cos(Ang))
				P2.X = C1.X + Thalf * (Math.Sin(Ang) + Math.Cos(Ang)) : P2.Y = C1.Y + Thalf * (Math.Sin(Ang) - Math.Cos(Ang))
				P3.X = C1.X + Thalf * (Math.Cos(Ang) - Math.Sin(Ang)) : P3.Y = C1.Y + Thalf * (Math.Cos(Ang) + Math.Sin(Ang))
				P4.X = C1.X - Thalf * (Math.Cos(Ang) - Math.Sin(Ang)) : P4.Y = C1.Y - Thalf * (Math.Cos(Ang) + Math.Sin(Ang))
				If CrV1(J) < Passo Then
					e.Graphics.DrawLine(FillBlue, P1, P2)
					e.Graphics.DrawLine(FillBlue, P3, P4)
				Else
					e.Graphics.DrawLine(FillRed, P1, P2)
					e.Graphics.DrawLine(FillRed, P3, P4)
				End If
			End If
			If CrV2(J) <= Passo And CrV2(J) <> -1 Then
				C2 = Punto(Op, X2 - TM / (100 / Scala.Ls) * Math.Cos(Ang), Y2 - TM / (100 / Scala.Ls) * Math.Sin(Ang))
				P1.X = C2.X - Thalf * (Math.Sin(Ang) + Math.Cos(Ang)) : P1.Y = C2.Y - Thalf * (Math.Sin(Ang) - Math.Cos(Ang))
				P2.X = C2.X + Thalf * (Math.Sin(Ang) + Math.Cos(Ang)) : P2.Y = C2.Y + Thalf * (Math.Sin(Ang) - Math.Cos(Ang))
				P3.X = C2.X + Thalf * (Math.Cos(Ang) - Math.Sin(Ang)) : P3.Y = C2.Y + Thalf * (Math.Cos(Ang) + Math.Sin(Ang))
				P4.X = C2.X - Thalf * (Math.Cos(Ang) - Math.Sin(Ang)) : P4.Y = C2.Y - Thalf * (Math.Cos(Ang) + Math.Sin(Ang))
				If CrV2(J) < Passo Then
					e.Graphics.DrawLine(FillBlue, P1, P2)
					e.Graphics.DrawLine(FillBlue, P3, P4)
				Else
					e.Graphics.DrawLine(FillRed, P1, P2)
					e.Graphics.DrawLine(FillRed, P3, P4)
				End If
			End If

		Next J
		FillBlue.Dispose() : FillRed.Dispose()

	End Sub

	Public Sub DisegnaDiagramma(ByVal e As System.Windows.Forms.PaintEventArgs, _
	 ByVal QualeDiagr As Short, _
	 ByVal IZ As Integer, ByVal X() As Double, ByVal Y() As Double, ByVal JZ As Integer, _
	 ByVal Estr(,) As Integer, ByVal TipoAsta() As String, ByVal Ris As RisultatiGen, ByVal Op As Point)

		'subroutine che disegna il diagramma scelto, che può essere:
		'M,V,N, oppure prende corrispondenza biunivoca elemento-num.diagramma dalle scelte
		'dell'utente con riferimento allo schema statico originale dell'input

		'Diagramma selezionato

		'**********Variabili Locali**********

		Dim J As Short			'indice asta
		Dim Ang As Double			'angolo d'inclinazione dell'asta sull'asse X
		Dim Ang2 As Double			'angolo al quale viene tracciata la CS
		Dim DimOld As Diagramma		'coordinate della CS da tracciare
		Dim [Dim] As Diagramma		'valori della CS lungo l'asta
		Dim DX As Double			'proiezione dell'asta in direzione X
		Dim DY As Double			'proiezione dell'asta in direzione Y
		Dim P1 As Point, P2 As Point 'coordinate pixel del punto 1, 2
		Dim Lung As Double			'lunghezza asta
		Dim Dpen As New Pen(Color.Blue)	'pennello usato per disegnare il diagramma	
		Dim X1 As Double, Y1 As Double, X2 As Double, Y2 As Double

		' One-element arrays let ReDim Preserve grow them later. nPun = 0 makes the drawing loop
		' skip a diagram that was never filled.
		With DimOld
			.nPun = 0
			ReDim .X(0)
			ReDim .Y(0)
		End With

		With [Dim]
			.nPun = 0
			ReDim .X(0)
			ReDim .Y(0)
		End With

		If QualeDiagr = 1 Then

			'************************************************************************
			'*	autoscaling per scale nulle o scel. aut. di scala (svincolo tot.)  *
			'************************************************************************

			If Scala.AutoM Or Scala.M = 0.0 Then
				Scala.M = AutoScale(JZ, Ris.M1, Ris.M2)
			End If

		ElseIf QualeDiagr = 2 Then

			If Scala.AutoV Or Scala.V = 0.0 Then
				Scala.V = AutoScale(JZ, Ris.V1, Ris.V2)
			End If

		ElseIf QualeDiagr = 3 Then

			If Scala.AutoN Or Scala.N = 0.0 Then
				Scala.N = AutoScale(JZ, Ris.N1, Ris.N2)
			End If

		ElseIf QualeDiagr = 4 Then

			If Scala.AutoDef Or Scala.Def = 0.0 Then
				Scala.Def = AutoScaleDef(IZ, X, Y, Ris.vx, Ris.vy)
			End If

		End If

		'*****************************************************************************************
		'*	DISEGNO IL DIAGRAMMA SELEZIONATO							*
		'*****************************************************************************************

		'ciclo in J per ogni asta:
		For J = 1 To JZ

			X1 = X(Estr(J, 1)) : Y1 = Y(Estr(J, 1))
			X2 = X(Estr(J, 2)) : Y2 = Y(Estr(J, 2))
			DX = X2 - X1
			DY = Y2 - Y1
			Ang = Math.Atan2(DY, DX)
			Lung = Math.Sqrt(DY ^ 2 + DX ^ 2)

			If QualeDiagr = 1 Then

				'***************************************************************************************
				'*	CALCOLO IL DIAGRAMMA DEI MOMENTI							*
				'***************************************************************************************
				Ang2 = Ang - Math.Acos(0)
				Dim Qv As Double
				If TipoAsta(J) = "T" Or TipoAsta(J) = "C1" Or TipoAsta(J) = "C2" Or TipoAsta(J) = "P" Then
					Qv = Ris.CarSoll(J).Qv
				Else
					If Not Ris.CarSoll(J).nTratti = 0 Then
						MsgBox("carichi concentrati applicati su asta particolare - contattare autore programma")
						Debugger.Break()
					Else
						' The distributed load is taken from the change in shear over the length.
						' For example, V1 = 10, V2 = -20 and L = 5 give Qv = -6.
						Qv = (Ris.CarSoll(J).V2(0) - Ris.CarSoll(J).V1(0)) / Lung
					End If
				End If

				ValoriM_astaT(Lung, Ris.CarSoll(J).M1, Ris.CarSoll(J).M2, Qv, _
				 Ris.CarSoll(J).nTratti, Ris.CarSoll(J).x0, [Dim].nPun, [Dim].X, [Dim].Y)
				ValoriToDiagramma(X1, Y1, Ang, Ang2, Scala.Ls, Scala.M, [Dim], DimOld)

			ElseIf QualeDiagr = 2 Then

				Ang2 = Ang + Math.Acos(0)
				ValoriNV_astaT(Lung, Ris.CarSoll(J).V1, Ris.CarSoll(J).V2, _
				 Ris.CarSoll(J).nTratti, Ris.CarSoll(J).x0, [Dim].nPun, [Dim].X, [Dim].Y)
				ValoriToDiagramma(X1, Y1, Ang, Ang2, Scala.Ls, Scala.V, [Dim], DimOld)

			ElseIf QualeDiagr = 3 Then

				Ang2 = Ang + Math.Acos(0)
				ValoriNV_astaT(Lung, Ris.CarSoll(J).N1, Ris.CarSoll(J).N2, _
				 Ris.CarSoll(J).nTratti, Ris.CarSoll(J).x0, [Dim].nPun, [Dim].X, [Dim].Y)
				ValoriToDiagramma(X1, Y1, Ang, Ang2, Scala.Ls, Scala.N, [Dim], DimOld)

			ElseIf QualeDiagr = 4 Then

				Ang2 = Ang + Math.Acos(0)
				' The deformed shape is drawn here directly. DimOld keeps nPun = 0 for this
				' diagram, so the line loop below draws nothing.
				DisegnaDeformata(e, TelCorr.X(Estr(J, 1)), TelCorr.Y(Estr(J, 1)), TelCorr.X(Estr(J, 2)), TelCorr.Y(Estr(J, 2)), _
				 Ris.vx(Estr(J, 1)), Ris.vy(Estr(J, 1)), Ris.vx(Estr(J, 2)), Ris.vy(Estr(J, 2)), Scala.Def, Op)

			End If

			'Disegno le linee del diagramma

			Dim I0 As Short
			' A polyline from point 0, the member start on its axis, through points 1 to nPun.
			For I0 = 1 To DimOld.nPun
				P1 = Punto(Op, DimOld.X(I0 - 1), DimOld.Y(I0 - 1))
				P2 = Punto(Op, DimOld.X(I0), DimOld.Y(I0))
				e.Graphics.DrawLine(Dpen, P1, P2)
			Next I0


		Next J
		Dpen.Dispose()

	End Sub

	Public Sub ValoriM_astaT(ByVal Lung As Double, ByVal M1() As Double, _
	 ByVal M2() As Double, ByVal Qv As Double, ByVal nTratti As Integer, _
	 ByVal x0() As Double, _
	 ByRef nPun As Integer, ByRef X() As Double, ByRef M() As Double)

		'Subroutine per il calcolo dei momenti nei punti significativi

		'**********Variabili Locali**********

		Dim J As Integer
		Dim A As Double
		Dim B As Double
		Dim C As Double
		Dim St As Double
		Dim Xt As Double
		Dim K As Integer

		' Point 1 sits on the axis at the start, so the diagram begins and ends on the member.
		nPun = 1
		ReDim Preserve X(nPun)
		ReDim Preserve M(nPun)
		X(nPun) = 0.0 : M(nPun) = 0.0

		'inizio
		If Not M1(0) = 0.0 Then
			nPun = nPun + 1
			ReDim Preserve X(nPun)
			ReDim Preserve M(nPun)
			X(nPun) = 0.0 : M(nPun) = M1(0)
		End If

		'loop ciclo asta

		St = 0.0

		For J = 0 To nTratti
			Xt = x0(J) : A = Xt - St
			C = M1(J)
			' B is the slope at the segment start, chosen so M1 + B*a + Qv*a^2/2 reaches M2 at a =
			' A. For example, M1 = 0, M2 = 10, A = 5 and Qv = 2 give B = -3, and -15 + 25 = 10.
			B = -Qv * A / 2.0 + (M2(J) - M1(J)) / A
			K = nPun
			' Ini = 1 restates the start moment, Fin = 0 leaves the end open, and nDiv = -1
			' chooses the number of subdivisions.
			ValoriM_trattoT(A, C, B, Qv, K, 1, 0, -1, nPun, X, M)
			St = Xt
		Next J

		If Not M(nPun) = 0.0 Then
			nPun = nPun + 1
			ReDim Preserve X(nPun)
			ReDim Preserve M(nPun)
			X(nPun) = X(nPun - 1) : M(nPun) = 0.0
		End If

	End Sub

	Public Sub ValoriM_trattoT(ByVal Lung As Double, ByVal M1 As Double, _
	 ByVal V1 As Double, ByVal Qv As Double, ByVal nPunPr As Integer, _
	 ByVal Ini As Integer, ByVal Fin As Integer, ByVal nDiv As Integer, _
	 ByRef nPun As Integer, ByRef X() As Double, ByRef M() As Double)

		'Subroutine per il calcolo dei momenti in trattii linearmente variabili nel tempo (traviIct,...)
		
		' nPunPr indica in ingresso il n° dell'ultimo punto da cui leggere la pend.
		' laa sub. accrescerà questo valore man mano che scrive sull'ultimo punto utile
		' indice punto iniziale = nPunPr + ini (ini = -1 se M = 0 in punto iniziale)
		' Ini   1:   Ini = +1
		' Ini 0,-1:  ini = 0

		'**********Variabili Locali**********

		Dim Xt As Double
		Dim L3 As Double
		Dim i As Integer

		'Determinazione del n° ottimale di punti da analizzare all'interno del trattoà per lo studio dell'atd

		If nDiv < 0 Then
			' One point every 0.1 length units, clamped to 20..50. For example, a length of 3
			' gives 30, 1 gives 20 and 8 gives 50.
			If Lung = 0.0 Then nDiv = 0 Else nDiv = Math.Max(20, Math.Min(50, Int(Lung / 0.1)))
		End If

		' The start abscissa is read before nPun grows, so X(nPunPr) must already hold the end of
		' the previous segment.
		Xt = X(nPunPr)
		nPun = nPunPr

		If Not Ini = 0 Then
			nPun = nPun + 1
			ReDim Preserve X(nPun)
			ReDim Preserve M(nPun)
			X(nPun) = X(nPun - 1)
			If Ini < 0 Then 'puo` essere sia +1 che -1:
				M(nPun) = 0.0
			Else
				M(nPun) = M1
			End If
		End If

		'se nDiv vale zero allora si è voluto soltanto il momento iniziale e quello finale

		If nDiv = 0 Then
			nPun = nPun + 1
			ReDim Preserve X(nPun)
			ReDim Preserve M(nPun)
			X(nPun) = X(nPun - 1)
			M(nPun) = M1
		End If

		If nDiv > 0 Then

			' The arrays are sized once for all nDiv points instead of once per point.
			ReDim Preserve X(nPun + nDiv)
			ReDim Preserve M(nPun + nDiv)

			For i = 1 To nDiv
				L3 = Lung * i / nDiv
				nPun = nPun + 1
				X(nPun) = Xt + L3
				M(nPun) = M1 + V1 * L3 + Qv * L3 ^ 2 / 2.0
			Next i

		End If 'n° di punti intermedi richiesti per il diagr. dei momenti

		If Fin = -1 Then
			nPun = nPun + 1
			ReDim Preserve X(nPun)
			ReDim Preserve M(nPun)
			X(nPun) = X(nPun - 1)
			M(nPun) = 0.0
		End If

	End Sub

	Public Sub ValoriNV_astaT(ByVal Lung As Double, ByVal NV1() As Double, _
	 ByVal NV2() As Double, ByVal nTratti As Integer, ByVal x0() As Double, _
	 ByRef nPun As Integer, ByRef X() As Double, ByRef NV() As Double)

		'Subroutine per il calcolo di N e V nei punti significativi

		'**********Variabili Locali**********

		Dim J As Integer
		Dim Xt As Double
		Dim St As Double

		nPun = 1
		ReDim Preserve X(nPun)
		ReDim Preserve NV(nPun)
		X(nPun) = 0.0 : NV(nPun) = 0.0

		St = 0.0

		For J = 0 To nTratti

			Xt = x0(J)

			' A vertical step is added only when the new segment starts at a value different from
			' where the last one ended. The first segment compares against the 0 at point 1.
			If Not NV1(J) = NV(nPun) Then
				'h.discontinuita` tra N a V finora calcolato e valore iniziale del successivo tratto
				nPun = nPun + 1
				ReDim Preserve X(nPun)
				ReDim Preserve NV(nPun)
				X(nPun) = St
				NV(nPun) = NV1(J)
			End If

			' N and V are linear within a segment, so its end value alone completes it.
			nPun = nPun + 1
			ReDim Preserve X(nPun)
			ReDim Preserve NV(nPun)
			X(nPun) = Xt
			NV(nPun) = NV2(J)

			St = Xt

		Next J

		'nodo di estremita` finale
		If Not NV(nPun) = 0.0 Then
			nPun = nPun + 1
			ReDim Preserve X(nPun)
			ReDim Preserve NV(nPun)
			X(nPun) = X(nPun - 1) : NV(nPun) = 0.0
		End If

	End Sub

	Public Sub ValoriToDiagramma(ByVal X1 As Double, ByVal Y1 As Double, _
	   ByVal Ang1 As Double, ByVal Ang2 As Double, ByVal ScalaLs As Single, _
	   ByVal ScalaCS As Single, ByVal ValCS As Diagramma, ByRef D As Diagramma)

		'Subroutine per il calcolo delle coordinate finali del diagramma

		'cerco i dati corrispondenti all'asta in esame negli array in cui sono
		'memorizzati i dati di tutte le aste

		Dim J As Short
		Dim XP As Double            'coordinate del punto X della CS
		Dim YP As Double            'coordinate del punto Y della CS

		' D is rebuilt on every call. Point 0 is the member start on its axis, and ValCS.X(0) is
		' never read.
		D.nPun = ValCS.nPun
		ReDim D.X(D.nPun)
		ReDim D.Y(D.nPun)

		D.X(0) = X1
		D.Y(0) = Y1

		'determino le coordinate dei punti da tracciare sullo schermo

		For J = 1 To D.nPun

			CoordinateP(X1, Y1, Ang1, ValCS.X(J), XP, YP)

			' The value is set off perpendicular at value * Ls / ScalaCS / 1000. For example, 50
			' with Ls = 100 and ScalaCS = 5 gives 1.0.
			CoordinateP(XP, YP, Ang2, (ValCS.Y(J) * ScalaLs / ScalaCS) / 1000.0, _
			 D.X(J), D.Y(J))

		Next J

	End Sub

	Public Sub DisegnaDeformata(ByVal e As System.Windows.Forms.PaintEventArgs, _
	 ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, _
	 ByVal vx1 As Double, ByVal vy1 As Double, ByVal vx2 As Double, ByVal vy2 As Double, _
	 ByVal ScalaDef As Single, ByVal Op As Point)

		'disegna la deformata dell'asta di estremi 1 e 2

		'**********Variabili Locali**********

		Dim Mis As Double		'misura in m dello spostamento corrispondente a 1 pixel
		Dim P1 As Point, P2 As Point 'punti dell'asta in pixel
		Dim DeformPen As New Pen(Color.Green) 'penna per disegnare la deformata

		' Displacements are multiplied by ScalaDef / 1000, so 2000 doubles them. The member is
		' drawn straight between its displaced ends.
		Mis = ScalaDef / 1000

		'Disegno della deformata:

		P1 = Punto(Op, X1 + vx1 * Mis, Y1 + vy1 * Mis)
		P2 = Punto(Op, X2 + vx2 * Mis, Y2 + vy2 * Mis)
		e.Graphics.DrawLine(DeformPen, P1, P2)
		DeformPen.Dispose()

	End Sub

	Public Sub DisegnaNodi(ByVal NodoEvid As Short, ByVal e As System.Windows.Forms.PaintEventArgs, _
	  ByVal IZ As Integer, ByVal X() As Double, ByVal Y() As Double, _
	  ByVal Op As Point)

		'Subroutine per scrivere i punti di aggancio esterni

		Dim Nod As Point
		'Punto di piazzamento del numero e quadratino
		Dim J As Integer


		For J = 1 To IZ
			Nod = Punto(Op, X(J), Y(J))
			If J = NodoEvid Then
				e.Graphics.DrawEllipse(Pens.Red, Nod.X - 3.0F, Nod.Y - 3.0F, 6.0F, 6.0F)
				e.Graphics.FillEllipse(Brushes.Red, Nod.X - 3.0F, Nod.Y - 3.0F, 6.0F, 6.0F)
			Else
				e.Graphics.DrawEllipse(Pens.Blue, Nod.X - 3.0F, Nod.Y - 3.0F, 6.0F, 6.0F)
				e.Graphics.FillEllipse(Brushes.Blue, Nod.X - 3.0F, Nod.Y - 3.0F, 6.0F, 6.0F)
			End If
		Next J

	End Sub

	Public Sub DisegnaSchema(ByVal AstaEvid As Short, ByVal e As System.Windows.Forms.PaintEventArgs, _
	   ByVal IZ As Integer, ByVal X() As Double, ByVal Y() As Double, ByVal JZ As Integer, _
	   ByVal Estr(,) As Integer, ByVal Op As Point)

		Dim J As Integer
		Dim P1 As Point, P2 As Point
		Dim Asta As New Pen(Color.Black)
		Dim Asta2 As New Pen(Color.Red) 'asta evidenziata

		For J = 1 To JZ
			P1 = Punto(Op, X(Estr(J, 1)), Y(Estr(J, 1)))
			P2 = Punto(Op, X(Estr(J, 2)), Y(Estr(J, 2)))

			If J = AstaEvid Then
				e.Graphics.DrawLine(Asta2, P1, P2)
			Else
				e.Graphics.DrawLine(Asta, P1, P2)
			End If
		Next J
		Asta.Dispose() : Asta2.Dispose()

	End Sub

	Public Sub DisegnaVincoli(ByVal e As System.Windows.Forms.PaintEventArgs, _
	 ByVal IZ As Integer, ByVal X() As Double, ByVal Y() As Double, ByVal V() As String, _
	 ByVal Op As Point)

		'Subroutine per scrivere i punti di aggancio esterni

		Dim J As Integer
		Dim P As Point
		Dim V1 As Point
		'Punto di piazzamento del numero e quadratino
		Dim Vin As New Pen(Color.Blue)
		Dim FontNum As New Font("Arial", 8, FontStyle.Bold)

		Vin.Width = 2.0

		For J = 1 To IZ
			'scrivo il punto
			If V(J) <> "000" Then
				P = Punto(Op, X(J), Y(J))
				V1.X = P.X + 8 : V1.Y = P.Y
				e.Graphics.DrawLine(Vin, P.X - 8, P.Y - 8, P.X + 8, P.Y + 8)
				e.Graphics.DrawLine(Vin, P.X + 8, P.Y - 8, P.X - 8, P.Y + 8)
				e.Graphics.DrawString(V(J), FontNum, Brushes.Blue, V1) 'num vincolo
			End If
		Next J
		Vin.Dispose() : FontNum.Dispose()

	End Sub

	Public Sub DisegnaVincoliTraversi(ByVal e As System.Windows.Forms.PaintEventArgs, _
	 ByVal IZ As Integer, ByVal X() As Double, ByVal Y() As Double, ByVal KZ As Integer, _
	 ByVal NI() As Integer, ByVal Op As Point)

		'Subroutine per scrivere i punti di aggancio esterni

		Dim P As Point
		Dim V1 As Point
		Dim K As Short
		Dim Vin As Pen
		Dim FontNum As Font
		Dim KCub As Short
		Dim I As Short

		If KZ = 0 Then Exit Sub
		KCub = 0

		K = 1

		Vin = New Pen(Color.Blue)
		FontNum = New Font("Arial", 8, FontStyle.Bold)
		Vin.Width = 2.0

		'scrivo il punto
		For I = 1 To KZ

			KCub = KCub + 1

			' NI lists node indices grouped per constraint, each group ending with 0. Every one of
			' the KZ groups must be terminated, or K runs past the end of NI.
			Do While Not NI(K) = 0

				P = Punto(Op, X(NI(K)), Y(NI(K)))
				V1.X = P.X + 4 : V1.Y = P.Y - 16
				e.Graphics.DrawLine(Vin, P.X - 8, P.Y, P.X + 8, P.Y)
				' Str puts a leading space before positive numbers, so the label reads "t 1".
				e.Graphics.DrawString("t" + Str(KCub), FontNum, Brushes.Blue, V1)
				K = K + 1

			Loop

			K = K + 1

		Next I
		Vin.Dispose() : FontNum.Dispose()

	End Sub


	Function Punto(ByVal Op As Point, ByVal X As Double, ByVal Y As Double) As Point

		'*****************************************************************************
		'*	Subroutine per le conversione da mm allo schermo				*
		'*	Viene calcolata il punto da tracciare in pixel				*
		'*****************************************************************************

		Punto.X = Op.X + X * 1000.0 / Scala.Ls / Info.ScalaPx
		' Screen Y grows downward, so model Y is subtracted. For example, 5 with Ls = 100 and
		' ScalaPx = 0.25 gives 200 pixels.
		Punto.Y = Op.Y - Y * 1000.0 / Scala.Ls / Info.ScalaPy

	End Function

End Module
