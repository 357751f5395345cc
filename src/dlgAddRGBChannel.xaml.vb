Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging

Public Class dlgAddRGBChannel

    Public Property Name As String
        Get
            Return txtName.Text
        End Get
        Set(value As String)
            txtName.Text = value
        End Set
    End Property

    Public Property Channel As Integer
        Get
            ' This returns the one-based number shown in the list, not the zero-based value passed
            ' to setChannels.
            Return lstChannels.SelectedValue
        End Get
        Set(value As Integer)
            ' The value must equal one of the one-based numbers added by setChannels for an entry
            ' to be selected.
            lstChannels.SelectedValue = value
        End Set
    End Property

    Private Sub cmdAdd_Click()
        Me.DialogResult = True
        Me.Close()
    End Sub

    Public Sub setChannels(channels As Byte())
        Dim i As Integer
        For i = 0 To channels.Length - 1
            ' The list shows one-based numbers, so the zero-based entries of channels appear as
            ' one higher.
            lstChannels.Items.Add(channels(i) + 1)
        Next
        ' Selecting the first entry raises SelectionChanged, which draws all three switch rows
        ' before the dialog is shown.
        lstChannels.SelectedIndex = 0
    End Sub

    Private Sub lstChannels_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles lstChannels.SelectionChanged
        Dim j As Integer = 0
        ' Each channel takes four consecutive addresses, with red first, so k is (channel - 1) *
        ' 4. For example, channel 3 gives k = 8 for red, 9 for green and 10 for blue. Only the low
        ' eight bits of k are drawn.
        Dim k As Integer = Convert.ToInt32(lstChannels.SelectedValue - 1) * 4
        Dim bR As New Image
        Dim bG As New Image
        Dim bB As New Image
        Dim bW As New Image
        Dim rR As New Image
        Dim rG As New Image
        Dim rB As New Image
        Dim rW As New Image
        For j = 0 To 2
            If j = 0 Then
                bR = Switch1R
                bG = Switch2R
                bB = Switch3R
                bW = Switch4R
                rR = Switch5R
                rG = Switch6R
                rB = Switch7R
                rW = Switch8R
            ElseIf j = 1 Then
                ' Green's address is one above red's.
                k += 1
                bR = Switch1G
                bG = Switch2G
                bB = Switch3G
                bW = Switch4G
                rR = Switch5G
                rG = Switch6G
                rB = Switch7G
                rW = Switch8G
            ElseIf j = 2 Then
                ' Blue's address is one above green's.
                k += 1
                bR = Switch1B
                bG = Switch2B
                bB = Switch3B
                bW = Switch4B
                rR = Switch5B
                rG = Switch6B
                rB = Switch7B
                rW = Switch8B
            End If
            ' Switch 1 shows bit 0 (value 1) and switch 8 shows bit 7 (value 128). With k = 9,
            ' switches 1 and 4 show on.
            If (k And 1) = 1 Then
                bR.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
            Else
                bR.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
            End If
            If (k And 2) = 2 Then
                bG.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
            Else
                bG.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
            End If
            If (k And 4) = 4 Then
                bB.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
            Else
                bB.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
            End If
            If (k And 8) = 8 Then
                bW.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
            Else
                bW.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
            End If
            If (k And 16) = 16 Then
                rR.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
            Else
                rR.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
            End If
            If (k And 32) = 32 Then
                rG.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
            Else
                rG.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
            End If
            If (k And 64) = 64 Then
                rB.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
            Else
                rB.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
            End If
            If (k And 128) = 128 Then
                rW.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
            Else
                rW.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A stylus gets the same result as a mouse click on Add.
    ''' </summary>
    Private Sub cmdAdd_StylusButtonUp(sender As System.Object, e As System.Windows.Input.StylusButtonEventArgs) Handles cmdAdd.StylusButtonUp
        Me.DialogResult = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' A stylus gets the same result as Cancel, which IsCancel already handles for the keyboard and
    ''' mouse.
    ''' </summary>
    Private Sub cmdCancel_StylusButtonUp(sender As System.Object, e As System.Windows.Input.StylusButtonEventArgs) Handles cmdCancel.StylusButtonUp
        Me.DialogResult = False
        Me.Close()
    End Sub

End Class
