' Handles mouse work on the channel graph canvas: it finds which point of the current channel the
' pointer is over, highlights it, adds points on a double click, matches the first and last points
' on a right click, and shows a cursor readout. Every handler branches on the code from
' getChannelType: 0 is PWM points, 1 is RGB points, 2 is RGBW points and 3 is on/off output
' states. The hit-test functions are the shared core. A left press stores their result in
' PointToMove and starts dt_1. A move calls a Move or Mark routine depending on
' CanvasMouseRightPressed. A release or leave stops dt_1 and clears that flag. Left releases are
' counted in ContadorDobleClick alongside the dt timer, and a point is added when the count
' reaches 2.
Imports CSCore
Imports CSCore.SoundOut
Imports CSCore.Codecs.WAV
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes


Partial Public Class MainWindow
	Inherits System.Windows.Window


	Private Sub canvasChannelGraph_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles canvasChannelGraph.MouseLeftButtonDown
		' The static flag attaches the Tick handler only once; repeated AddHandler calls would
		' make dispatcherTimer_1_Tick run once per attachment on every tick.
		Static Completado As Boolean = False
		If Completado = False Then
			AddHandler dt_1.Tick, AddressOf dispatcherTimer_1_Tick
			dt_1.Interval = New TimeSpan(0, 0, 0, 0, 150)
			Completado = True
		End If
		If prog(prog.currSequence).getChannelType(prog.currChannel) = 0 Then
			PointToMove(0) = IsInPWMPoint(e)
			dt_1.Start()
		ElseIf prog(prog.currSequence).getChannelType(prog.currChannel) = 1 Then
			PointToMove(0) = IsInRGBPoint(e)
			dt_1.Start()
		ElseIf prog(prog.currSequence).getChannelType(prog.currChannel) = 2 Then
			' For RGBW the whole PointToMove array is replaced by the three-element hit result:
			' index 0 is the point and index 1 tells which curve was hit (0 colour, 1 white).
			PointToMove = IsInRGBWPoint(e)
			dt_1.Start()
		ElseIf prog(prog.currSequence).getChannelType(prog.currChannel) = 3 Then
			PointToMove(0) = IsInOUTPoint(e)
			dt_1.Start()
		End If
	End Sub
	''' <summary>
	''' Returns the index of the first PWM point near the mouse, or -1. The horizontal tolerance
	''' scales with the visible span per pixel: with deltaT 3000 and a 600-pixel-wide canvas, a
	''' point within 100 decimas passes. The vertical test is then within 5 PWM units of the value
	''' under the cursor.
	''' </summary>
	Private Function IsInPWMPoint(e As System.Windows.Input.MouseEventArgs) As Integer
		Dim pp As cPWMPoint()
		Dim i As Integer
		Dim result As Integer = -1
		Try
			pp = prog(prog.currSequence).pwmChannels(prog.currSubChannel).Points
			' The loop ends at Length-2, so the last stored point can never be returned by this or
			' the other hit-tests.
			For i = 0 To pp.Length - 2
				If Math.Abs(pp(i).Decimas - convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)) <= 20 * prog.deltaT / canvasChannelGraph.ActualWidth Then
					If Math.Abs(pp(i).Value - convertYtoPWM(e.GetPosition(canvasChannelGraph).Y)) <= 5 Then
						result = i
						Exit For
					End If
				End If
			Next
		Catch
		End Try
		Return result
	End Function
	Private Function IsInRGBPoint(e As System.Windows.Input.MouseEventArgs) As Integer
		Dim rgbv(2) As Byte
		Dim pp As cRGBPoint()
		Dim i As Integer
		Dim result As Integer = -1
		Try
			pp = prog(prog.currSequence).rgbChannels(prog.currSubChannel).Points
			For i = 0 To pp.Length - 2
				rgbv = pp(i).Value
				If Math.Abs(pp(i).Decimas - convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)) <= 20 * prog.deltaT / canvasChannelGraph.ActualWidth Then
					' Unlike the PWM test, the RGB match is measured in pixels: the point's colour
					' is converted to a Y position and compared with the mouse Y.
					If Math.Abs(convertRGBtoY(rgbv) - e.GetPosition(canvasChannelGraph).Y) <= 5 Then
						result = i
						Exit For
					End If
				End If
			Next
		Catch
		End Try
		Return result
	End Function
	Private Function IsInRGBWPoint(e As System.Windows.Input.MouseEventArgs) As Integer()
		Dim rgbwv(3) As Decimal
		Dim pp As cRGBWPoint()
		Dim i As Integer
		' Elements 1 and 2 start at 0, so a miss still reports curve 0 in element 1; only element
		' 0 signals the miss.
		Dim result(2) As Integer
		result(0) = -1
		Try
			pp = prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points
			For i = 0 To pp.Length - 2
				rgbwv = pp(i).Value
				If Math.Abs(pp(i).Decimas - convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)) <= 20 * prog.deltaT / canvasChannelGraph.ActualWidth Then
					If Math.Abs(convertRGBWtoY(rgbwv) - e.GetPosition(canvasChannelGraph).Y) <= 5 Then
						result(0) = i
						result(1) = 0
						Exit For
					ElseIf Math.Abs(pp(i).Value(3) - convertYtoPWM(e.GetPosition(canvasChannelGraph).Y)) <= 5 Then
						result(0) = i
						result(1) = 1
						Exit For
					End If
				End If
			Next
		Catch
		End Try
		Return result
	End Function
	''' <summary>
	''' Output states are drawn at two fixed heights: on at a quarter of the canvas height and off
	''' at three quarters. With a 200-pixel canvas that is Y 50 and Y 150, each with a 5-pixel band.
	''' </summary>
	Private Function IsInOUTPoint(e As System.Windows.Input.MouseEventArgs) As Integer
		Dim pp As cOutputState()
		Dim i As Integer
		Dim result As Integer = -1
		Try
			pp = prog(prog.currSequence).outChannels(prog.currSubChannel).States
			For i = 0 To pp.Length - 2
				If Math.Abs(pp(i).Decimas - convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)) <= 20 * prog.deltaT / canvasChannelGraph.ActualWidth Then
					If pp(i).State Then
						If Math.Abs(canvasChannelGraph.ActualHeight / 4 - e.GetPosition(canvasChannelGraph).Y) <= 5 Then
							result = i
							Exit For
						End If
					Else
						If Math.Abs((canvasChannelGraph.ActualHeight / 4 + canvasChannelGraph.ActualHeight / 2) - e.GetPosition(canvasChannelGraph).Y) <= 5 Then
							result = i
							Exit For
						End If
						' After an off state passes the horizontal test, the search ends at that
						' point whether or not its height matched.
						Exit For
					End If
				End If
			Next
		Catch
		End Try
		Return result
	End Function

	''' <summary>
	''' Leaving the canvas ends a drag the same way a button release does, so dt_1 cannot keep
	''' running after the pointer is gone.
	''' </summary>
	Private Sub canvasChannelGraph_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles canvasChannelGraph.MouseLeave
		dt_1.Stop()
		CanvasMouseRightPressed = False
	End Sub
	''' <summary>
	''' Double clicks are detected by counting releases; the dt Tick handler and its 300 ms interval
	''' are attached once through the static flag, as in the press handler.
	''' </summary>
	Private Sub canvasChannelGraph_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles canvasChannelGraph.MouseLeftButtonUp
		Static Completado As Boolean = False
		dt_1.Stop()
		CanvasMouseRightPressed = False
		If Completado = False Then
			AddHandler dt.Tick, AddressOf dispatcherTimer_Tick
			dt.Interval = New TimeSpan(0, 0, 0, 0, 300)
			Completado = True
		End If
		ContadorDobleClick += 1
		dt.Start()

		' On the second counted release a point of the current channel's type is added at the
		' mouse position; here the counter is reset only on this path.
		If ContadorDobleClick = 2 Then
			' With no channel selected, the handler returns before resetting the counter and
			' without calling refreshChannelList.
			If prog.currChannel = -1 Then Exit Sub
			Select Case prog(prog.currSequence).getChannelType(prog.currChannel)
				Case 0
					addPWMPoint(e)
				Case 1
					addRGBPoint(e)
				Case 2
					addRGBWPoint(e)
				Case 3
					addOutPoint(e)
			End Select
			ContadorDobleClick = 0

		Else
			' The non-short-circuit Or runs all four hit-tests, each against its own array type;
			' those that throw report a miss, so an undo snapshot is saved when any of them finds
			' a point under the release.
			If IsInPWMPoint(e) > -1 Or IsInRGBPoint(e) > -1 Or IsInRGBWPoint(e)(0) > -1 Or IsInOUTPoint(e) > -1 Then SaveChangesInUndoChangesArray()
		End If
		refreshChannelList()
	End Sub

	''' <summary>
	''' Updates the cursor label on every move and, depending on CanvasMouseRightPressed, either
	''' moves the grabbed point or highlights the hovered one.
	''' </summary>
	Private Sub canvasChannelGraph_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles canvasChannelGraph.MouseMove
		If Not (prog.currChannel = -1) Then
			Dim y As Double = e.GetPosition(canvasChannelGraph).Y
			Dim x As Long = convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)
			Dim levelGuide As String
			If prog(prog.currSequence).getChannelType(prog.currChannel) = 0 Then
				Dim pwmv As Decimal = convertYtoPWM(y)
				' The absolute time is the slider's start (in tenths) plus the offset x under the
				' cursor.
				levelGuide = tenths2String(str2Tenths(lblSliderBegin.Content) + x)
				levelGuide = levelGuide & "  -  " & rm.GetString("mainCanvasGraphValueLabel") & ": " & pwmv.ToString("0.0") & "%"
				' Stage time is the distance back to the previous point: with points at 0 and 50
				' and the cursor at 100, it shows the time for 50.
				levelGuide = levelGuide & "  -  " & rm.GetString("mainCanvasGraphStageTimeLabel") & ": " & ConvertDecimasAtime(x - GetPreviousPoint(0, x)).ToString

				If CanvasMouseRightPressed Then
					MovePWMPoint(e)
				Else
					MarkPWMPoint(e)
				End If

			ElseIf prog(prog.currSequence).getChannelType(prog.currChannel) = 1 Then
				Dim rgbv(2) As Byte
				rgbv = convertYtoRGB(y)
				levelGuide = tenths2String(str2Tenths(lblSliderBegin.Content) + x)
				levelGuide = levelGuide & "  -  " & rm.GetString("mainCanvasGraphValueLabel") & ": " & rgbv(0).ToString
				levelGuide = levelGuide & " G: " & rgbv(1).ToString
				levelGuide = levelGuide & " B: " & rgbv(2).ToString
				levelGuide = levelGuide & "  -  " & rm.GetString("mainCanvasGraphStageTimeLabel") & ": " & ConvertDecimasAtime(x - GetPreviousPoint(1, x)).ToString

				If CanvasMouseRightPressed Then
					MoveRGBPoint(e)
				Else
					MarkRGBPoint(e)
				End If
			ElseIf prog(prog.currSequence).getChannelType(prog.currChannel) = 2 Then
				Dim rgbv(2) As Byte
				rgbv = convertYtoRGB(y)
				Dim pwmv As Decimal = convertYtoPWM(y)
				levelGuide = tenths2String(str2Tenths(lblSliderBegin.Content) + x)
				levelGuide = levelGuide & "  -  " & rm.GetString("mainCanvasGraphValueLabel") & ": " & rgbv(0).ToString
				levelGuide = levelGuide & " G: " & rgbv(1).ToString
				levelGuide = levelGuide & " B: " & rgbv(2).ToString
				levelGuide = levelGuide & " W: " & pwmv.ToString
				levelGuide = levelGuide & "  -  " & rm.GetString("mainCanvasGraphStageTimeLabel") & ": " & ConvertDecimasAtime(x - GetPreviousPoint(2, x)).ToString

				If CanvasMouseRightPressed Then
					MoveRGBWPoint(e)
				Else
					MarkRGBWPoint(e)
				End If
			Else
				levelGuide = tenths2String(str2Tenths(lblSliderBegin.Content) + x)
				' For outputs, the upper half of the canvas reads as on and the lower half as off.
				If y <= canvasChannelGraph.ActualHeight / 2 Then
					levelGuide = levelGuide & "  -  " & rm.GetString("mainCanvasGraphValueLabel") & ": " & rm.GetString("mainCanvasGraphOnState")
				Else
					levelGuide = levelGuide & "  -  " & rm.GetString("mainCanvasGraphValueLabel") & ": " & rm.GetString("mainCanvasGraphOffState")
				End If
				levelGuide = levelGuide & "  -  " & rm.GetString("mainCanvasGraphStageTimeLabel") & ": " & ConvertDecimasAtime(x - GetPreviousPoint(3, x)).ToString

				If CanvasMouseRightPressed Then
					MoveOUTPoint(e)
				Else
					MarkOUTPoint(e)
				End If
			End If
			' A negative offset, left of the time origin, shows only time zero; the Move or Mark
			' call above has already run either way.
			If x >= 0 Then
				lblChannelCursor.Content = rm.GetString("mainCanvasGraphCursorLabel") & ":  " & levelGuide
			Else
				lblChannelCursor.Content = rm.GetString("mainCanvasGraphCursorLabel") & ":  " & tenths2String(0)
			End If
		Else
			lblChannelCursor.Content = rm.GetString("mainCanvasGraphCursorLabel") & ":  --"
		End If
	End Sub
	''' <summary>
	''' Returns the largest point time strictly below Decimas, or 0 if there is none. Only indexes
	''' up to Length-2 are scanned, and errors are swallowed, returning whatever was found so far.
	''' </summary>
	Private Function GetPreviousPoint(ChannelType As Integer, Decimas As Long) As Long
		Dim i As Integer
		Dim Anterior As Long = 0
		If ChannelType = 0 Then
			Try
				' The PWM branch indexes pwmChannels with prog.currChannel, while the other
				' branches use prog.currSubChannel.
				If prog(prog.currSequence).pwmChannels(prog.currChannel).Points.Length > 1 Then
					For i = 0 To prog(prog.currSequence).pwmChannels(prog.currChannel).Points.Length - 2
						If prog(prog.currSequence).pwmChannels(prog.currChannel).Points(i).Decimas < Decimas Then
							If Anterior < prog(prog.currSequence).pwmChannels(prog.currChannel).Points(i).Decimas Then Anterior = prog(prog.currSequence).pwmChannels(prog.currChannel).Points(i).Decimas
						End If
					Next
				End If
			Catch
			End Try
		End If
		If ChannelType = 1 Then
			Try
				If prog(prog.currSequence).rgbChannels(prog.currSubChannel).Points.Length > 1 Then
					For i = 0 To prog(prog.currSequence).rgbChannels(prog.currSubChannel).Points.Length - 2
						If prog(prog.currSequence).rgbChannels(prog.currSubChannel).Points(i).Decimas < Decimas Then
							If Anterior < prog(prog.currSequence).rgbChannels(prog.currSubChannel).Points(i).Decimas Then Anterior = prog(prog.currSequence).rgbChannels(prog.currSubChannel).Points(i).Decimas
						End If
					Next
				End If
			Catch
			End Try
		End If
		If ChannelType = 2 Then
			Try
				If prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points.Length > 1 Then
					For i = 0 To prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points.Length - 2
						If prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points(i).Decimas < Decimas Then
							If Anterior < prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points(i).Decimas Then Anterior = prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points(i).Decimas
						End If
					Next
				End If
			Catch
			End Try
		End If
		If ChannelType = 3 Then
			Try
				If prog(prog.currSequence).outChannels(prog.currSubChannel).States.Length > 1 Then
					For i = 0 To prog(prog.currSequence).outChannels(prog.currSubChannel).States.Length - 2
						If prog(prog.currSequence).outChannels(prog.currSubChannel).States(i).Decimas < Decimas Then
							If Anterior < prog(prog.currSequence).outChannels(prog.currSubChannel).States(i).Decimas Then Anterior = prog(prog.currSequence).outChannels(prog.currSubChannel).States(i).Decimas
						End If
					Next
				End If
			Catch
			End Try
		End If
		Return Anterior
	End Function
	''' <summary>
	''' Mirror of GetPreviousPoint: it returns the smallest point time strictly above Decimas. There
	''' is no Try here, so an invalid channel index raises an exception to the caller.
	''' </summary>
	Private Function GetNextPoint(ChannelType As Integer, Decimas As Long) As Long
		Dim i As Integer
		' With no later point, the slider's maximum is the upper bound, converted to Long.
		Dim Seguinte As Long = sliderTime.Maximum
		If ChannelType = 0 Then
			For i = 0 To prog(prog.currSequence).pwmChannels(prog.currChannel).Points.Length - 2
				If prog(prog.currSequence).pwmChannels(prog.currChannel).Points(i).Decimas > Decimas Then
					If Seguinte > prog(prog.currSequence).pwmChannels(prog.currChannel).Points(i).Decimas Then Seguinte = prog(prog.currSequence).pwmChannels(prog.currChannel).Points(i).Decimas
				End If
			Next
		End If
		If ChannelType = 1 Then
			For i = 0 To prog(prog.currSequence).rgbChannels(prog.currSubChannel).Points.Length - 2
				If prog(prog.currSequence).rgbChannels(prog.currSubChannel).Points(i).Decimas > Decimas Then
					If Seguinte > prog(prog.currSequence).rgbChannels(prog.currSubChannel).Points(i).Decimas Then Seguinte = prog(prog.currSequence).rgbChannels(prog.currSubChannel).Points(i).Decimas
				End If
			Next
		End If
		If ChannelType = 2 Then
			For i = 0 To prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points.Length - 2
				If prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points(i).Decimas > Decimas Then
					If Seguinte > prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points(i).Decimas Then Seguinte = prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points(i).Decimas
				End If
			Next
		End If
		If ChannelType = 3 Then
			For i = 0 To prog(prog.currSequence).outChannels(prog.currSubChannel).States.Length - 2
				If prog(prog.currSequence).outChannels(prog.currSubChannel).States(i).Decimas > Decimas Then
					If Seguinte > prog(prog.currSequence).outChannels(prog.currSubChannel).States(i).Decimas Then Seguinte = prog(prog.currSequence).outChannels(prog.currSubChannel).States(i).Decimas
				End If
			Next
		End If
		Return Seguinte
	End Function
	''' <summary>
	''' A right release on the first point or on the last point the hit-test can return (Length-2)
	''' offers to make both endpoints equal when they differ; answering Yes copies the other
	''' endpoint's value onto the clicked one and sets ProgramChanged.
	''' </summary>
	Private Sub canvasChannelGraph_MouseRightButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles canvasChannelGraph.MouseRightButtonUp
		Select Case prog(prog.currSequence).getChannelType(prog.currChannel)
			Case 0
				Try
					Dim pwmp() As cPWMPoint
					Dim getPointToDelete As Integer
					pwmp = prog(prog.currSequence).pwmChannels(prog.currSubChannel).Points
					' Runs only when more than two points are stored, so index 0 and Length-2 are
					' different points.
					If pwmp.Length > 2 Then
						getPointToDelete = IsInPWMPoint(e)
						If getPointToDelete = 0 Or getPointToDelete = pwmp.Length - 2 Then
							If pwmp(0).Value <> pwmp(pwmp.Length - 2).Value Then
								If MessageBox.Show(rm.GetString("msgBoxText1"), rm.GetString("msgBoxTitle1"), MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
									If getPointToDelete = 0 Then
										pwmp(0).Value = pwmp(pwmp.Length - 2).Value
									Else
										pwmp(pwmp.Length - 2).Value = pwmp(0).Value
									End If
									ProgramChanged = True
								End If
							End If
						End If
					End If
				Catch
				End Try
			Case 1
				Try
					Dim rgbp() As cRGBPoint
					Dim rgbc(3) As Byte, getPointToDelete As Integer
					rgbp = prog(prog.currSequence).rgbChannels(prog.currSubChannel).Points
					If rgbp.Length > 2 Then
						getPointToDelete = IsInRGBPoint(e)
						If getPointToDelete = 0 Or getPointToDelete = rgbp.Length - 2 Then
							Dim diffColor As Boolean = False
							' RGB endpoints differ if any of the three colour bytes differ.
							For c = 0 To 2
								If rgbp(0).Value(c) <> rgbp(rgbp.Length - 2).Value(c) Then
									diffColor = True
									Exit For
								End If
							Next
							If diffColor Then
								If MessageBox.Show(rm.GetString("msgBoxText1"), rm.GetString("msgBoxTitle1"), MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
									If getPointToDelete = 0 Then
										rgbp(0).Value = rgbp(rgbp.Length - 2).Value
									Else
										rgbp(rgbp.Length - 2).Value = rgbp(0).Value
									End If
									ProgramChanged = True
								End If
							End If
						End If
					End If
				Catch
				End Try
			Case 2
				Try
					Dim rgbwp() As cRGBWPoint
					Dim rgbwc(3) As Byte
					Dim getPointToDelete() As Integer
					rgbwp = prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points
					If rgbwp.Length > 2 Then
						getPointToDelete = IsInRGBWPoint(e)
						If getPointToDelete(0) = 0 Or getPointToDelete(0) = rgbwp.Length - 2 Then
							Dim diffColor As Boolean = False
							' RGBW compares four components, so a difference only in white also
							' counts.
							For c = 0 To 3
								If rgbwp(0).Value(c) <> rgbwp(rgbwp.Length - 2).Value(c) Then
									diffColor = True
									Exit For
								End If
							Next
							If diffColor Then
								If MessageBox.Show(rm.GetString("msgBoxText1"), rm.GetString("msgBoxTitle1"), MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
									If getPointToDelete(0) = 0 Then
										rgbwp(0).Value = rgbwp(rgbwp.Length - 2).Value
									Else
										rgbwp(rgbwp.Length - 2).Value = rgbwp(0).Value
									End If
									ProgramChanged = True
								End If
							End If
						End If
					End If
				Catch
				End Try
			Case 3
				Try
					Dim outp() As cOutputState
					Dim getPointToDelete As Integer
					outp = prog(prog.currSequence).outChannels(prog.currSubChannel).States
					If outp.Length > 2 Then
						getPointToDelete = IsInOUTPoint(e)
						If getPointToDelete = 0 Or getPointToDelete = outp.Length - 2 Then
							' For outputs only the on/off state is compared and copied; the point
							' times are left unchanged.
							If outp(0).State <> outp(outp.Length - 2).State Then
								If MessageBox.Show(rm.GetString("msgBoxText1"), rm.GetString("msgBoxTitle1"), MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
									If getPointToDelete = 0 Then
										outp(0).State = outp(outp.Length - 2).State
									Else
										outp(outp.Length - 2).State = outp(0).State
									End If
									ProgramChanged = True
								End If
							End If
						End If
					End If
				Catch
				End Try
		End Select
		' Both refreshes run after every right release, including when nothing changed or an
		' exception was swallowed.
		refreshChannelList()
		refreshChannel()
	End Sub

	''' <summary>
	''' Draws a red-outlined marker over the hovered PWM point. The static index remembers that a
	''' point was marked, so refreshChannel runs once when the pointer leaves it rather than on
	''' every move.
	''' </summary>
	Private Sub MarkPWMPoint(e As System.Windows.Input.MouseEventArgs)
		Static PWMPointIndex As Integer = -1
		Dim pp() As cPWMPoint
		Dim GetPWMPoint As Integer
		Dim EllipseArray(1) As Ellipse
		Dim p As Byte
		Dim PX, PY As Double
		pp = prog(prog.currSequence).pwmChannels(prog.currSubChannel).Points
		GetPWMPoint = IsInPWMPoint(e)
		If Not GetPWMPoint = -1 Then PWMPointIndex = GetPWMPoint
		If Not GetPWMPoint = -1 Then
			' Maps the percentage to a grey level from 0 to 255: 40 gives 102 and 100 gives 255.
			p = pp(GetPWMPoint).Value * 2.55
			' Same time-to-pixel mapping as the graph: a 10-pixel left margin and Width-15 usable
			' pixels. An empty span puts the marker at 10 to avoid dividing by zero.
			If Not str2Tenths(lblSliderEnd.Content) = str2Tenths(lblSliderBegin.Content) Then
				PX = 10 + pp(GetPWMPoint).Decimas * (canvasChannelGraph.ActualWidth - 15) / (str2Tenths(lblSliderEnd.Content) - str2Tenths(lblSliderBegin.Content))
			Else
				PX = 10
			End If
			ShowColorPWMPoint(e.GetPosition(canvasChannelGraph).X, e.GetPosition(canvasChannelGraph).Y)
			' Percentage to Y with 5-pixel top and bottom margins: on a 210-pixel canvas, a value
			' of 25 maps to 200 × 0.75 + 5 = 155.
			PY = (canvasChannelGraph.ActualHeight - 10) * ((100 - pp(GetPWMPoint).Value) / 100) + 5
			EllipseArray(1) = New Ellipse()
			EllipseArray(1).Fill = New SolidColorBrush(Color.FromRgb(p, p, p))
			EllipseArray(1).Width = 10
			EllipseArray(1).Height = 10
			EllipseArray(1).Stroke = Brushes.Red
			' Subtracting 5 centres the 10 × 10 ellipse on the computed point.
			EllipseArray(1).SetValue(Canvas.LeftProperty, PX - 5)
			EllipseArray(1).SetValue(Canvas.TopProperty, PY - 5)
			canvasChannelGraph.Children.Add(EllipseArray(1))
		Else
			' No point is hovered now; redraw only if one was marked before.
			If Not PWMPointIndex = -1 Then
				refreshChannel()
				PWMPointIndex = -1
			End If
		End If
	End Sub
	''' <summary>
	''' The RGB counterpart of MarkPWMPoint: the marker is filled with the point's own colour and
	''' placed at the same horizontal position.
	''' </summary>
	Private Sub MarkRGBPoint(e As System.Windows.Input.MouseEventArgs)
		Static RGBPointIndex As Integer = -1
		Dim pp() As cRGBPoint
		Dim GetRGBPoint As Integer
		Dim EllipseArray(1) As Ellipse
		Dim rgbp(2) As Byte
		Dim PX, PY As Double
		pp = prog(prog.currSequence).rgbChannels(prog.currSubChannel).Points
		GetRGBPoint = IsInRGBPoint(e)
		If Not GetRGBPoint = -1 Then RGBPointIndex = GetRGBPoint
		If Not GetRGBPoint = -1 Then
			rgbp = pp(GetRGBPoint).Value
			If Not str2Tenths(lblSliderEnd.Content) = str2Tenths(lblSliderBegin.Content) Then
				PX = 10 + pp(GetRGBPoint).Decimas * (canvasChannelGraph.ActualWidth - 15) / (str2Tenths(lblSliderEnd.Content) - str2Tenths(lblSliderBegin.Content))
			Else
				PX = 10
			End If
			ShowColorRGBPoint(e.GetPosition(canvasChannelGraph).X, e.GetPosition(canvasChannelGraph).Y)
			' The vertical position comes from convertRGBtoY, the same mapping the RGB hit-test
			' uses, so the marker sits where the hit was detected.
			PY = convertRGBtoY(rgbp)
			EllipseArray(1) = New Ellipse()
			EllipseArray(1).Fill = New SolidColorBrush(Color.FromRgb(rgbp(0), rgbp(1), rgbp(2)))
			EllipseArray(1).Width = 10
			EllipseArray(1).Height = 10
			EllipseArray(1).Stroke = Brushes.Red
			EllipseArray(1).SetValue(Canvas.LeftProperty, PX - 5)
			EllipseArray(1).SetValue(Canvas.TopProperty, PY - 5)
			canvasChannelGraph.Children.Add(EllipseArray(1))
		Else
			If Not RGBPointIndex = -1 Then
				refreshChannel()
				RGBPointIndex = -1
			End If
		End If
	End Sub

End Class
