' Dialog that lets the user name a new RGB entry and pick one channel from a supplied list,
' showing a row of eight on/off switch images for each colour component of that channel. The
' caller fills the list with setChannels before showing the window. That call selects the first
' item, which triggers the switch refresh. Once the dialog returns, the caller reads Name and
' Channel. DialogResult is True when the add button closes the dialog and False when cancel is
' released by stylus.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging

Public Class dlgAddRGBChannel

    ''' <summary>
    ''' Reads and writes the name text box directly, so the result is whatever the box holds when
    ''' the dialog closes.
    ''' </summary>
    Public Property Name As String
        Get
            Return txtName.Text
        End Get
        Set(value As String)
            txtName.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the selected list item itself, which is the 1-based number that setChannels added;
    ''' setting it selects the item equal to the given value.
    ''' </summary>
    Public Property Channel As Integer
        Get
            Return lstChannels.SelectedValue
        End Get
        Set(value As Integer)
            lstChannels.SelectedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Setting DialogResult to True marks the dialog as accepted before it closes.
    ''' </summary>
    Private Sub cmdAdd_Click()
        Me.DialogResult = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Expects zero-based channel numbers; each one is listed one higher.
    ''' </summary>
    Public Sub setChannels(channels As Byte())
        Dim i As Integer
        For i = 0 To channels.Length - 1
            ' A Byte plus the Integer literal 1 widens to Integer, so a byte of 255 is listed as
            ' 256 without overflow.
            lstChannels.Items.Add(channels(i) + 1)
        Next
        ' Selecting the first item raises SelectionChanged, which draws the switch rows for that
        ' channel.
        lstChannels.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Shows three consecutive numbers in binary on the switch rows: red gets (channel - 1) * 4,
    ''' green one more and blue two more. Each bit from 1 to 128 turns on one of the eight switches.
    ''' For example, for channel 3, k is 8, so red has switch 4 on; green (9) has switches 1 and 4
    ''' on; blue (10) has switches 2 and 4 on.
    ''' </summary>
    Private Sub lstChannels_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles lstChannels.SelectionChanged
        Dim j As Integer = 0
        Dim k As Integer = Convert.ToInt32(lstChannels.SelectedValue - 1) * 4
        ' These new images are only placeholders; the loop replaces each one with the row's
        ' existing Image control before setting any source.
        Dim image1 As New Image
        Dim image2 As New Image
        Dim image3 As New Image
        Dim image4 As New Image
        Dim image5 As New Image
        Dim image6 As New Image
        Dim image7 As New Image
        Dim image8 As New Image
        For j = 0 To 2
            If j = 0 Then
                image1 = Switch1R
                image2 = Switch2R
                image3 = Switch3R
                image4 = Switch4R
                image5 = Switch5R
                image6 = Switch6R
                image7 = Switch7R
                image8 = Switch8R
            ElseIf j = 1 Then
                k += 1
                image1 = Switch1G
                image2 = Switch2G
                image3 = Switch3G
                image4 = Switch4G
                image5 = Switch5G
                image6 = Switch6G
                image7 = Switch7G
                image8 = Switch8G
            ElseIf j = 2 Then
                k += 1
                image1 = Switch1B
                image2 = Switch2B
                image3 = Switch3B
                image4 = Switch4B
                image5 = Switch5B
                image6 = Switch6B
                image7 = Switch7B
                image8 = Switch8B
            End If
            ' Switch n follows bit n-1 of k, so only the low eight bits of each value appear;
            ' higher bits have no switch.
            If (k And 1) = 1 Then
                image1.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
            Else
                image1.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
            End If
            If (k And 2) = 2 Then
                image2.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
            Else
                image2.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
            End If
            If (k And 4) = 4 Then
                image3.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
            Else
                image3.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
            End If
            If (k And 8) = 8 Then
                image4.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
            Else
                image4.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
            End If
            If (k And 16) = 16 Then
                image5.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
            Else
                image5.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
            End If
            If (k And 32) = 32 Then
                image6.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
            Else
                image6.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
            End If
            If (k And 64) = 64 Then
                image7.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
            Else
                image7.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
            End If
            If (k And 128) = 128 Then
                image8.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
            Else
                image8.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Accepts the dialog on a stylus button release, in the same way as cmdAdd_Click.
    ''' </summary>
    Private Sub cmdAdd_StylusButtonUp(sender As System.Object, e As System.Windows.Input.StylusButtonEventArgs) Handles cmdAdd.StylusButtonUp
        Me.DialogResult = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancels on a stylus button release, so the caller sees a DialogResult of False.
    ''' </summary>
    Private Sub cmdCancel_StylusButtonUp(sender As System.Object, e As System.Windows.Input.StylusButtonEventArgs) Handles cmdCancel.StylusButtonUp
        Me.DialogResult = False
        Me.Close()
    End Sub

End Class
