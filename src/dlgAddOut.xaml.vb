' Collects a name and a channel for a new output, and shows the chosen channel as a row of eight
' on/off switch images. Callers fill the list with setChannels before showing the dialog, then
' read Name and Channel after it returns True. Channels are zero-based to callers but shown one
' higher in the list. Each selection change redraws all eight switches from the bits of the shown
' number.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports System.IO
Partial Public Class dlgAddOut
    ''' <summary>
    ''' Name has no backing field: it reads and writes txtName.Text, so the value lives only in the
    ''' text box.
    ''' </summary>
    Public Property Name() As String
        Get
            Return txtName.Text
        End Get
        Set(ByVal value As String)
            txtName.Text = value
        End Set
    End Property
    ''' <summary>
    ''' Callers see Channel as zero-based, while the list shows numbers one higher; for example,
    ''' setting Channel to 2 selects the item 3, and reading it back gives 2.
    ''' </summary>
    Public Property Channel() As Integer
        Get
            Return lstChannels.SelectedValue - 1
        End Get
        Set(ByVal value As Integer)
            lstChannels.SelectedValue = value + 1
        End Set
    End Property
    Private Sub cmdAdd_Click() Handles cmdAdd.Click
        ' Reports acceptance to the code that opened the dialog with ShowDialog.
        Me.DialogResult = True
        Me.Close()
    End Sub
    Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Each channel number is added plus one, matching the offset that Channel removes. Selecting
    ''' index 0 afterwards raises SelectionChanged, so the switch images are drawn for the first
    ''' entry.
    ''' </summary>
    Public Sub setChannels(ByVal channels() As Integer)
        For i As Integer = 0 To channels.Length - 1
            lstChannels.Items.Add(channels(i) + 1)
        Next
        lstChannels.SelectedIndex = 0
    End Sub

    Private Sub lstChannels_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lstChannels.SelectionChanged
         
        ' The subtract and the add cancel out, so display is the shown number XOR 255. For a shown
        ' value of 3, display is 252 (binary 11111100), which gives switches 1 and 2 the off image
        ' and switches 3 to 8 the on image.
        Dim display As Integer = &HFF Xor ((Convert.ToInt32(lstChannels.SelectedValue - 1)) + 1)

        ' Each pair of lines tests one bit, lowest first, and gives its switch exactly one of the
        ' two images, reloading that image from the application resources every time.
        If (display And &H1) = 1 Then Switch1.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
        If (display And &H1) <> 1 Then Switch1.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
        If (display And &H2) = 2 Then Switch2.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
        If (display And &H2) <> 2 Then Switch2.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
        If (display And &H4) = 4 Then Switch3.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
        If (display And &H4) <> 4 Then Switch3.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
        If (display And &H8) = 8 Then Switch4.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
        If (display And &H8) <> 8 Then Switch4.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
        If (display And &H10) = 16 Then Switch5.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
        If (display And &H10) <> 16 Then Switch5.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
        If (display And &H20) = 32 Then Switch6.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
        If (display And &H20) <> 32 Then Switch6.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
        If (display And &H40) = 64 Then Switch7.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
        If (display And &H40) <> 64 Then Switch7.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
        If (display And &H80) = 128 Then Switch8.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
        If (display And &H80) <> 128 Then Switch8.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
    End Sub

    ''' <summary>
    ''' Lifting the stylus on Add gives the same result as a click, so pen input also accepts the
    ''' dialog.
    ''' </summary>
    Private Sub cmdAdd_StylusButtonUp(sender As Object, e As System.Windows.Input.StylusButtonEventArgs) Handles cmdAdd.StylusButtonUp
        Me.DialogResult = True
        Me.Close()
    End Sub


    ''' <summary>
    ''' Lifting the stylus on Cancel returns False to the caller.
    ''' </summary>
    Private Sub cmdCancel_StylusButtonUp(sender As Object, e As System.Windows.Input.StylusButtonEventArgs) Handles cmdCancel.StylusButtonUp
        Me.DialogResult = False
        Me.Close()
    End Sub
End Class
