Imports System.IO.Ports
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Shapes

Imports System.ComponentModel


Imports System.Data.SQLite

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Variables"

    'Global program variable

#End Region

#Region "Controls"

#End Region

#Region "Channel Screen"


    ' ************************************************************************************
    ' Function: refreshChannel
    ' Arguments:
    '      none
    ' Returns: none
    '
    ' Description:
    '   This function refresh the screen for the channel tab
    ' *************************************************************************************
    Private Sub refreshChannel()
        Dim sw As Integer
        Dim channelType As Integer

        Dim mRectangleBackGround As New Shapes.Rectangle

        ' -1 means nothing is selected. The graph is cleared and nothing else is drawn.
        If (prog.currChannel = -1) Then
            Me.lblChannelCaption.Content = lang.rm.GetString("mainCanvasGraphNoChannelSelected")
            canvasChannelGraph.Children.Clear()
            Exit Sub
        Else
            Me.lblChannelCaption.Content = prog.getCurrentChannelName()
        End If

        'Creates the background 
        mRectangleBackGround.Height = canvasChannelGraph.ActualHeight - 8
        mRectangleBackGround.Width = canvasChannelGraph.ActualWidth - 8
        mRectangleBackGround.Stroke = Brushes.LightGray
        mRectangleBackGround.Fill = Brushes.Black
        ' The 4 px offset plus the -8 on both sizes leaves a 4 px border on every side of the
        ' canvas.
        mRectangleBackGround.SetValue(Canvas.LeftProperty, 4.0)
        mRectangleBackGround.SetValue(Canvas.TopProperty, 4.0)
        ' The canvas is cleared only after the background is built. The background is then added
        ' first, so every later shape draws over it.
        canvasChannelGraph.Children.Clear()
        canvasChannelGraph.Children.Add(mRectangleBackGround)

        'Draws the line corresponding to the chronometer value
        Dim mLine As New Shapes.Line
        Dim max As Double = sliderTime.Maximum
        Dim res As Double
        ' A slider maximum of 0 would divide by zero. The cursor then stays at x 10.
        If (max = 0) Then
            res = 0
        Else
            ' Maps slider units to pixels from a 10 px left offset. Example: ActualWidth 1014 and
            ' Maximum 1000 give 1 px per unit, so a value of 500 draws the cursor at x 510.
            res = (canvasChannelGraph.ActualWidth - 14) / max
        End If
        mLine.X1 = (sliderTime.Value * res) + 10
        mLine.Y1 = 8
        mLine.X2 = mLine.X1
        mLine.Y2 = canvasChannelGraph.ActualHeight - 8
        mLine.Stroke = Brushes.Red
        canvasChannelGraph.Children.Add(mLine)

        'Draws the rest of channels
        'Draws the PWM Channels
        For sw = 0 To prog(prog.currSequence).pwmChannels.Length - 2
            If (prog(prog.currSequence).pwmChannels(sw).PrintEnable = True) Then
                Call refreshPWMChannel(sw, Brushes.White)
            End If
        Next

        'Draws the RGB Channels
        For sw = 0 To prog(prog.currSequence).rgbChannels.Length - 2
            If (prog(prog.currSequence).rgbChannels(sw).PrintEnable = True) Then
                Call refreshRGBChannel(sw, Brushes.White)
            End If
        Next

        'Draws the RGBW Channels
        For sw = 0 To prog(prog.currSequence).rgbwChannels.Length - 2
            If (prog(prog.currSequence).rgbwChannels(sw).PrintEnable = True) Then
                Call refreshRGBWChannel(sw, Brushes.White)
            End If
        Next

        'Draws the OUT Channels
        For sw = 0 To prog(prog.currSequence).outChannels.Length - 2
            If (prog(prog.currSequence).outChannels(sw).PrintEnable = True) Then
                Call refreshOutChannel(sw, Brushes.White)
            End If
        Next

        '*********** Draws the selected channel **************
        Dim mRectangleSelectedchannel As New Shapes.Rectangle
        Dim mGradient As New Media.LinearGradientBrush()
        'Creates the background 
        mRectangleSelectedchannel.Height = canvasChannelGraph.ActualHeight - 8
        mRectangleSelectedchannel.Width = 10
        mRectangleSelectedchannel.Stroke = Brushes.Black
        mRectangleSelectedchannel.Fill = Brushes.Black
        ' Left -10 with width 10 makes the marker end exactly at the left edge of the canvas.
        mRectangleSelectedchannel.SetValue(Canvas.LeftProperty, -10.0)
        mRectangleSelectedchannel.SetValue(Canvas.TopProperty, 4.0)
        ' Enabled channels were drawn in white above. The selected one is drawn again in yellow so
        ' it lies on top. currSubChannel, not currChannel, indexes the array of its type. Type
        ' codes are 0 PWM, 1 RGB, 2 RGBW and 3 OUT; any other value clears the graph.
        channelType = prog(prog.currSequence).getChannelType(prog.currChannel)
        If (channelType = 0) Then
            refreshPWMChannel(prog.currSubChannel, Brushes.Yellow)
            canvasChannelGraph.Children.Add(mRectangleSelectedchannel)
        ElseIf (channelType = 1) Then
            refreshRGBChannel(prog.currSubChannel, Brushes.Yellow)
            canvasChannelGraph.Children.Add(mRectangleSelectedchannel)
        ElseIf (channelType = 2) Then
            refreshRGBWChannel(prog.currSubChannel, Brushes.Yellow)
        ElseIf (channelType = 3) Then
            refreshOutChannel(prog.currSubChannel, Brushes.Yellow)
            canvasChannelGraph.Children.Add(mRectangleSelectedchannel)
        Else
            Me.lblChannelCaption.Content = "No channel selected"
            canvasChannelGraph.Children.Clear()
        End If

    End Sub

