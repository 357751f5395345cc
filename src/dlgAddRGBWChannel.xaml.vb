' Dialog that collects a name and lets the user pick one channel from a list. For the chosen
' channel it draws four rows of eight on/off switch images, one row each for red, green, blue and
' white. The caller fills the list through setChannels, which selects the first entry and so
' triggers the handler that draws the switches. After the dialog closes, the caller reads Name and
' Channel; the add and cancel buttons set DialogResult to True or False.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Imaging

Public Class dlgAddRGBWChannel
  Public Sub New()
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' Reads and writes the name text box directly, so the value is whatever the user last typed.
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
  ''' Gets the selected list entry, which is the shown value: one more than the number passed to
  ''' setChannels.
  ''' </summary>
  Public Property Channel As Integer
    Get
      Return lstChannels.SelectedValue
    End Get
    Set(value As Integer)
      lstChannels.SelectedValue = value
    End Set
  End Property

  Private Sub cmdAdd_Click()
    Me.DialogResult = True
    Me.Close()
  End Sub

  ''' <summary>
  ''' Each entry is shown one above the value passed in; for example, 0 appears as 1. Selecting
  ''' index 0 raises SelectionChanged, so the switch images are drawn as soon as the list is filled.
  ''' An empty array would make this selection fail.
  ''' </summary>
  Public Sub setChannels(channels() As Decimal)

    For i = 0 To channels.Length - 1
      lstChannels.Items.Add(channels(i) + 1)
    Next

    lstChannels.SelectedIndex = 0
    End Sub

  Private Sub lstChannels_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lstChannels.SelectionChanged

    Dim val As Integer = 0
    Dim i As Integer = 0


    ' Each channel takes four consecutive numbers, and the red row starts at (shown value - 1) *
    ' 4. For example, shown value 3 gives 8.
    i = Convert.ToInt32(lstChannels.SelectedValue - 1) * 4

    Dim image1 As New Image
    Dim image2 As New Image
    Dim image3 As New Image
    Dim image4 As New Image
    Dim image5 As New Image
    Dim image6 As New Image
    Dim image7 As New Image
    Dim image8 As New Image

    ' Each pass picks one colour row and bumps i by one before drawing, giving red i, green i+1,
    ' blue i+2, white i+3. With base 8, that is 8, 9, 10, 11.
    For val = 0 To 3
      If val = 0 Then
        image1 = Switch1R
        image2 = Switch2R
        image3 = Switch3R
        image4 = Switch4R
        image5 = Switch5R
        image6 = Switch6R
        image7 = Switch7R
        image8 = Switch8R

      ElseIf val = 1 Then
        i += 1
        image1 = Switch1G
        image2 = Switch2G
        image3 = Switch3G
        image4 = Switch4G
        image5 = Switch5G
        image6 = Switch6G
        image7 = Switch7G
        image8 = Switch8G
      ElseIf val = 2 Then
        i += 1
        image1 = Switch1B
        image2 = Switch2B
        image3 = Switch3B
        image4 = Switch4B
        image5 = Switch5B
        image6 = Switch6B
        image7 = Switch7B
        image8 = Switch8B
      ElseIf val = 3 Then
        i += 1
        image1 = Switch1W
        image2 = Switch2W
        image3 = Switch3W
        image4 = Switch4W
        image5 = Switch5W
        image6 = Switch6W
        image7 = Switch7W
        image8 = Switch8W

      End If

      ' Switches 1 to 8 show bits 1 to 128 of i, lowest bit first. For example, 9 turns on
      ' switches 1 and 4. Bits above 128 have no switch, so they are not shown.
      If (i And 1) = 1 Then
        image1.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
      Else
        image1.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
      End If
      If (i And 2) = 2 Then
        image2.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
      Else
        image2.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
      End If

      If (i And 4) = 4 Then
        image3.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
      Else
        image3.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
      End If
      If (i And 8) = 8 Then
        image4.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
      Else
        image4.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
      End If
      If (i And 16) = 16 Then
        image5.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
      Else
        image5.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
      End If
      If (i And 32) = 32 Then
        image6.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
      Else
        image6.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
      End If
      If (i And 64) = 64 Then
        image7.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
      Else
        image7.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
      End If
      If (i And 128) = 128 Then
        image8.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchon.png", UriKind.RelativeOrAbsolute)).Stream)
      Else
        image8.Source = BitmapFrame.Create(Application.GetResourceStream(New Uri("Icons/switchoff.png", UriKind.RelativeOrAbsolute)).Stream)
      End If

    Next
  End Sub

  ''' <summary>
  ''' Lifting a stylus button over the add button accepts the dialog, just as a click does.
  ''' </summary>
  Private Sub cmdAdd_StylusButtonUp(sender As Object, e As StylusButtonEventArgs) Handles cmdAdd.StylusButtonUp

    Me.DialogResult = True
    Me.Close()

  End Sub

  ''' <summary>
  ''' Lifting a stylus button over the cancel button closes the dialog with a False result.
  ''' </summary>
  Private Sub cmdCancel_StylusButtonUp(sender As Object, e As StylusButtonEventArgs) Handles cmdCancel.StylusButtonUp
    Me.DialogResult = False
    Me.Close()
  End Sub
End Class
