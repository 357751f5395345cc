' Dialog for editing one timed RGBW point of a channel, holding a color picker, a white slider,
' sliders for the per-color minimums, a time with tenths, a shift in seconds and notes. The caller
' wires it with SetComms, SetChannel, SetPointIndex, rgbwChannel and setProgram, fills the
' properties and shows it. On a true DialogResult the caller reads the properties back and checks
' Delete to tell a removal from a save. While the window is loaded and connected, dragging the
' color or white control starts a worker that keeps sending the current color through the UI
' dispatcher until the drag ends, another control stops it or the window closes, where a clear is
' sent.
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Threading
Imports System.ComponentModel
Imports System.Windows

Public Class dlgAddRGBWPoint

    ''' <summary>
    ''' Connection to the controller; it must be set through SetComms before the window loads or any
    ''' color value changes, because those handlers read its ConnectionState.
    ''' </summary>
    Private mComms As TcpComunications
    Private mDelete As Boolean
    ''' <summary>
    ''' Time text saved after each spin of the time picker; a cleared picker is restored from it, so
    ''' before any spin it restores midnight.
    ''' </summary>
    Dim LastTimeCaption As String = "00:00:00"
    Private mChannel As Integer
    Private mRGBWChannel As cRGBWChannel
    ''' <summary>
    ''' Position of this point in the channel's point list; the time-shift caps read the point just
    ''' before it.
    ''' </summary>
    Private mPointIndex As Integer
    Private UpdateColor As Thread
    ''' <summary>
    ''' Shared by the UI thread and the worker: set when a live preview starts, and cleared by
    ''' mouse-up, the button, delete or closing so the worker's loop ends.
    ''' </summary>
    Private ThreadRunning As Boolean = False
    ''' <summary>
    ''' Set on load and cleared on closing; preview sends happen only while it is true.
    ''' </summary>
    Private IsWindowLoaded As Boolean = False
    ''' <summary>
    ''' Set once by the constructor and read by checkBox_Click.
    ''' </summary>
    Private sendClear As Boolean = False
    Private mProg As cProgram
    ''' <summary>
    ''' Program passed on to SendAllCurrentColors when the check box is clicked.
    ''' </summary>
    Sub setProgram(ByVal mProgram As Object)
        mProg = mProgram
    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        TonoWhite.Background = New SolidColorBrush(Color.FromRgb(0, 0, 0))
        ' Both white swatches start black; of the two, only TonoWhite is later repainted from the
        ' white value.
        TonoWhiteFondo.Background = New SolidColorBrush(Color.FromRgb(0, 0, 0))
        sendClear = True

    End Sub

    Sub SetChannel(ByVal Channel As Integer)
        mChannel = Channel
    End Sub

    Sub SetComms(ByVal Comms As TcpComunications)
        'Set the element that allows to send and recive data from the controller
        mComms = Comms
    End Sub

    ''' <summary>
    ''' A true DialogResult tells the caller to read the edited values; mDelete keeps its value,
    ''' false by default or after setModeUpdate.
    ''' </summary>
    Private Sub cmdAdd_Click() Handles cmdAdd.Click
        'Button to add a new point
        Me.DialogResult = True
        Me.Close()

    End Sub

    Sub SetPointIndex(ByVal Index As Integer)
        'Get index of points to add 
        mPointIndex = Index
    End Sub

    Public Property rgbwChannel() As cRGBWChannel
        Get
            Return mRGBWChannel
        End Get
        Set(ByVal value As cRGBWChannel)
            'Add the RGB channel to set or get information from it
            mRGBWChannel = value
        End Set
    End Property

    Public Property RGBWColor() As Decimal()
        Get

            ' Four entries: red, green and blue from the picker (0-255), then white as the rounded
            ' slider value over 10, so a slider at 537.4 gives 53.7.
            Dim mColor(3) As Decimal
            mColor(0) = ColorPicker.SelectedColor.Value.R
            mColor(1) = ColorPicker.SelectedColor.Value.G
            mColor(2) = ColorPicker.SelectedColor.Value.B
            mColor(3) = Math.Round(sliderCalibracionBlanco.Value) / 10
            Return mColor

        End Get
        Set(ByVal value As Decimal())
            ' The first three entries must fit in a byte or Convert.ToByte throws. This raises
            ' SelectedColorChanged, which reads mComms, so SetComms must come first.
            ColorPicker.SelectedColor = Color.FromRgb(Convert.ToByte(value(0)), Convert.ToByte(value(1)), Convert.ToByte(value(2)))
            ' A fourth entry is optional and is scaled by 10 back to slider units, so 53.7 sets
            ' the slider to 537.
            If value.Length >= 4 Then
                'Set the value acording the  user want
                lblWhite.Content = ": " & (value(3) * 10).ToString & "%"
                sliderCalibracionBlanco.Value = value(3) * 10
                ' Swatch gray level is the slider value divided by 3.9215, so 537 gives about 137.
                TonoWhite.Background = New SolidColorBrush(Color.FromRgb((value(3) * 10 / 3.9215), (value(3) * 10 / 3.9215), (value(3) * 10 / 3.9215)))
            End If


        End Set
    End Property

    ''' <summary>
    ''' Getters round the slider to a whole number; setters pass the value straight to the slider,
    ''' whose ValueChanged updates the matching numeric box.
    ''' </summary>
    Public Property RGBWAdjustRojo() As Integer
        Get
            Return Math.Round(sliderCalibracionRojo.Value)

        End Get
        Set(ByVal value As Integer)
            'set value of minimum red colo value
            sliderCalibracionRojo.Value = value
        End Set
    End Property

    Public Property RGBWAdjustVerde() As Integer
        Get
            Return Math.Round(sliderCalibracionVerde.Value)
        End Get
        Set(ByVal value As Integer)
            'set value of minimum green color value
            sliderCalibracionVerde.Value = value
        End Set
    End Property

    Public Property RGBWAdjustAzul() As Integer
        Get
            Return Math.Round(sliderCalibracionAzul.Value)
        End Get
        Set(ByVal value As Integer)
            'set value of minimum blue color value
            sliderCalibracionAzul.Value = value
        End Set
    End Property

    Public Property Hour() As String
        Get
            ' Text is HH:mm:ss, a colon, then the tenths digit, as in 12:30:05:7; the invariant
            ' culture keeps the 24-hour form and colons under any locale.
            Return TimePickerRGBW.Value.Value.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & ":" & (TimePickerDS.Value).ToString
        End Get
        Set(ByVal value As String)
            'Get hour of the point to add
            TimePickerRGBW.Value = CDate(value.Substring(0, 8))
            ' The setter expects that same layout: characters 0-7 are parsed as the time and
            ' character 9 as the tenths, so a string shorter than ten characters throws.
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

    ''' <summary>
    ''' Read by the caller after a true DialogResult to tell a removal from a save.
    ''' </summary>
    Public Property Delete() As Boolean
        Get
            Return mDelete
        End Get
        Set(ByVal val As Boolean)
            'Set the delete option
            mDelete = val
        End Set
    End Property

    ''' <summary>
    ''' Used when editing an existing point: shows the delete button and resets the delete flag.
    ''' </summary>
    Public Sub setModeUpdate()
        'Set the execute mode to update parameters
        cmdDelete.Visibility = Visibility.Visible
        mDelete = False
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdDelete.Click
        'Delete a RGBW loaded point
        mDelete = True
        ' Stops any running preview before the dialog closes.
        If ThreadRunning = True Then ThreadRunning = False
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub ColorPicker_SelectedColorChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles ColorPicker.SelectedColorChanged
        lblRed.Content = lang.rm.GetString("dlgAddRGBPoint_RedColor") & ": " & Math.Round(ColorPicker.SelectedColor.Value.R)
        lblGreen.Content = lang.rm.GetString("dlgAddRGBPoint_GreenColor") & ": " & Math.Round(ColorPicker.SelectedColor.Value.G)
        lblBlue.Content = lang.rm.GetString("dlgAddRGBPoint_BlueColor") & ": " & Math.Round(ColorPicker.SelectedColor.Value.B)
        ' If connected and loaded, starts one preview worker; the ThreadRunning check keeps
        ' further changes during the same drag from starting a second thread.
        If mComms.ConnectionState = True Then
            If ThreadRunning = False And IsWindowLoaded = True Then
                ThreadRunning = True
                UpdateColor = New Thread(Sub() mUpdateColor())
                UpdateColor.Start()
            End If


        End If
    End Sub

    Private Sub ColorPicker_PreviewMouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ColorPicker.PreviewMouseLeftButtonUp
        lblRed.Content = lang.rm.GetString("dlgAddRGBPoint_RedColor") & ": " & Math.Round(ColorPicker.SelectedColor.Value.R)
        lblGreen.Content = lang.rm.GetString("dlgAddRGBPoint_GreenColor") & ": " & Math.Round(ColorPicker.SelectedColor.Value.G)
        lblBlue.Content = lang.rm.GetString("dlgAddRGBPoint_BlueColor") & ": " & Math.Round(ColorPicker.SelectedColor.Value.B)
        ' Ends the drag's preview: after a 100 ms pause on the UI thread the flag is cleared, and
        ' the worker leaves its loop after its current pass.
        If mComms.ConnectionState = True Then
            Thread.Sleep(100)
            ThreadRunning = False
        End If
    End Sub

    Private Sub button_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles button.Click
        ' This button only stops a running preview.
        If ThreadRunning = True Then ThreadRunning = False
    End Sub

    ''' <summary>
    ''' Slider and numeric box update each other; the loop stops because assigning an equal value
    ''' raises no further change.
    ''' </summary>
    Private Sub sliderCalibracionRojo_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles sliderCalibracionRojo.ValueChanged
        'Get minimum red value to show
        AdjRED.Value = CDec(Math.Round(sliderCalibracionRojo.Value).ToString)
    End Sub

    Private Sub sliderCalibracionVerde_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles sliderCalibracionVerde.ValueChanged
        'Get minimum green value to show
        AdjGREEN.Value = CDec(Math.Round(sliderCalibracionVerde.Value).ToString)
    End Sub

    Private Sub sliderCalibracionAzul_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles sliderCalibracionAzul.ValueChanged
        'Get minimum blue value to show
        AdjBLUE.Value = CDec(Math.Round(sliderCalibracionAzul.Value).ToString)
    End Sub

    Private Sub sliderCalibracionBlanco_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles sliderCalibracionBlanco.ValueChanged
        'Set the value of the slider acording the user want
        lblWhite.Content = lang.rm.GetString("dlgAddRGBWPoint_WhiteColor") & ": " & (Math.Round(sliderCalibracionBlanco.Value) / 10).ToString & "%"
        TonoWhite.Background = New SolidColorBrush(Color.FromRgb((Math.Round(sliderCalibracionBlanco.Value / 3.9215)), (Math.Round(sliderCalibracionBlanco.Value / 3.9215)), (Math.Round(sliderCalibracionBlanco.Value / 3.9215))))
        WhiteColorAdj.Value = CDec(Math.Round(sliderCalibracionBlanco.Value) / 10)
        ' Starts a preview worker under the same conditions as a color change.
        If mComms.ConnectionState = True Then
            If ThreadRunning = False And IsWindowLoaded = True Then
                ThreadRunning = True
                UpdateColor = New Thread(Sub() mUpdateColor())
                UpdateColor.Start()
            End If


        End If

    End Sub

    Private Sub sliderCalibracionBlanco_PreviewMouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles sliderCalibracionBlanco.PreviewMouseLeftButtonUp
        lblWhite.Content = lang.rm.GetString("dlgAddRGBWPoint_WhiteColor") & ": " & (Math.Round(sliderCalibracionBlanco.Value) / 10).ToString & "%"
        TonoWhite.Background = New SolidColorBrush(Color.FromRgb((Math.Round(sliderCalibracionBlanco.Value / 3.9215)), (Math.Round(sliderCalibracionBlanco.Value / 3.9215)), (Math.Round(sliderCalibracionBlanco.Value / 3.9215))))
        WhiteColorAdj.Value = CDec(Math.Round(sliderCalibracionBlanco.Value) / 10)
        ' Same end-of-drag handling as the color picker's mouse-up.
        If mComms.ConnectionState = True Then
            Thread.Sleep(100)
            ThreadRunning = False
        End If
    End Sub

    Private Sub TimePickerRGBW_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Object)) Handles TimePickerRGBW.ValueChanged
        ' A cleared picker is refilled from LastTimeCaption, which raises this event again with a
        ' value.
        If TimePickerRGBW.Value.HasValue = False Then TimePickerRGBW.Value = CDate(LastTimeCaption)
        ' Seconds come from the tick count at 10,000,000 ticks per second, with the Double result
        ' rounded into an Integer.
        Dim SecondsForTime As Integer = TimePickerRGBW.Value.Value.Ticks / 10000000.0
        ' Only a negative shift is checked; its size is capped so the shifted time stays valid.
        If SegundosAdesplazar.Value < 0 Then
            Dim PointSeconds As Integer
            ' Indexes 1-254 and 256-511 are capped to one second after the previous point: at 100
            ' s with the previous point at 600 tenths (60 s) the cap is 39, so a shift of -50
            ' becomes -39.
            If (mPointIndex > 0 And mPointIndex < 255) Or (mPointIndex > 255 And mPointIndex < 512) Then
                PointSeconds = (Me.rgbwChannel.Points(mPointIndex - 1).Decimas) / 10
                ' At time zero no backward shift is allowed.
                If SecondsForTime = 0 Then
                    SegundosAdesplazar.Value = 0
                Else
                    SecondsForTime -= (PointSeconds + 1)
                    If SegundosAdesplazar.Value * -1 > SecondsForTime Then
                        SegundosAdesplazar.Value = SecondsForTime * -1
                    End If
                End If

            Else
                ' Other indexes, including 0 and 255, are only kept from going below zero: at 30 s
                ' a shift of -45 becomes -30.
                If SecondsForTime = 0 Then
                    SegundosAdesplazar.Value = 0
                Else
                    If SegundosAdesplazar.Value * -1 > SecondsForTime Then
                        SegundosAdesplazar.Value = SecondsForTime * -1
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub TimePickerRGBW_Spinned(ByVal sender As Object, ByVal e As Xceed.Wpf.Toolkit.SpinEventArgs) Handles TimePickerRGBW.Spinned
        ' The Date is stored as text so a cleared picker can later be restored with CDate.
        LastTimeCaption = TimePickerRGBW.Value.Value


    End Sub

    Private Sub AdjRED_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Object)) Handles AdjRED.ValueChanged
        'Get Red value to set on slider
        sliderCalibracionRojo.Value = AdjRED.Value

    End Sub

    Private Sub AdjGREEN_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Object)) Handles AdjGREEN.ValueChanged
        'Get green value to set on slider
        sliderCalibracionVerde.Value = AdjGREEN.Value

    End Sub

    Private Sub AdjBLUE_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Object)) Handles AdjBLUE.ValueChanged
        'Get blue value to set on slider
        sliderCalibracionAzul.Value = AdjBLUE.Value

    End Sub

    ''' <summary>
    ''' The box holds percent and the slider tenths of a percent, hence the factor of 10.
    ''' </summary>
    Private Sub WhiteColorAdj_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Object)) Handles WhiteColorAdj.ValueChanged
        'Get white value to set sliders
        sliderCalibracionBlanco.Value = WhiteColorAdj.Value * 10

    End Sub

    ''' <summary>
    ''' Same cap as in TimePickerRGBW_ValueChanged, applied when the shift itself changes; setting
    ''' the capped value raises this handler again, which then finds it within the cap. rgbwChannel
    ''' must be set before this runs for indexes that read a previous point.
    ''' </summary>
    Private Sub SegundosAdesplazar_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Object)) Handles SegundosAdesplazar.ValueChanged
        Dim SecondsForTime As Integer = TimePickerRGBW.Value.Value.Ticks / 10000000.0
        If SegundosAdesplazar.Value < 0 Then
            Dim PointSeconds As Integer
            If (mPointIndex > 0 And mPointIndex < 255) Or (mPointIndex > 255 And mPointIndex < 512) Then
                PointSeconds = (Me.rgbwChannel.Points(mPointIndex - 1).Decimas) / 10
                If SecondsForTime = 0 Then
                    SegundosAdesplazar.Value = 0
                Else
                    SecondsForTime -= (PointSeconds + 1)
                    If SegundosAdesplazar.Value * -1 > SecondsForTime Then
                        SegundosAdesplazar.Value = SecondsForTime * -1
                    End If
                End If

            Else
                If SecondsForTime = 0 Then
                    SegundosAdesplazar.Value = 0
                Else
                    If SegundosAdesplazar.Value * -1 > SecondsForTime Then
                        SegundosAdesplazar.Value = SecondsForTime * -1
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends the starting color once, because previews only begin after IsWindowLoaded is set. The
    ''' check box picks SendColorRGBW_NC over SendColorRGBW, and white goes out as the rounded
    ''' slider value rather than the percent.
    ''' </summary>
    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        IsWindowLoaded = True
        If mComms.ConnectionState = True Then
            If checkBox.IsChecked = True Then
                mComms.SendColorRGBW_NC(mChannel, ColorPicker.SelectedColor.Value.R, ColorPicker.SelectedColor.Value.G, ColorPicker.SelectedColor.Value.B, Math.Round(sliderCalibracionBlanco.Value))
            Else
                mComms.SendColorRGBW(mChannel, ColorPicker.SelectedColor.Value.R, ColorPicker.SelectedColor.Value.G, ColorPicker.SelectedColor.Value.B, Math.Round(sliderCalibracionBlanco.Value))
            End If

        End If
    End Sub

    ''' <summary>
    ''' Each pass marshals onto the UI thread with a synchronous Invoke, reads the controls there
    ''' and sends them, so sends follow one another back to back until ThreadRunning is cleared.
    ''' </summary>
    Private Sub mUpdateColor()
        While ThreadRunning = True
            Me.Dispatcher.Invoke(New Action(Sub()
                                                If mComms.ConnectionState = True And IsWindowLoaded = True Then
                                                    If checkBox.IsChecked = True Then
                                                        mComms.SendColorRGBW_NC(mChannel, ColorPicker.SelectedColor.Value.R, ColorPicker.SelectedColor.Value.G, ColorPicker.SelectedColor.Value.B, Math.Round(sliderCalibracionBlanco.Value))
                                                    Else
                                                        mComms.SendColorRGBW(mChannel, ColorPicker.SelectedColor.Value.R, ColorPicker.SelectedColor.Value.G, ColorPicker.SelectedColor.Value.B, Math.Round(sliderCalibracionBlanco.Value))
                                                    End If
                                                End If
                                            End Sub))
        End While
        ' Leaves the flag false so the next change can start a fresh worker.
        ThreadRunning = False
    End Sub


    ''' <summary>
    ''' Stops the preview and, if connected, sends a clear to the controller as the dialog closes.
    ''' </summary>
    Private Sub Window_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ThreadRunning = False
        ' A send the worker has already queued is then skipped, so it cannot follow the clear.
        IsWindowLoaded = False
        If mComms.ConnectionState = True Then
            mComms.SendClear()
        End If
    End Sub

    Private Sub checkBox_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles checkBox.Checked

    End Sub

    Private Sub Window_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Clears the flag again after the window has closed.
        ThreadRunning = False
    End Sub

    Private Sub checkBox_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles checkBox.Click
        ' sendClear is set true in the constructor and not changed in the code shown, so only the
        ' connection state decides whether anything is sent.
        If sendClear = True Then
            If mComms.ConnectionState = True And checkBox.IsChecked = True Then
                ' Checked: sends the current colors of the whole program at this point's time,
                ' converted to tenths by str2Tenths; unchecked: sends only this channel's color.
                mComms.SendAllCurrentColors(mProg, mFuncs.str2Tenths(Hour), -1, -1)
            ElseIf mComms.ConnectionState = True Then
                mComms.SendColorRGBW(mChannel, ColorPicker.SelectedColor.Value.R, ColorPicker.SelectedColor.Value.G, ColorPicker.SelectedColor.Value.B, Math.Round(sliderCalibracionBlanco.Value))
            End If
        End If
    End Sub

End Class
