' Draws channel timelines onto canvasChannelGraph for the main window. refreshRGBWChannel plots an
' RGBW channel's points as a colour curve and a lightness curve, next to two vertical legend bars.
' refreshOutChannel plots an output channel's on/off states as a step graph next to a green/red
' bar. Both read the current sequence from prog and map each point's tenths to X using the span
' between the begin and end slider labels. Both only append shapes to the canvas children and
' never remove existing ones.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Shapes

Imports CSCore
Imports CSCore.Codecs.WAV
Imports CSCore.SoundOut
Imports CSCore.DSP

Imports MELMELIX.WavePlayer
Imports System.Windows.Threading
Imports System.Windows.Automation.Peers
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup
Imports Xceed.Wpf.Toolkit


Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Propiedades"
#End Region

#Region "Metodos"
    ''' <summary>
    ''' Reads the points of RGBW channel TcurrChannel in the current sequence and draws two
    ''' connected curves. One runs through the colour values in LinesColor, with dots filled in each
    ''' point's RGB. The other runs in white through the fourth value as lightness on a 0–100 scale,
    ''' with 100 at the top.
    ''' </summary>
    Private Sub refreshRGBWChannel(ByVal TcurrChannel As Integer, ByVal LinesColor As Brush)

        ' A 10-unit left margin leaves room for the lightness bar, which is placed at Left -10.
        canvasChannelGraph.Margin = New Thickness(10, 0, 0, 0)

        ' pintar colorbar
        Dim myColorBar As New Rectangle
        Dim myLimaBar As New Rectangle
        Dim my_colores As New LinearGradientBrush
        Dim my_lima As New LinearGradientBrush

        ' Both bars span the canvas height less 4 units at the top and 4 at the bottom.
        myColorBar.Height = canvasChannelGraph.ActualHeight - 8
        myColorBar.Width = 10
        myColorBar.Stroke = System.Windows.Media.Brushes.LightGray
        ' This red fill is replaced by the gradient just before the bar is added to the canvas.
        myColorBar.Fill = System.Windows.Media.Brushes.Red
        myColorBar.SetValue(Canvas.LeftProperty, 0.0)
        myColorBar.SetValue(Canvas.TopProperty, 4.0)

        myLimaBar.Height = canvasChannelGraph.ActualHeight - 8
        myLimaBar.Width = 10
        myLimaBar.Stroke = System.Windows.Media.Brushes.LightGray
        myLimaBar.Fill = System.Windows.Media.Brushes.Red
        ' A negative Left puts this bar inside the 10-unit margin set above, just left of the
        ' colour bar.
        myLimaBar.SetValue(Canvas.LeftProperty, -10.0)
        myLimaBar.SetValue(Canvas.TopProperty, 4.0)


        my_lima.StartPoint = New Point(0, 0)
        my_lima.EndPoint = New Point(0, 1)
        ' White is at the top and black at the bottom, matching the lightness curve, where 100 is
        ' drawn highest.
        my_lima.GradientStops.Add(New GradientStop(Colors.Black, 1))
        my_lima.GradientStops.Add(New GradientStop(Colors.White, 0))
        my_colores.StartPoint = New Point(0, 0)
        my_colores.EndPoint = New Point(0, 1)
        ' Eight colours sit at evenly spaced offsets k/7, running from red at the top to black at
        ' the bottom.
        my_colores.GradientStops.Add(New GradientStop(Colors.Red, 0.0))
        my_colores.GradientStops.Add(New GradientStop(Color.FromRgb(255, 255, 0), 0.14285714285714285))
        my_colores.GradientStops.Add(New GradientStop(Colors.Green, 0.2857142857142857))
        my_colores.GradientStops.Add(New GradientStop(Color.FromRgb(0, 255, 255), 0.42857142857142855))
        my_colores.GradientStops.Add(New GradientStop(Colors.Blue, 0.5714285714285714))
        my_colores.GradientStops.Add(New GradientStop(Color.FromRgb(255, 0, 255), 0.7142857142857143))
        my_colores.GradientStops.Add(New GradientStop(Colors.White, 0.8571428571428571))
        my_colores.GradientStops.Add(New GradientStop(Colors.Black, 1))



        Dim tRGBWPoint() As cRGBWPoint = prog.Sequences(prog.currSequence).rgbwChannels(TcurrChannel).Points
        Dim mEllipseG(tRGBWPoint.Length - 1) As Ellipse
        ' The extra slot beyond the point count is used for the trailing horizontal line.
        Dim mLine(tRGBWPoint.Length) As Line
        ' Both curves start near the bottom-left, at X 10 and 4 units above the canvas bottom.
        Dim eX As Double = 10
        Dim eY As Double = canvasChannelGraph.ActualHeight - 4

        Dim mEllipseLM(tRGBWPoint.Length - 1) As Ellipse
        Dim mLineLM(tRGBWPoint.Length) As Line
        Dim eLMX As Double = 10
        Dim eLMY As Double = canvasChannelGraph.ActualHeight - 4

        Dim currPoint As Integer
        Dim currTPoint(3) As Decimal
        Dim pX As Double
        Dim pY As Double
        Dim pLMX As Double
        Dim pLMY As Double
        ' Only points up to the second-to-last are plotted; the trailing line continues from the
        ' last plotted one.
        For currPoint = 0 To tRGBWPoint.Length - 2
            With tRGBWPoint(currPoint)
                currTPoint = .Value
                ' This avoids dividing by zero when both slider labels give the same tenths; every
                ' point then sits at X 10.
                If str2Tenths(lblSliderEnd.Content) <> str2Tenths(lblSliderBegin.Content) Then
                    ' Scales tenths into the width between X 10 and 5 units short of the right
                    ' edge. Example: ActualWidth 415, a span of 200 tenths and Decimas 50 give 10
                    ' + 50 * 400 / 200 = 110.
                    pX = 10 + .Decimas * (canvasChannelGraph.ActualWidth - 15) / (str2Tenths(lblSliderEnd.Content) - str2Tenths(lblSliderBegin.Content))
                    pLMX = 10 + .Decimas * (canvasChannelGraph.ActualWidth - 15) / (str2Tenths(lblSliderEnd.Content) - str2Tenths(lblSliderBegin.Content))
                Else
                    pX = 10
                    pLMX = 10
                End If
                pY = convertRGBWtoY(currTPoint)
                ' Each segment joins the previous point to this one, so the loop builds a
                ' connected polyline.
                mLine(currPoint) = New Line
                With mLine(currPoint)
                    .X1 = eX
                    .Y1 = eY
                    .X2 = pX
                    .Y2 = pY
                    .Stroke = LinesColor
                    .StrokeThickness = 1
                End With
                canvasChannelGraph.Children.Add(mLine(currPoint))


                mEllipseG(currPoint) = New Ellipse
                With mEllipseG(currPoint)
                    ' Convert.ToByte rounds each Decimal component and throws if it lies outside
                    ' 0–255.
                    .Fill = New SolidColorBrush(Color.FromRgb(Convert.ToByte(currTPoint(0)), Convert.ToByte(currTPoint(1)), Convert.ToByte(currTPoint(2))))
                    .Width = 10
                    .Height = 10
                    .Stroke = System.Windows.Media.Brushes.LightGray
                    .SetValue(Canvas.LeftProperty, pX - 5)
                    .SetValue(Canvas.TopProperty, pY - 5)
                    canvasChannelGraph.Children.Add(mEllipseG(currPoint))
                End With

                ' This point becomes the start of the next colour segment.
                eX = pX
                eY = pY

                ' Maps lightness 0–100 to Y from ActualHeight - 5 up to 5. Example: with
                ' ActualHeight 210, a value of 50 gives 200 * 0.5 + 5 = 105.
                pLMY = (canvasChannelGraph.ActualHeight - 10) * Convert.ToDouble((100 - currTPoint(3)) / 100) + 5
                mLineLM(currPoint) = New Line
                With mLineLM(currPoint)
                    .X1 = eLMX
                    .Y1 = eLMY
                    .X2 = pLMX
                    .Y2 = pLMY
                    .Stroke = System.Windows.Media.Brushes.White
                    .StrokeThickness = 1
                End With
                canvasChannelGraph.Children.Add(mLineLM(currPoint))


                mEllipseLM(currPoint) = New Ellipse
                With mEllipseLM(currPoint)
                    ' The grey level scales 0–100 to 0–255. A value of 50 gives 127.5, which CByte
                    ' rounds to even, giving 128; anything above 100 overflows and throws.
                    .Fill = New SolidColorBrush(Color.FromRgb(CByte(currTPoint(3) * 2.55), CByte(currTPoint(3) * 2.55), CByte(currTPoint(3) * 2.55)))
                    .Width = 10
                    .Height = 10
                    .Stroke = System.Windows.Media.Brushes.LightGray
                    .SetValue(Canvas.LeftProperty, pLMX - 5)
                    .SetValue(Canvas.TopProperty, pLMY - 5)
                    canvasChannelGraph.Children.Add(mEllipseLM(currPoint))
                End With

                eLMX = pLMX
                eLMY = pLMY

            End With
        Next

        ' DIBUJAR LINEA FINAL
        If pX < canvasChannelGraph.ActualWidth Then
            mLine(tRGBWPoint.Length - 1) = New Line
            With mLine(tRGBWPoint.Length - 1)
                .X1 = pX
                .Y1 = pY
                .X2 = canvasChannelGraph.ActualWidth - 4
                .Y2 = pY
                .Stroke = LinesColor
                .StrokeThickness = 2
            End With
            ' After the loop currPoint equals Length - 1, so this adds the line created just
            ' above.
            canvasChannelGraph.Children.Add(mLine(currPoint))
        End If
        ' DIBUJAR LINEA FINAL LIMA
        If pLMX < canvasChannelGraph.ActualWidth Then
            mLineLM(tRGBWPoint.Length - 1) = New Line
            With mLineLM(tRGBWPoint.Length - 1)
                .X1 = pLMX
                .Y1 = pLMY
                .X2 = canvasChannelGraph.ActualWidth - 4
                .Y2 = pLMY
                .Stroke = LinesColor
                .StrokeThickness = 2
            End With
            ' currPoint equals Length - 1 here as well, matching the slot just written.
            canvasChannelGraph.Children.Add(mLineLM(currPoint))
        End If

        ' The bars are added after the curves, so they are drawn on top of them.
        myColorBar.Fill = my_colores
        canvasChannelGraph.Children.Add(myColorBar)

        myLimaBar.Fill = my_lima
        canvasChannelGraph.Children.Add(myLimaBar)


    End Sub
    ''' <summary>
    ''' Draws the on/off states of output channel TcurrChannel as a step graph, with the upper level
    ''' for on and the lower level for off. A white dot marks each change.
    ''' </summary>
    Private Sub refreshOutChannel(ByVal TcurrChannel As Integer, ByVal LinesColor As Brush)
        ' No left margin is needed because only one legend bar is drawn.
        canvasChannelGraph.Margin = New Thickness(0, 0, 0, 0)

        'PINTAR RECTANGULO
        Dim myRect1 As New Rectangle
        Dim my_colores As New LinearGradientBrush
        myRect1.Height = canvasChannelGraph.ActualHeight - 8
        myRect1.Width = 10
        myRect1.Stroke = System.Windows.Media.Brushes.LightGray
        myRect1.Fill = System.Windows.Media.Brushes.Red
        myRect1.SetValue(Canvas.LeftProperty, 0.0)
        myRect1.SetValue(Canvas.TopProperty, 4.0)
        my_colores.StartPoint = New Point(0, 0)
        my_colores.EndPoint = New Point(0, 1)
        ' Green fills the top half and red the bottom half; the 0.5001 stop makes a hard edge. On
        ' states fall in the green half and off states in the red half.
        my_colores.GradientStops.Add(New GradientStop(Colors.Green, 0.0))
        my_colores.GradientStops.Add(New GradientStop(Colors.Green, 0.5))
        my_colores.GradientStops.Add(New GradientStop(Colors.Red, 0.5001))

        Dim i As Integer
        Dim mEllipse As Ellipse()
        Dim mLine As Line()
        Dim eY As Double
        Dim eX As Double
        Dim pX As Double
        Dim pY As Double

        ' BUSCAR SUBCANAL
        i = prog.currSubChannel
        ' A negative current subchannel ends the method before anything is added, including the
        ' legend bar.
        If i < 0 Then
            Exit Sub
        End If

        ' UNA VEZ ENCONTRADO

        Dim arrEstados As cOutputState() = prog.Sequences(prog.currSequence).outChannels(TcurrChannel).States
        ReDim mEllipse(arrEstados.Length - 1)
        ' Each state uses two segments, a horizontal one and then a vertical one, so twice the
        ' state count plus one slot is reserved.
        ReDim mLine(arrEstados.Length * 2)
        ' The step starts near the bottom-left, 10 units above the canvas bottom.
        eY = canvasChannelGraph.ActualHeight - 10
        eX = 10
        For i = 0 To arrEstados.Length - 2
            With arrEstados(i)
                If str2Tenths(lblSliderEnd.Content) <> str2Tenths(lblSliderBegin.Content) Then
                    pX = 10 + .Decimas * (canvasChannelGraph.ActualWidth - 15) / (str2Tenths(lblSliderEnd.Content) - str2Tenths(lblSliderBegin.Content))
                Else
                    pX = 10
                End If
                ' On maps to a quarter of the height and off to three quarters; with ActualHeight
                ' 200 those are Y 50 and Y 150.
                If .State Then
                    pY = canvasChannelGraph.ActualHeight / 4
                Else
                    pY = (canvasChannelGraph.ActualHeight / 4) + (canvasChannelGraph.ActualHeight / 2)
                End If

                ' The horizontal run holds the previous level up to this state's X.
                mLine(2 * i) = New Line
                With mLine(2 * i)
                    .X1 = eX
                    .Y1 = eY
                    .X2 = pX
                    .Y2 = eY
                    .Stroke = LinesColor
                    .StrokeThickness = 4
                End With
                canvasChannelGraph.Children.Add(mLine(2 * i))

                ' The vertical edge then jumps to the new level at that same X.
                mLine(2 * i + 1) = New Line
                With mLine(2 * i + 1)
                    .X1 = pX
                    .Y1 = eY
                    .X2 = pX
                    .Y2 = pY
                    .Stroke = LinesColor
                End With
                canvasChannelGraph.Children.Add(mLine(2 * i + 1))


                mEllipse(i) = New Ellipse
                With mEllipse(i)
                    .Fill = System.Windows.Media.Brushes.White
                    .Width = 10
                    .Height = 10
                    .Stroke = LinesColor
                    .SetValue(Canvas.LeftProperty, pX - 5)
                    .SetValue(Canvas.TopProperty, pY - 5)
                    canvasChannelGraph.Children.Add(mEllipse(i))
                End With
                eX = pX
                eY = pY
            End With
        Next

        ' DIBUJAR LINEA FINAL
        If pX < canvasChannelGraph.ActualWidth Then
            mLine(arrEstados.Length - 1) = New Line
            With mLine(arrEstados.Length - 1)
                .X1 = pX
                .Y1 = pY
                .X2 = canvasChannelGraph.ActualWidth - 4
                .Y2 = pY
                .Stroke = LinesColor
                .StrokeThickness = 2
            End With
            ' After the loop i equals Length - 1, the same slot written just above.
            canvasChannelGraph.Children.Add(mLine(i))
        End If

        myRect1.Fill = my_colores
        canvasChannelGraph.Children.Add(myRect1)
    End Sub
#End Region
End Class
