Imports System.Windows
Imports System.Windows.Input

Public Class dlgExport

    ''' <summary>
    ''' Set through SetIsTCPexport before the dialog is shown; when true, no drive selection is
    ''' required and the path gets no drive or folder.
    ''' </summary>
    Private IsTCPexport = False
    Public Sub SetIsTCPexport(ByVal TCPexport As Boolean)
        IsTCPexport = TCPexport
    End Sub

    ''' <summary>
    ''' Assigned only when OK passes validation, so callers should read it only after a True
    ''' DialogResult.
    ''' </summary>
    Public FileName As String

    Private Sub comboBox_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles comboBox.SelectionChanged
    End Sub

    Private Sub button_ok_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles button_ok.Click
        'Ok button
        If (Not (Me.comboBox.SelectedIndex = -1) Or IsTCPexport = True) And Not (textBox.Text = "") Then
            If IsTCPexport = True Then
                ' For example, the name P gives just P.db, with no drive or folder.
                FileName = Me.textBox.Text + ".db"
            Else
                ' The drive is the item text before its first space, so every item needs a space.
                ' For example, "D:\ Datos" with the name P gives D:\PELTARO\P\P.db.
                Dim NameUnit As String = Me.comboBox.SelectedItem.ToString().Substring(0, Me.comboBox.SelectedItem.ToString().IndexOf(" "))
                FileName = NameUnit + "PELTARO\" + Me.textBox.Text + "\" + Me.textBox.Text + ".db"
            End If
            Me.DialogResult = True
        Else
            ' Failed validation closes the dialog as cancelled instead of keeping it open for
            ' correction.
            Me.DialogResult = False
        End If
        Me.Close()
    End Sub

    Private Sub button_cancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles button_cancel.Click
        'Exit button
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub ExportarProyecto_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles ExportarProyecto.KeyDown
        ' Escape closes without setting DialogResult, unlike the buttons.
        If e.Key = Key.Escape Then
            Me.Close()
        End If
    End Sub
End Class
