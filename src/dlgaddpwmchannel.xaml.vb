' A WPF dialog for choosing a name and a free PWM channel, taken from either a DMX list or an HDLR
' list, which shows the chosen channel's low eight bits as on/off switch images. The caller passes
' the program through setProg, and the two checkbox handlers use it to reload the list from the
' current sequence. The list holds each channel plus one, and the Channel property removes that
' offset again. The add button sets DialogResult to True, and a stylus release on cancel sets it
' to False.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Imaging

Partial Public Class dlgAddPWMChannel
    ''' <summary>
    ''' When True, checking either type box leaves the channel list as it is instead of reloading it
    ''' from prog.
    ''' </summary>
    Private mIsOnlyView As Boolean
    ''' <summary>
    ''' Set this through setProg before a type box is checked outside view-only mode, or the reload
    ''' throws inside the empty Catch and the list stays empty.
    ''' </summary>
    Private prog As cProgram
    Public Sub setProg(ByVal p As cProgram)
        prog = p
    End Sub

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Public Property Name As String
        Get
            Return Me.txtName.Text
        End Get
        Set(ByVal value As String)
            Me.txtName.Text = value
        End Set
    End Property
    ''' <summary>
    ''' Items are stored one higher than the zero-based channel, so a selected item 5 returns 4, and
    ''' setting 4 selects item 5.
    ''' </summary>
    Public Property Channel As Integer
        Get
            Return CInt(Me.lstChannels.SelectedValue - 1)
        End Get
        Set(ByVal value As Integer)
            Me.lstChannels.SelectedValue = value + 1
        End Set
    End Property

    Public Property IsOnlyViewMode As Boolean
        Get
            Return mIsOnlyView
        End Get
        Set(ByVal value As Boolean)
            mIsOnlyView = value
        End Set
    End Property
    ''' <summary>
    ''' The getter reads only CheckBoxDMX. The setter checks exactly one of the two boxes, and when
    ''' that changes a box's state its Checked handler runs and may reload the list.
    ''' </summary>
    Public Property IsDMXtype As Boolean
        Get
            If CheckBoxDMX.IsChecked = True Then
                Return True
            End If

            Return False
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                CheckBoxDMX.IsChecked = True
                CheckboxHDLR.IsChecked = False
            Else
                CheckBoxDMX.IsChecked = False
                CheckboxHDLR.IsChecked = True
            End If

        End Set
    End Property
    Private Sub cmdAdd_Click() Handles cmdAdd.Click
        DialogResult = True
        Close()
    End Sub

    ''' <summary>
    ''' Both branches add channel plus one. The list is not cleared here, so callers that reload it
    ''' empty it first; selecting item 0 fires SelectionChanged, which redraws the switches.
    ''' </summary>
    Public Sub setChannels(ByVal channels As Integer())
        If IsDMXtype = True Then
            For i = 0 To channels.Length - 1
                lstChannels.Items.Add(channels(i) + 1)
            Next
        Else
            For i = 0 To channels.Length - 1
                lstChannels.Items.Add(channels(i) + 1)
            Next
        End If
        lstChannels.SelectedIndex = 0
    End Sub

    Private Sub lstChannels_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lstChannels.SelectionChanged
        Dim chan As Integer
        ' A DMX item is used as displayed, but any other item is reduced by one. For example, a
        ' non-DMX item 6 gives 5 (binary 101), turning Switch1 and Switch3 on, while a DMX item 6
        ' gives binary 110, turning Switch2 and Switch3 on.
        If CheckBoxDMX.IsChecked = True Then chan = Convert.ToInt32(lstChannels.SelectedValue) Else chan = Convert.ToInt32(lstChannels.SelectedValue) - 1
        ' Each line tests one bit: Switch1 shows bit 0 and Switch8 shows bit 7, and higher bits
        ' are not shown. A matching image is loaded from the application's resources on each
        ' change.
        If (chan And (1)) = (1) Then Switch1.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream) Else Switch1.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
        If (chan And (1 << 1)) = (1 << 1) Then Switch2.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream) Else Switch2.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
        If (chan And (1 << 2)) = (1 << 2) Then Switch3.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream) Else Switch3.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
        If (chan And (1 << 3)) = (1 << 3) Then Switch4.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream) Else Switch4.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
        If (chan And (1 << 4)) = (1 << 4) Then Switch5.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream) Else Switch5.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
        If (chan And (1 << 5)) = (1 << 5) Then Switch6.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream) Else Switch6.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
        If (chan And (1 << 6)) = (1 << 6) Then Switch7.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream) Else Switch7.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
        If (chan And (1 << 7)) = (1 << 7) Then Switch8.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream) Else Switch8.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)

    End Sub

    Sub CheckboxHDLR_Checked(sender As Object, e As RoutedEventArgs) Handles CheckboxHDLR.Checked
        CheckBoxDMX.IsChecked = False
        CheckboxHDLR.IsChecked = True
        If IsOnlyViewMode = False Then
            ' The count is read once when the loop starts, so removing index 0 that many times
            ' empties the list.
            For i = 0 To lstChannels.Items.Count - 1
                lstChannels.Items.RemoveAt(0)
            Next
            Try
                ' Errors from the lookup or from setChannels are discarded, which leaves the list
                ' empty.
                setChannels(prog(prog.currSequence).listAvailablePWMChannels)
            Catch
            End Try
        End If
    End Sub

    Private Sub CheckBoxDMX_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxDMX.Checked
        CheckboxHDLR.IsChecked = False
        CheckBoxDMX.IsChecked = True
        If IsOnlyViewMode = False Then
            For i = 0 To lstChannels.Items.Count - 1
                lstChannels.Items.RemoveAt(0)
            Next
            Try
                setChannels(prog(prog.currSequence).listAvailableDMXChannels)
            Catch
            End Try
        End If
    End Sub
    ''' <summary>
    ''' A stylus release does the same as a click on the add button, so pen input also closes the
    ''' dialog as accepted.
    ''' </summary>
    Private Sub cmdAdd_StylusButtonUp(sender As Object, e As StylusButtonEventArgs) Handles cmdAdd.StylusButtonUp

        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub cmdCancel_StylusButtonUp(sender As Object, e As StylusButtonEventArgs) Handles cmdCancel.StylusButtonUp
        Me.DialogResult = False
        Me.Close()
    End Sub


End Class
