' Sets up the main window's editing state, translates its menus and tooltips, and keeps the time
' slider, media preview and waveform view in step with the current sequence of the program. The
' constructor sizes the undo buffers, creates an empty program, stores it as the first undo
' snapshot and then applies the language. The begin and end text boxes write into labels, and
' refreshTimeSlider turns those labels into the slider range and prog.deltaT. Moving the slider
' turns its value back into an absolute time, seeks the preview, redraws the waveform, refreshes
' the channel views and, when connected and idle, sends the position to the device. testClasses
' builds sample points, channels, media and a sequence and prints their text forms to the debug
' output.
Imports System.Security
Imports CSCore
Imports System.Windows
Imports System.Windows.Threading
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Shapes

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Public Sub New()
        SoftwafreVersion = "V 1.9"
        MAX_UNDO = 15
        MAX_ZOOM = 15
        SavedUndoCount = 0
        CurrentUndo = -1
        IsUndoRedo = False
        ' Visual Basic array bounds are upper indices, so with MAX_UNDO = 15 both undo arrays have
        ' 17 slots, numbered 0 to 16.
        CopyOfprog = New cProgram(MAX_UNDO + 1) {}
        UndoSeq = New Integer(MAX_UNDO + 1) {}
        Comunication = New TcpComunications()
        ContadorDobleClick = 0
        PointToMove = New Integer(2) {}
        dt = New DispatcherTimer()
        dt_1 = New DispatcherTimer()
        Reproduciendo = False
        CanvasChannelListHeight = 0
        CanvasMouseRightPressed = False
        ConnectionStatusIsRunning = False
        ExitProgram = False
        ProgramChanged = False
        LastSavedFileName = ""
        WaitAfterPlayerAction = False
        ZoomValue = 0
        ' The upper bound 512 gives 513 flags, numbered 0 to 512.
        ChannelToPrintState = New Boolean(512) {}
        ctrlKeyIsDown = False
        ' The flag stays False while InitializeComponent builds the controls, so the TextChanged
        ' and ValueChanged handlers that fire during loading skip their work. It becomes True
        ' right after.
        boolInitialized = False
        InitializeComponent()
        boolInitialized = True
        LastSavedFileName = ""
        ' The working program is created only after the controls exist, because the slider
        ' handlers read prog once boolInitialized is True.
        prog = New cProgram("", "")
        VersionNumber.Header = SoftwafreVersion
        mChannelHeight = 20
        mChannelSeparation = 5
        mChannelTextTopMargin = 4
        bRelativeMode = True
        Dim i As Integer = 0
        ' Every undo slot from 0 to MAX_UNDO gets an empty program before the first snapshot is
        ' saved into the array.
        For i = 0 To MAX_UNDO
            CopyOfprog(i) = New cProgram("", "")
        Next
        SaveChangesInUndoChangesArray()
        ' bRelativeMode was just set to True, so at startup the labels start at zero and deltaT is
        ' 0. The Else branch runs only if that assignment changes.
        If bRelativeMode Then
            lblSliderBegin.Content = "00:00:00,0"
            lblSliderEnd.Content = "00:00:00,0"
            lblSliderCurrent.Content = "00:00:00,0"
            prog.deltaT = 0
        Else
            ' In absolute mode, deltaT is the length of the visible window in tenths, taken from
            ' the difference between the end and begin labels.
            prog.deltaT = str2Tenths(CStr(lblSliderEnd.Content)) - str2Tenths(CStr(lblSliderBegin.Content))
        End If
        ' The language is applied last, after all menu items and tooltips exist.
        lang.changeLanguage()
    End Sub

    'prueba de clases
    Public Sub testClasses()
        'prueba 1
        Dim msg As String
        '1.probamos cSequence
        Dim buf As New cSequence(0)
        '2.probamos cPWMChannel y cPWMPoint
        Dim pt1 As New cPWMPoint(100, 23, "")
        Dim pt2 As New cPWMPoint(1000, 156, "lala")
        msg = pt2.str()

        ' Adds two points, removes one, then puts it back at index 0 through updatePoint, printing
        ' the channel after each step.
        Dim test1 As New cPWMChannel(0, "test", False)
        test1.addPoint(pt1)
        test1.addPoint(pt2)
        Debug.Print(test1.str)
        test1.removePoint(pt1)
        Debug.Print(test1.str)
        test1.updatePoint(0, pt1)
        Debug.Print(test1.str)
        'interpolamos
        Dim res As Decimal = test1.getValueAtTenth(1)
        msg = "1:" & res.ToString & ", "
        res = test1.getValueAtTenth(50)
        msg = msg & "50:" & res.ToString & ", "
        res = test1.getValueAtTenth(100)
        msg = msg & "100:" & res.ToString & ", "
        res = test1.getValueAtTenth(1000)
        msg = msg & "1000:" & res.ToString & ", "
        Debug.Print(msg)
        ' Queries by time string instead of by tenth. The result is added to msg and printed next
        ' to the tenth-based queries.
        res = test1.getValueAtTime("00:00:10:0")
        msg = msg & "100:" & res.ToString
        Debug.Print(msg)
        Dim pt3 As New cPWMPoint(25, 35.5, "pt3")
        Dim pt4 As New cPWMPoint(1253, 99.9, "pt4")
        test1.addPoint(pt3)
        test1.addPoint(pt4)
        ' pt2 is added a second time, so the Points array read next shows how the channel handles
        ' a repeated point.
        test1.addPoint(pt2)
        Dim PWMPoints() As cPWMPoint = test1.Points

        '3. cRGBChanel
        Dim page(1) As Byte
        Dim pt1_rgb As New cRGBPoint(100, 1, 232, 4, "verde", 0, 0, 0)
        Dim pt2_rgb As New cRGBPoint(200, 255, 102, 0, "naranja", 0, 0, 0)
        Debug.Print(pt1_rgb.str)
        Debug.Print(pt2_rgb.str)
        ' getRGBPage returns two bytes, and both are printed for each point.
        page = pt1_rgb.getRGBPage()
        msg = "pt 1 page: " & page(0).ToString & "," & page(1).ToString
        Debug.Print(msg)
        page = pt2_rgb.getRGBPage()
        msg = "pt 2 page: " & page(0).ToString & "," & page(1).ToString
        Debug.Print(msg)

        Dim ch As New cRGBChannel(0, "ambiente 1")
        Dim rgb(2) As Byte
        ch.addPoint(pt1_rgb)
        ch.addPoint(pt2_rgb)
        Debug.Print(ch.str)
        ch.removePoint(pt1_rgb)
        Debug.Print(ch.str)
        ch.updatePoint(0, pt1_rgb)
        ' The RGB channel is queried at the same four tenths as the PWM channel, and each result
        ' is a three-byte array.
        rgb = ch.getValueAtTenth(1)
        msg = "1:" & rgb(0).ToString & "-" & rgb(1).ToString & "-" & rgb(2).ToString
        Debug.Print(msg)
        rgb = ch.getValueAtTenth(50)
        msg = "50:" & rgb(0).ToString & "-" & rgb(1).ToString & "-" & rgb(2).ToString
        Debug.Print(msg)
        rgb = ch.getValueAtTenth(100)
        msg = "100:" & rgb(0).ToString & "-" & rgb(1).ToString & "-" & rgb(2).ToString
        Debug.Print(msg)
        rgb = ch.getValueAtTenth(1000)
        msg = "1000:" & rgb(0).ToString & "-" & rgb(1).ToString & "-" & rgb(2).ToString
        Debug.Print(msg)

        Dim pt7_rgb As New cRGBPoint(254, 0, 0, 0, "", 0, 0, 0)
        Dim pt8_rgb As New cRGBPoint(251, 0, 0, 0, "", 0, 0, 0)
        ch.addPoint(pt7_rgb)
        ch.addPoint(pt8_rgb)
        ' Points at 254 and 251 are added out of order, along with a repeat of pt2, so the Points
        ' array read next shows how the channel orders and keeps them.
        ch.addPoint(pt2_rgb)
        Dim rgbPoints() As cRGBPoint = ch.Points

        'channel output
        Dim testPop1 As New cOutputState(10, False, "Main gate open")
        Dim testPop2 As New cOutputState(1000, False, "Main gate closed")
        Dim ch4 As New cOutputChannel(0, "Main gate")
        Dim ch41 As New cOutputChannel(1, "")
        Dim value As Boolean
        Dim fl(1) As Long
        ch4.addState(testPop1)
        ch4.addState(testPop2)
        Debug.Print(ch4.str)
        ch4.removeState(testPop2)
        Debug.Print(ch4.str)
        ' After the removal only one state is left, and updateState puts testPop2 at index 0.
        ' testPop1 is then added again.
        ch4.updateState(0, testPop2)
        Debug.Print(ch4.str)
        ch4.addState(testPop1)
        Debug.Print(ch4.str)
        value = ch4.getValueAtTenth(1)
        msg = "Test output channel, 1:" & value.ToString & ", "
        value = ch4.getValueAtTenth(10)
        msg = msg & "Test output channel, 10:" & value.ToString & ", "
        value = ch4.getValueAtTenth(15)
        msg = msg & "Test output channel, 15:" & value.ToString & ", "
        value = ch4.getValueAtTenth(2000)
        msg = msg & "Test output channel, 2000:" & value.ToString & ", "
        ' getStFlanks takes an index and returns a two-element Long array.
        fl = ch4.getStFlanks(0)
        Dim test32 As New cOutputState(243, True, "")
        Dim test31 As New cOutputState(1, True, "")
        ch4.addState(test32)
        ch4.addState(test31)
        Debug.Print(ch4.str)
        ' getEdges runs after states at tenths 243 and 1 are added, so the edges include both
        ' out-of-order additions.
        Dim flanks() As Long = ch4.getEdges
        Dim states() As cOutputState = ch4.States
        'prueba cVideo
        Dim vd1 As New cVideo("video1", "c:\tools\test.mp4", 0)
        Dim vd2 As New cVideo("video2", "C:\Users\usuario\Documents\Trabajo\ValneLio\olimex\soft\videop\jdt.mp4", 100)
        Dim vd3 As New cVideo("video2", "C:\Users\usuario\Documents\Trabajo\ValneLio\olimex\soft\videop\m84_2.mpg", 100000)
        Dim vd4 As New cVideo("video2", "C:\Users\usuario\Downloads\La.Princesa.Prometida.avi", 200000)
        Dim vd5 As New cVideo("video2", "C:\Users\usuario\Documents\Trabajo\ValneLio\olimex\soft\sintel.mp4", 300000)
        Dim aud1 As New cAudio("Para elisa", "c:\tools\rimadero.mp3", 1300)
        Dim aud2 As New cAudio("2 minutes 2 midnight", "2m2m.mp3", 5400)
        Dim aud3 As New cAudio("Maximo exponnete", "VV3.mp3", 10)
        'creamos una sequencia
        Dim seq1 As New cSequence(0)
        Dim res1 As Integer
        '1.addVideo
        res1 = seq1.addVideo(vd1)
        res1 = seq1.addVideo(vd2)
        res1 = seq1.addVideo(vd3)
        res1 = seq1.addVideo(vd4)
        res1 = seq1.addVideo(vd5)
        '2. addaudio
        seq1.addAudio(aud1)
        seq1.addAudio(aud2)
        seq1.addAudio(aud3)
        'prueba addchannel
        '4.cPWM
        seq1.addPWMChannel(test1)
        '7. cRGBChannel
        seq1.addRGBChannel(ch)
        '8. cOutputChannel
        seq1.addOutputChannel(ch4)
        seq1.addOutputChannel(ch41)
        'TEST TIEMPOS
        seq1.horasIni(0) = str2Tenths("9:00:00:0")
        seq1.horasFin(0) = str2Tenths("15:00:00:0")

        'creamos un programa
        Dim prog1 As New cProgram("Test program", "test.amp")
        ' The sequence is placed in slot 0, and copySequence then copies slot 0 into slot 1.
        prog1.Sequences(0) = seq1
        prog1.copySequence(0, 1)

    End Sub

    Private Sub updateLangUI()
        ' Menu entries are found by position, so reordering the menu items in the markup changes
        ' which item receives which string. Edit items 6 and 8 are left unchanged.
        mainMenu.Items(0).Header = lang.rm.GetString("menuFile")
        mainMenu.Items(0).Items(0).Header = lang.rm.GetString("menuFileNew")
        mainMenu.Items(0).Items(1).Header = lang.rm.GetString("menuFileOpen")
        mainMenu.Items(0).Items(2).Header = lang.rm.GetString("menuFileSave")
        mainMenu.Items(0).Items(3).Header = lang.rm.GetString("menuFileSaveAs")
        mainMenu.Items(0).Items(4).Header = lang.rm.GetString("menuFileExport")
        mainMenu.Items(1).Header = lang.rm.GetString("menuEdit")
        mainMenu.Items(1).Items(0).Header = lang.rm.GetString("menuEditUndo")
        mainMenu.Items(1).Items(1).Header = lang.rm.GetString("menuEditRedo")
        mainMenu.Items(1).Items(2).Header = lang.rm.GetString("menuEditCloneChannel")
        mainMenu.Items(1).Items(3).Header = lang.rm.GetString("menuEditCleanChannel")
        mainMenu.Items(1).Items(4).Header = lang.rm.GetString("menuEditDeleteChannels")
        mainMenu.Items(1).Items(5).Header = lang.rm.GetString("menuEditDelayChannels")
        mainMenu.Items(1).Items(7).Header = lang.rm.GetString("menuEditGroups")
        mainMenu.Items(1).Items(9).Header = lang.rm.GetString("menuEditPreferences")
        mainMenu.Items(2).Header = lang.rm.GetString("menuView")
        mainMenu.Items(3).Header = lang.rm.GetString("menuConnection")
        mainMenu.Items(3).Items(0).Header = lang.rm.GetString("menuConnectionConnectWire")
        mainMenu.Items(3).Items(1).Header = lang.rm.GetString("menuConnectionConfigWifi")
        mainMenu.Items(3).Items(2).Header = lang.rm.GetString("menuConnectionConnectWifi")
        mainMenu.Items(3).Items(3).Header = lang.rm.GetString("menuConnectionDisconnect")
        mainMenu.Items(4).Header = lang.rm.GetString("menuHelp")
        mainMenu.Items(4).items(0).Header = lang.rm.GetString("menuHelpAboutSoftware")
        cmdPrevPoint.ToolTip = lang.rm.GetString("mainPrevPointTooltip")
        cmdNextPoint.ToolTip = lang.rm.GetString("mainNextPointTooltip")
        cmdAddMedia.ToolTip = lang.rm.GetString("mainAddMediaTooltip")
        cmdAddPWM.ToolTip = lang.rm.GetString("mainAddHDLRTooltip")
        cmdAddRGB.ToolTip = lang.rm.GetString("mainAddRGBTooltip")
        cmdAddRGBW.ToolTip = lang.rm.GetString("mainAddRGBWTooltip")
        cmdAddOutput.ToolTip = lang.rm.GetString("mainAddOUTTooltip")
        cmdAddInput.ToolTip = lang.rm.GetString("mainAddINTooltip")
        cmdChannelDelete.ToolTip = lang.rm.GetString("mainDeleteChannelTooltip")
        cmdUndoBtn.ToolTip = lang.rm.GetString("mainUndoTooltip")
        cmdRedoBtn.ToolTip = lang.rm.GetString("mainRedoTooltip")
        cmdMediaPlay.ToolTip = lang.rm.GetString("mainPlayTooltip")
        cmdMediaPause.ToolTip = lang.rm.GetString("mainPauseTooltip")
        cmdMediaStop.ToolTip = lang.rm.GetString("mainStopTooltip")
        cmdMediaPrev.ToolTip = lang.rm.GetString("mainPrevTooltip")
        cmdMediaEnd.ToolTip = lang.rm.GetString("mainNextTooltip")
        cmdImport.ToolTip = lang.rm.GetString("mainCloneChannelTooltip")
        Actualizar.Header = lang.rm.GetString("menu_Update")
        ' The visibility of the update item decides whether the connection headers use the wording
        ' for state 1 or state 2.
        If Actualizar.IsVisible Then
            EstadoConexion.Header = lang.rm.GetString("menu_ConnectionState1")
            ConctarAequipo.Header = lang.rm.GetString("menu_DisconnectFromDevice")
        Else
            EstadoConexion.Header = lang.rm.GetString("menu_ConnectionState2")
            ConctarAequipo.Header = lang.rm.GetString("menu_ConnectToDevice")
        End If
        ' The channel caption is cleared when the language changes.
        lblChannelCaption.Content = ""
    End Sub

    Private Sub refreshTimeSlider()
        ' In relative mode, the end label follows the current sequence's end tenth, so the slider
        ' always covers the whole sequence.
        If bRelativeMode Then lblSliderEnd.Content = tenths2String(prog(prog.currSequence).getEndTenth())
        ' The slider counts tenths from the begin label. For example, begin 100 and end 600 give a
        ' maximum of 500, and deltaT is set to that same span.
        sliderTime.Maximum = str2Tenths(CStr(lblSliderEnd.Content)) - str2Tenths(CStr(lblSliderBegin.Content))
        prog.deltaT = str2Tenths(CStr(lblSliderEnd.Content)) - str2Tenths(CStr(lblSliderBegin.Content))
    End Sub

    Private Sub txtBegin1_TextChanged(sender As Object, e As EventArgs) Handles txtBegin1.TextChanged
        ' Ignored while InitializeComponent runs. After that, typing a begin time moves the left
        ' edge of the slider window.
        If boolInitialized Then
            lblSliderBegin.Content = txtBegin1.Text
            refreshTimeSlider()
        End If
    End Sub

    Private Sub txtEnd1_TextChanged(sender As Object, e As EventArgs) Handles txtEnd1.TextChanged
        ' Ignored while InitializeComponent runs. After that, typing an end time resets the
        ' slider's maximum and deltaT.
        If boolInitialized Then
            lblSliderEnd.Content = txtEnd1.Text
            refreshTimeSlider()
        End If
    End Sub

    Private Sub sliderTime_ValueChanged(sender As Object, e As EventArgs) Handles sliderTime.ValueChanged
        ' The slider value is an offset in tenths from the begin label. For example, begin 100 and
        ' slider 50 show the time for tenth 150.
        lblSliderCurrent.Content = tenths2String(CLng(str2Tenths(CStr(lblSliderBegin.Content)) + sliderTime.Value))
        Dim n As Integer
        Dim videoStart As Long
        Dim seekTenth As Long
        If boolInitialized Then
            lblSliderCurrent.Content = tenths2String(CLng(str2Tenths(CStr(lblSliderBegin.Content)) + sliderTime.Value))
            Dim audioStart As Long
            Dim drawn As Boolean = False
            ' Videos are checked only when the array has more than one entry, and the loop stops
            ' one short of the last entry. The audio branch runs only when this condition fails.
            If prog(prog.currSequence).videos.Length > 1 Then
                For n = 0 To prog(prog.currSequence).videos.Length - 2
                    ' Only videos whose ValidDirectory is -1 are previewed and drawn.
                    If prog(prog.currSequence).videos(n).ValidDirectory = -1 Then
                        Dim samples() As Byte
                        Dim k As Integer
                        Dim lines() As Line
                        Dim lastY As Integer
                        Dim yScale As Decimal
                        Dim stepSize As Integer
                        Dim seekTime As TimeSpan
                        If Not Reproduciendo Then
                            ' videoStart is the video's start time measured from the begin label,
                            ' so it can be compared with the slider value.
                            videoStart = prog(prog.currSequence).videos(n).StartTime - str2Tenths(CStr(lblSliderBegin.Content))
                            ' The video is loaded only when the slider lies within the video's
                            ' start and start plus duration.
                            If sliderTime.Value >= videoStart And sliderTime.Value <= videoStart + prog(prog.currSequence).videos(n).Duration Then
                                mediaFrame.Source = New Uri(prog(prog.currSequence).videos(n).FileName, UriKind.Absolute)
                                seekTenth = CLng(sliderTime.Value - videoStart)
                                ' Tenths become milliseconds by multiplying by 100. For example,
                                ' slider 150 with videoStart 100 gives seekTenth 50, which is 5000
                                ' ms.
                                seekTime = New TimeSpan(0, 0, 0, 0, CInt(seekTenth * 100))
                                ' Calling Play, setting Position, then Pause shows the frame at
                                ' the new position without leaving the player running.
                                mediaFrame.Play()
                                mediaFrame.Position = seekTime
                                mediaFrame.Pause()
                            End If
                        End If
                        ' Scales the byte range 0 to 255 onto the canvas height minus 10. For
                        ' example, a height of 265 gives a factor of 1.
                        yScale = CDec((canvasAudio.ActualHeight - 10) / 255)
                        If Not Reproduciendo Then
                            ' When not playing, the samples come from the tenth worked out from
                            ' the slider. During playback they come from the player's position,
                            ' converted from milliseconds to tenths by integer division by 100.
                            samples = prog(prog.currSequence).videos(n).getAudioStream(seekTenth)
                        Else
                            samples = prog(prog.currSequence).videos(n).getAudioStream(CLng(mediaFrame.Position.TotalMilliseconds) \ 100)
                        End If
                        ReDim lines(samples.Length)
                        ' stepSize thins the samples to fit the canvas width. For example, 48000
                        ' samples on an 808-wide canvas give 48000 / 20 / 800 = 3. A zero result
                        ' becomes 1 so the division below never uses zero.
                        stepSize = CInt(Math.Floor(samples.Length / 20 / (canvasAudio.ActualWidth - 8)))
                        If stepSize = 0 Then stepSize = 1
                        lastY = 0
                        ' The canvas is cleared before each redraw, so only the last drawn media's
                        ' waveform stays on screen.
                        canvasAudio.Children.Clear()
                        For k = 0 To CInt(samples.Length / 20 - 1)
                            lines(k) = New Line()
                            ' Adding or subtracting 128 flips the top bit, swapping signed and
                            ' offset 8-bit forms. For example, 0 becomes 128 and 200 becomes 72.
                            If samples(k) < 128 Then
                                samples(k) += 128
                            Else
                                samples(k) -= 128
                            End If
                            lines(k).X1 = k / stepSize
                            ' Each segment starts at the previous segment's end height, so the
                            ' waveform is drawn as one connected line.
                            lines(k).Y1 = lastY
                            lines(k).X2 = 1 + k / stepSize
                            ' Larger sample values are drawn higher on the canvas, below a 20-unit
                            ' top offset.
                            lines(k).Y2 = 20 + (255 - samples(k)) * yScale
                            lines(k).Stroke = Brushes.Green
                            lastY = CInt(lines(k).Y2)
                            canvasAudio.Children.Add(lines(k))
                            ' Changing k inside the For loop adds to the loop's own step of 1, so
                            ' each pass moves ahead by stepSize + 1 samples.
                            k += stepSize
                        Next
                        drawn = True
                    End If
                Next
            ElseIf prog(prog.currSequence).audios.Length > 1 Then
                For n = 0 To prog(prog.currSequence).audios.Length - 2
                    ' For audio, only the file's existence decides whether the entry is previewed.
                    If My.Computer.FileSystem.FileExists(prog(prog.currSequence).audios(n).FileName) Then
                        Dim samples() As Byte
                        Dim k As Integer
                        Dim lines() As Line
                        Dim lastY As Integer
                        Dim yScale As Decimal
                        Dim stepSize As Integer
                        Dim seekTime As TimeSpan
                        If Not Reproduciendo Then
                            ' audioStart is measured from the begin label, in the same way as
                            ' videoStart above.
                            audioStart = prog(prog.currSequence).audios(n).StartTime - str2Tenths(CStr(lblSliderBegin.Content))
                            If sliderTime.Value >= audioStart And sliderTime.Value <= audioStart + prog(prog.currSequence).audios(n).Duration Then
                                mediaFrame.Source = New Uri(prog(prog.currSequence).audios(n).FileName, UriKind.Absolute)
                                seekTenth = CLng(sliderTime.Value - audioStart)
                                seekTime = New TimeSpan(0, 0, 0, 0, CInt(seekTenth * 100))
                                mediaFrame.Play()
                                mediaFrame.Position = seekTime
                                mediaFrame.Pause()
                            End If
                        End If
                        yScale = CDec((canvasAudio.ActualHeight - 10) / 255)
                        If Not Reproduciendo Then
                            samples = prog(prog.currSequence).audios(n).getAudioStream(seekTenth)
                        Else
                            samples = prog(prog.currSequence).audios(n).getAudioStream(CLng(mediaFrame.Position.TotalMilliseconds) \ 100)
                        End If
                        ReDim lines(samples.Length)
                        ' The audio branch divides by the full canvas width and loops over every
                        ' sample, without the divide-by-20 used for video.
                        stepSize = CInt(Math.Floor(samples.Length / canvasAudio.ActualWidth))
                        If stepSize = 0 Then stepSize = 1
                        lastY = 0
                        canvasAudio.Children.Clear()
                        For k = 0 To samples.Length - 1
                            lines(k) = New Line()
                            If samples(k) < 128 Then
                                samples(k) += 128
                            Else
                                samples(k) -= 128
                            End If
                            lines(k).X1 = k / stepSize
                            lines(k).Y1 = lastY
                            lines(k).X2 = 1 + k / stepSize
                            lines(k).Y2 = 20 + (255 - samples(k)) * yScale
                            lines(k).Stroke = Brushes.Green
                            lastY = CInt(lines(k).Y2)
                            canvasAudio.Children.Add(lines(k))
                            k += stepSize
                        Next
                        drawn = True
                    End If
                Next
            End If
            ' The channel list and the channel view are redrawn for the new slider position after
            ' any media update.
            refreshChannelList()
            refreshChannel()
            ' The position is sent to the device only when it is connected, nothing is playing, no
            ' player action is pending, and both media arrays hold exactly one entry.
            If Comunication.ConnectionState And Not Reproduciendo And Not WaitAfterPlayerAction And prog(prog.currSequence).audios.Length = 1 And prog(prog.currSequence).videos.Length = 1 Then Comunication.ShowTenth(CLng(sliderTime.Value))
        End If
    End Sub

    Private Sub sliderTime_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles sliderTime.PreviewMouseLeftButtonUp
        ' On mouse release, the final tenth of a drag is sent whatever media the sequence holds,
        ' as long as the device is connected, nothing is playing and no player action is pending.
        If Comunication.ConnectionState And Not Reproduciendo And Not WaitAfterPlayerAction Then Comunication.ShowTenth(CLng(sliderTime.Value))
    End Sub

End Class
