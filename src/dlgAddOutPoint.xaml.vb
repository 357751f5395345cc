' Implements a WPF dialog for adding or editing one output point: a time written as HH:mm:ss plus
' a tenths digit, notes, an ON/OFF state and a delete flag. The caller sets the program, point
' index, connection, channel and outChannel through the setters before showing it, because the
' click and load handlers read mComms, mChannel and outChannel. While the dialog is open, ON/OFF
' changes are sent straight to the device when connected. The checkbox chooses between
' SendColorDMX_NC and SendColorDMX, and closing sends SendClear. Both time handlers limit a
' negative shift so the point cannot move before zero or before the previous point.
Imports System.ComponentModel

Partial Public Class dlgAddOutPoint
    Inherits System.Windows.Window

    Dim mDelete As Boolean
    Dim mSt As Boolean
    ''' <summary>
    ''' Fallback time that TimePickerOUT falls back to when its value is cleared; it is refreshed on
    ''' every spin.
    ''' </summary>
    Dim LastTimeCaption As String = "00:00:00"
    Dim mOUTChannel As cOutputChannel
    ''' <summary>
    ''' Index into outChannel.States. Indexes 0 and 255, and anything from 512 up, are treated as
    ''' having no previous point to respect.
    ''' </summary>
    Dim mPointIndex As Integer
    Dim mComms As TcpComunications
    Dim mChannel As Integer
    ''' <summary>
    ''' checkBox_Click only talks to the device while this is True, and the constructor sets it.
    ''' </summary>
    Dim sendClear As Boolean = False
    Dim mProg As cProgram
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        sendClear = True
        mSt = False
    End Sub

    Private Sub cmdAdd_Click() Handles cmdAdd.Click
        ' A True result tells the caller to read Hour, Notes, State and Delete.
        Me.DialogResult = True
        Me.Close()
    End Sub

    Sub setProgram(ByVal program As cProgram)
        mProg = program
    End Sub

    Sub SetPointIndex(ByVal Index As Integer)
        mPointIndex = Index
    End Sub

    Sub SetComms(ByVal Comms As TcpComunications)
        mComms = Comms
    End Sub


    Sub SetChannel(ByVal Channel As Integer)
        mChannel = Channel
    End Sub

    Property outChannel() As cOutputChannel
        Get
            Return mOUTChannel
        End Get
        Set(ByVal channel As cOutputChannel)
            mOUTChannel = channel
        End Set
    End Property

    ''' <summary>
    ''' Uses the format "HH:mm:ss:d"; for example "00:01:05:3" is 1 minute 5 seconds and 3 tenths.
    ''' The setter reads the time from characters 0–7 and the tenths from the single character at
    ''' position 9, so the value needs at least 10 characters.
    ''' </summary>
    Property Hour() As String
        Get
            Return TimePickerOUT.Value.Value.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture) + ":" + TimePickerDS.Value.ToString
        End Get
        Set(ByVal Value As String)
            TimePickerOUT.Value = CDate(Value.Substring(0, 8))
            TimePickerDS.Value = CByte(Value.Substring(9, 1))
        End Set
    End Property

    Property Notes() As String
        Get
            Return txtNotes.Text
        End Get
        Set(ByVal Value As String)
            txtNotes.Text = Value
        End Set
    End Property

    Property Delete() As Boolean
        Get
            Return mDelete
        End Get

        Set(ByVal value As Boolean)
            mDelete = value
        End Set
    End Property

    ''' <summary>
    ''' The setter only updates the button label and sends nothing, unlike button1_Click.
    ''' </summary>
    Property State() As Boolean
        Get
            Return mSt
        End Get

        Set(ByVal value As Boolean)
            mSt = value
            If mSt Then
                button1.Content = "ON"
            Else
                button1.Content = "OFF"
            End If
        End Set
    End Property

    ''' <summary>
    ''' Switches to editing an existing point: the Delete button is shown and the delete flag is
    ''' reset.
    ''' </summary>
    Sub setModeUpdate()
        cmdDelete.Visibility = Windows.Visibility.Visible
        mDelete = False
    End Sub

    Private Sub cmdDelete_Click(sender As Object, e As Windows.RoutedEventArgs) Handles cmdDelete.Click
        mDelete = True
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub button1_Click(sender As Object, e As Windows.RoutedEventArgs) Handles button1.Click
        ' The local state and label flip even when there is no connection; only the DMX message
        ' (255 for ON, 0 for OFF) depends on the connection.
        If Not mSt Then
            If (mComms.ConnectionState) Then
                If (checkBox.IsChecked) Then
                    mComms.SendColorDMX_NC(Convert.ToByte(mChannel), 255)
                Else
                    mComms.SendColorDMX(Convert.ToByte(mChannel), 255)
                End If
            End If
            mSt = True
            button1.Content = "ON"
        Else
            If (mComms.ConnectionState) Then
                If (checkBox.IsChecked) Then
                    mComms.SendColorDMX_NC(Convert.ToByte(mChannel), 0)
                Else
                    mComms.SendColorDMX(Convert.ToByte(mChannel), 0)
                End If
            End If
            mSt = False
            button1.Content = "OFF"
        End If
    End Sub

    ''' <summary>
    ''' Restores the last spun time if the picker is cleared, then clamps a negative shift against
    ''' the new time.
    ''' </summary>
    Private Sub TimePickerOUT_ValueChanged(sender As Object, e As Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles TimePickerOUT.ValueChanged
        If Not TimePickerOUT.Value.HasValue Then TimePickerOUT.Value = CDate(LastTimeCaption)
        ' Ticks are 100 ns units, so dividing by 10,000,000 gives seconds, rounded when stored in
        ' an Integer.
        Dim iSegundos As Integer = TimePickerOUT.Value.Value.Ticks / 10000000
        If SegundosAdesplazar.Value < 0 Then
            If (mPointIndex > 0 And mPointIndex < 255) Or (mPointIndex > 255 And mPointIndex < 512) Then
                ' The previous point's Decimas divided by 10, so it can be compared with seconds.
                Dim iSegundosPrevio As Integer = CInt(outChannel.States(mPointIndex - 1).Decimas / 10)
                If iSegundos = 0 Then
                    SegundosAdesplazar.Value = 0
                Else
                    ' Leaves a one-second gap after the previous point. For example, at 30 s with
                    ' the previous point at 20 s, the shift may reach -9, so -15 is clamped to -9.
                    iSegundos -= (iSegundosPrevio + 1)
                    If SegundosAdesplazar.Value * -1 > iSegundos Then SegundosAdesplazar.Value = iSegundos * -1
                End If
            Else
                If iSegundos = 0 Then
                    SegundosAdesplazar.Value = 0
                Else
                    ' With no previous point, the shift cannot pass zero; at 12 s the lowest
                    ' allowed shift is -12.
                    If SegundosAdesplazar.Value * -1 > iSegundos Then SegundosAdesplazar.Value = iSegundos * -1
                End If
            End If
        End If
    End Sub

    Private Sub TimePickerOUT_Spinned(ByVal sender As System.Object, ByVal e As Xceed.Wpf.Toolkit.SpinEventArgs) Handles TimePickerOUT.Spinned
        ' Remembers the value so the ValueChanged handler can restore it.
        LastTimeCaption = TimePickerOUT.Value.Value
    End Sub

    ''' <summary>
    ''' Applies the same clamp when the shift itself is edited, using the current picker time.
    ''' </summary>
    Private Sub SegundosAdesplazar_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles SegundosAdesplazar.ValueChanged
        Dim iSegundos As Integer = TimePickerOUT.Value.Value.Ticks / 10000000
        If SegundosAdesplazar.Value < 0 Then
            If (mPointIndex > 0 And mPointIndex < 255) Or (mPointIndex > 255 And mPointIndex < 512) Then
                Dim iSegundosPrevio As Integer = CInt(outChannel.States(mPointIndex - 1).Decimas / 10)
                If iSegundos = 0 Then
                    SegundosAdesplazar.Value = 0
                Else
                    iSegundos -= (iSegundosPrevio + 1)
                    If SegundosAdesplazar.Value * -1 > iSegundos Then SegundosAdesplazar.Value = iSegundos * -1
                End If
            Else
                If iSegundos = 0 Then
                    SegundosAdesplazar.Value = 0
                Else
                    If SegundosAdesplazar.Value * -1 > iSegundos Then SegundosAdesplazar.Value = iSegundos * -1
                End If
            End If
        End If
    End Sub

    Private Sub checkBox_Checked(sender As Object, e As Windows.RoutedEventArgs) Handles checkBox.Checked

    End Sub

    ''' <summary>
    ''' Clears the device output on close, but only when connected.
    ''' </summary>
    Private Sub Window_Closing(ByVal sender As Object, ByVal e As CancelEventArgs)
        If (mComms.ConnectionState) Then
            mComms.SendClear()
        End If
    End Sub

    Private Sub Window_Loaded(sender As Object, e As Windows.RoutedEventArgs)
        If (mComms.ConnectionState) Then
            ' Waits 100 ms, then sends the current ON/OFF level so the device matches the dialog
            ' when it opens.
            Threading.Thread.Sleep(100)
            If (checkBox.IsChecked) Then
                If (button1.Content.Equals("ON")) Then
                    mComms.SendColorDMX_NC(Convert.ToByte(mChannel), 255)
                Else
                    mComms.SendColorDMX_NC(Convert.ToByte(mChannel), 0)
                End If
            Else
                If (button1.Content.Equals("ON")) Then
                    mComms.SendColorDMX(Convert.ToByte(mChannel), 255)
                Else
                    mComms.SendColorDMX(Convert.ToByte(mChannel), 0)
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' When checked, sends all current colours of mProg at this point's time for outChannel.Channel
    ''' with the current level. When unchecked, it clears the output and, after 200 ms, resends only
    ''' mChannel's level.
    ''' </summary>
    Private Sub checkBox_Click(sender As Object, e As Windows.RoutedEventArgs) Handles checkBox.Click
        If (sendClear = True) Then
            Dim ledValue As Integer = 0
            If (button1.Content = "ON") Then
                ledValue = 255
            End If
            If (mComms.ConnectionState) Then
                Threading.Thread.Sleep(100)
                If (checkBox.IsChecked) Then
                    ' Hour passes through mFuncs.str2Tenths to give the point's time in tenths.
                    mComms.SendAllCurrentColors(mProg, mFuncs.str2Tenths(Hour), outChannel.Channel, ledValue)
                Else
                    mComms.SendClear()
                    Threading.Thread.Sleep(200)
                    mComms.SendColorDMX(Convert.ToByte(mChannel), ledValue)
                End If
            End If
        End If

    End Sub
End Class
