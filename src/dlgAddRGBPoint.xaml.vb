' Dialog for adding, editing or deleting one color point on an RGB channel: a color, three
' calibration values, a time with tenths, notes and a seconds shift, which the caller reads back
' through the properties once ShowDialog returns True. While connected, changing the color starts
' a worker thread that keeps marshalling to the UI thread and sending the picker's color on
' mChannel until ThreadRunning is cleared by mouse release, the stop button, the Add or Delete
' buttons, or closing. mComms is read in Loaded, Closing and every color change, so SetComms must
' be called before the window is shown. SetChannel, SetPointIndex, rgbChannel and setProgram feed
' the sends, the shift limit and the all-colors send.
Imports System.Threading
Imports Xceed.Wpf.Toolkit
Imports CSCore
Imports System.Media
Imports System.Threading.Thread
Public Class dlgAddRGBPoint
    Private mComms As TcpComunications
    Private mDelete As Boolean
    ''' <summary>
    ''' Time restored into TimePickerRGB when its value is cleared; refreshed on each spin.
    ''' </summary>
    Private LastTimeCaption As String = "00:00:00"
    Private mChannel As Integer
    Private mRGBChannel As cRGBChannel
    ''' <summary>
    ''' Index of the edited point in rgbChannel.Points; the point before it sets the lower bound on
    ''' a negative shift.
    ''' </summary>
    Private mPointIndex As Integer
    Private UpdateColor As Threading.Thread
    ''' <summary>
    ''' Loop condition of mUpdateColor; clearing it from the UI thread ends the loop after its
    ''' current pass.
    ''' </summary>
    Private ThreadRunning As Boolean = False
    ''' <summary>
    ''' Stays False until Loaded, so colors set through RGBColor before the window appears neither
    ''' start the worker nor send anything.
    ''' </summary>
    Private IsWindowLoaded As Boolean = False
    ''' <summary>
    ''' checkBox_Click acts only while this is True; it is set True in the constructor and is not
    ''' changed anywhere else in this class.
    ''' </summary>
    Private sendClear As Boolean = False
    Private mProg As cProgram
    Public Sub New()

        ' Esta llamada es exigida por el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        sendClear = True ' Avoid sendClear triggering programatically.
    End Sub
    Public Sub setProgram(mProgram As Object)
        mProg = mProgram
    End Sub
    Public Sub SetChannel(Channel As Integer)
        mChannel = Channel
    End Sub

    Public Sub SetComms(Comms As TcpComunications)
        mComms = Comms
    End Sub
    ''' <summary>
    ''' Stops the worker before closing so no color is sent after the clear that Window_Closing
    ''' issues.
    ''' </summary>
    Private Sub cmdAdd_Click() Handles cmdAdd.Click
        If ThreadRunning Then
            UpdateColor.Abort()
            ThreadRunning = False
        End If

        ' Setting DialogResult on a modal window closes it and makes ShowDialog return True;
        ' Delete keeps whatever value it already has.
        Me.DialogResult = True
        Me.Close()

    End Sub
    Public Sub SetPointIndex(Index As Integer)
        mPointIndex = Index
    End Sub


    Public Property rgbChannel As cRGBChannel
        Get
            Return mRGBChannel
        End Get
        Set(value As cRGBChannel)
            mRGBChannel = value
        End Set
    End Property
    '''''    PROPERTIES 
    Public Property RGBColor As Byte()
        Get
            ' Reads SelectedColor.Value, so a color must be selected; R, G and B are returned in
            ' that order. The setter needs at least three elements.
            Dim result(2) As Byte
            result(0) = ColorPicker.SelectedColor.Value.R
            result(1) = ColorPicker.SelectedColor.Value.G
            result(2) = ColorPicker.SelectedColor.Value.B
            Return result
        End Get
        Set(value As Byte())
            ColorPicker.SelectedColor = System.Windows.Media.Color.FromRgb(value(0), value(1), value(2))
        End Set
    End Property

    ''' <summary>
    ''' Math.Round uses banker's rounding here, so a slider value of 2.5 reads back as 2 and 3.5 as
    ''' 4.
    ''' </summary>
    Public Property RGBAdjustRojo As Integer
        Get
            Return Math.Round(sliderCalibracionRojo.Value)
        End Get
        Set(value As Integer)
            sliderCalibracionRojo.Value = value
        End Set
    End Property
    Public Property RGBAdjustVerde As Integer
        Get
            Return Math.Round(sliderCalibracionVerde.Value)
        End Get
        Set(value As Integer)
            sliderCalibracionVerde.Value = value
        End Set
    End Property
    Public Property RGBAdjustAzul As Integer
        Get
            Return Math.Round(sliderCalibracionAzul.Value)
        End Get
        Set(value As Integer)
            sliderCalibracionAzul.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Format is the time as HH:mm:ss, a colon, then one tenths digit, e.g. "00:01:30:5". The
    ''' setter reads the first 8 characters as the time and the character at index 9 as the tenths.
    ''' It expects that layout.
    ''' </summary>
    Public Property Hour As String
        Get
            Return TimePickerRGB.Value.Value.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & ":" & TimePickerDS.Value.ToString
        End Get
        Set(value As String)
            ' The setter needs the full "HH:mm:ss:t" layout; a shorter string makes Substring
            ' throw.
            TimePickerRGB.Value = CType(value.Substring(0, 8), Date)
            TimePickerDS.Value = CType(value.Substring(9, 1), Byte)
        End Set
    End Property
    Public Property Notes As String
        Get
            Return txtNotes.Text
        End Get
        Set(value As String)
            txtNotes.Text = value
        End Set
    End Property
    Public Property Delete As Boolean
        Get
            Return mDelete
        End Get
        Set(value As Boolean)
            mDelete = value
        End Set
    End Property
    ''' <summary>
    ''' Switches the dialog to edit mode: shows Delete, relabels the confirm button and title, and
    ''' resets mDelete so a dialog object that is reused starts in the not-deleted state.
    ''' </summary>
    Public Sub setModeUpdate()
        cmdDelete.Visibility = System.Windows.Visibility.Visible

        cmdAdd.Content = lang.rm.GetString("dlgAddRGBPoint_BtnModify") ' "Modificar"
        Me.Title = lang.rm.GetString("dlgAddRGBPoint_Title2") ' "Modificar punto de color"
        mDelete = False
    End Sub

    Private Sub cmdDelete_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles cmdDelete.Click
        If ThreadRunning Then
            UpdateColor.Abort()
            ThreadRunning = False
        End If

        ' The caller tells delete apart from modify by reading Delete after ShowDialog returns
        ' True.
        mDelete = True
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub ColorPicker_SelectedColorChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Nullable(Of System.Windows.Media.Color))) Handles ColorPicker.SelectedColorChanged

        lblRed.Content = lang.rm.GetString("dlgAddRGBPoint_RedColor") & ": " & Math.Round(ColorPicker.SelectedColor.Value.R) ' "Rojo"
        lblGreen.Content = lang.rm.GetString("dlgAddRGBPoint_GreenColor") & ": " & Math.Round(ColorPicker.SelectedColor.Value.G) ' "Verde"
        lblBlue.Content = lang.rm.GetString("dlgAddRGBPoint_BlueColor") & ": " & Math.Round(ColorPicker.SelectedColor.Value.B) ' "Azul"
        ' The worker starts only when connected, loaded and not already running, so a burst of
        ' color changes shares one thread.
        If mComms.ConnectionState Then
            If ThreadRunning = False And IsWindowLoaded Then
                ThreadRunning = True
                UpdateColor = New Thread(Sub() mUpdateColor())
                UpdateColor.Start()

            End If
        End If
    End Sub
    Private Sub ColorPicker_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ColorPicker.PreviewMouseLeftButtonUp
        lblRed.Content = lang.rm.GetString("dlgAddRGBPoint_RedColor") & ": " & Math.Round(ColorPicker.SelectedColor.Value.R) ' "Rojo"
        lblGreen.Content = lang.rm.GetString("dlgAddRGBPoint_GreenColor") & ": " & Math.Round(ColorPicker.SelectedColor.Value.G) ' "Verde"
        lblBlue.Content = lang.rm.GetString("dlgAddRGBPoint_BlueColor") & ": " & Math.Round(ColorPicker.SelectedColor.Value.B) '"Azul"
        If mComms.ConnectionState Then
            ' Blocks the UI thread for 100 ms before clearing the flag; the worker's
            ' Dispatcher.Invoke cannot run during that wait.
            System.Threading.Thread.Sleep(100)
            ThreadRunning = False
        End If
    End Sub
    ''' <summary>
    ''' Runs on the worker thread. Each pass blocks on Dispatcher.Invoke, so control reads and sends
    ''' happen on the UI thread, and there is no delay between passes. The checkbox chooses
    ''' SendColorRGB_NC, marked as skipping confirmation, or SendColorRGB.
    ''' </summary>
    Private Sub mUpdateColor()
        Do While (ThreadRunning)
            Me.Dispatcher.Invoke(Sub()
                                     If (mComms.ConnectionState And IsWindowLoaded) Then
                                         If checkBox.IsChecked Then 'True NO APLICA CONFIRMACION
                                             mComms.SendColorRGB_NC(mChannel, Convert.ToByte(ColorPicker.SelectedColor.Value.R), Convert.ToByte(ColorPicker.SelectedColor.Value.G), Convert.ToByte(ColorPicker.SelectedColor.Value.B))
                                         Else
                                             mComms.SendColorRGB(mChannel, Convert.ToByte(ColorPicker.SelectedColor.Value.R), Convert.ToByte(ColorPicker.SelectedColor.Value.G), Convert.ToByte(ColorPicker.SelectedColor.Value.B))
                                         End If
                                     End If
                                 End Sub)
        Loop
        ThreadRunning = False
    End Sub
    ''' <summary>
    ''' Stops the live color stream without closing the dialog.
    ''' </summary>
    Private Sub button_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles button.Click
        If ThreadRunning Then
            ThreadRunning = False
        End If
    End Sub
    Private Sub sliderCalibracionRojo_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles sliderCalibracionRojo.ValueChanged

        ' The slider and its numeric box update each other; the loop ends because WPF raises
        ' ValueChanged only when the value actually changes. For example, 12.6 becomes 13 in the
        ' box, the box sets the slider to 13, and the slider then writes 13 back to the box, which
        ' is unchanged.
        AdjRED.Value = CType(Math.Round(sliderCalibracionRojo.Value).ToString, Decimal)
    End Sub

    Private Sub sliderCalibracionVerde_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles sliderCalibracionVerde.ValueChanged

        AdjGREEN.Value = CType(Math.Round(sliderCalibracionVerde.Value).ToString, Decimal)
    End Sub

    Private Sub sliderCalibracionAzul_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles sliderCalibracionAzul.ValueChanged

        AdjBLUE.Value = CType(Math.Round(sliderCalibracionAzul.Value).ToString, Decimal)
    End Sub

    Private Sub TimePickerRGB_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles TimePickerRGB.ValueChanged

        ' A cleared picker is refilled from LastTimeCaption so that Value.Value below has a value.
        If TimePickerRGB.Value.HasValue Then
        Else
            TimePickerRGB.Value = CType(LastTimeCaption, Date)
        End If
        ' Ticks divided by 10,000,000 gives whole seconds. A time of 00:01:30 on the minimum date
        ' is 900,000,000 ticks, which gives 90.
        Dim tiempo As Integer = (TimePickerRGB.Value.Value.Ticks / 10000000)
        ' Clamps a negative shift so the point cannot move to or before the previous point's time.
        ' For example, a point at 90 s whose previous point has Decimas 600 (60) can shift at most
        ' 90 - 61 = 29, so -40 becomes -29.
        If (SegundosAdesplazar.Value < 0) Then
            ' Indexes 0 and 255, and those of 512 or more, take the else branch, where only time
            ' zero is the bound.
            If (mPointIndex > 0 And mPointIndex < 255) Or (mPointIndex > 255 And mPointIndex < 512) Then
                Dim tiempoPrevio As Integer = rgbChannel.Points(mPointIndex - 1).Decimas / 10
                If tiempo = 0 Then

                    ' A point at time zero cannot move earlier, so any negative shift is reset to
                    ' zero.
                    SegundosAdesplazar.Value = 0
                Else
                    tiempo = tiempo - (tiempoPrevio + 1)
                    If (SegundosAdesplazar.Value * -1 > tiempo) Then
                        SegundosAdesplazar.Value = tiempo * -1
                    End If
                End If
            Else
                ' A point with no previous-point check can shift back to zero at most: at 90 s, a
                ' shift of -120 becomes -90.
                If tiempo = 0 Then

                    SegundosAdesplazar.Value = 0
                Else
                    If (SegundosAdesplazar.Value * -1 > tiempo) Then
                        SegundosAdesplazar.Value = tiempo * -1
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub TimePickerRGB_Spinned(sender As Object, e As Xceed.Wpf.Toolkit.SpinEventArgs) Handles TimePickerRGB.Spinned
        ' Remembers the spun-to time as the fallback for a later clear.
        LastTimeCaption = TimePickerRGB.Value.Value
    End Sub

    Private Sub AdjRED_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles AdjRED.ValueChanged

        ' The reverse path of the slider-to-box sync for red; the other two channels work the same
        ' way.
        sliderCalibracionRojo.Value = AdjRED.Value
    End Sub

    Private Sub AdjBLUE_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles AdjBLUE.ValueChanged

        sliderCalibracionAzul.Value = AdjBLUE.Value
    End Sub

    Private Sub AdjGREEN_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles AdjGREEN.ValueChanged

        sliderCalibracionVerde.Value = AdjGREEN.Value
    End Sub

    ''' <summary>
    ''' Applies the same clamp as TimePickerRGB_ValueChanged when the shift itself changes; writing
    ''' a clamped value raises this handler again, and the second pass leaves that value unchanged.
    ''' </summary>
    Private Sub SegundosAdesplazar_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles SegundosAdesplazar.ValueChanged

        Dim tiempo As Integer = (TimePickerRGB.Value.Value.Ticks / 10000000)
        If (SegundosAdesplazar.Value < 0) Then
            If (mPointIndex > 0 And mPointIndex < 255) Or (mPointIndex > 255 And mPointIndex < 512) Then
                Dim tiempoPrevio As Integer = rgbChannel.Points(mPointIndex - 1).Decimas / 10
                If tiempo = 0 Then

                    SegundosAdesplazar.Value = 0
                Else
                    tiempo = tiempo - (tiempoPrevio + 1)
                    If (SegundosAdesplazar.Value * -1 > tiempo) Then
                        SegundosAdesplazar.Value = tiempo * -1
                    End If
                End If
            Else
                If tiempo = 0 Then

                    SegundosAdesplazar.Value = 0
                Else
                    If (SegundosAdesplazar.Value * -1 > tiempo) Then
                        SegundosAdesplazar.Value = tiempo * -1
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stops the worker and, while connected, sends a clear so the channel does not keep showing
    ''' the preview color.
    ''' </summary>
    Private Sub Window_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs)
        ThreadRunning = False
        ' A send the worker has already queued is then skipped, so it cannot follow the clear.
        IsWindowLoaded = False
        If (mComms.ConnectionState) Then
            mComms.SendClear()
        End If
    End Sub

    ''' <summary>
    ''' Sends the starting color once as soon as the window appears, so the device matches the
    ''' picker before any edit.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As System.Windows.RoutedEventArgs)
        IsWindowLoaded = True


        If (mComms.ConnectionState) Then
            If (mComms.ConnectionState) Then
                If checkBox.IsChecked Then 'True NO APLICA CONFIRMACION
                    mComms.SendColorRGB_NC(mChannel, Convert.ToByte(ColorPicker.SelectedColor.Value.R), Convert.ToByte(ColorPicker.SelectedColor.Value.G), Convert.ToByte(ColorPicker.SelectedColor.Value.B))
                Else
                    mComms.SendColorRGB(mChannel, Convert.ToByte(ColorPicker.SelectedColor.Value.R), Convert.ToByte(ColorPicker.SelectedColor.Value.G), Convert.ToByte(ColorPicker.SelectedColor.Value.B))
                End If
            End If
        End If


    End Sub

    Private Sub checkBox_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles checkBox.Checked

    End Sub

    ''' <summary>
    ''' Clears the loop flag again in case the worker was restarted after Closing.
    ''' </summary>
    Private Sub Window_Closed(sender As Object, e As System.EventArgs)
        ThreadRunning = False
    End Sub


    Private Sub ColorPicker_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ColorPicker.MouseDoubleClick

    End Sub

    Private Sub checkBox_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles checkBox.Click
        ' Because sendClear is set in the constructor, every click reaches the checks below.
        If (sendClear) Then ' No need to send test commands on dialog open
            If (checkBox.IsChecked And mComms.ConnectionState) Then
                ' When checked, sends every current color of the program at this dialog's time, in
                ' tenths. Otherwise, while connected, sends only this channel's color, with confirmation.
                mComms.SendAllCurrentColors(mProg, mFuncs.str2Tenths(Me.Hour), -1, -1)
            ElseIf (mComms.ConnectionState) Then
                mComms.SendColorRGB(mChannel, Convert.ToByte(ColorPicker.SelectedColor.Value.R), Convert.ToByte(ColorPicker.SelectedColor.Value.G), Convert.ToByte(ColorPicker.SelectedColor.Value.B))
            End If
        End If
    End Sub
End Class
