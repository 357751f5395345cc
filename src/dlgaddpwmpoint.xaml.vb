' Dialog for adding or editing one point of a PWM channel: its time as a clock time plus a tenths
' digit, a level, notes and a delete flag. The caller passes in the channel, channel type,
' connection, program, point index and channel object before showing it, because the load, slider
' and checkbox handlers read those fields. While connected, dragging the slider starts a worker
' thread that keeps sending the current level to the device. The worker stops when ThreadRunning
' is cleared by mouse-up, a button or closing. Loading sends the initial level, closing sends a
' clear, and the checkbox switches between the _NC send calls and sending every output of the
' program.
Imports System.IO.Ports
Imports Xceed.Wpf.Toolkit
Imports System.ComponentModel
Imports System.Threading

''' <summary>
''' Interaction logic for dlgAddPWMPoint.xaml
''' </summary>
Public Class dlgAddPWMPoint
    Dim mComms As TcpComunications
    Dim mDelete As Boolean
    ''' <summary>
    ''' Text fallback for the time picker; the ValueChanged handler parses it back with CDate when
    ''' the picker is emptied.
    ''' </summary>
    Dim LastTimeCaption As String = "00:00:00"
    Dim mChannel As Integer
    Dim mIsHDLRChannelType As Boolean
    Dim mPWMChannel As cPWMChannel
    Dim mPointIndex As Integer
    ''' <summary>
    ''' Worker created by the slider handler; ThreadRunning keeps a second one from starting and is
    ''' also the loop condition the running one checks.
    ''' </summary>
    Dim UpdateColor As Thread
    Dim ThreadRunning As Boolean = False
    ''' <summary>
    ''' Gates every send: it is set on load and cleared on closing, so nothing is sent before the
    ''' window shows or after it starts closing.
    ''' </summary>
    Dim IsWindowLoaded As Boolean = False
    ''' <summary>
    ''' Set in the constructor; checkBox_Click acts only when it is True.
    ''' </summary>
    Dim sendClear As Boolean = False
    Dim mProg As cProgram

    ''' <summary>
    ''' Starts the white preview swatch's background as black and enables checkbox sends.
    ''' </summary>
    Sub New()
        MyBase.New()
        Me.InitializeComponent()
        Me.TonoPWM_Fondo.Background = New Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 0, 0))
        sendClear = True
    End Sub
    ''' <summary>
    ''' These setters store what the handlers later read; mComms in particular is dereferenced on
    ''' load, on slider moves and on closing.
    ''' </summary>
    Public Sub setProgram(ByVal mProgram As Object)
        mProg = mProgram
    End Sub
    Public Sub SetChannel(ByVal Channel As Integer)
        mChannel = Channel
    End Sub
    Public Sub SetIsHDLRChannelType(ByVal IsHDLRChannelType As Boolean)
        mIsHDLRChannelType = IsHDLRChannelType
    End Sub
    Public Sub SetComms(ByVal Comms As TcpComunications)
        mComms = Comms
    End Sub
    ''' <summary>
    ''' Accepting also clears ThreadRunning, so the worker loop ends after the send it is on.
    ''' </summary>
    Private Sub cmdAdd_Click() Handles cmdAdd.Click
        Me.DialogResult = True
        ThreadRunning = False
        Me.Close()
    End Sub
    Public Sub SetPointIndex(ByVal Index As Integer)
        mPointIndex = Index
    End Sub
    Public Property pwmChannel As cPWMChannel
        Get
            Return mPWMChannel
        End Get
        Set(ByVal value As cPWMChannel)
            mPWMChannel = value
        End Set
    End Property
    ''' <summary>
    ''' The slider holds ten times the value; the getter rounds to a whole slider step first, so a
    ''' slider at 127.6 reads back as 12.8.
    ''' </summary>
    Public Property value As Decimal
        Get
            Return Math.Round(sliderCalibracionBlanco.Value) / 10
        End Get
        Set(ByVal n As Decimal)
            sliderCalibracionBlanco.Value = (n * 10)
        End Set
    End Property

    ''' <summary>
    ''' The getter gives the time as HH:mm:ss, a colon and the tenths digit. The setter expects
    ''' "hh:mm:ss", one separator character and one digit, for example "12:30:05:7".
    ''' </summary>
    Public Property Hour() As String
        Get
            Return TimePickerRGB.Value.Value.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & ":" & TimePickerDS.Value.ToString
        End Get
        Set(ByVal value As String)
            TimePickerRGB.Value = CDate(value.Substring(0, 8))
            TimePickerDS.Value = CByte(value.Substring(9, 1))
        End Set
    End Property
    Public Property Notes() As String
        Get
            Return txtNotes.Text
        End Get
        Set(ByVal value As String)
            txtNotes.Text = value
        End Set
    End Property
    Public Property Delete() As Boolean
        Get
            Return mDelete
        End Get
        Set(ByVal value As Boolean)
            mDelete = value
        End Set
    End Property
    ''' <summary>
    ''' Switches the dialog from add mode to modify mode by showing Delete, relabelling the button
    ''' and title, and clearing any earlier delete choice.
    ''' </summary>
    Public Sub setModeUpdate()
        cmdDelete.Visibility = Windows.Visibility.Visible
        cmdAdd.Content = lang.rm.GetString("dlgAddPWMPoint_BtnModify")
        Me.Title = lang.rm.GetString("dlgAddPWMPoint_Title2")
        mDelete = False
    End Sub
    ''' <summary>
    ''' The caller sees an accepted dialog and must check Delete to tell removal apart from
    ''' modification.
    ''' </summary>
    Private Sub cmdDelete_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles cmdDelete.Click
        mDelete = True
        Me.DialogResult = True
        ThreadRunning = False
        Me.Close()
    End Sub
    ''' <summary>
    ''' The readout and the slider feed each other: slider 127.6 sets the readout to 12.8, which
    ''' sets the slider to 128, whose own event leaves the readout at 12.8, so the exchange stops
    ''' after snapping to a whole step.
    ''' </summary>
    Private Sub sliderCalibracionBlanco_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles sliderCalibracionBlanco.ValueChanged
        PWMColorAdj.Value = Math.Round(sliderCalibracionBlanco.Value) / 10
        ' Grey level for the preview: slider 500 gives 500 / 3.9215 ≈ 127.5, rounded to 128 when
        ' converted to Byte.
        Me.TonoWhite.Background = New Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(sliderCalibracionBlanco.Value / 3.9215, sliderCalibracionBlanco.Value / 3.9215, sliderCalibracionBlanco.Value / 3.9215))
        If mComms.ConnectionState Then
            ' At most one worker runs at a time, and only after the window has loaded.
            If Not ThreadRunning And IsWindowLoaded Then
                ThreadRunning = True
                UpdateColor = New Thread(Sub() Me.mUpdateColor())
                UpdateColor.Start()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each pass uses Dispatcher.Invoke, which runs synchronously on the UI thread, so the slider
    ''' and checkbox are read safely there; there is no delay between passes, so sends follow back
    ''' to back.
    ''' </summary>
    Private Sub mUpdateColor()
        While ThreadRunning
            Me.Dispatcher.Invoke(Sub()
                                     ' Rechecked on every pass, because closing may have cleared
                                     ' the flags since the worker started.
                                     If mComms.ConnectionState And IsWindowLoaded Then
                                         If checkBox.IsChecked Then
                                             If mIsHDLRChannelType Then
                                                 mComms.SendColorHDLR_NC(mChannel, sliderCalibracionBlanco.Value)
                                             Else
                                                 ' Non-HDLR channels are addressed as the channel
                                                 ' minus 256 and take the level scaled by 3.9215, the
                                                 ' same scale as the preview; HDLR channels take the
                                                 ' raw slider value.
                                                 mComms.SendColorDMX_NC(mChannel - 256, sliderCalibracionBlanco.Value / 3.9215)
                                             End If
                                         Else
                                             If mIsHDLRChannelType Then
                                                 mComms.SendColorHDLR(mChannel, sliderCalibracionBlanco.Value)
                                             Else
                                                 mComms.SendColorDMX(mChannel - 256, sliderCalibracionBlanco.Value / 3.9215)
                                             End If
                                         End If
                                     End If
                                 End Sub)
        End While
        ThreadRunning = False
    End Sub
    ''' <summary>
    ''' Refreshes the readout and preview, then pauses the UI thread for 100 ms before ending the
    ''' worker loop.
    ''' </summary>
    Private Sub sliderCalibracionBlanco_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        PWMColorAdj.Value = Math.Round(sliderCalibracionBlanco.Value) / 10
        Me.TonoWhite.Background = New Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(sliderCalibracionBlanco.Value / 3.9215, sliderCalibracionBlanco.Value / 3.9215, sliderCalibracionBlanco.Value / 3.9215))
        Thread.Sleep(100)
        ThreadRunning = False
    End Sub

    ''' <summary>
    ''' Ends dragging the same way, but as the preview event it runs before the slider itself
    ''' handles the button release.
    ''' </summary>
    Private Sub sliderCalibracionBlanco_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles sliderCalibracionBlanco.PreviewMouseLeftButtonUp
        PWMColorAdj.Value = Math.Round(sliderCalibracionBlanco.Value) / 10
        Me.TonoWhite.Background = New Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(sliderCalibracionBlanco.Value / 3.9215, sliderCalibracionBlanco.Value / 3.9215, sliderCalibracionBlanco.Value / 3.9215))
        PWMColorAdj.Value = Math.Round(sliderCalibracionBlanco.Value) / 10
        Me.TonoWhite.Background = New Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(sliderCalibracionBlanco.Value / 3.9215, sliderCalibracionBlanco.Value / 3.9215, sliderCalibracionBlanco.Value / 3.9215))
        Thread.Sleep(100)
        ThreadRunning = False
    End Sub

    Private Sub TimePickerRGB_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles TimePickerRGB.ValueChanged
        Dim Seconds As Integer
        If Not TimePickerRGB.Value.HasValue Then
            TimePickerRGB.Value = CDate(LastTimeCaption)
        End If
        ' Seconds holds whole seconds: a tick is 100 ns, so 10,000,000 ticks
        ' make one second.
        Seconds = CInt(TimePickerRGB.Value.Value.Ticks / 10000000)
        ' A negative shift moves the point earlier, and its size is limited. For example, at 100 s
        ' with the previous point at Decimas 400 (40 s), Seconds becomes 100 − 41 = 59, so a shift
        ' of −70 is clamped to −59.
        If SegundosAdesplazar.Value < 0 Then
            ' Indices 1–254 and 256–511 are bounded by the previous point plus one second; any
            ' other index is bounded only by time zero.
            If (mPointIndex > 0 And mPointIndex < 255) Or ((mPointIndex > 255 And mPointIndex < 512)) Then
                Dim PointSeconds As Integer = CInt(pwmChannel.Points(mPointIndex - 1).Decimas / 10)
                If Seconds = 0 Then
                    SegundosAdesplazar.Value = 0
                Else
                    Seconds = Seconds - (PointSeconds + 1)
                    If (SegundosAdesplazar.Value * -1) > Seconds Then
                        SegundosAdesplazar.Value = Seconds * -1
                    End If
                End If
            Else
                If Seconds = 0 Then
                    SegundosAdesplazar.Value = 0
                Else
                    If (SegundosAdesplazar.Value * -1) > Seconds Then
                        SegundosAdesplazar.Value = (Seconds * -1)
                    End If
                End If
            End If

        End If


    End Sub
    ''' <summary>
    ''' Assigning the Date to a String stores it in current-culture text form.
    ''' </summary>
    Private Sub TimePickerRGB_Spinned(ByVal sender As Object, ByVal e As Xceed.Wpf.Toolkit.SpinEventArgs) Handles TimePickerRGB.Spinned
        LastTimeCaption = TimePickerRGB.Value.Value
    End Sub
    ''' <summary>
    ''' Converts the readout back to slider units, for example 12.8 to 128.
    ''' </summary>
    Private Sub PWMColorAdj_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles PWMColorAdj.ValueChanged
        sliderCalibracionBlanco.Value = PWMColorAdj.Value * 10
    End Sub

    ''' <summary>
    ''' Repeats the clamp when the shift itself changes; a clamped assignment raises this event
    ''' again, and that pass finds the value within bounds.
    ''' </summary>
    Private Sub SegundosAdesplazar_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles SegundosAdesplazar.ValueChanged
        Dim Seconds As Integer
        Seconds = CInt(TimePickerRGB.Value.Value.Ticks / 10000000)
        If SegundosAdesplazar.Value < 0 Then
            If (mPointIndex > 0 And mPointIndex < 255) Or ((mPointIndex > 255 And mPointIndex < 512)) Then
                Dim PointSeconds As Integer = CInt(pwmChannel.Points(mPointIndex - 1).Decimas / 10)
                If Seconds = 0 Then
                    SegundosAdesplazar.Value = 0
                Else
                    Seconds = Seconds - (PointSeconds + 1)
                    If (SegundosAdesplazar.Value * -1) > Seconds Then
                        SegundosAdesplazar.Value = Seconds * -1
                    End If
                End If
            Else
                If Seconds = 0 Then
                    SegundosAdesplazar.Value = 0
                Else
                    If (SegundosAdesplazar.Value * -1) > Seconds Then
                        SegundosAdesplazar.Value = (Seconds * -1)
                    End If
                End If
            End If

        End If
    End Sub

    Private Sub Window_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ThreadRunning = False
        ' A send the worker has already queued is then skipped, so it cannot follow the clear.
        IsWindowLoaded = False
        If mComms.ConnectionState Then
            mComms.SendClear()
        End If
    End Sub

    ''' <summary>
    ''' Sets the loaded flag before sending, then blocks the UI thread for 500 ms and sends the
    ''' initial level with the same channel and type choice as the worker.
    ''' </summary>
    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        IsWindowLoaded = True
        If mComms.ConnectionState Then
            Thread.Sleep(500)
            If checkBox.IsChecked Then
                If mIsHDLRChannelType Then
                    mComms.SendColorHDLR_NC(mChannel, sliderCalibracionBlanco.Value)
                Else
                    mComms.SendColorDMX_NC(mChannel - 256, sliderCalibracionBlanco.Value / 3.9215)
                End If
            Else
                If mIsHDLRChannelType Then
                    mComms.SendColorHDLR(mChannel, sliderCalibracionBlanco.Value)
                Else
                    mComms.SendColorDMX(mChannel - 256, sliderCalibracionBlanco.Value / 3.9215)
                End If
            End If
        End If
    End Sub

    Private Sub checkBox_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles checkBox.Checked

    End Sub

    ''' <summary>
    ''' Clears the flag again, in case closing completed without the Closing handler doing so.
    ''' </summary>
    Private Sub Window_Closed(sender As Object, e As EventArgs)
        ThreadRunning = False
    End Sub

    ''' <summary>
    ''' Converts "h:m:s:t" text into tenths of a second, and empty text gives 0. For example,
    ''' "12:30:05:7" gives 12·36000 + 30·600 + 5·10 + 7 = 450057. Missing or empty fields count as
    ''' 0.
    ''' </summary>
    Function str2Tenths(ByVal time As String) As Long
        If time = "" Then
            Return 0
        End If
        Dim times As String() = time.Split(":")
        Dim hur, mins, segs, tenth As Integer
        If times.Length > 0 Then
            hur = CInt(times(0))
        Else
            hur = 0
        End If
        If times.Length > 1 Then
            If times(1) <> "" Then
                mins = CInt(times(1))
            Else
                mins = 0
            End If
        End If
        If times.Length > 2 Then
            If times(2) <> "" Then
                segs = CInt(times(2))
            Else
                segs = 0
            End If
        End If
        If times.Length > 3 Then
            If times(3) <> "" Then
                tenth = CInt(times(3))
            Else
                tenth = 0
            End If
        End If
        Return hur * 36000 + mins * 600 + segs * 10 + tenth
    End Function

    ''' <summary>
    ''' Sends when the checkbox is clicked, using the same channel and type choice as the worker
    ''' when unchecked, and the point's time as read from Hour in tenths when checked.
    ''' </summary>
    Private Sub checkBox_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles checkBox.Click
        If sendClear Then
            If mComms.ConnectionState And checkBox.IsChecked Then
                ' When checked, it sends every output of the program as it stands at this point's
                ' time; otherwise, while connected, it sends only this channel.
                mComms.SendAllCurrentColors(mProg, str2Tenths(Hour), -1, -1)
            ElseIf mComms.ConnectionState Then
                If mIsHDLRChannelType Then
                    mComms.SendColorHDLR(mChannel, sliderCalibracionBlanco.Value)
                Else
                    mComms.SendColorDMX(mChannel - 256, sliderCalibracionBlanco.Value / 3.9215)
                End If
            End If
        End If
    End Sub
End Class