#End Region

#Region "ChannelList"

    ' ************************************************************************************
    ' Function: ChannelList_Modify
    ' Arguments:
    '      none
    ' Returns: none
    '
    ' Description:
    '    calls the right modify process
    ' *************************************************************************************
    Private Sub ChannelList_Modify()
        Dim nClass As Integer
        ' Type codes 0 to 3 open the PWM, RGB, RGBW or OUT dialog. Any other value opens nothing.
        nClass = prog(prog.currSequence).getChannelType(prog.currChannel)
        If (nClass = 0) Then
            Call cmdModifyPWM()
        ElseIf (nClass = 1) Then
            Call cmdModifyRGB()
        ElseIf (nClass = 2) Then
            Call cmdModifyRGBW()
        ElseIf (nClass = 3) Then
            Call cmdModifyOUT()
        End If
    End Sub

#End Region

#Region "Child Screens"

    ' ************************************************************************************
    ' Function: cmdModifyMEIDA
    ' Arguments:
    '     none
    ' Returns: none
    '
    ' Description:
    '   Edit or Modify Video or Audio into the Program
    ' *************************************************************************************
    Private Sub cmdModifyMEIDA()
        ' Precondition: a video or audio is attached. When videos.Length is not 2, audios(0) is
        ' read directly.
        Dim dlg4 As New dlgAddMedia

        dlg4.Title = lang.rm.GetString("dlgAddMedia_Title2")
        dlg4.LabelName.Content = lang.rm.GetString("dlgAddMedia_LblName") & ":"
        dlg4.LabelAlias.Content = lang.rm.GetString("dlgAddMedia_LblAlias") & ":"
        dlg4.txtName.Visibility = Windows.Visibility.Visible
        dlg4.txtAlias.Visibility = Windows.Visibility.Visible
        dlg4.cmdCancel.Content = lang.rm.GetString("dlgAddMedia_BtnCancel")

        dlg4.txtName.IsEnabled = False
        dlg4.cmdCancel.Visibility = Windows.Visibility.Visible
        dlg4.cmdAdd.Visibility = Windows.Visibility.Visible
        dlg4.cmdMM.Visibility = Windows.Visibility.Visible
        dlg4.cmdAdd.Content = lang.rm.GetString("dlgAddMedia_BtnChange")
        dlg4.cmdMM.Content = lang.rm.GetString("dlgAddMedia_BtnModify")

        dlg4.LabelName.Content = lang.rm.GetString("dlgAddMedia_LblName") & ":"
        dlg4.LabelAlias.Content = lang.rm.GetString("dlgAddMedia_LblAlias") & ":"
        dlg4.LabelName.Visibility = Windows.Visibility.Visible
        dlg4.LabelAlias.Visibility = Windows.Visibility.Visible
        dlg4.cmdFile.Visibility = Windows.Visibility.Hidden
        dlg4.LabelAbrir.Visibility = Windows.Visibility.Hidden
        dlg4.cmdCancel_Init.Visibility = Windows.Visibility.Hidden


        dlg4.update = True

        ' As in the click handlers, a videos length of exactly 2 is what marks an attached video.
        Dim isVideo As Boolean = False
        ' Comprueba si es audio o video y muestro datos
        If (prog(prog.currSequence).videos.Length = 2) Then
            'Es video
            isVideo = True
            dlg4.txtName.Text = prog(prog.currSequence).videos(0).Name
            dlg4.mediaVideo = prog(prog.currSequence).videos(0)
            dlg4.modIsVideo = True
        Else
            dlg4.txtName.Text = prog(prog.currSequence).audios(0).Name
            dlg4.mediaAudio = prog(prog.currSequence).audios(0)
            dlg4.modIsAudio = True
        End If

        dlg4.ShowDialog()

        ' Two outcomes are handled. If modded is set, the media itself was replaced. Otherwise a
        ' DialogResult of True confirms the dialog. In both cases the old entry at index 0 is
        ' removed before the new one is added.
        If (dlg4.modded = True) Then

            ' DESAFORTUNADAMENTE NO SE PUEDE MODIFICAR EL MEDIO, POR LO QUE 
            ' PASO A BORRARLO Y AÑADIRLO A CONTINUACION
            If (prog(prog.currSequence).videos.Length > 1) Then
                prog(prog.currSequence).removeVideo(0)
            ElseIf (prog(prog.currSequence).audios.Length > 1) Then
                prog(prog.currSequence).removeAudio(0)
            End If

            If (dlg4.getIsVideoFile() = True) Then
                Dim aVideo As cVideo = dlg4.getMediaVideo()
                prog(prog.currSequence).addVideo(aVideo)
                ' LastVideo and LastAudio keep the media object most recently added through this
                ' dialog.
                LastVideo = aVideo
            Else
                Dim aAudio As cAudio = dlg4.getMediaAudio()
                prog(prog.currSequence).addAudio(aAudio)
                LastAudio = aAudio
            End If

            ' An empty alias falls back to the media name; changeVideoAlias only renames a video.
            If (dlg4.getIsVideoFile() = False) Then
                prog(prog.currSequence).audios(0).Name = If(dlg4.txtAlias.Text = "", dlg4.txtName.Text, dlg4.txtAlias.Text)
            ElseIf (dlg4.txtAlias.Text = "") Then
                prog(prog.currSequence).changeVideoAlias(dlg4.txtName.Text)
            Else
                prog(prog.currSequence).changeVideoAlias(dlg4.txtAlias.Text)
            End If

            ProgramChanged = True
            SaveChangesInUndoChangesArray()
            refreshChannelList()

        ElseIf (dlg4.DialogResult = True) Then
            'A diferenca con lo anterior, es que con lo anterior no se graba porque no se han recogido
            'los datos. Los datos se recogen cuando el usuario pulsa sobre el boton de Change
            'pero la variable tonta. Si la pulsa sobre el boton de cancelar, si se recogeran los datos
            'y la variable sera true, pero no actualizaremos


            If (isVideo) Then
                ' Removal follows the media type found before the dialog opened. The addition
                ' follows the type of the file chosen in it, so an audio can be replaced by a
                ' video and the other way round.
                prog(prog.currSequence).removeVideo(0)
            Else
                prog(prog.currSequence).removeAudio(0)
            End If

            If (dlg4.getIsVideoFile() = True) Then
                Dim aVideo As cVideo = dlg4.getMediaVideo()
                prog(prog.currSequence).addVideo(aVideo)
                LastVideo = aVideo
            Else
                Dim aAudio As cAudio = dlg4.getMediaAudio()
                prog(prog.currSequence).addAudio(aAudio)
                LastAudio = aAudio
            End If

            'The program has been modified, the flag un program, change is setted to TRUE
            ProgramChanged = True
            'saves the change in the Undo array
            SaveChangesInUndoChangesArray()
            Call refreshChannelList()
            Call refreshChannel()
        End If
    End Sub

    ' ************************************************************************************
    ' Function: cmdModifyPWM
    ' Arguments:
    '      none
    ' Returns: none
    '
    ' Description:
    '    Creates the modify pwm channel screen, receives the modified values 
    '    and finally updates the changes
    ' *************************************************************************************
    Private Sub cmdModifyPWM()
        Dim sw As Integer
        Dim dlg2 As New dlgAddPWMChannel
        ' 256 choices, 0 to 255, one per selectable channel number.
        Dim dial(255) As Integer

        dlg2.setProg(prog)
        ' Channel number and DMX flag are shown but cannot be changed. Only the name is written
        ' back below.
        dlg2.IsOnlyViewMode = True
        dlg2.lstChannels.IsEnabled = False
        dlg2.CheckBoxDMX.IsEnabled = False
        dlg2.CheckboxHDLR.IsEnabled = False

        dlg2.txtName.Text = prog(prog.currSequence).pwmChannels(prog.currChannel).Name

        dlg2.Title = lang.rm.GetString("dlgAddPWMChannel_Title2")
        dlg2.cmdAdd.Content = lang.rm.GetString("dlgAddPWMChannel_CmdAdd2")
        dlg2.cmdCancel.Content = lang.rm.GetString("dlgAddPWMChannel_Cancel")

        dlg2.dlgAddPWMChannel_Channel.Content = lang.rm.GetString("dlgAddPWMChannel_Channel") & ":"
        dlg2.dlgAddPWMChannel_Switch.Content = lang.rm.GetString("dlgAddPWMChannel_Switch") & ":"
        dlg2.dlgAddPWMChannel_Name.Content = lang.rm.GetString("dlgAddPWMChannel_Name") & ":"

        For sw = 0 To 255 Step 1
            dial(sw) = sw
        Next
        dlg2.setChannels(dial)

        If (prog(prog.currSequence).pwmChannels(prog.currChannel).IsDMX = True) Then
            'setup a dmx channel
            dlg2.CheckBoxDMX.IsChecked = True
            dlg2.IsDMXtype = True
            ' DMX channels store their number offset by 256, so a stored Channel of 300 shows as
            ' list entry 44.
            dlg2.lstChannels.SelectedIndex = prog(prog.currSequence).pwmChannels(prog.currChannel).Channel - 256
        Else
            'setup a pwm channel
            dlg2.lstChannels.SelectedIndex = prog(prog.currSequence).pwmChannels(prog.currChannel).Channel
        End If

        dlg2.ShowDialog()

        If (dlg2.DialogResult = True) Then
            If (dlg2.IsDMXtype = True) Then
                prog(prog.currSequence).pwmChannels(prog.currChannel).Name = dlg2.txtName.Text
            Else
                prog(prog.currSequence).pwmChannels(prog.currChannel).Name = dlg2.txtName.Text
            End If
            'saves the change in the Undo array
            Call SaveChangesInUndoChangesArray()
            Call refreshChannelList()
            ProgramChanged = True
        End If

    End Sub

    ' ************************************************************************************
    ' Function: cmdModifyRGB
    ' Arguments:
    '      none
    ' Returns: none
    '
    ' Description:
    '    Creates the modify rgb channel screen, receives the modified values 
    '    and finally updates the changes
    ' *************************************************************************************
    Private Sub cmdModifyRGB()
        Dim sw As Integer
        Dim dlg2 As New dlgAddRGBChannel
        ' 64 choices, 0 to 63, stored as Byte.
        Dim dial(63) As Byte

        For sw = 0 To 63 Step 1
            dial(sw) = sw
        Next
        dlg2.setChannels(dial)
        dlg2.lstChannels.IsEnabled = False
        ' RGB rows follow the PWM rows, so the array index is the global row minus
        ' pwmChannels.Length - 1.
        dlg2.lstChannels.SelectedIndex = prog(prog.currSequence).rgbChannels(prog.currChannel - (prog(prog.currSequence).pwmChannels.Length - 1)).Channel

        dlg2.txtName.Text = prog(prog.currSequence).rgbChannels(prog.currChannel - (prog(prog.currSequence).pwmChannels.Length - 1)).Name

        dlg2.Title = lang.rm.GetString("dlgAddRGBChannel_Title2")

        dlg2.dlgAddRGBChannel_Channel.Content = lang.rm.GetString("dlgAddRGBChannel_Channel") & ":"
        dlg2.dlgAddRGBChannel_Switch_R.Content = lang.rm.GetString("dlgAddRGBChannel_Switch_R") & ":"
        dlg2.dlgAddRGBChannel_Switch_G.Content = lang.rm.GetString("dlgAddRGBChannel_Switch_G") & ":"
        dlg2.dlgAddRGBChannel_Switch_B.Content = lang.rm.GetString("dlgAddRGBChannel_Switch_B") & ":"
        dlg2.dlgAddRGBChannel_Name.Content = lang.rm.GetString("dlgAddRGBChannel_Name") & ":"
        dlg2.cmdAdd.Content = lang.rm.GetString("dlgAddRGBChannel_BtnModify")
        dlg2.cmdCancel.Content = lang.rm.GetString("dlgAddRGBChannel_BtnCancel")

        dlg2.ShowDialog()

        If (dlg2.DialogResult = True) Then
            prog(prog.currSequence).rgbChannels(prog.currChannel - (prog(prog.currSequence).pwmChannels.Length - 1)).Name = dlg2.txtName.Text
            'saves the change in the Undo array
            Call SaveChangesInUndoChangesArray()
            Call refreshChannelList()
            ProgramChanged = True
        End If
    End Sub

    ' ************************************************************************************
    ' Function: cmdModifyRGBW
    ' Arguments:
    '      none
    ' Returns: none
    '
    ' Description:
    '    Creates the modify rgbw channel screen, receives the modified values 
    '    and finally updates the changes
    ' *************************************************************************************
    Private Sub cmdModifyRGBW()
        Dim sw As Integer
        Dim dlg2 As New dlgAddRGBWChannel
        Dim dial(63) As Decimal

        For sw = 0 To 63 Step 1
            dial(sw) = sw
        Next
        dlg2.setChannels(dial)
        dlg2.lstChannels.IsEnabled = False
        ' RGBW rows follow the PWM and RGB rows. The -2 removes the spare slot of each of those
        ' two arrays. With lengths 4 and 3, row 5 is rgbw 0.
        dlg2.lstChannels.SelectedIndex = prog(prog.currSequence).rgbwChannels(prog.currChannel - (prog(prog.currSequence).pwmChannels.Length + prog(prog.currSequence).rgbChannels.Length - 2)).Channel

        dlg2.txtName.Text = prog(prog.currSequence).rgbwChannels(prog.currChannel - (prog(prog.currSequence).pwmChannels.Length + prog(prog.currSequence).rgbChannels.Length - 2)).Name

        dlg2.Title = lang.rm.GetString("dlgAddRGBWChannel_Title2")

        dlg2.dlgAddRGBWChannel_Channel.Content = lang.rm.GetString("dlgAddRGBWChannel_Channel") & ":"
        dlg2.dlgAddRGBWChannel_Switch_R.Content = lang.rm.GetString("dlgAddRGBWChannel_Switch_R") & ":"
        dlg2.dlgAddRGBWChannel_Switch_G.Content = lang.rm.GetString("dlgAddRGBWChannel_Switch_G") & ":"
        dlg2.dlgAddRGBWChannel_Switch_B.Content = lang.rm.GetString("dlgAddRGBWChannel_Switch_B") & ":"
        dlg2.dlgAddRGBWChannel_Name.Content = lang.rm.GetString("dlgAddRGBWChannel_Name") & ":"
        dlg2.cmdAdd.Content = lang.rm.GetString("dlgAddRGBWChannel_BtnModify")
        dlg2.cmdCancel.Content = lang.rm.GetString("dlgAddRGBWChannel_BtnCancel")

        dlg2.ShowDialog()

        If (dlg2.DialogResult = True) Then
            prog(prog.currSequence).rgbwChannels(prog.currChannel - (prog(prog.currSequence).pwmChannels.Length + prog(prog.currSequence).rgbChannels.Length - 2)).Name = dlg2.txtName.Text

            'saves the change in the Undo array
            Call SaveChangesInUndoChangesArray()
            Call refreshChannelList()
            ProgramChanged = True
        End If
    End Sub

    ' ************************************************************************************
    ' Function: cmdModifyOUT
    ' Arguments:
    '      none
    ' Returns: none
    '
    ' Description:
    '    Creates the modify out channel screen, receives the modified values 
    '    and finally updates the changes
    ' *************************************************************************************
    Private Sub cmdModifyOUT()
        Dim sw As Integer
        Dim dlg2 As New dlgAddOut
        Dim dial(255) As Integer

        For sw = 0 To 255 Step 1
            dial(sw) = sw
        Next
        dlg2.setChannels(dial)
        dlg2.lstChannels.IsEnabled = False
        ' OUT rows follow the other three types. The -3 removes the spare slot of each of those
        ' three arrays. With lengths 4, 3 and 2, row 6 is out 0.
        dlg2.lstChannels.SelectedIndex = prog(prog.currSequence).outChannels(prog.currChannel - (prog(prog.currSequence).pwmChannels.Length + prog(prog.currSequence).rgbChannels.Length + prog(prog.currSequence).rgbwChannels.Length - 3)).Channel

        dlg2.txtName.Text = prog(prog.currSequence).outChannels(prog.currChannel - (prog(prog.currSequence).pwmChannels.Length + prog(prog.currSequence).rgbChannels.Length + prog(prog.currSequence).rgbwChannels.Length - 3)).Name
        dlg2.Title = lang.rm.GetString("dlgAddOUTChannel_Title2")

        dlg2.dlgAddOUTChannel_Channel.Content = lang.rm.GetString("dlgAddOUTChannel_Channel") & ":"
        dlg2.dlgAddOUTChannel_Switch.Content = lang.rm.GetString("dlgAddOUTChannel_Switch") & ":"
        dlg2.dlgAddOUTChannel_Name.Content = lang.rm.GetString("dlgAddOUTChannel_Name") & ":"
        dlg2.cmdAdd.Content = lang.rm.GetString("dlgAddOUTChannel_BtnModify")
        dlg2.cmdCancel.Content = lang.rm.GetString("dlgAddOUTChannel_BtnCancel")

        dlg2.ShowDialog()

        If (dlg2.DialogResult = True) Then
            prog(prog.currSequence).outChannels(prog.currChannel - (prog(prog.currSequence).pwmChannels.Length + prog(prog.currSequence).rgbChannels.Length + prog(prog.currSequence).rgbwChannels.Length - 3)).Name = dlg2.txtName.Text

            'saves the change in the Undo array
            Call SaveChangesInUndoChangesArray()
            Call refreshChannelList()
            ProgramChanged = True
        End If
    End Sub

