' Confirms or cancels a delayed start: OK sets DialogResult True, Cancel sets False and closes,
' and Escape closes.
Imports System.Windows
Imports System.Windows.Input

Public Class dlgDelayInitSeq
    Private Sub button_ok_Click(sender As Object, e As RoutedEventArgs) Handles button_ok.Click
        Me.DialogResult = True
    End Sub
    Private Sub button_cancel_Click(sender As Object, e As RoutedEventArgs) Handles button_cancel.Click
        Me.DialogResult = False
        Me.Close()
    End Sub
    Private Sub DelayInitSequence_KeyDown(sender As Object, e As KeyEventArgs) Handles DelayInitSequence.KeyDown
        If e.Key = Key.Escape Then
            Me.Close()
        End If
    End Sub
End Class
