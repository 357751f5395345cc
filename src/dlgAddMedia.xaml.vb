' Dialog that lets the user pick an mp4 or mp3 file, classifies it by extension as video or audio,
' and wraps it in a cVideo or a cAudio. After a file is chosen, the name and alias fields replace
' the file picker. Confirming copies the alias, or the file name when the alias is empty, into the
' media object, resets its start time to zero and closes with DialogResult True. The caller sets
' the public update and mod flags beforehand and reads the type flags and getters afterwards.
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Media3D
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls

Public Class dlgAddMedia

    ''' <summary>
    ''' After a video pick, media and mediaVideo refer to the same cVideo. Choosing an audio file
    ''' replaces neither of them.
    ''' </summary>
    Private media As cVideo
    Public mediaVideo As cVideo
    Public mediaAudio As cAudio
    Private mFilename As String
    Private IsVideoFile As Boolean
    Private IsAudioFile As Boolean
    Public modded As Boolean = False
    ''' <summary>
    ''' When True, cmdAdd_Click opens the file picker instead of confirming the dialog.
    ''' </summary>
    Public update As Boolean = False
    ''' <summary>
    ''' These flags are set by the caller. The confirm handlers copy them into IsVideoFile and
    ''' IsAudioFile, so an existing item keeps its type without a new file being picked.
    ''' </summary>
    Public modIsVideo As Boolean = False
    Public modIsAudio As Boolean = False


    Public Function getIsVideoFile() As Boolean
        Return IsVideoFile
    End Function

    Public Function getIsAudioFile() As Boolean
        Return IsAudioFile
    End Function

    Public Function getMedia() As cVideo
        Return media
    End Function

    Public Function getMediaVideo() As cVideo
        Return mediaVideo
    End Function

    Public Function getMediaAudio() As cAudio
        Return mediaAudio
    End Function


    Public Sub cmdAdd_Click()
        If update Then
            Dim aux_dialog As Microsoft.Win32.OpenFileDialog = New Microsoft.Win32.OpenFileDialog()
            aux_dialog.Filter = "Video mp4 files (*.mp4)|*.mp4|Audio mp3 files (*.mp3)|*.mp3"
            Dim res_dialog As Nullable(Of Boolean) = aux_dialog.ShowDialog()
            ' Comparing the nullable result with True gives False when the picker is cancelled,
            ' and then nothing changes.
            If res_dialog = True Then
                mFilename = aux_dialog.FileName
                ' IsMediaType must run first because the branches below read the flags it sets.
                IsMediaType()
                If IsVideoFile Then
                    media = New cVideo("", aux_dialog.FileName, 0)
                    mediaVideo = media
                ElseIf IsAudioFile Then
                    mediaAudio = New cAudio("", aux_dialog.FileName, 0)
                End If
                txtName.Text = Path.GetFileName(aux_dialog.FileName)
                txtName.Visibility = Visibility.Visible
                LabelAbrir.Visibility = Visibility.Hidden
                LabelAlias.Visibility = Visibility.Visible
                LabelName.Visibility = Visibility.Visible
                txtAlias.Visibility = Visibility.Visible
                cmdCancel_Init.Visibility = Visibility.Hidden
                cmdCancel.Visibility = Visibility.Visible
                cmdFile.Visibility = Visibility.Hidden
                ' The button text is chosen by the status label's literal caption, so changing
                ' that caption changes which resource string is used.
                If labelStatus.Content = "Modificar..." Then
                    cmdAdd.Content = lang.rm.GetString("dlgAddMedia_BtnModify")
                Else
                    cmdAdd.Content = lang.rm.GetString("dlgAddMedia_BtnAdd")
                End If
                cmdAdd.Visibility = Visibility.Hidden
            End If
        Else
            ' If neither flag is set, the window still closes but DialogResult is left unset.
            If IsVideoFile Then
                mediaVideo.StartTime = 0
                ' An empty alias falls back to the file name shown in txtName, for example
                ' "clip.mp4".
                If (txtAlias.Text = "") Then
                    mediaVideo.Name = txtName.Text
                Else
                    mediaVideo.Name = txtAlias.Text
                End If
                Me.DialogResult = True
            ElseIf IsAudioFile Then
                mediaAudio.StartTime = 0
                If (txtAlias.Text = "") Then
                    mediaAudio.Name = txtName.Text
                Else
                    mediaAudio.Name = txtAlias.Text
                End If
                Me.DialogResult = True
            End If
            Me.Close()
        End If
    End Sub

    Public Sub cmdModify_Click()
        Me.DialogResult = True
        ' This is the only place that sets modded, which lets the caller tell a modification apart
        ' from an addition.
        modded = True
        If modIsVideo Then IsVideoFile = True
        If modIsAudio Then IsAudioFile = True
        Me.Close()
    End Sub

    Public Sub cmdAddVideo_Click()
        If modIsVideo Then IsVideoFile = True
        If modIsAudio Then IsAudioFile = True
        Me.DialogResult = True
        Me.Close()
    End Sub

    Public Sub cmdAddAudio_Click()
        If modIsVideo Then IsVideoFile = True
        If modIsAudio Then IsAudioFile = True
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub cmdFile_Click(sender As Object, e As RoutedEventArgs)
        Dim aux_dialog As Microsoft.Win32.OpenFileDialog = New Microsoft.Win32.OpenFileDialog()
        aux_dialog.Filter = "Video mp4 files (*.mp4)|*.mp4|Audio mp3 files (*.mp3)|*.mp3"
        Dim res_dialog As Nullable(Of Boolean) = aux_dialog.ShowDialog()
        If res_dialog = True Then
            mFilename = aux_dialog.FileName
            IsMediaType()
            If IsVideoFile Then
                media = New cVideo("", aux_dialog.FileName, 0)
                mediaVideo = media
            ElseIf IsAudioFile Then
                mediaAudio = New cAudio("", aux_dialog.FileName, 0)
            End If
            txtName.Text = Path.GetFileName(aux_dialog.FileName)
            txtName.Visibility = Visibility.Visible
            LabelAbrir.Visibility = Visibility.Hidden
            LabelAlias.Visibility = Visibility.Visible
            LabelName.Visibility = Visibility.Visible
            txtAlias.Visibility = Visibility.Visible
            cmdCancel_Init.Visibility = Visibility.Hidden
            cmdCancel.Visibility = Visibility.Visible
            cmdFile.Visibility = Visibility.Hidden
            If labelStatus.Content = "Modificar..." Then
                cmdAdd.Content = lang.rm.GetString("dlgAddMedia_BtnModify")
            Else
                cmdAdd.Content = lang.rm.GetString("dlgAddMedia_BtnAdd")
            End If
            ' Unlike the update path of cmdAdd_Click, this path leaves cmdAdd visible so the user
            ' can confirm the choice.
            cmdAdd.Visibility = Visibility.Visible
        End If
    End Sub


    ''' <summary>
    ''' The flags are only ever set, never cleared. The extension is compared in lower case, and
    ''' .wav counts as audio even though the file filter offers only mp4 and mp3.
    ''' </summary>
    Public Sub IsMediaType()
        Dim extension As String = System.IO.Path.GetExtension(mFilename).ToLower()
        If (extension.Equals(".mp3") Or extension.Equals(".wav")) Then
            IsAudioFile = True
        End If
        If (extension.Equals(".mp4")) Then
            IsVideoFile = True
        End If
    End Sub

    Private Sub txtName_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtName.TextChanged

    End Sub

    Private Sub cmdCancel_Init_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel_Init.Click

    End Sub
End Class
