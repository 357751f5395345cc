' Closes the dialog with DialogResult True from btnDelete and False from btnCancel, so a
' ShowDialog caller receives that choice.
Imports System.Windows

Public Class dlgConWifi
    Private Sub btnDelete_Click(sender As Object, e As RoutedEventArgs) Handles btnDelete.Click
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
        Me.Close()
    End Sub
End Class
