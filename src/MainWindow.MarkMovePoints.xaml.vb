' Highlights and drags the control points of a light-channel graph drawn on canvasChannelGraph.
' The Mark routines hit-test the mouse against the current sequence's sub-channel points. Over a
' point, they place a red-ringed 10-pixel marker at that point's graph position. When the mouse
' has left a point, they call refreshChannel once to redraw. The Move routines are called with
' mouse events while PointToMove(0) names a point: they rewrite its time (Decimas), and for PWM,
' RGB and RGBW points also its value, keeping it strictly between its neighbours, then call
' refreshChannel, refreshChannelList and the matching Mark routine and set ProgramChanged. Each
' routine keeps state from earlier calls in Static locals.
Imports System.Windows.Controls
Imports System.Windows.Controls.Grid
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports System.Xml.Serialization
Imports System.Windows.Interop
Imports System.Windows.Ink
Imports System.Runtime.InteropServices
Imports System.Data.SQLite
Imports CSCore
Imports CSCore.Codecs
Imports CSCore.SoundOut
Imports CSCore.DSP
Imports CSCore.Streams
Imports System.Windows.Media.Animation

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Highlights the RGBW point under the mouse with two markers: one on the colour curve filled
    ''' with its RGB colour, and one on the white curve filled with a grey of its white level. The
    ''' first element returned by IsInRGBWPoint is the hit index, or -1 when the mouse is over no
    ''' point.
    ''' </summary>
    Private Sub MarkRGBWPoint(e As System.Windows.Input.MouseEventArgs)

        ' Index of the last highlighted point, kept across calls so that leaving a point triggers
        ' one refreshChannel. Example: hovering point 2 sets j to 2; the next move off any point
        ' redraws once and sets j back to -1, and later moves off points do nothing.
        Static j As Integer = -1

        Dim Points() As cRGBWPoint

        Dim Found As Integer

        Dim XV1, XV2 As Double
        Dim YV1, YV2 As Double

        Dim Values() As Decimal

        Dim IsInPoint(2) As Integer

        ReDim Values(3)

        Points = prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points

        IsInPoint = Me.IsInRGBWPoint(e)

        Found = IsInPoint(0)

        If Found <> -1 Then
            j = Found
        End If

        If Found <> -1 Then

            Dim Value() As Ellipse

            ReDim Value(1)

            'draw new
            Values = Points(Found).Value

            'X Values
            If str2Tenths(Me.lblSliderEnd.Content) <> str2Tenths(Me.lblSliderBegin.Content) Then
                ' Maps the point's time in tenths onto the canvas as a 10-pixel left margin plus
                ' Decimas scaled by (ActualWidth - 15) over the slider span. Example: Decimas 50,
                ' span 0 to 100, ActualWidth 215 gives 10 + 50 * 200 / 100 = 110.
                XV1 = 10 + Points(Found).Decimas * (Me.canvasChannelGraph.ActualWidth - 15) / (str2Tenths(Me.lblSliderEnd.Content) - str2Tenths(Me.lblSliderBegin.Content))
            Else
                ' A zero slider span would divide by zero, so the marker is pinned at the left
                ' margin instead.
                XV1 = 10
            End If

            'Y1 Values
            YV1 = convertRGBWtoY(Values)

            'Draw corresponding point in graph
            Call ShowColorRGBWPoint(e.GetPosition(canvasChannelGraph).X, e.GetPosition(canvasChannelGraph).Y)

            'Crear la elipse para la muestra del color
            Value(1) = New Ellipse
            ' The first three values are the red, green and blue levels; each must fit a Byte, or
            ' the implicit conversion from Decimal throws an OverflowException.
            Value(1).Fill = New SolidColorBrush(Color.FromRgb(Values(0), Values(1), Values(2)))
            Value(1).Width = 10
            Value(1).Height = 10
            Value(1).Stroke = Brushes.Red

            ' Left and Top are offset by half the 10-pixel size so the ellipse is centred on the
            ' point.
            Value(1).SetValue(Canvas.LeftProperty, XV1 - 5)
            Value(1).SetValue(Canvas.TopProperty, YV1 - 5)
            canvasChannelGraph.Children.Add(Value(1))

        Else
            If j <> -1 Then
                ' The mouse has left the previously highlighted point, so the channel is redrawn
                ' and the index forgotten.
                Call Me.refreshChannel()
                j = -1
            End If
        End If

        If Found <> -1 Then

            Dim Value2() As Ellipse

            ReDim Value2(1)

            Values = Points(Found).Value

            'X Values
            If str2Tenths(Me.lblSliderEnd.Content) <> str2Tenths(Me.lblSliderBegin.Content) Then
                XV2 = 10 + Points(Found).Decimas * (Me.canvasChannelGraph.ActualWidth - 15) / (str2Tenths(Me.lblSliderEnd.Content) - str2Tenths(Me.lblSliderBegin.Content))
            Else
                ' Same zero-span guard as for the colour marker.
                XV2 = 10
            End If

            'Y1 Values
            YV2 = (Me.canvasChannelGraph.ActualHeight - 10) * (((100 - Points(Found).Value(3)) / 100)) + 5

            'Draw corresponding point in graph
            Call ShowColorRGBWPoint(e.GetPosition(canvasChannelGraph).X, e.GetPosition(canvasChannelGraph).Y)

            'Crear la elipse para la muestra del color
            Value2(1) = New Ellipse
            ' The white Y above uses (100 - Value(3)) / 100, so Value(3) is read on a 0 to 100
            ' scale: 100 sits 5 pixels from the top and 0 at ActualHeight - 5. Times 2.55 it
            ' becomes a grey from 0 to 255; for example, 40 gives 102.
            Value2(1).Fill = New SolidColorBrush(Color.FromRgb(Values(3) * 2.55, Values(3) * 2.55, Values(3) * 2.55))
            Value2(1).Width = 10
            Value2(1).Height = 10
            Value2(1).Stroke = Brushes.Red

            Value2(1).SetValue(Canvas.LeftProperty, XV2 - 5)
            Value2(1).SetValue(Canvas.TopProperty, YV2 - 5)
            canvasChannelGraph.Children.Add(Value2(1))

        Else
            ' When Found is -1, the first Else has already reset j, so this branch does not redraw
            ' a second time.
            If j <> -1 Then
                Call Me.refreshChannel()
                j = -1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Highlights the on/off state point under the mouse with a marker on the quarter-height line
    ''' for an on state or the three-quarter line for off. The whole body is inside a Try whose
    ''' Catch discards any exception, so a failed lookup or hit-test leaves the graph as it is.
    ''' </summary>
    Private Sub MarkOUTPoint(e As System.Windows.Input.MouseEventArgs)

        ' Same role as in MarkRGBWPoint: remembers the last highlighted index so that leaving it
        ' redraws the channel once.
        Static j As Integer = -1
        Dim Points() As cOutputState

        Dim Found As Integer

        Dim X1 As Double
        Dim Y1 As Double

        Dim Color As Byte
        Dim IsInPoint(2) As Integer

        Dim Value2() As Ellipse

        ReDim Value2(1)

        Try

            Points = prog(prog.currSequence).outChannels(prog.currSubChannel).States

            IsInPoint(0) = Me.IsInOUTPoint(e)
            Found = IsInPoint(0)

            If Found <> -1 Then
                j = Found
            End If

            If Found <> -1 Then

                If str2Tenths(Me.lblSliderEnd.Content) <> str2Tenths(Me.lblSliderBegin.Content) Then
                    X1 = 10 + Points(Found).Decimas * (Me.canvasChannelGraph.ActualWidth - 15) / (str2Tenths(Me.lblSliderEnd.Content) - str2Tenths(Me.lblSliderBegin.Content))
                Else
                    X1 = 10
                End If

                If Points(Found).State = True Then
                    ' Example: an ActualHeight of 200 puts an on state at Y 50 and an off state at
                    ' Y 150.
                    Y1 = Me.canvasChannelGraph.ActualHeight / 4
                Else
                    Y1 = Me.canvasChannelGraph.ActualHeight / 4 + Me.canvasChannelGraph.ActualHeight / 2
                End If
                'Draw corresponding point in graph
                Call ShowStateOUTPoint(e.GetPosition(canvasChannelGraph).X, e.GetPosition(canvasChannelGraph).Y)

                'Crear la elipse para la muestra del color
                Value2(1) = New Ellipse
                Value2(1).Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(Color, Color, Color))
                Value2(1).Width = 10
                Value2(1).Height = 10
                Value2(1).Stroke = Brushes.Red
                Value2(1).SetValue(Canvas.LeftProperty, X1 - 5)
                Value2(1).SetValue(Canvas.TopProperty, Y1 - 5)
                canvasChannelGraph.Children.Add(Value2(1))

            Else
                If j <> -1 Then
                    Call Me.refreshChannel()
                    j = -1
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Drags the PWM point indexed by PointToMove(0) to the mouse's time and PWM value. xOrig and
    ''' yOrig hold the last accepted position in tenths and PWM units; they start at -1, are set
    ''' from the first event, and are not reset here. A move is applied only when it changes either
    ''' coordinate by 2 or more and the new time lies strictly between the neighbouring points.
    ''' </summary>
    Private Sub MovePWMPoint(e As System.Windows.Input.MouseEventArgs)
        Static xOrig As Integer = -1
        Static yOrig As Integer = -1

        Dim VectorPoints() As cPWMPoint

        Dim xActual As Integer
        Dim yActual As Integer

        Dim xLastpoint As Integer
        Dim yNextpoint As Integer

        If xOrig = -1 Then
            xOrig = convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)
        End If

        If yOrig = -1 Then
            yOrig = convertYtoPWM(e.GetPosition(canvasChannelGraph).Y)
        End If

        xActual = convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)
        yActual = convertYtoPWM(e.GetPosition(canvasChannelGraph).Y)

        VectorPoints = prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).Points

        'VectorPoint Reference
        If PointToMove(0) <> -1 Then

            ' The first point's lower time bound is 0.
            If PointToMove(0) = 0 Then
                xLastpoint = 0
            Else
                xLastpoint = VectorPoints(PointToMove(0) - 1).Decimas
            End If

            ' Index Length - 2 is treated as the last movable point, whose upper bound is
            ' sliderTime.Maximum rather than a following point; yNextpoint holds this upper time
            ' bound.
            If PointToMove(0) = VectorPoints.Length - 2 Then
                yNextpoint = Me.sliderTime.Maximum
            Else
                yNextpoint = VectorPoints(PointToMove(0) + 1).Decimas
            End If

            ' Example: with neighbours at 20 and 40, xActual 39 is accepted but 40 and 20 are
            ' rejected, so a point cannot reach or pass a neighbour's time. A one-unit jitter on
            ' both axes is ignored.
            If ((xOrig - xActual > 1) Or (xOrig - xActual < -1) Or (yOrig - yActual > 1) Or (yOrig - yActual < -1)) And (xActual > xLastpoint) And (xActual < yNextpoint) Then

                VectorPoints(PointToMove(0)).Decimas = convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)
                VectorPoints(PointToMove(0)).Value = convertYtoPWM(e.GetPosition(canvasChannelGraph).Y)

                ' The order is redraw, then the list (skipped for the last point), then the
                ' re-mark, so the highlight is added after the refreshed graph.
                Call Me.refreshChannel()

                If PointToMove(0) <> (VectorPoints.Length - 2) Then
                    Call Me.refreshChannelList()
                End If

                Call Me.MarkPWMPoint(e)
                ' Only accepted positions become the new origin, so small moves add up until
                ' together they pass the one-unit threshold.
                xOrig = xActual
                yOrig = yActual

                ProgramChanged = True

            End If
        End If
    End Sub
    ''' <summary>
    ''' Drags an output state point in time only. yActual is computed on the PWM scale solely for
    ''' the movement threshold, and the point's on/off State is left as it is. The bounds, threshold
    ''' and refresh order match MovePWMPoint.
    ''' </summary>
    Private Sub MoveOUTPoint(e As System.Windows.Input.MouseEventArgs)
        Static xOrig As Integer = -1
        Static yOrig As Integer = -1

        Dim VectorPoints() As cOutputState

        Dim xActual As Integer
        Dim yActual As Integer

        Dim xLastpoint As Integer
        Dim yNextpoint As Integer


        If xOrig = -1 Then
            xOrig = convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)
        End If
        If yOrig = -1 Then
            yOrig = convertYtoPWM(e.GetPosition(canvasChannelGraph).Y)
        End If
        xActual = convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)
        yActual = convertYtoPWM(e.GetPosition(canvasChannelGraph).Y)

        VectorPoints = prog.Sequences(prog.currSequence).outChannels(prog.currSubChannel).States
        'VectorPoint Reference
        If PointToMove(0) <> -1 Then
            If PointToMove(0) = 0 Then
                xLastpoint = 0
            Else
                xLastpoint = VectorPoints(PointToMove(0) - 1).Decimas
            End If
            If PointToMove(0) = VectorPoints.Length - 2 Then
                yNextpoint = Me.sliderTime.Maximum
            Else
                yNextpoint = VectorPoints(PointToMove(0) + 1).Decimas
            End If

            If ((xOrig - xActual > 1) Or (xOrig - xActual < -1) Or (yOrig - yActual > 1) Or (yOrig - yActual < -1)) And (xActual > xLastpoint) And (xActual < yNextpoint) Then
                VectorPoints(PointToMove(0)).Decimas = convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)

                Call Me.refreshChannel()
                If PointToMove(0) <> (VectorPoints.Length - 2) Then
                    Call Me.refreshChannelList()
                End If

                Call Me.MarkOUTPoint(e)
                xOrig = xActual
                yOrig = yActual
                ProgramChanged = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' Drags an RGB point. Unlike the PWM and output versions, the Y origin is kept in raw canvas
    ''' pixels, and the time is clamped: a mouse X beyond Width - 1 becomes the time at Width, and a
    ''' negative time becomes 0.
    ''' </summary>
    Private Sub MoveRGBPoint(e As System.Windows.Input.MouseEventArgs)

        Static xOrig As Double = -1
        Static yOrig As Double = -1

        Dim VectorPoints() As cRGBPoint

        Dim xActual As Double
        Dim yActual As Double

        Dim xLastpoint As Double
        Dim yNextpoint As Double


        If xOrig = -1 Then
            xOrig = convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)
        End If

        If yOrig = -1 Then
            yOrig = e.GetPosition(canvasChannelGraph).Y
        End If

        ' The clamp uses Width rather than ActualWidth, so it follows the canvas's set Width.
        If e.GetPosition(canvasChannelGraph).X > canvasChannelGraph.Width - 1 Then
            xActual = (convertXtoDecimas(canvasChannelGraph.Width))
        ElseIf convertXtoDecimas(e.GetPosition(canvasChannelGraph).X) < 0 Then
            xActual = 0
        Else
            xActual = (convertXtoDecimas(e.GetPosition(canvasChannelGraph).X))
        End If

        yActual = e.GetPosition(canvasChannelGraph).Y

        VectorPoints = prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).Points

        If Me.PointToMove(0) <> -1 Then
            If PointToMove(0) = 0 Then
                xLastpoint = 0
            Else
                xLastpoint = VectorPoints(PointToMove(0) - 1).Decimas
            End If

            If PointToMove(0) = VectorPoints.Length - 2 Then
                yNextpoint = Me.sliderTime.Maximum
            Else
                yNextpoint = VectorPoints(PointToMove(0) + 1).Decimas
            End If

            ' VB And binds tighter than Or, so this reads: (moved more than 1 and strictly between
            ' neighbours) or the first point's first reach of time 0 or the last point's first
            ' reach of the right edge. The edge clauses pin an end point exactly at its end even
            ' though 0 is not strictly above a lower bound of 0; points with a neighbour on that
            ' side stay bounded by it. Once xOrig equals that edge, they stop firing.
            If ((xOrig - xActual > 1) Or (xOrig - xActual < -1) Or (yOrig - yActual > 1) Or (yOrig - yActual < -1)) And (xActual > xLastpoint) And (xActual < yNextpoint) Or xActual = 0 And xOrig <> 0 And PointToMove(0) = 0 Or (xActual = convertXtoDecimas(canvasChannelGraph.Width) And xOrig <> convertXtoDecimas(canvasChannelGraph.Width) And PointToMove(0) = VectorPoints.Length - 2) Then

                ' Applies the same clamp to the stored time, so it equals xActual.
                If e.GetPosition(canvasChannelGraph).X > canvasChannelGraph.Width - 1 Then
                    VectorPoints(PointToMove(0)).Decimas = convertXtoDecimas(canvasChannelGraph.Width)
                ElseIf convertXtoDecimas(e.GetPosition(canvasChannelGraph).X) < 0 Then
                    VectorPoints(PointToMove(0)).Decimas = 0
                Else
                    VectorPoints(PointToMove(0)).Decimas = convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)
                End If

                ' The colour value comes from the mouse height through convertYtoRGB. yActual
                ' stays in pixels, so the movement threshold here is one pixel.
                VectorPoints(PointToMove(0)).Value = convertYtoRGB(e.GetPosition(canvasChannelGraph).Y)

                Call Me.refreshChannel()
                If PointToMove(0) <> (VectorPoints.Length - 2) Then
                    Call Me.refreshChannelList()
                End If

                Call Me.MarkRGBPoint(e)

                xOrig = xActual
                yOrig = yActual

                ProgramChanged = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags an RGBW point. A PointToMove(1) of 0 edits the colour values from the mouse height,
    ''' and any other value edits only the white level. The time is not clamped here, so the
    ''' neighbour bounds alone keep it in range.
    ''' </summary>
    Private Sub MoveRGBWPoint(e As System.Windows.Input.MouseEventArgs)
        Static xOrig As Double = -1
        Static yOrig As Double = -1

        Dim VectorPoints() As cRGBWPoint

        Dim xActual As Double
        Dim yActual As Double

        Dim xLastpoint As Double
        Dim yNextpoint As Double

        Dim Temp() As Decimal

        If xOrig = -1 Then
            xOrig = convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)
        End If

        If yOrig = -1 Then
            yOrig = e.GetPosition(Me.canvasChannelGraph).Y
        End If

        ReDim Temp(2)

        xActual = convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)
        yActual = e.GetPosition(Me.canvasChannelGraph).Y

        VectorPoints = prog.Sequences(prog.currSequence).rgbwChannels(prog.currSubChannel).Points

        If Me.PointToMove(0) <> -1 Then
            If PointToMove(0) = 0 Then
                xLastpoint = 0
            Else
                xLastpoint = VectorPoints(PointToMove(0) - 1).Decimas
            End If

            If PointToMove(0) = VectorPoints.Length - 2 Then
                yNextpoint = Me.sliderTime.Maximum
            Else
                yNextpoint = VectorPoints(PointToMove(0) + 1).Decimas
            End If

            If ((xOrig - xActual > 1) Or (xOrig - xActual < -1) Or (yOrig - yActual > 1) Or (yOrig - yActual < -1)) And (xActual > xLastpoint) And (xActual < yNextpoint) Then


                VectorPoints(PointToMove(0)).Decimas = convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)

                If PointToMove(1) = 0 Then

                    ' The result of convertYtoRGBW replaces Temp. ReDim Preserve then adds a
                    ' fourth slot so the point's existing white level is carried over unchanged.
                    Temp = convertYtoRGBW(e.GetPosition(canvasChannelGraph).Y)
                    ReDim Preserve Temp(3)
                    Temp(3) = VectorPoints(PointToMove(0)).Value(3)
                    VectorPoints(PointToMove(0)).Value = Temp
                Else

                    Temp = VectorPoints(PointToMove(0)).Value
                    ' Only the white level changes, taken from the mouse on the PWM scale; the
                    ' first three values keep the point's colour.
                    Temp(3) = convertYtoPWM(e.GetPosition(canvasChannelGraph).Y)
                    VectorPoints(PointToMove(0)).Value = Temp

                End If

                Call Me.refreshChannel()
                If PointToMove(0) <> (VectorPoints.Length - 2) Then
                    Call Me.refreshChannelList()
                End If

                ' Re-marks after the refresh so both RGBW markers are drawn on the updated graph.
                Call Me.MarkRGBWPoint(e)

                xOrig = xActual
                yOrig = yActual

                ProgramChanged = True
            End If
        End If
    End Sub
End Class