#End Region

#Region "Event listeners"

    ' ************************************************************************************
    ' Function: canvasChannelList_MouseLeftButtonUp
    ' Arguments:
    '      sender
    '      Left mouse button Up event arguments
    ' Returns: none
    '
    ' Description:
    '       Selects the channel in the channel screen
    ' *************************************************************************************
    Private Sub canvasChannelList_MouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles canvasChannelList.MouseLeftButtonUp
        Dim clickedRow As Integer
        Dim pwm As Integer = 0
        Dim rgb As Integer = 0
        Dim rgbw As Integer = 0
        Dim out As Integer = 0

        ' Rows start 35 px below the top of the list and are mChannelHeight tall. With a height of
        ' 20, a click at Y 95 gives (95 - 35) / 20 = row 3. Rows are numbered across all types in
        ' the order PWM, RGB, RGBW, OUT.
        clickedRow = Math.Floor((e.GetPosition(canvasChannelList).Y - 35) / mChannelHeight)
        ' Clicks above the first row or below the last give -1. The top 28 px hold the media row
        ' when a video or audio is attached (Length = 2). A click there leaves the selection as it
        ' was.
        If (clickedRow < 0) Then
            'do nothing
            clickedRow = -1
        ElseIf (clickedRow > prog(prog.currSequence).getTotalChannels() - 1) Then
            'do nothing
            clickedRow = -1
            'se esta accediendo al area de video/audio
        ElseIf (Math.Floor(e.GetPosition(canvasChannelList).Y) < 28 And (prog(prog.currSequence).videos.Length = 2 Or prog(prog.currSequence).audios.Length = 2)) Then
            'No se actualiza el canal
        Else
            clickedRow = Math.Floor((e.GetPosition(canvasChannelList).Y - 35) / mChannelHeight)
            If (clickedRow < 0) Then
                clickedRow = 0
            ElseIf (clickedRow > prog(prog.currSequence).getTotalChannels() - 1) Then
                clickedRow = 0
            Else
                prog.currChannel = clickedRow
            End If
        End If

        If (prog.currChannel >= 0) Then
            Dim checkType As Integer = prog(prog.currSequence).getChannelType(prog.currChannel)

            pwm = prog.currChannel
            ' Each channel array holds one slot more than the channels it lists, so each type adds
            ' Length - 1 rows. With pwmChannels.Length 4 and rgbChannels.Length 3, global row 3
            ' maps to rgb 0 and row 5 to rgbw 0. Only the index matching checkType is read; the
            ' others may be negative.
            rgb = prog.currChannel - (prog(prog.currSequence).pwmChannels.Length - 1)
            rgbw = rgb - (prog(prog.currSequence).rgbChannels.Length - 1)
            out = rgbw - (prog(prog.currSequence).rgbwChannels.Length - 1)

            If (checkType = 0) Then
                ' Only a click whose X lies strictly between sliderTime.Margin.Left - 11 and
                ' sliderTime.Margin.Left + 9 toggles whether the channel is drawn on the graph.
                ' Anywhere else on the row only selects it. Each toggle is stored as its own undo
                ' step.
                If (Math.Floor(e.GetPosition(canvasChannelList).X) > sliderTime.Margin.Left - 11 And Math.Floor(e.GetPosition(canvasChannelList).X) < sliderTime.Margin.Left + 9) Then
                    If (prog(prog.currSequence).pwmChannels(pwm).PrintEnable = False) Then
                        prog(prog.currSequence).pwmChannels(pwm).PrintEnable = True
                    Else
                        prog(prog.currSequence).pwmChannels(pwm).PrintEnable = False
                    End If
                    'saves the change in the Undo array
                    Call SaveChangesInUndoChangesArray()
                End If
            ElseIf (checkType = 1) Then
                If (Math.Floor(e.GetPosition(canvasChannelList).X) > sliderTime.Margin.Left - 11 And Math.Floor(e.GetPosition(canvasChannelList).X) < sliderTime.Margin.Left + 9) Then
                    If (prog(prog.currSequence).rgbChannels(rgb).PrintEnable = False) Then
                        prog(prog.currSequence).rgbChannels(rgb).PrintEnable = True
                    Else
                        prog(prog.currSequence).rgbChannels(rgb).PrintEnable = False
                    End If
                    'saves the change in the Undo array
                    Call SaveChangesInUndoChangesArray()
                End If
            ElseIf (checkType = 2) Then
                If (Math.Floor(e.GetPosition(canvasChannelList).X) > sliderTime.Margin.Left - 11 And Math.Floor(e.GetPosition(canvasChannelList).X) < sliderTime.Margin.Left + 9) Then
                    If (prog(prog.currSequence).rgbwChannels(rgbw).PrintEnable = False) Then
                        prog(prog.currSequence).rgbwChannels(rgbw).PrintEnable = True
                    Else
                        prog(prog.currSequence).rgbwChannels(rgbw).PrintEnable = False
                    End If
                    'saves the change in the Undo array
                    Call SaveChangesInUndoChangesArray()
                End If
            ElseIf (checkType = 3) Then
                If (Math.Floor(e.GetPosition(canvasChannelList).X) > sliderTime.Margin.Left - 11 And Math.Floor(e.GetPosition(canvasChannelList).X) < sliderTime.Margin.Left + 9) Then
                    If (prog(prog.currSequence).outChannels(out).PrintEnable = False) Then
                        prog(prog.currSequence).outChannels(out).PrintEnable = True
                    Else
                        prog(prog.currSequence).outChannels(out).PrintEnable = False
                    End If
                    'saves the change in the Undo array
                    Call SaveChangesInUndoChangesArray()
                End If
            Else
                'do nothing
            End If

        End If

        ' The selection always ends up as clickedRow. A click outside the rows sets it to -1, and
        ' refreshChannel then shows the no-channel caption and an empty graph.
        prog.currChannel = clickedRow


        Call refreshChannel()
        Call refreshChannelList()

    End Sub

    ' ************************************************************************************
    ' Function: canvasChannelList_MouseRightButtonUp
    ' Arguments:
    '      sender
    '      Right mouse button Up event arguments
    ' Returns: none
    '
    ' Description:
    '       Calls to modify the selected channel on the channel list tab
    ' *************************************************************************************
    Private Sub canvasChannelList_MouseRightButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles canvasChannelList.MouseRightButtonUp
        Dim clickedRow As Integer

        'Se esta accediendo al area de video/audio
        If (Math.Floor(e.GetPosition(canvasChannelList).Y) < 28 And (prog(prog.currSequence).videos.Length = 2 Or prog(prog.currSequence).audios.Length = 2)) Then
            ' A right click in the top 28 px, with a video or audio attached, edits the media
            ' instead of a channel.
            Call cmdModifyMEIDA()
        Else
            'Se accede a los canales de pwm,rgb...
            clickedRow = Math.Floor((e.GetPosition(canvasChannelList).Y - 35) / mChannelHeight)
            ' Rows out of range leave the current selection unchanged and open no dialog.
            If (clickedRow < 0) Then
                'do nothing
                clickedRow = 0
            ElseIf (clickedRow > prog(prog.currSequence).getTotalChannels() - 1) Then
                clickedRow = 0
                'do nothing
            Else
                prog.currChannel = clickedRow
                lblChannelCaption.Content = e.GetPosition(Me.canvasChannelList).ToString & "::" & prog.currChannel.ToString
                Call ChannelList_Modify()
            End If
        End If



    End Sub

    ' ************************************************************************************
    ' Function: mainWindow_SizeChanged
    ' Arguments:
    '      none
    ' Returns: none
    '
    ' Description:
    '       Refresh the channel list on the size changing
    ' *************************************************************************************
    Private Sub mainWindow_SizeChanged() Handles mainWindow.SizeChanged
        Dim newLeft As Double

        'Ajusta tamaño panel tiempo de ejecucion
        midStack.Width = mainWindow.ActualWidth - 10
        sliderTimeStack.Width = (midStack.Width) - 110

        ' While zoomed (ZoomValue not 0), the graph keeps its own width so it can be wider than
        ' the scroll viewer. Unzoomed, it follows the panel, but only once the panel is wider than
        ' 150 px.
        If (stackPanel1.ActualWidth > 150 And ZoomValue = 0) Then
            canvasChannelGraph.Width = (Math.Round(stackPanel1.ActualWidth - 25))
        End If

        ' Example: a panel width of 800 and a play button of 40 give a right margin of 400 - 100 =
        ' 300.
        newLeft = StackPanel2.ActualWidth / 2 - cmdMediaPlay.ActualWidth * 2.5
        midStackLeft.Margin = New System.Windows.Thickness(midStackLeft.Margin.Left, midStackLeft.Margin.Top, newLeft, midStackLeft.Margin.Bottom)

        ' ActualWidth is 0 until layout has run. The width is recomputed only once all three
        ' panels have been measured.
        If (StackPanelSliderTime.ActualWidth > 0 And wrapButtons.ActualWidth > 0 And midStackLeft.ActualWidth > 0) Then
            midStackLeftTime.Width = (StackPanelSliderTime.ActualWidth) - (wrapButtons.ActualWidth + midStackLeft.ActualWidth) + 100
        End If


        Call refreshChannelList()
        Call refreshChannel()
    End Sub

    ' ************************************************************************************
    ' Function: stackPanel1_SizeChanged
    ' Arguments:
    '      none
    ' Returns: none
    '
    ' Description:
    '       Adjuts the GUI object sizes in the channel tab
    ' *************************************************************************************
    Private Sub stackPanel1_SizeChanged() Handles stackPanel1.SizeChanged
        ' The scroll viewer gets the panel height minus both labels and 10 px. The canvas is 20 px
        ' shorter than the viewer.
        ScrolChannelGraph.Height = Math.Round(stackPanel1.ActualHeight - lblChannelCaption.Height - lblChannelCursor.Height - 10)
        canvasChannelGraph.Height = ScrolChannelGraph.Height - 20
        ' Set the labelend position
        Dim newLeft As Double
        ' Example: a panel width of 1000 puts the end label at left 230. At 750 or less it stays
        ' at 100.
        If (stackPanel1.ActualWidth > 750) Then
            newLeft = stackPanel1.ActualWidth - 770
        Else
            newLeft = 100
        End If
        StackPanelLabelEnd.Margin = New System.Windows.Thickness(newLeft, StackPanelLabelEnd.Margin.Top, StackPanelLabelEnd.Margin.Right, StackPanelLabelEnd.Margin.Bottom)

        Call refreshChannel()
        Call refreshChannelList()
    End Sub

    ' ************************************************************************************
    ' Function: ScrolChannelGraph_ScrollChanged
    ' Arguments:
    '      sender
    '      Scroll changed envent argument
    ' Returns: none
    '
    ' Description:
    '       Scroll the channel graph into the Screen
    ' *************************************************************************************
    Private Sub ScrolChannelGraph_ScrollChanged(sender As Object, e As System.Windows.Controls.ScrollChangedEventArgs) Handles ScrolChannelGraph.ScrollChanged
        ' ScrollChanged also fires when the extent or viewport changes, so resizes redraw here as
        ' well.
        Call refreshChannelList()
        Call refreshChannel()
    End Sub

    ' ************************************************************************************
    ' Function: cmdPrevPoint_Click
    ' Arguments:
    '       sender
    '       click event argument
    ' Returns: none
    '
    ' Description:
    '       Move the time to the previous point of the selected channel
    ' *************************************************************************************
    Private Sub cmdPrevPoint_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles cmdPrevPoint.Click
        ' The slider value is rounded to a whole unit before the search starts.
        sliderTime.Value = GetPreviousPoint(prog(prog.currSequence).getChannelType(prog.currChannel), Math.Round(sliderTime.Value))
    End Sub

    ' ************************************************************************************
    ' Function: cmdNextPoint_Click
    ' Arguments:
    '       sender
    '       click event argument
    ' Returns: none
    '
    ' Description:
    '       Move the time to the next point of the selected channel
    ' *************************************************************************************
    Private Sub cmdNextPoint_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles cmdNextPoint.Click
        sliderTime.Value = GetNextPoint(prog(prog.currSequence).getChannelType(prog.currChannel), Math.Round(sliderTime.Value))
    End Sub

