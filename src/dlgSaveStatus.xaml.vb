Imports System.Windows.Controls.Primitives

Public Class dlgSaveStatus

    Public Sub New()
        InitializeComponent()
    End Sub


    Dim mProgressBarValue As Integer
    Public Property ProgressBarValue() As Integer
        Get
            Return mProgressBarValue
        End Get
        Set(ByVal value As Integer)
            mProgressBarValue = value
            ProgressSave.Value = value
            ' The value is in tenths of a percent, since the bar maximum is 1000. Integer division
            ' truncates, so 537 shows 53%.
            lblGuardando.Content = "Creando archivo... " + (value \ 10).ToString + "%"
        End Set
    End Property

    Private Sub ProgressBar_ValueChanged(sender As System.Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))

    End Sub
End Class
