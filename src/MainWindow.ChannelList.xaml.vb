' Draws the channel timeline for the sequence selected by prog.currSequence onto
' canvasChannelList, and shows or hides cmdImport and cmdAddMedia to match. The visible time
' window comes from lblSliderBegin and lblSliderEnd and is converted from tenths to pixels against
' sliderTime's width. In relative mode refreshTimeSlider runs first, so those labels are current
' before they are read. Media, link, PWM, RGB, RGBW and output entries become Rectangles and
' TextBlocks whose Left and Top come from the slider's margin, mChannelHeight, mChannelSeparation
' and one row index shared by all channel types. The canvas is made taller only when the stacked
' rows outgrow ScrolChannelList.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports CSCore.SoundOut
Imports CSCore
Imports CSCore.Codecs
Imports Microsoft.Win32

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Rebuilds the whole channel timeline from the current sequence on every call. It adds, in
    ''' order, the playhead, the selection highlight, the media bars, the link bars, and then the
    ''' PWM, RGB, RGBW and output rows. Every sequence array is walked only up to Length - 2, so its
    ''' last slot is never drawn and a Length of 1 means no entries. Rows are stacked on one index
    ''' across all four channel types, and prog.currChannel and every Top formula below rely on
    ''' that.
    ''' </summary>
    Private Sub refreshChannelList()


        ' The base height before any rows are counted. Each media bar adds 20 to it and each
        ' channel row adds mChannelHeight, and the total is compared with the scroll viewer at the
        ' end.
        CanvasChannelListHeight = 40

        ' This must run before duracao is computed below, because duracao is read from the slider
        ' labels that refreshTimeSlider updates.
        If bRelativeMode = True Then
            refreshTimeSlider()
        End If

        'variavel auxiliar pro for
        Dim i As Integer

        ' The visible window length in tenths. For example, a begin of 100 and an end of 1100 give
        ' 1000.
        Dim duracao As Long = mFuncs.str2Tenths(lblSliderEnd.Content) - mFuncs.str2Tenths(lblSliderBegin.Content)

        Dim playedTime As Long

        Dim ratioWidth As Double

        ' With an empty window the pixel ratio stays 0, so every bar gets zero width and sits at
        ' the left inset. This avoids dividing by zero here.
        If duracao = 0 Then
            ratioWidth = 0
        Else
            ' Pixels per tenth across the usable slider width, with 11 px held back for the thumb
            ' insets. For example, ActualWidth 1011 and duracao 1000 give 1.0 px per tenth.
            ratioWidth = (sliderTime.ActualWidth - 11) / (duracao)
        End If


        ' Everything is recreated on each call, so no element from an earlier call survives. Code
        ' that keeps references to children across calls would see them removed.
        canvasChannelList.Children.Clear()

        'Linha vermelha
        Dim vLine As New Line

        If duracao <> 0 Then
            ' The playhead X is the slider's left margin plus the 6 px inset plus the slider value
            ' scaled to pixels. For example, Margin.Left 20, Value 250 and ratio 1.0 give X = 276.
            vLine.X1 = sliderTime.Margin.Left + 6 + (sliderTime.Value * ratioWidth)
        Else
            vLine.X1 = sliderTime.Margin.Left + 6
        End If
        vLine.Y1 = 0
        vLine.X2 = vLine.X1
        ' The line spans the canvas height as measured at this moment. The height set at the end
        ' of this method only takes effect on a later layout pass.
        vLine.Y2 = canvasChannelList.ActualHeight
        vLine.Stroke = System.Windows.Media.Brushes.Red
        ' Added first, so it is raised above the highlight and the bars added after it.
        vLine.SetValue(Panel.ZIndexProperty, 1)
        canvasChannelList.Children.Add(vLine)

        'Destaque do canal selecionado
        If prog.currChannel <> -1 Then
            ' Channel bars occupy Top 30+sep+row*h with height h-sep-2, so this box, at Top
            ' 27+sep+row*h with height h-sep+4, extends 3 px above and 3 px below the selected
            ' bar.
            Dim rctSelectedChannel As New Rectangle
            rctSelectedChannel.Height = mChannelHeight - mChannelSeparation + 4
            rctSelectedChannel.Width = canvasChannelList.ActualWidth - 10
            rctSelectedChannel.Stroke = New SolidColorBrush(System.Windows.Media.Color.FromRgb(50, 50, 50))
            rctSelectedChannel.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(50, 50, 50))
            rctSelectedChannel.SetValue(Canvas.LeftProperty, 5.0)
            rctSelectedChannel.SetValue(Canvas.TopProperty, 27 + mChannelSeparation + prog.currChannel * mChannelHeight)
            canvasChannelList.Children.Add(rctSelectedChannel)
        ElseIf prog(prog.currSequence).videos.Length > 1 Or prog(prog.currSequence).audios.Length > 1 Then
            Dim rctSelectedMedia As New Rectangle
            rctSelectedMedia.Height = mChannelHeight - mChannelSeparation + 7
            rctSelectedMedia.Width = canvasChannelList.ActualWidth - 10
            rctSelectedMedia.Stroke = New SolidColorBrush(System.Windows.Media.Color.FromRgb(50, 50, 50))
            rctSelectedMedia.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(50, 50, 50))
            rctSelectedMedia.SetValue(Canvas.LeftProperty, 5.0)
            rctSelectedMedia.SetValue(Canvas.TopProperty, 4.0)
            canvasChannelList.Children.Add(rctSelectedMedia)
        End If

        ' Import is offered only while a channel row is selected.
        If prog.currChannel <> -1 Then
            cmdImport.Visibility = Windows.Visibility.Visible
        Else
            cmdImport.Visibility = Windows.Visibility.Hidden
        End If

        'Video 
        Dim lblVideo As New TextBlock
        Dim txtVideo As New TextBlock
        lblVideo.FontFamily = New FontFamily("Consolas")
        txtVideo.FontFamily = New FontFamily("Consolas")
        ' This flag stays True only if neither the video nor the audio check finds an entry, and
        ' neither check throws.
        Dim noMedia As Boolean = True

        ' Any exception while reading the video entry is treated as "media present", which hides
        ' the add-media button instead of failing the refresh.
        Try
            If prog(prog.currSequence).videos.Length > 1 Then
                noMedia = False
                lblVideo.Text = "VIDEO: "
                ' Only the first 10 characters of the name fit in the label column.
                If prog(prog.currSequence).videos(0).Name.Length > 10 Then
                    lblVideo.Text &= prog(prog.currSequence).videos(0).Name.Substring(0, 10)
                Else
                    lblVideo.Text &= prog(prog.currSequence).videos(0).Name
                End If
                lblVideo.Foreground = System.Windows.Media.Brushes.White
                Canvas.SetLeft(lblVideo, 10)
                ' The video and audio labels get the same Left and Top, so when both exist they
                ' are drawn at the same spot.
                Canvas.SetTop(lblVideo, 4 + mChannelTextTopMargin)

                canvasChannelList.Children.Add(lblVideo)
            End If
        Catch
            ' On failure the label is not added, but the add-media button is still hidden.
            noMedia = False
        End Try


        'Audio
        Try
            If prog(prog.currSequence).audios.Length > 1 Then
                ' Unlike the video check, slot 0 is tested for Nothing before its Name is read.
                If prog(prog.currSequence).audios(0) IsNot Nothing Then
                    noMedia = False
                    txtVideo.Text = "AUDIO: "
                    If prog(prog.currSequence).audios(0).Name.Length > 10 Then
                        txtVideo.Text &= prog(prog.currSequence).audios(0).Name.Substring(0, 10)
                    Else
                        txtVideo.Text &= prog(prog.currSequence).audios(0).Name
                    End If
                    txtVideo.Foreground = System.Windows.Media.Brushes.White
                    Canvas.SetLeft(txtVideo, 10)
                    Canvas.SetTop(txtVideo, 4 + mChannelTextTopMargin)

                    canvasChannelList.Children.Add(txtVideo)
                End If
            End If
        Catch
            noMedia = False
        End Try

        ' The add-media button is visible only when the sequence has no media at all.
        If noMedia = False Then
            cmdAddMedia.Visibility = Windows.Visibility.Hidden
        Else
            cmdAddMedia.Visibility = Windows.Visibility.Visible
        End If

        'Lista de Videos
        Dim rctVideo(prog(prog.currSequence).videos.Length - 2) As Rectangle

        ' Empty slots are skipped, but they still consume an index, so the bars keep their slot
        ' positions within the array.
        For i = 0 To prog(prog.currSequence).videos.Length - 2

            If prog(prog.currSequence).videos(i) IsNot Nothing Then
                ' Each drawn media entry reserves 20 px of list height, even though all media bars
                ' share the same vertical band.
                CanvasChannelListHeight += 20
                rctVideo(i) = New Rectangle

                'Define a altura - - -

                If prog(prog.currSequence).videos(i).VideoStreams > 0 Then
                    ' Entries with video streams get a 20 px bar at Top 5, and entries without get
                    ' a 10 px bar at Top 15. Either way the bar's bottom edge lands at 25.
                    rctVideo(i).Height = 20
                Else
                    rctVideo(i).Height = 10
                End If

                If prog(prog.currSequence).videos(i).VideoStreams = 0 Then
                    rctVideo(i).SetValue(Canvas.TopProperty, 15.0)
                Else
                    rctVideo(i).SetValue(Canvas.TopProperty, 5.0)
                End If


                'Define a largura - - -
                rctVideo(i).Width = prog(prog.currSequence).videos(i).Duration * ratioWidth
                rctVideo(i).Stroke = System.Windows.Media.Brushes.Black
                rctVideo(i).Fill = System.Windows.Media.Brushes.SkyBlue

                'Define a posição inicial - - -
                playedTime = prog(prog.currSequence).videos(i).StartTime - (mFuncs.str2Tenths(lblSliderBegin.Content))

                ' The same formula as the playhead, shifted by the window start, so a clip lines
                ' up with the time it plays at. For example, StartTime 400, begin 100 and ratio
                ' 1.0 give Left = Margin.Left + 306. The width is Duration times the same ratio.
                rctVideo(i).SetValue(Canvas.LeftProperty, sliderTime.Margin.Left + 6 + playedTime * ratioWidth)

                canvasChannelList.Children.Add(rctVideo(i))
            End If
        Next

        ' The video rectangle array is reused for audio bars by resizing it to the audio slot
        ' count. The video rectangles already added stay on the canvas, because the canvas holds
        ' its own references to its children.
        ReDim Preserve rctVideo(prog(prog.currSequence).audios.Length - 2)

        ' Audio bars use the same height, Top and X rules as the video bars, keyed on AudioStreams
        ' instead of VideoStreams.
        For i = 0 To prog(prog.currSequence).audios.Length - 2

            If prog(prog.currSequence).audios(i) IsNot Nothing Then

                CanvasChannelListHeight += 20
                rctVideo(i) = New Rectangle

                'Define a altura - - -

                If prog(prog.currSequence).audios(i).AudioStreams > 0 Then
                    rctVideo(i).Height = 20
                Else
                    rctVideo(i).Height = 10
                End If

                If prog(prog.currSequence).audios(i).AudioStreams = 0 Then
                    rctVideo(i).SetValue(Canvas.TopProperty, 15.0)
                Else
                    rctVideo(i).SetValue(Canvas.TopProperty, 5.0)
                End If

                'Define a largura - - -
                rctVideo(i).Width = prog(prog.currSequence).audios(i).Duration * ratioWidth
                rctVideo(i).Stroke = System.Windows.Media.Brushes.Black
                rctVideo(i).Fill = System.Windows.Media.Brushes.SkyBlue

                'Define a posição inicial - - -
                playedTime = prog(prog.currSequence).audios(i).StartTime - (mFuncs.str2Tenths(lblSliderBegin.Content))

                rctVideo(i).SetValue(Canvas.LeftProperty, sliderTime.Margin.Left + 6 + playedTime * ratioWidth)

                canvasChannelList.Children.Add(rctVideo(i))
            End If
        Next

        'Canais de PWM =======================================================================================================================================================================================
        Dim txtPWMchName(prog(prog.currSequence).pwmChannels.Length - 2) As TextBlock
        ' One element per PWM slot. Null slots leave Nothing in these arrays.
        Dim rctPwmChannel(prog(prog.currSequence).pwmChannels.Length - 2) As Rectangle
        Dim gradientPwmChannel(prog(prog.currSequence).pwmChannels.Length - 2) As LinearGradientBrush
        Dim rctPwmValueIndicator(prog(prog.currSequence).pwmChannels.Length - 2) As Rectangle

        ' Every drawn link overwrites this, so 30 is only the starting value.
        Dim pY As Double = 30
        ' The map is read as consecutive pairs: an even index holds the first row of a link, and
        ' the following odd index holds how many more rows the link covers.
        Dim tmpChannelMap() As Integer = prog(prog.currSequence).getChannelMap

        ' CInt(Length / 2) is used as the upper bound, so the array holds one more element than
        ' the loop below fills.
        Dim rctChannelPwmLink(CInt(tmpChannelMap.Length / 2)) As Rectangle

        ' An empty map draws no link bars. CInt(0 / 2 - 1) would be -1, and the loop would not run
        ' anyway.
        If tmpChannelMap.Length > 0 Then

            ' One iteration per pair. For example, a map of {2, 3} gives a single iteration with i
            ' = 0.
            For i = 0 To CInt((tmpChannelMap.Length / 2) - 1)
                ' The link starts at the top of its first row, 30 + h*row, without the separation
                ' offset used by the channel bars.
                pY = 30 + mChannelHeight * (tmpChannelMap(i * 2))
                rctChannelPwmLink(i) = New Rectangle

                ' A pair with 0 extra rows covers only one channel and is not drawn.
                If tmpChannelMap(2 * i + 1) > 0 Then
                    ' The link spans (extra + 1) rows minus 19 px. For example, {2, 3} spans 4
                    ' rows, giving a height of 4*h - 19 starting at 30 + 2*h.
                    rctChannelPwmLink(i).Height = ((tmpChannelMap(2 * i + 1) + 1) * mChannelHeight) - 19
                    rctChannelPwmLink(i).Width = 5

                    Dim r As Byte = 0
                    Dim g As Byte = 0
                    Dim b As Byte = 0
                    ' The first 35 links get distinct colours. From the 36th on, every link is
                    ' light gray (200, 200, 200).
                    If i < 35 Then
                        ' Shifting by 7 makes v \ 7 run from 1 to 5 for i from 0 to 34, so each
                        ' component is 255 - 50 * (1..5): 205, 155, 105, 55 or 5. The largest
                        ' product is 250, which fits in CByte.
                        Dim v As Integer = i + 7

                        ' v Mod 7 picks the colour mix: 0 red, 1 green, 2 blue, 3 red+blue, 4
                        ' red+green, 5 green+blue, 6 all three. For example, i = 0 gives v = 7 and
                        ' pure red 205, and i = 8 gives v = 15 and pure green 155.
                        If v Mod 7 = 0 Then
                            r = 255 - CByte((v \ 7) * 50)
                        ElseIf v Mod 7 = 1 Then
                            g = 255 - CByte((v \ 7) * 50)
                        ElseIf v Mod 7 = 2 Then
                            b = 255 - CByte((v \ 7) * 50)
                        ElseIf v Mod 7 = 3 Then
                            b = 255 - CByte((v \ 7) * 50)
                            r = 255 - CByte((v \ 7) * 50)
                        ElseIf v Mod 7 = 4 Then
                            r = 255 - CByte((v \ 7) * 50)
                            g = 255 - CByte((v \ 7) * 50)
                        ElseIf v Mod 7 = 5 Then
                            g = 255 - CByte((v \ 7) * 50)
                            b = 255 - CByte((v \ 7) * 50)
                        ElseIf v Mod 7 = 6 Then
                            b = 255 - CByte((v \ 7) * 50)
                            g = 255 - CByte((v \ 7) * 50)
                            r = 255 - CByte((v \ 7) * 50)
                        End If
                    Else
                        ' Links past the 35th all share this colour, so they can only be told
                        ' apart by position.
                        r = 200
                        g = 200
                        b = 200
                    End If

                    rctChannelPwmLink(i).Stroke = New SolidColorBrush(System.Windows.Media.Color.FromRgb(r, g, b))
                    rctChannelPwmLink(i).Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(r, g, b))

                    ' The link bars sit in a 5 px column at the far left edge of the canvas, left
                    ' of the channel labels at 10.
                    rctChannelPwmLink(i).SetValue(Canvas.LeftProperty, 4.0)

                    rctChannelPwmLink(i).SetValue(Canvas.TopProperty, pY)
                    canvasChannelList.Children.Add(rctChannelPwmLink(i))
                End If
            Next
        End If

        ' A PWM row's index is its slot i, so PWM channels always occupy the first rows of the
        ' list.
        For i = 0 To prog(prog.currSequence).pwmChannels.Length - 2

            If prog(prog.currSequence).pwmChannels(i) IsNot Nothing Then

                ' The list height grows only for non-null slots, while Top positions use the raw
                ' slot index. A null slot therefore leaves a visual gap that the height total does
                ' not count.
                CanvasChannelListHeight += mChannelHeight

                txtPWMchName(i) = New TextBlock
                ' Names longer than 20 characters are cut to their first 20.
                If prog(prog.currSequence).pwmChannels(i).Name.Length > 20 Then
                    txtPWMchName(i).Text = prog(prog.currSequence).pwmChannels(i).Name.Substring(0, 20)
                Else
                    txtPWMchName(i).Text = prog(prog.currSequence).pwmChannels(i).Name
                End If
                txtPWMchName(i).FontFamily = New FontFamily("Consolas")
                txtPWMchName(i).Foreground = System.Windows.Media.Brushes.White
                txtPWMchName(i).SetValue(Canvas.LeftProperty, 10.0)


                ' Labels sit 5 px above their bar (25 against 30) and are then pushed down by
                ' mChannelTextTopMargin.
                txtPWMchName(i).SetValue(Canvas.TopProperty, 25 + mChannelSeparation + (mChannelHeight * i) + mChannelTextTopMargin)
                canvasChannelList.Children.Add(txtPWMchName(i))


                rctPwmChannel(i) = New Rectangle

                'Define a altura - - -

                rctPwmChannel(i).Height = mChannelHeight - mChannelSeparation - 2
                ' The bar spans the slider track: it starts 5 px right of the slider margin and is
                ' 9 px narrower than the slider.
                rctPwmChannel(i).Width = sliderTime.ActualWidth - 9
                rctPwmChannel(i).Stroke = System.Windows.Media.Brushes.LightGray
                rctPwmChannel(i).Fill = System.Windows.Media.Brushes.Black
                ' Left is Margin.Left + 5, while the playhead and media bars use +6, so channel
                ' bars start 1 px before time zero.
                rctPwmChannel(i).SetValue(Canvas.LeftProperty, sliderTime.Margin.Left + 5)
                ' The bar height h - sep - 2 leaves a gap of sep + 2 px between consecutive rows.
                rctPwmChannel(i).SetValue(Canvas.TopProperty, 30 + mChannelSeparation + (mChannelHeight * i))

                gradientPwmChannel(i) = New LinearGradientBrush()
                gradientPwmChannel(i).StartPoint = New Point(0, 0)
                gradientPwmChannel(i).EndPoint = New Point(1, 0)
                ' With a black stop at offset 0, the bar fades in from black before the first
                ' point.
                gradientPwmChannel(i).GradientStops.Add(New GradientStop(Colors.Black, 0.0))

                ' Points are walked up to Length - 2, like the other sequence arrays, and null
                ' points are skipped.
                For j = 0 To prog(prog.currSequence).pwmChannels(i).Points.Length - 2
                    If prog(prog.currSequence).pwmChannels(i).Points(j) IsNot Nothing Then
                        ' The point value is scaled by 2.55, so 0 maps to black and 100 to white.
                        ' For example, 50 gives 127.5, which CByte rounds to 128. A value above
                        ' 100 would exceed 255 and make CByte throw an OverflowException.
                        Dim col As Byte = CByte(Convert.ToDouble(prog(prog.currSequence).pwmChannels(i).Points(j).Value) * 2.55)

                        ' Each stop's offset is the point's tenth divided by the window length.
                        ' For example, Decimas 250 with duracao 1000 puts the stop at 0.25 of the
                        ' bar's width.
                        gradientPwmChannel(i).GradientStops.Add(New GradientStop(System.Windows.Media.Color.FromRgb(col, col, col), prog(prog.currSequence).pwmChannels(i).Points(j).Decimas / duracao))
                    End If
                Next
                ' This replaces the solid black fill set above, which only stays if the gradient
                ' brush is never assigned.
                rctPwmChannel(i).Fill = gradientPwmChannel(i)

                canvasChannelList.Children.Add(rctPwmChannel(i))

                rctPwmValueIndicator(i) = New Rectangle

                'Define a altura - - -

                rctPwmValueIndicator(i).Height = mChannelHeight - mChannelSeparation - 2
                ' The indicator is a square as tall as the bar, placed in the 10 px just left of
                ' the slider margin.
                rctPwmValueIndicator(i).Width = rctPwmValueIndicator(i).Height

                ' A red outline marks channels whose PrintEnable is True. All others get a white
                ' outline.
                If prog(prog.currSequence).pwmChannels(i).PrintEnable = False Then
                    rctPwmValueIndicator(i).Stroke = System.Windows.Media.Brushes.White
                Else
                    rctPwmValueIndicator(i).Stroke = System.Windows.Media.Brushes.Red
                End If


                ' The indicator shows the channel's value at the slider position, scaled by the
                ' same 2.55 factor as the gradient, so the square matches the bar colour under the
                ' playhead.
                Dim valorAtual As Byte = CByte(Convert.ToDouble(prog(prog.currSequence).pwmChannels(i).getValueAtTenth(sliderTime.Value)) * 2.55)
                rctPwmValueIndicator(i).Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(valorAtual, valorAtual, valorAtual))

                rctPwmValueIndicator(i).SetValue(Canvas.LeftProperty, sliderTime.Margin.Left - 10)
                rctPwmValueIndicator(i).SetValue(Canvas.TopProperty, 30 + mChannelSeparation + (mChannelHeight * i))
                canvasChannelList.Children.Add(rctPwmValueIndicator(i))

            End If
        Next

        'Canais de RGB=======================================================================================================================================================================================
        Dim txtRgbChName(prog(prog.currSequence).rgbChannels.Length - 2) As TextBlock
        Dim rctRgbChannel(prog(prog.currSequence).rgbChannels.Length - 2) As Rectangle
        Dim gradientRgbChannel(prog(prog.currSequence).rgbChannels.Length - 2) As LinearGradientBrush
        Dim rctRgbValueIndicator(prog(prog.currSequence).rgbChannels.Length - 2) As Rectangle

        For i = 0 To prog(prog.currSequence).rgbChannels.Length - 2

            If prog(prog.currSequence).rgbChannels(i) IsNot Nothing Then

                ' RGB rows follow the PWM rows and share the height bookkeeping used for PWM.
                CanvasChannelListHeight += mChannelHeight

                txtRgbChName(i) = New TextBlock
                If prog(prog.currSequence).rgbChannels(i).Name.Length > 20 Then
                    txtRgbChName(i).Text = prog(prog.currSequence).rgbChannels(i).Name.Substring(0, 20)
                Else
                    txtRgbChName(i).Text = prog(prog.currSequence).rgbChannels(i).Name
                End If
                txtRgbChName(i).FontFamily = New FontFamily("Consolas")
                txtRgbChName(i).Foreground = System.Windows.Media.Brushes.White

                Canvas.SetLeft(txtRgbChName(i), 10)
                ' The RGB row index is i plus the PWM slot count (pwmChannels.Length - 1). For
                ' example, with pwmChannels.Length 3, RGB slot 0 lands on row 2.
                Canvas.SetTop(txtRgbChName(i), 25 + mChannelSeparation + (mChannelHeight * (i + prog(prog.currSequence).pwmChannels.Length - 1)) + mChannelTextTopMargin)
                canvasChannelList.Children.Add(txtRgbChName(i))


                rctRgbChannel(i) = New Rectangle

                'Define a altura - - -

                rctRgbChannel(i).Height = mChannelHeight - mChannelSeparation - 2
                rctRgbChannel(i).Width = sliderTime.ActualWidth - 9
                rctRgbChannel(i).Stroke = System.Windows.Media.Brushes.LightGray
                rctRgbChannel(i).Fill = System.Windows.Media.Brushes.Black
                rctRgbChannel(i).SetValue(Canvas.LeftProperty, sliderTime.Margin.Left + 5)

                If prog(prog.currSequence).rgbChannels.Length > 1 Then
                    rctRgbChannel(i).SetValue(Canvas.TopProperty, 30 + mChannelSeparation + (mChannelHeight * (i + prog(prog.currSequence).pwmChannels.Length - 1)))
                Else
                    rctRgbChannel(i).SetValue(Canvas.TopProperty, 30 + mChannelSeparation + (mChannelHeight * i))
                End If

                gradientRgbChannel(i) = New LinearGradientBrush()
                gradientRgbChannel(i).StartPoint = New Point(0, 0)
                gradientRgbChannel(i).EndPoint = New Point(1, 0)
                gradientRgbChannel(i).GradientStops.Add(New GradientStop(Colors.Black, 0.0))

                For j = 0 To prog(prog.currSequence).rgbChannels(i).Points.Length - 2
                    If prog(prog.currSequence).rgbChannels(i).Points(j) IsNot Nothing Then

                        ' Each point's Value is a byte triple used directly as red, green and
                        ' blue, with no scaling.
                        Dim col() As Byte = prog(prog.currSequence).rgbChannels(i).Points(j).Value
                        gradientRgbChannel(i).GradientStops.Add(New GradientStop(System.Windows.Media.Color.FromRgb(col(0), col(1), col(2)), prog(prog.currSequence).rgbChannels(i).Points(j).Decimas / duracao))

                    End If
                Next
                rctRgbChannel(i).Fill = gradientRgbChannel(i)

                canvasChannelList.Children.Add(rctRgbChannel(i))

                rctRgbValueIndicator(i) = New Rectangle

                'Define a altura - - -

                rctRgbValueIndicator(i).Height = mChannelHeight - mChannelSeparation - 2
                rctRgbValueIndicator(i).Width = rctRgbValueIndicator(i).Height
                If prog(prog.currSequence).rgbChannels(i).PrintEnable = False Then
                    rctRgbValueIndicator(i).Stroke = System.Windows.Media.Brushes.White
                Else
                    rctRgbValueIndicator(i).Stroke = System.Windows.Media.Brushes.Red
                End If


                Dim valorAtual(2) As Byte
                ' getValueAtTenth here returns the colour at the slider position as bytes,
                ' replacing the array allocated on the previous line.
                valorAtual = prog(prog.currSequence).rgbChannels(i).getValueAtTenth(sliderTime.Value)


                rctRgbValueIndicator(i).Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(valorAtual(0), valorAtual(1), valorAtual(2)))

                rctRgbValueIndicator(i).SetValue(Canvas.LeftProperty, sliderTime.Margin.Left - 10)

                If prog(prog.currSequence).rgbChannels.Length > 1 Then
                    rctRgbValueIndicator(i).SetValue(Canvas.TopProperty, 30 + mChannelSeparation + (mChannelHeight * (i + prog(prog.currSequence).pwmChannels.Length - 1)))
                Else
                    rctRgbValueIndicator(i).SetValue(Canvas.TopProperty, 30 + mChannelSeparation + (mChannelHeight * i))
                End If

                canvasChannelList.Children.Add(rctRgbValueIndicator(i))

            End If
        Next

        'Canais de RGBW : ==========================================================================================================================================================

        Dim txtRgbwChName(prog(prog.currSequence).rgbwChannels.Length - 2) As TextBlock
        Dim rctRgbwChannelRGB(prog(prog.currSequence).rgbwChannels.Length - 2) As Rectangle
        Dim rctRgbwChannelW(prog(prog.currSequence).rgbwChannels.Length - 2) As Rectangle
        Dim gradientRgbwChannelRGB(prog(prog.currSequence).rgbwChannels.Length - 2) As LinearGradientBrush
        Dim gradientRgbwChannelW(prog(prog.currSequence).rgbwChannels.Length - 2) As LinearGradientBrush
        Dim rctRgbwValueIndicatorRGB(prog(prog.currSequence).rgbwChannels.Length - 2) As Rectangle
        Dim rctRgbwValueIndicatorW(prog(prog.currSequence).rgbwChannels.Length - 2) As Rectangle


        For i = 0 To prog(prog.currSequence).rgbwChannels.Length - 2

            If prog(prog.currSequence).rgbwChannels(i) IsNot Nothing Then

                ' An RGBW channel uses one full row, split into an RGB half and a W half.
                CanvasChannelListHeight += mChannelHeight

                txtRgbwChName(i) = New TextBlock
                If prog(prog.currSequence).rgbwChannels(i).Name.Length > 20 Then
                    txtRgbwChName(i).Text = prog(prog.currSequence).rgbwChannels(i).Name.Substring(0, 20)
                Else
                    txtRgbwChName(i).Text = prog(prog.currSequence).rgbwChannels(i).Name
                End If
                txtRgbwChName(i).FontFamily = New FontFamily("Consolas")
                txtRgbwChName(i).Foreground = System.Windows.Media.Brushes.White

                Canvas.SetLeft(txtRgbwChName(i), 10)
                ' The RGBW row index is i + rgbChannels.Length + pwmChannels.Length - 2, which is
                ' the count of PWM and RGB slots. For example, PWM Length 3 and RGB Length 2 put
                ' RGBW slot 0 on row 3.
                Canvas.SetTop(txtRgbwChName(i), 25 + mChannelSeparation + (mChannelHeight * (i + prog(prog.currSequence).rgbChannels.Length + prog(prog.currSequence).pwmChannels.Length - 2)) + mChannelTextTopMargin)
                canvasChannelList.Children.Add(txtRgbwChName(i))

                '==========================
                rctRgbwChannelRGB(i) = New Rectangle

                'Define a altura - - -
                rctRgbwChannelRGB(i).Height = (mChannelHeight - mChannelSeparation) / 2
                ' Each half is (h - sep) / 2 tall, so the two halves together match the content
                ' height of a single-bar row.
                rctRgbwChannelRGB(i).Width = sliderTime.ActualWidth - 9
                rctRgbwChannelRGB(i).Stroke = System.Windows.Media.Brushes.LightGray
                rctRgbwChannelRGB(i).Fill = System.Windows.Media.Brushes.Black
                rctRgbwChannelRGB(i).SetValue(Canvas.LeftProperty, sliderTime.Margin.Left + 5)

                If prog(prog.currSequence).rgbwChannels.Length > 1 Then
                    ' The RGB half starts 1 px higher (29) than single-bar rows (30).
                    rctRgbwChannelRGB(i).SetValue(Canvas.TopProperty, 29 + mChannelSeparation + (mChannelHeight * (i + prog(prog.currSequence).rgbChannels.Length + prog(prog.currSequence).pwmChannels.Length - 2)))
                Else
                    rctRgbwChannelRGB(i).SetValue(Canvas.TopProperty, 29 + mChannelSeparation + (mChannelHeight * i))

                End If

                rctRgbwChannelW(i) = New Rectangle

                'Define a altura - - -
                rctRgbwChannelW(i).Height = (mChannelHeight - mChannelSeparation) / 2
                rctRgbwChannelW(i).Width = sliderTime.ActualWidth - 9
                rctRgbwChannelW(i).Stroke = System.Windows.Media.Brushes.LightGray
                rctRgbwChannelW(i).Fill = System.Windows.Media.Brushes.Black
                rctRgbwChannelW(i).SetValue(Canvas.LeftProperty, sliderTime.Margin.Left + 5)

                If prog(prog.currSequence).rgbwChannels.Length > 1 Then
                    ' The W half starts 6 px below the RGB half (35 against 29).
                    rctRgbwChannelW(i).SetValue(Canvas.TopProperty, 34 + 1 + mChannelSeparation + (mChannelHeight * (i + prog(prog.currSequence).rgbChannels.Length + prog(prog.currSequence).pwmChannels.Length - 2)))
                Else
                    rctRgbwChannelW(i).SetValue(Canvas.TopProperty, 34 + 1 + mChannelSeparation + (mChannelHeight * i))

                End If

                'Pinta a cor do rgb------().RGB

                gradientRgbwChannelRGB(i) = New LinearGradientBrush()
                gradientRgbwChannelRGB(i).StartPoint = New Point(0, 0)
                gradientRgbwChannelRGB(i).EndPoint = New Point(1, 0)

                ' Both halves start from black at offset 0, like the PWM and RGB gradients.
                gradientRgbwChannelRGB(i).GradientStops.Add(New GradientStop(Colors.Black, 0.0))
                For j = 0 To prog(prog.currSequence).rgbwChannels(i).Points.Length - 2
                    If prog(prog.currSequence).rgbwChannels(i).Points(j) IsNot Nothing Then

                        ' The first three components of each point feed red, green and blue
                        ' directly through CByte. The fourth component is used only by the W half.
                        gradientRgbwChannelRGB(i).GradientStops.Add(New GradientStop(System.Windows.Media.Color.FromRgb(CByte(prog(prog.currSequence).rgbwChannels(i).Points(j).Value(0)), CByte(prog(prog.currSequence).rgbwChannels(i).Points(j).Value(1)), CByte(prog(prog.currSequence).rgbwChannels(i).Points(j).Value(2))), prog(prog.currSequence).rgbwChannels(i).Points(j).Decimas / duracao))
                    End If
                Next


                'Pinta a cor do rgb------().W
                gradientRgbwChannelW(i) = New LinearGradientBrush()
                gradientRgbwChannelW(i).StartPoint = New Point(0, 0)
                gradientRgbwChannelW(i).EndPoint = New Point(1, 0)

                gradientRgbwChannelW(i).GradientStops.Add(New GradientStop(Colors.Black, 0.0))
                For j = 0 To prog(prog.currSequence).rgbwChannels(i).Points.Length - 2
                    If prog(prog.currSequence).rgbwChannels(i).Points(j) IsNot Nothing Then

                        ' The fourth component is divided by 0.394 and used as a gray level. For
                        ' example, 50 gives about 126.9, which rounds to 127, and 100 gives about
                        ' 253.8, which rounds to 254. Values above about 100.5 would exceed 255
                        ' and make CByte throw.
                        gradientRgbwChannelW(i).GradientStops.Add(New GradientStop(System.Windows.Media.Color.FromRgb(CByte(CDbl(prog(prog.currSequence).rgbwChannels(i).Points(j).Value(3)) / 0.394), CByte(CDbl(prog(prog.currSequence).rgbwChannels(i).Points(j).Value(3)) / 0.394), CByte(CDbl(prog(prog.currSequence).rgbwChannels(i).Points(j).Value(3)) / 0.394)), prog(prog.currSequence).rgbwChannels(i).Points(j).Decimas / duracao))
                    End If
                Next

                rctRgbwChannelRGB(i).Fill = gradientRgbwChannelRGB(i)
                canvasChannelList.Children.Add(rctRgbwChannelRGB(i))

                rctRgbwChannelW(i).Fill = gradientRgbwChannelW(i)
                canvasChannelList.Children.Add(rctRgbwChannelW(i))

                rctRgbwValueIndicatorRGB(i) = New Rectangle

                'Define a altura - - -

                rctRgbwValueIndicatorRGB(i).Height = (mChannelHeight - mChannelSeparation) / 2
                ' The RGBW indicators are half-height rectangles twice as wide minus 2 px. They
                ' are stacked the same way as the two gradient halves.
                rctRgbwValueIndicatorRGB(i).Width = rctRgbwValueIndicatorRGB(i).Height * 2 - 2

                If prog(prog.currSequence).rgbwChannels(i).PrintEnable = False Then
                    rctRgbwValueIndicatorRGB(i).Stroke = System.Windows.Media.Brushes.White
                Else
                    rctRgbwValueIndicatorRGB(i).Stroke = System.Windows.Media.Brushes.Red
                End If


                Dim valorAtualRGB(2) As Decimal
                ' For RGBW the value at the slider comes back as Decimals. Convert.ToByte below
                ' rounds each one to the nearest whole number and throws if it falls outside
                ' 0..255.
                valorAtualRGB = prog(prog.currSequence).rgbwChannels(i).getValueAtTenth(sliderTime.Value)

                rctRgbwValueIndicatorRGB(i).Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(Convert.ToByte(valorAtualRGB(0)), Convert.ToByte(valorAtualRGB(1)), Convert.ToByte(valorAtualRGB(2))))

                rctRgbwValueIndicatorRGB(i).SetValue(Canvas.LeftProperty, sliderTime.Margin.Left - 10)

                If prog(prog.currSequence).rgbwChannels.Length > 1 Then
                    rctRgbwValueIndicatorRGB(i).SetValue(Canvas.TopProperty, 29 + mChannelSeparation + (mChannelHeight * (i + prog(prog.currSequence).rgbChannels.Length + prog(prog.currSequence).pwmChannels.Length - 2)))
                Else
                    rctRgbwValueIndicatorRGB(i).SetValue(Canvas.TopProperty, 29 + mChannelSeparation + (mChannelHeight * i))
                End If

                canvasChannelList.Children.Add(rctRgbwValueIndicatorRGB(i))


                rctRgbwValueIndicatorW(i) = New Rectangle

                'Define a altura - - -

                rctRgbwValueIndicatorW(i).Height = (mChannelHeight - mChannelSeparation) / 2
                rctRgbwValueIndicatorW(i).Width = rctRgbwValueIndicatorW(i).Height * 2 - 2

                If prog(prog.currSequence).rgbwChannels(i).PrintEnable = False Then
                    rctRgbwValueIndicatorW(i).Stroke = System.Windows.Media.Brushes.White
                Else
                    rctRgbwValueIndicatorW(i).Stroke = System.Windows.Media.Brushes.Red
                End If


                Dim valorAtualW(3) As Decimal
                Dim GrayScale As Byte
                valorAtualW = prog(prog.currSequence).rgbwChannels(i).getValueAtTenth(sliderTime.Value)
                ' The W indicator uses the same division by 0.394 as the W gradient, so the square
                ' matches the lower bar at the playhead.
                GrayScale = CByte(CDbl(valorAtualW(3)) / 0.394)
                rctRgbwValueIndicatorW(i).Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(GrayScale, GrayScale, GrayScale))

                rctRgbwValueIndicatorW(i).SetValue(Canvas.LeftProperty, sliderTime.Margin.Left - 10)

                If prog(prog.currSequence).rgbwChannels.Length > 1 Then
                    rctRgbwValueIndicatorW(i).SetValue(Canvas.TopProperty, 35 + mChannelSeparation + (mChannelHeight * (i + prog(prog.currSequence).rgbChannels.Length + prog(prog.currSequence).pwmChannels.Length - 2)))
                Else
                    rctRgbwValueIndicatorW(i).SetValue(Canvas.TopProperty, 35 + mChannelSeparation + (mChannelHeight * i))
                End If

                canvasChannelList.Children.Add(rctRgbwValueIndicatorW(i))

            End If
        Next
        'Outs : ================================================================================================================================================

        Dim txtOutChName(prog(prog.currSequence).outChannels.Length - 2) As TextBlock
        Dim rctOutChannel(prog(prog.currSequence).outChannels.Length - 2) As Rectangle
        Dim gradientOutChannel(prog(prog.currSequence).outChannels.Length - 2) As LinearGradientBrush
        Dim rctOutValueIndicator(prog(prog.currSequence).outChannels.Length - 2) As Rectangle

        For i = 0 To prog(prog.currSequence).outChannels.Length - 2

            If prog(prog.currSequence).outChannels(i) IsNot Nothing Then

                ' Output rows come last in the stack and add one full row each.
                CanvasChannelListHeight += mChannelHeight

                txtOutChName(i) = New TextBlock
                If prog(prog.currSequence).outChannels(i).Name.Length > 20 Then
                    txtOutChName(i).Text = prog(prog.currSequence).outChannels(i).Name.Substring(0, 20)
                Else
                    txtOutChName(i).Text = prog(prog.currSequence).outChannels(i).Name
                End If
                txtOutChName(i).FontFamily = New FontFamily("Consolas")
                txtOutChName(i).Foreground = System.Windows.Media.Brushes.White

                Canvas.SetLeft(txtOutChName(i), 10)
                If prog(prog.currSequence).outChannels.Length > 1 Then
                    ' The output row index is i plus the PWM, RGB and RGBW slot counts, which is
                    ' why 3 is subtracted from the three Lengths.
                    Canvas.SetTop(txtOutChName(i), 25 + mChannelSeparation + (mChannelHeight * (i + prog(prog.currSequence).rgbwChannels.Length + prog(prog.currSequence).rgbChannels.Length + prog(prog.currSequence).pwmChannels.Length - 3)) + mChannelTextTopMargin)
                Else
                    Canvas.SetTop(txtOutChName(i), 25 + mChannelSeparation + (mChannelHeight * i))
                End If
                canvasChannelList.Children.Add(txtOutChName(i))


                rctOutChannel(i) = New Rectangle

                'Define a altura - - -

                rctOutChannel(i).Height = mChannelHeight - mChannelSeparation - 2
                rctOutChannel(i).Width = sliderTime.ActualWidth - 9
                rctOutChannel(i).Stroke = System.Windows.Media.Brushes.LightGray
                rctOutChannel(i).Fill = System.Windows.Media.Brushes.Black
                rctOutChannel(i).SetValue(Canvas.LeftProperty, sliderTime.Margin.Left + 5)

                If prog(prog.currSequence).outChannels.Length > 1 Then
                    rctOutChannel(i).SetValue(Canvas.TopProperty, 30 + mChannelSeparation + (mChannelHeight * (i + prog(prog.currSequence).rgbwChannels.Length + prog(prog.currSequence).rgbChannels.Length + prog(prog.currSequence).pwmChannels.Length - 3)))
                Else
                    rctOutChannel(i).SetValue(Canvas.TopProperty, 30 + mChannelSeparation + (mChannelHeight * i))

                End If

                ' Unlike the other gradients, there is no black stop at offset 0, so the area
                ' before the first state takes the first stop's colour.
                gradientOutChannel(i) = New LinearGradientBrush()
                gradientOutChannel(i).StartPoint = New Point(0, 0)
                gradientOutChannel(i).EndPoint = New Point(1, 0)

                ' Each state adds two stops of the same colour, one at its own tenth and one at
                ' the next state's tenth. This produces flat blocks with hard edges where the
                ' state changes, instead of fades.
                For j = 0 To prog(prog.currSequence).outChannels(i).States.Length - 2
                    If prog(prog.currSequence).outChannels(i).States(j) IsNot Nothing Then
                        ' True states paint green and False states paint red.
                        If prog(prog.currSequence).outChannels(i).States(j).State = True Then
                            gradientOutChannel(i).GradientStops.Add(New GradientStop(System.Windows.Media.Colors.Green, prog(prog.currSequence).outChannels(i).States(j).Decimas / duracao))
                            ' A state followed by another slot ends its block at that slot's
                            ' tenth. The last state instead uses sliderTime.Maximum directly as
                            ' its end offset.
                            If j < prog(prog.currSequence).outChannels(i).States.Length - 2 Then
                                gradientOutChannel(i).GradientStops.Add(New GradientStop(System.Windows.Media.Colors.Green, prog(prog.currSequence).outChannels(i).States(j + 1).Decimas / duracao))
                            Else
                                gradientOutChannel(i).GradientStops.Add(New GradientStop(System.Windows.Media.Colors.Green, sliderTime.Maximum))
                            End If
                        Else
                            gradientOutChannel(i).GradientStops.Add(New GradientStop(System.Windows.Media.Colors.Red, prog(prog.currSequence).outChannels(i).States(j).Decimas / duracao))
                            If j < prog(prog.currSequence).outChannels(i).States.Length - 2 Then
                                gradientOutChannel(i).GradientStops.Add(New GradientStop(System.Windows.Media.Colors.Red, prog(prog.currSequence).outChannels(i).States(j + 1).Decimas / duracao))
                            Else
                                gradientOutChannel(i).GradientStops.Add(New GradientStop(System.Windows.Media.Colors.Red, sliderTime.Maximum))
                            End If
                        End If
                    End If
                Next
                rctOutChannel(i).Fill = gradientOutChannel(i)

                canvasChannelList.Children.Add(rctOutChannel(i))

                rctOutValueIndicator(i) = New Rectangle

                'Define a altura - - -

                rctOutValueIndicator(i).Height = mChannelHeight - mChannelSeparation - 2
                rctOutValueIndicator(i).Width = rctOutValueIndicator(i).Height

                If prog(prog.currSequence).outChannels(i).PrintEnable = False Then
                    rctOutValueIndicator(i).Stroke = System.Windows.Media.Brushes.White
                Else
                    rctOutValueIndicator(i).Stroke = System.Windows.Media.Brushes.Red
                End If


                ' When States.Length is 2 or less the indicator stays black. Otherwise it shows
                ' green or red for the state at the slider position.
                If prog(prog.currSequence).outChannels(i).States.Length - 2 > 0 Then
                    If prog(prog.currSequence).outChannels(i).getValueAtTenth(sliderTime.Value) = True Then
                        rctOutValueIndicator(i).Fill = System.Windows.Media.Brushes.Green
                    Else
                        rctOutValueIndicator(i).Fill = System.Windows.Media.Brushes.Red
                    End If
                Else
                    rctOutValueIndicator(i).Fill = System.Windows.Media.Brushes.Black
                End If

                ' The indicator is placed in the same 10 px column left of the slider as the PWM
                ' and RGB indicators.
                rctOutValueIndicator(i).SetValue(Canvas.LeftProperty, sliderTime.Margin.Left - 10)

                If prog(prog.currSequence).outChannels.Length > 1 Then
                    rctOutValueIndicator(i).SetValue(Canvas.TopProperty, 30 + mChannelSeparation + (mChannelHeight * (i + prog(prog.currSequence).rgbwChannels.Length + prog(prog.currSequence).rgbChannels.Length + prog(prog.currSequence).pwmChannels.Length - 3)))
                Else
                    rctOutValueIndicator(i).SetValue(Canvas.TopProperty, 30 + mChannelSeparation + (mChannelHeight * i))
                End If

                canvasChannelList.Children.Add(rctOutValueIndicator(i))

            End If
        Next
        'Ajusta a altura do canvasChannelList
        If CanvasChannelListHeight > ScrolChannelList.ActualHeight Then
            ' The canvas height is only ever raised here. When the rows fit inside the scroll
            ' viewer, whatever Height was set earlier is left unchanged.
            canvasChannelList.Height = CanvasChannelListHeight

        End If


    End Sub

End Class