#End Region

#Region "Conversion Functions"


    ' ************************************************************************************
    ' Function: convertXtoDecimas
    ' Arguments:
    '       x the x point on the screen canvas
    ' Returns: the time in tenths of second
    '
    ' Description:
    '       Converts the X pixel to tenths of second
    ' *************************************************************************************
    Private Function convertXtoDecimas(ByVal x As Double) As Long
        Dim spanTenths As Long
        ' Visible span in tenths of a second, taken from the begin and end labels of the slider.
        spanTenths = mFuncs.str2Tenths(Me.lblSliderEnd.Content) - mFuncs.str2Tenths(Me.lblSliderBegin.Content)
        ' The 10 px offset matches the left offset of the graph. Example: a span of 600 tenths,
        ' ActualWidth 610 and x 310 give 300 * 600 / 600 = 300 tenths. Clicks left of x 10 give 0.
        convertXtoDecimas = (x - 10) * spanTenths / (Me.canvasChannelGraph.ActualWidth - 10)
        If convertXtoDecimas < 0 Then convertXtoDecimas = 0
    End Function

    ' ************************************************************************************
    ' Function: convertYtoRGB
    ' Arguments:
    '       y the y point on the screen canvas
    ' Returns: the RGB values
    '
    ' Description:
    '       Converts the Y pixel to the RGB values
    ' *************************************************************************************
    Private Function convertYtoRGB(ByVal y As Double) As Byte()
        Dim yvalue As Decimal
        Dim factor As Decimal
        Dim component As Byte
        Dim res(2) As Byte


        ' The graph starts 4 px from the top. y is turned into a fraction of ActualHeight - 10,
        ' clamped to 0 at the top and 1 at the bottom.
        yvalue = ((y - 4) / (Me.canvasChannelGraph.ActualHeight - 10))
        If yvalue > 1 Then yvalue = 1
        If yvalue < 0 Then yvalue = 0
        'Scales the value to the range 0 to 7
        factor = 7.0 * yvalue
        If factor > 100 Then factor = 100
        'Takes the decimal part and extends its value from 0 to 255
        component = (factor - Math.Floor(factor)) * 255
        'Checks the bounds
        If (component < 0) Then
            component = 0
        ElseIf (component > 255) Then
            component = 255
        End If

        ' Math.Floor(factor) picks one of seven bands, and the fraction within the band becomes
        ' component. Example: fraction 0.25 gives factor 1.75, band 1, and component 191 (0.75 *
        ' 255 = 191.25, rounded when converted to Byte), so R 64, G 255, B 0.
        Select Case CInt(Math.Floor(factor))
            Case 0              'Red to Yellow
                res(0) = 255
                res(1) = component
                res(2) = 0
            Case 1              'Yellow to Green
                res(0) = 255 - component
                res(1) = 255
                res(2) = 0
            Case 2              'Green to Cyan
                res(0) = 0
                res(1) = 255
                res(2) = component
            Case 3              'Cyan to Blue
                res(0) = 0
                res(1) = 255 - component
                res(2) = 255
            Case 4              'Blue to Magenta
                res(0) = component
                res(1) = 0
                res(2) = 255
            Case 5              'Magenta to Red
                res(0) = 255
                res(1) = 0
                If Not (component < 255) Then component = 254
                res(2) = 255 - component
            Case 6              'White to Black
                res(0) = 255 - component
                res(1) = 255 - component
                res(2) = 255 - component
        End Select

        ' At the very bottom of the graph the fraction is 1 and the factor is exactly 7. No case
        ' matches, so all three values stay 0.
        convertYtoRGB = res

    End Function

    ' ************************************************************************************
    ' Function: convertYtoRGBW
    ' Arguments:
    '       y the y point on the screen canvas
    ' Returns: the RGBW values
    '
    ' Description:
    '       Converts the Y pixel to the RGBW values
    ' *************************************************************************************
    Private Function convertYtoRGBW(ByVal y As Double) As Decimal()
        Dim yvalue As Decimal
        Dim factor As Decimal
        Dim component As Decimal
        ' Three entries only, indices 0 to 2. The bands are the same as in convertYtoRGB, and no
        ' white value is computed here.
        Dim res(2) As Decimal


        yvalue = ((y - 4) / (Me.canvasChannelGraph.ActualHeight - 10))
        If yvalue > 1 Then yvalue = 1
        If yvalue < 0 Then yvalue = 0
        'Scales the value to the range 0 to 7
        factor = 7.0 * yvalue
        'Takes the decimal part and extends its value from 0 to 255
        component = ((factor - Math.Floor(factor)) * 255)
        'Checks the bounds
        If (component < 0) Then
            component = 0
        ElseIf (component > 255) Then
            component = 255
        End If

        Select Case CInt(Math.Floor(factor))
            Case 0              'Red to Yellow
                res(0) = 255
                ' Math.Round on a Decimal rounds halves to even, so 127.5 becomes 128 and 126.5
                ' becomes 126.
                res(1) = Math.Round(component)
                res(2) = 0
            Case 1              'Yellow to Green
                res(0) = Math.Round(255 - component)
                res(1) = 255
                res(2) = 0
            Case 2              'Green to Cyan
                res(0) = 0
                res(1) = 255
                res(2) = Math.Round(component)
            Case 3              'Cyan to Blue
                res(0) = 0
                res(1) = Math.Round(255 - component)
                res(2) = 255
            Case 4              'Blue to Magenta
                res(0) = Math.Round(component)
                res(1) = 0
                res(2) = 255
            Case 5              'Magenta to Red
                res(0) = 255
                res(1) = 0
                res(2) = Math.Round((255 - component))
            Case 6              'White to Black
                res(0) = Math.Round((255 - component))
                res(1) = Math.Round((255 - component))
                res(2) = Math.Round((255 - component))
        End Select

        convertYtoRGBW = res

    End Function

    ' ************************************************************************************
    ' Function: convertYtoPWM
    ' Arguments:
    '       yPos the y point on the screen canvas
    ' Returns: the PWM value in percent
    '
    ' Description:
    '       Converts the Y pixel to the PWM values
    ' *************************************************************************************
    Private Function convertYtoPWM(ByVal yPos As Double) As Decimal
        Dim res As Decimal
        ' The top of the graph is 100 percent and the bottom is 0, rounded to one decimal. This
        ' uses Height, not ActualHeight. Example: Height 210 and y 104 give 100 * (1 - 100 / 200)
        ' = 50.0.
        res = System.Math.Round(100.0 * (1 - ((yPos - 4) / (Me.canvasChannelGraph.Height - 10))), 1)
        If res > 100 Then res = 100
        If res < 0 Then res = 0
        Return res
    End Function

#End Region

End Class
