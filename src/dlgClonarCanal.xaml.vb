''' <summary>
''' Dialog for choosing a source channel. setChannels must run before showing it: it lists each name
''' whose id at the same index is not -1, disables the list when nothing qualifies, shows the
''' destination text and keeps OK disabled until a selection changes. OK sets DialogResult and
''' copies the chosen name into textOrigChannel for the caller to read afterwards. Cancel sets
''' DialogResult false, and Escape closes.
''' </summary>
Public Class dlgClonarCanal
    Public textOrigChannel As String

    Public Sub setChannels(ByVal listIds As Integer(), ByVal listNames As String(), ByVal destChannel As String)
        Dim i As Integer

        comboBox.Items.Clear()
        For i = 0 To listIds.Length - 1
            If listIds(i) <> -1 Then
                comboBox.Items.Add(listNames(i))
            End If
        Next
        If comboBox.Items.Count = 0 Then
            comboBox.IsEnabled = False
        End If
        channel2.Text = destChannel
        button_ok.IsEnabled = False
    End Sub

    Private Sub button_ok_Click(sender As Object, e As RoutedEventArgs) Handles button_ok.Click
        If comboBox.SelectedIndex <> -1 Then
            DialogResult = True
        Else
            DialogResult = False
        End If
        textOrigChannel = comboBox.Items(comboBox.SelectedIndex)
        Me.Close()
    End Sub

    Private Sub button_cancel_Click(sender As Object, e As RoutedEventArgs) Handles button_cancel.Click
        DialogResult = False
        Me.Close()
    End Sub

    Private Sub ClonarCanal_KeyDown(sender As Object, e As KeyEventArgs) Handles ClonarCanal.KeyDown
        If e.Key = Key.Escape Then Me.Close()
    End Sub

    Private Sub combobox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles comboBox.SelectionChanged
        button_ok.IsEnabled = True
    End Sub
End Class
