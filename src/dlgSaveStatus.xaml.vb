' Shows the progress of a save in a WPF dialog. Setting ProgressBarValue stores the number, moves
' ProgressSave and rewrites the lblGuardando text. The Update methods later copy the stored number
' back into the bar.
Imports System.Windows.Controls.Primitives

Public Class dlgSaveStatus

    Public Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Backing value read by the property getter and copied into ProgressSave by every Update
    ''' method.
    ''' </summary>
    Dim mProgressBarValue As Integer
    Public Property ProgressBarValue() As Integer
        Get
            Return mProgressBarValue
        End Get
        Set(ByVal value As Integer)
            mProgressBarValue = value
            ProgressSave.Value = value
            ' The percentage is the value divided by ten with integer division, so 555 shows "55%"
            ' and any value below 10 shows "0%".
            lblGuardando.Content = "Creando archivo... " + (value \ 10).ToString + "%"
        End Set
    End Property

    ' Run through the dispatcher right after ProgressBarValue is set. Each one only refreshes the
    ' bar and leaves lblGuardando as the caller set it.
    Public Sub Update()
        ProgressSave.Value = mProgressBarValue
    End Sub

    Public Sub UpdateProgressBar()
        ProgressSave.Value = mProgressBarValue
    End Sub

    Public Sub UpdateGroups()
        ProgressSave.Value = mProgressBarValue
    End Sub

    Public Sub UpdateRGB()
        ProgressSave.Value = mProgressBarValue
    End Sub

    Public Sub UpdateRGBW()
        ProgressSave.Value = mProgressBarValue
    End Sub

    Public Sub UpdateAudio()
        ProgressSave.Value = mProgressBarValue
    End Sub

    Public Sub UpdateVideos()
        ProgressSave.Value = mProgressBarValue
    End Sub

    Public Sub UpdateVideo()
        ProgressSave.Value = mProgressBarValue
    End Sub

    Public Sub UpdateSeq()
        ProgressSave.Value = mProgressBarValue
    End Sub

    Private Sub ProgressBar_ValueChanged(sender As System.Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))

    End Sub
End Class
