' Saves the edited program to a .db file, connects to and monitors a networked device, drives
' local media playback alongside remote player commands, and keeps undo snapshots of a sequence.
' Saving copies a single media track next to the target file, repoints the track to the copy, then
' lets GuardarConfig fill the working database, which is copied over the target. Each connect path
' starts at most one background loop, UpdateConnectionStatus, which polls the link every 300 ms,
' pings it and marshals menu updates to the UI thread. The play, pause and stop handlers share
' WaitAfterPlayerAction with that loop: a remote command sets it, and the loop clears it a few
' polls later so the buttons accept input again.
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Microsoft.Win32

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Saves under LastSavedFileName, or asks for a path first when nothing has been saved yet.
    ''' Both branches run the same media copy and database copy against their target folder, and
    ''' only sequence 0 is checked for media.
    ''' </summary>
    Private Sub GuardarPrograma()
        Dim Archivo As String
        Dim NombreArchivo As String
        ' Records which track was found, 1 for audio and 2 for video; it decides which FileName is
        ' rewritten after a successful copy.
        Dim TrackIndex As Int16 = 0

        Dim err As Boolean = False

        If LastSavedFileName = "" Then

            Dim saveFileDialg As New SaveFileDialog

            saveFileDialg.FileName = "Program"
            saveFileDialg.DefaultExt = ".db"
            saveFileDialg.Filter = "Db archives (.db)|*.db"
            ' Cancelling the dialog leaves everything as it was, including ProgramChanged.
            If saveFileDialg.ShowDialog() = True Then

                Dim NuevoPath As String = saveFileDialg.FileName

                Archivo = ""
                NombreArchivo = ""

                ' An array length of exactly 2 is treated as one loaded track at index 0. When
                ' both the audio and video arrays qualify, the video check runs second and wins.
                If prog.sequences(0).audios.Length = 2 Then
                    Archivo = prog.sequences(0).audios(0).FileName
                    NombreArchivo = Path.GetFileName(prog.sequences(0).audios(0).FileName)
                    TrackIndex = 1
                End If
                If prog.sequences(0).videos.Length = 2 Then
                    Archivo = prog.sequences(0).videos(0).FileName
                    NombreArchivo = Path.GetFileName(prog.sequences(0).videos(0).FileName)
                    TrackIndex = 2
                End If

                Dim nuevoArchivo As String
                ' The media file goes into the same folder as the .db file under its own name,
                ' e.g. saving to shows\Program.db with song.mp3 loaded gives shows\song.mp3. With
                ' no track the path is unused, because Archivo stays empty.
                nuevoArchivo = Path.GetDirectoryName(NuevoPath) & "\" & NombreArchivo

                If Archivo <> "" Then
                    ' A file already present under that name is reused without copying, and the
                    ' track is still repointed to it.
                    If (My.Computer.FileSystem.FileExists(nuevoArchivo) = False) Then
                        Try
                            ' OnlyErrorDialogs lets the file system show its own error dialog,
                            ' DoNothing keeps a user cancel from throwing, and any exception is
                            ' recorded in err.
                            My.Computer.FileSystem.CopyFile(Archivo, nuevoArchivo, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                        Catch ex2 As Exception
                            err = True
                        End Try
                    End If

                    ' After a failed copy the track keeps its old path, and the save still goes on
                    ' once the warning is closed.
                    If err = True Then
                        MessageBox.Show(lang.rm.GetString("msgBoxText2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    Else
                        If TrackIndex = 1 Then
                            prog.sequences(0).audios(0).FileName = nuevoArchivo
                        Else
                            prog.sequences(0).videos(0).FileName = nuevoArchivo
                        End If
                    End If

                End If

                ' Runs before temp.db is copied; when the check is cancelled (True) nothing is
                ' written.
                If GuardarConfig() Then Exit Sub

                ' The working database is copied over the chosen file; only after that does the
                ' path become LastSavedFileName and the change flag clear.
                My.Computer.FileSystem.CopyFile("C:\PELTARO\temp\temp.db", NuevoPath, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                LastSavedFileName = NuevoPath
                ProgramChanged = False

                ' The window title shows the saved file name without its extension.
                Title = "PELTARO L800" & " (" & Path.GetFileNameWithoutExtension(NuevoPath) & ")"
            End If

        Else
            ' Same steps as the first save, aimed at the folder of LastSavedFileName; the title
            ' keeps what the first save set.
            Archivo = ""
            NombreArchivo = ""

            If prog.sequences(0).audios.Length = 2 Then
                Archivo = prog.sequences(0).audios(0).FileName
                NombreArchivo = Path.GetFileName(prog.sequences(0).audios(0).FileName)
                TrackIndex = 1
            End If
            If prog.sequences(0).videos.Length = 2 Then
                Archivo = prog.sequences(0).videos(0).FileName
                NombreArchivo = Path.GetFileName(prog.sequences(0).videos(0).FileName)
                TrackIndex = 2
            End If

            Dim nuevoArchivo As String
            nuevoArchivo = Path.GetDirectoryName(LastSavedFileName) & "\" & NombreArchivo

            If Archivo <> "" Then
                If (My.Computer.FileSystem.FileExists(nuevoArchivo) = False) Then
                    Try
                        My.Computer.FileSystem.CopyFile(Archivo, nuevoArchivo, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                    Catch ex As Exception
                        err = True
                    End Try
                End If

                If err = True Then
                    MessageBox.Show(lang.rm.GetString("msgBoxText2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Else
                    If TrackIndex = 1 Then
                        prog.sequences(0).audios(0).FileName = nuevoArchivo
                    Else
                        prog.sequences(0).videos(0).FileName = nuevoArchivo
                    End If
                End If

            End If

            If GuardarConfig() Then Exit Sub

            My.Computer.FileSystem.CopyFile("C:\PELTARO\temp\temp.db", LastSavedFileName, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
            ProgramChanged = False
        End If
    End Sub

    Private Sub Image_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)

    End Sub

    Private Sub GirdMain_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles GirdMain.SizeChanged
        ' The graph canvas takes the height the grid has left after the caption and cursor labels,
        ' then is redrawn at that size.
        canvasChannelGraph.Height = GirdMain.ActualHeight - lblChannelCaption.Height - lblChannelCursor.Height
        refreshChannel()
    End Sub

    Private Sub ScrolChannelList_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles ScrolChannelList.SizeChanged
        ' A zero height during layout is ignored. When CanvasChannelListHeight is shorter than the
        ' viewport, the list canvas is stretched to fill it; this handler never shrinks it.
        If ScrolChannelList.ActualHeight > 0 Then

            If CanvasChannelListHeight < ScrolChannelList.ActualHeight Then
                canvasChannelList.Height = ScrolChannelList.ActualHeight
            End If

        End If
    End Sub

    ''' <summary>
    ''' Builds a three-row table of channels whose first and last points differ: row 0 for PWM
    ''' channels, row 1 for RGB and row 2 for RGBW, each entry stored as 1000 plus the channel
    ''' index. Columns fill from 0 within each row, and the second dimension grows with ReDim
    ''' Preserve, which in VB can resize only the last dimension.
    ''' </summary>
    Private Function ComprobarAlvimex() As Integer(,)

        Dim Out_Value(2, 0) As Integer
        Dim Counter As Integer = 0
        Dim OutCounter As Integer = 0

        Dim index As Integer = 0

        ' The loop stops at Length - 2, and the last point is read at Points.Length - 2. An
        ' exception for a channel, e.g. an empty or one-element points array that gives index 0 or
        ' -1 out of range, is swallowed and that channel is skipped.
        For index = 0 To prog.sequences(0).pwmChannels.Length - 2
            Try
                If prog.sequences(0).pwmChannels(index).Points(0).Value <> prog.sequences(0).pwmChannels(index).Points(prog.sequences(0).pwmChannels(index).Points.Length - 2).Value Then
                    Counter = Counter + 1
                    ReDim Preserve Out_Value(2, Counter)
                    ' Example: if PWM channel 3 is the second changed channel found, it lands in
                    ' Out_Value(0, 1) as 1003.
                    Out_Value(0, Counter - 1) = 1000 + index
                End If
            Catch
            End Try
        Next
        ' OutCounter keeps the longest row so far, so later rows grow the array only when they go
        ' past it.
        If Counter > OutCounter Then
            OutCounter = Counter
        End If
        Counter = 0

        For index = 0 To prog.sequences(0).rgbChannels.Length - 2
            Dim Val1 As Double
            Dim Val2 As Double

            Try
                ' RGB values are compared through convertRGBtoY, so two colours giving the same
                ' result count as unchanged.
                Val1 = convertRGBtoY(prog.sequences(0).rgbChannels(index).Points(0).Value)
                Val2 = convertRGBtoY(prog.sequences(0).rgbChannels(index).Points(prog.sequences(0).rgbChannels(index).Points.Length - 2).Value)

                If Val1 <> Val2 Then
                    Counter = Counter + 1
                    If Counter > OutCounter Then
                        ReDim Preserve Out_Value(2, Counter)
                    End If
                    Out_Value(1, Counter - 1) = 1000 + index
                End If
            Catch
            End Try
        Next
        If Counter > OutCounter Then
            OutCounter = Counter
        End If
        Counter = 0

        For index = 0 To prog.sequences(0).rgbwChannels.Length - 2
            Dim Val1 As Double
            Dim Val2 As Double

            Try
                Val1 = convertRGBWtoY(prog.sequences(0).rgbwChannels(index).Points(0).Value)
                Val2 = convertRGBWtoY(prog.sequences(0).rgbwChannels(index).Points(prog.sequences(0).rgbwChannels(index).Points.Length - 2).Value)

                If Val1 <> Val2 Then
                    Counter = Counter + 1
                    If Counter > OutCounter Then
                        ReDim Preserve Out_Value(2, Counter)
                    End If
                    Out_Value(2, Counter - 1) = 1000 + index
                Else
                    ' When the converted values match, element 3 of the value is compared on its
                    ' own, so a change only in that element still marks the channel.
                    If prog.sequences(0).rgbwChannels(index).Points(0).Value(3) <> prog.sequences(0).rgbwChannels(index).Points(prog.sequences(0).rgbwChannels(index).Points.Length - 2).Value(3) Then

                        Counter = Counter + 1
                        If Counter > OutCounter Then
                            ReDim Preserve Out_Value(2, Counter)
                        End If
                        Out_Value(2, Counter - 1) = 1000 + index
                    End If
                End If
            Catch
            End Try
        Next
        If Counter > OutCounter Then
            OutCounter = Counter
        End If

        ' Unfilled cells stay 0, which no entry can equal because every entry is 1000 or more.
        Return Out_Value
    End Function

    Private Sub Desconectar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Only the remote link is dropped; clearing WaitAfterPlayerAction and the slider lets the
        ' local player accept commands at once.
        If Comunication.ConnectionState = True Then
            WaitAfterPlayerAction = False
            sliderTime.Value = 0

            Comunication.DisConnect()
        End If
    End Sub

    ''' <summary>
    ''' Toggles the link: it disconnects when connected. Otherwise it connects to the stored last
    ''' address, or to a built-in default that is then stored when no address is saved.
    ''' </summary>
    Private Sub ConctarAequipo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ConctarAequipo.Click
        If Comunication.ConnectionState = True Then
            WaitAfterPlayerAction = False
            sliderTime.Value = 0

            Comunication.DisConnect()
        Else

            If My.Settings.lastIp <> "" Then
                IPAddres = My.Settings.lastIp

                ' The status loop starts only when it is not already running, so one poller serves
                ' every connect path. The wait flag blocks the player buttons until that loop
                ' clears it.
                If (ConnectionStatusIsRunning = False) Then
                    WaitAfterPlayerAction = True
                    sliderTime.Value = 0
                    ConectionStatusTh = New Thread(AddressOf UpdateConnectionStatus)
                    ConectionStatusTh.Start()
                End If
                Comunication.Connect(14400, IPAddres)
            Else
                If (ConnectionStatusIsRunning = False) Then
                    WaitAfterPlayerAction = True
                    sliderTime.Value = 0
                    ConectionStatusTh = New Thread(AddressOf UpdateConnectionStatus)
                    ConectionStatusTh.Start()
                End If

                My.Settings.lastIp = "192.168.2.1"
                IPAddres = My.Settings.lastIp
                Comunication.Connect(14400, IPAddres)

            End If
            ' Settings are saved on both connect branches.
            My.Settings.Save()

        End If
    End Sub

    ''' <summary>
    ''' Connects to the built-in default address without storing it in settings.
    ''' </summary>
    Private Sub Conectar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If (ConnectionStatusIsRunning = False) Then
            WaitAfterPlayerAction = True
            sliderTime.Value = 0
            ConectionStatusTh = New Thread(AddressOf UpdateConnectionStatus)
            ConectionStatusTh.Start()
        End If

        IPAddres = "192.168.2.1"
        Comunication.Connect(14400, IPAddres)
    End Sub

    ''' <summary>
    ''' The dialog opens prefilled with the current address, and btnDelete carries the connect
    ''' caption.
    ''' </summary>
    Private Sub ConectarWifi_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ConexectarWifi.Click
        Dim wifiWin As New dlgConWifi
        wifiWin.Title = lang.rm.GetString("menuWifiTitle")
        wifiWin.label.Content = lang.rm.GetString("menuWifiIpLable")
        wifiWin.btnCancel.Content = lang.rm.GetString("menuWifiCancelBtn")
        wifiWin.btnDelete.Content = lang.rm.GetString("menuWifiConnectBtn")

        wifiWin.tbIp.Text = IPAddres

        wifiWin.tbIp.Focus()

        wifiWin.ShowDialog()

        If wifiWin.DialogResult = True Then
            ' An empty entry skips connecting but is still stored as the last address, so
            ' ConctarAequipo then falls back to the default.
            If (wifiWin.tbIp.Text <> "") Then
                IPAddres = wifiWin.tbIp.Text

                If (ConnectionStatusIsRunning = False) Then
                    WaitAfterPlayerAction = True
                    sliderTime.Value = 0
                    ConectionStatusTh = New Thread(AddressOf UpdateConnectionStatus)
                    ConectionStatusTh.Start()
                End If

                Comunication.Connect(14400, IPAddres)
            End If

            My.Settings.lastIp = wifiWin.tbIp.Text
            My.Settings.Save()
        End If
    End Sub

    ''' <summary>
    ''' Runs on its own thread until ExitProgram is set, polling every 300 ms;
    ''' ConnectionStatusIsRunning keeps the connect handlers from starting a second copy.
    ''' </summary>
    Private Sub UpdateConnectionStatus()
        ConnectionStatusIsRunning = True
        Dim i As Integer = 0
        Dim j As Integer = 0

        While ExitProgram = False
            Thread.Sleep(300)

            If Comunication.ConnectionState = True Then
                ' While connected, a set wait flag survives two polls as j goes 1, then 2; the
                ' third poll resets j and clears the flag, about 900 ms after the first poll that
                ' sees it.
                If WaitAfterPlayerAction = True Then
                    If j < 2 Then
                        j = j + 1

                    Else
                        j = 0
                        WaitAfterPlayerAction = False
                    End If
                End If

                ' i advances only on connected polls, so a ping goes out on every fifth one, about
                ' every 1.5 s of connected time.
                i = i + 1
                If i = 5 Then
                    Comunication.SendPing()

                    i = 0
                End If
            End If
            If Comunication.ConnectionState = True Then
                ' Controls belong to the UI thread, so every change goes through
                ' Dispatcher.Invoke, which blocks this loop until the UI applies it. The upload
                ' item is visible only while connected.
                Dispatcher.Invoke(New Action(Sub() Actualizar.Visibility = Windows.Visibility.Visible))

                Dispatcher.Invoke(New Action(Sub()
                                                 EstadoConexion.Header = lang.rm.GetString("menu_ConnectionState1")
                                                 ConctarAequipo.Header = lang.rm.GetString("menu_DisconnectFromDevice")
                                                 EstadoConexion.Foreground = Brushes.ForestGreen
                                             End Sub))
            Else
                ' connecting is read only after ConnectionState is false, which gives three shown
                ' states: connected, connecting and disconnected.
                If Comunication.connecting = True Then
                    Dispatcher.Invoke(New Action(Sub() Actualizar.Visibility = Windows.Visibility.Hidden))

                    Dispatcher.Invoke(New Action(Sub()
                                                     EstadoConexion.Header = lang.rm.GetString("menu_Connecting")
                                                     ConctarAequipo.Header = lang.rm.GetString("menu_ConnectToDevice")
                                                     EstadoConexion.Foreground = Brushes.Black
                                                 End Sub))
                Else
                    ' Not connected and not connecting: the local player is free again.
                    WaitAfterPlayerAction = False
                    Dispatcher.Invoke(New Action(Sub() Actualizar.Visibility = Windows.Visibility.Hidden))

                    Dispatcher.Invoke(New Action(Sub()
                                                     EstadoConexion.Header = lang.rm.GetString("menu_ConnectionState2")

                                                     ConctarAequipo.Header = lang.rm.GetString("menu_ConnectToDevice")
                                                     EstadoConexion.Foreground = Brushes.Red
                                                 End Sub))
                End If
            End If
        End While

        ' Cleared on exit so that a later connect could start the loop again.
        ConnectionStatusIsRunning = False

    End Sub
    Private Sub EstadoConexion_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles EstadoConexion.Click

    End Sub
    Private Sub cmdMonday_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles cmdMonday.MouseDoubleClick

    End Sub

    Private Sub cmdTuesday_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles cmdTuesday.MouseDoubleClick

    End Sub

    Private Sub cmdWednesday_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles cmdWednesday.MouseDoubleClick

    End Sub

    Private Sub cmdThursday_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles cmdThursday.MouseDoubleClick

    End Sub

    Private Sub cmdFriday_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles cmdFriday.MouseDoubleClick

    End Sub

    Private Sub cmdSaturday_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles cmdSaturday.MouseDoubleClick

    End Sub

    Private Sub cmdSunday_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles cmdSunday.MouseDoubleClick

    End Sub

    ''' <summary>
    ''' Offers to save when there are unsaved changes. The window closes whatever the answer, and
    ''' also when the save dialog is cancelled, because e.Cancel is not set here.
    ''' </summary>
    Private Sub mainWindow_Closing(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If ProgramChanged = True Then
            If MessageBox.Show(lang.rm.GetString("msgBoxText3"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                GuardarPrograma()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The upload runs on the UI thread until SendProgramByTCP returns, with Uploading raised
    ''' around it. The wait flag keeps the player buttons blocked until the status loop releases it.
    ''' </summary>
    Private Sub Actualizar_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Actualizar.Click
        WaitAfterPlayerAction = True
        sliderTime.Value = 0

        Comunication.Uploading = True
        Dim enviado As Boolean = Comunication.SendProgramByTCP(prog)
        Comunication.Uploading = False
        If enviado Then
            MessageBox.Show(lang.rm.GetString("msgBoxText4"), lang.rm.GetString("msgBoxTitle3"), MessageBoxButton.OK, MessageBoxImage.Asterisk)
        Else
            MessageBox.Show(lang.rm.GetString("msgBoxText5"), lang.rm.GetString("msgBoxTitle3"), MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub

    Private Sub ConfigurarRedWIFI_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ConfigurarRedWIFI.Click

        Dim subWin As New dlgConfigWIFI
        subWin.Title = lang.rm.GetString("dlgConfigWIFI_Title")
        subWin.dlgConfigWIFI_WifisAvailable.Content = lang.rm.GetString("dlgConfigWIFI_WifisAvailable") & ":"
        subWin.dlgConfigWIFI_WifiKey.Content = lang.rm.GetString("dlgConfigWIFI_WifiKey") & ":"
        subWin.cmdSend.Content = lang.rm.GetString("dlgConfigWIFI_BtnSend")
        subWin.cmdCancel.Content = lang.rm.GetString("dlgConfigWIFI_BtnCancel")

        ' The dialog works on the same connection object. A returnValue of 1 or 2 picks the
        ' confirmation shown, and other values show none.
        subWin.SetConnection(Comunication)

        subWin.ShowDialog()

        If subWin.DialogResult = True Then
            If subWin.returnValue = 1 Then
                MessageBox.Show(lang.rm.GetString("msgBoxText6"), lang.rm.GetString("msgBoxTitle3"), MessageBoxButton.OK, MessageBoxImage.Asterisk)
            ElseIf subWin.returnValue = 2 Then
                MessageBox.Show(lang.rm.GetString("msgBoxText7"), lang.rm.GetString("msgBoxTitle3"), MessageBoxButton.OK, MessageBoxImage.Asterisk)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ignored while a remote command is pending. The remote stop goes out before local media stops
    ''' and sets the wait flag itself.
    ''' </summary>
    Private Sub cmdMediaStop_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdMediaStop.Click
        If WaitAfterPlayerAction = False Then

            If Comunication.ConnectionState = True Then
                WaitAfterPlayerAction = True
                Comunication.PlayerStop()
            End If

            If Reproduciendo = True Then
                ' Both checks act on the one mediaFrame, so with both audio and video it is paused
                ' and stopped twice.
                If prog.sequences(prog.currSequence).videos.Length > 1 Then
                    mediaFrame.Pause()
                    mediaFrame.Stop()
                End If

                If prog.sequences(prog.currSequence).audios.Length > 1 Then
                    mediaFrame.Pause()
                    mediaFrame.Stop()
                End If

                Reproduciendo = False

                ' th is the Timer100ms thread started by play; it is aborted here.
                th.Abort()

                sliderTime.IsEnabled = True
                ButtonPLAY.Source = New BitmapImage(New Uri("Icons/iconPlay.png", UriKind.Relative))

            End If
            ' The slider returns to 0 even when nothing was playing.
            sliderTime.Value = 0
        End If
    End Sub

    Private Sub cmdMediaPlay_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdMediaPlay.Click
        If WaitAfterPlayerAction = False Then
            If Reproduciendo = False Then
                Reproduciendo = True
                ' Playing from the end of the slider restarts from 0.
                If sliderTime.Value = sliderTime.Maximum Then
                    sliderTime.Value = 0
                End If
                Dim Begin As Long
                Dim Audios As Long
                Dim currPosition As Long

                If prog.sequences(prog.currSequence).videos.Length > 1 Then

                    mediaFrame.Source = New Uri(prog.sequences(prog.currSequence).videos(0).FileName, UriKind.RelativeOrAbsolute)

                    ' Begin is the track start relative to the slider origin, in tenths: a video
                    ' at 150 with the slider starting at 50 gives Begin 100, so a slider value of
                    ' 130 plays from 30 tenths, a 3000 ms TimeSpan.
                    Begin = prog.sequences(prog.currSequence).videos(0).StartTime - str2Tenths(lblSliderBegin.Content)

                    ' Media starts only when the slider lies inside the track's span; otherwise
                    ' the timer thread still runs with nothing playing.
                    If (sliderTime.Value >= Begin) And (sliderTime.Value <= Begin + prog.sequences(prog.currSequence).videos(0).Duration - 0) Then


                        mediaFrame.Source = New Uri(prog.sequences(prog.currSequence).videos(0).FileName, UriKind.RelativeOrAbsolute)

                        currPosition = sliderTime.Value - Begin

                        Dim tSpan As New TimeSpan(0, 0, 0, 0, currPosition * 100)

                        mediaFrame.Play()
                        mediaFrame.Position = tSpan
                    End If
                End If
                ' When both tracks exist, the audio source replaces the video on the same
                ' mediaFrame.
                If prog.sequences(prog.currSequence).audios.Length > 1 Then

                    mediaFrame.Source = New Uri(prog.sequences(prog.currSequence).audios(0).FileName, UriKind.RelativeOrAbsolute)

                    Audios = prog.sequences(prog.currSequence).audios(0).StartTime - str2Tenths(lblSliderBegin.Content)

                    If (sliderTime.Value >= Audios) And (sliderTime.Value <= Audios + prog.sequences(prog.currSequence).audios(0).Duration) Then


                        currPosition = sliderTime.Value - Audios
                        Dim tSpan As New TimeSpan(0, 0, 0, 0, currPosition * 100)

                        mediaFrame.Play()

                        Thread.Sleep(100)
                        mediaFrame.Close()
                        mediaFrame.Play()

                        mediaFrame.Position = tSpan

                    End If
                End If
                ' The slider is locked while Timer100ms drives it, and canvasAudio is cleared
                ' before that thread starts.
                sliderTime.IsEnabled = False

                canvasAudio.Children.Clear()
                th = New Thread(AddressOf Timer100ms)
                th.Start()

                If Comunication.ConnectionState = True Then

                    WaitAfterPlayerAction = True
                    ' The device is told to play from the same slider value, in the same tenths.
                    Comunication.PlayFromTenth(sliderTime.Value)
                End If

            End If
        End If
    End Sub

    Private Sub cmdMediaPause_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdMediaPause.Click
        If WaitAfterPlayerAction = False Then
            If Reproduciendo = True Then

                If prog.sequences(prog.currSequence).videos.Length > 1 Then
                    mediaFrame.Pause()
                End If
                If prog.sequences(prog.currSequence).audios.Length > 1 Then
                    mediaFrame.Pause()
                End If

                Reproduciendo = False

                th.Abort()

                sliderTime.IsEnabled = True

                If Comunication.ConnectionState = True Then
                    ' At the slider's end the device gets a stop instead of a pause.
                    If sliderTime.Value = sliderTime.Maximum Then
                        WaitAfterPlayerAction = True
                        Comunication.PlayerStop()
                    Else
                        WaitAfterPlayerAction = True
                        Comunication.PlayerPause()
                    End If
                End If


            End If
        End If

    End Sub

    Private Sub cmdMediaPrev_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdMediaPrev.Click
        ' Jumps only while stopped; during playback the slider is disabled and driven by the timer
        ' thread.
        If Reproduciendo = False Then
            sliderTime.Value = 0
        End If
    End Sub

    Private Sub cmdMediaEnd_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdMediaEnd.Click
        If Reproduciendo = False Then
            sliderTime.Value = sliderTime.Maximum
        End If
    End Sub

    Private Sub mainWindow_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Closed

        ' ExitProgram ends the status loop at its next poll, while the connections close at once.
        ExitProgram = True
        Comunication.tcpClient.Close()
        Comunication.KillConnections()

        If Reproduciendo = True Then
            mediaFrame.Stop()
            mediaFrame.Close()

            Reproduciendo = False
            th.Abort()
        End If

    End Sub

    ''' <summary>
    ''' CopyOfprog holds MAX_UNDO + 1 single-sequence snapshots, and UndoSeq records which sequence
    ''' each came from. When full, every snapshot moves down one slot and slot 0 drops out;
    ''' otherwise the current sequence goes into slot CurrentUndo + 1.
    ''' </summary>
    Private Sub SaveChangesInUndoChangesArray()
        Dim Index As Int16 = 0

        If CurrentUndo = MAX_UNDO Then
            ' Example with MAX_UNDO of 3: slot 1 moves to 0, 2 to 1 and 3 to 2, then the current
            ' state goes into slot 3 and CurrentUndo stays 3.
            For Index = 0 To MAX_UNDO - 1

                ' Each destination sequence is reset first and then filled by CloneSeqToNewSeq
                ' from the next slot up.
                CopyOfprog(Index).resetSequence(0)
                CopyOfprog(Index + 1).CloneSeqToNewSeq(CopyOfprog(Index).sequences(0), False)
                UndoSeq(Index) = UndoSeq(Index + 1)
            Next

            ' In the full case CurrentUndo, SavedUndoCount and both buttons keep their values.
            CopyOfprog(MAX_UNDO).resetSequence(0)
            prog.CloneSeqToNewSeq(CopyOfprog(MAX_UNDO).sequences(0), False)
            UndoSeq(MAX_UNDO) = prog.currSequence
        Else
            CopyOfprog(CurrentUndo + 1).resetSequence(0)
            prog.CloneSeqToNewSeq(CopyOfprog(CurrentUndo + 1).sequences(0), False)
            UndoSeq(CurrentUndo + 1) = prog.currSequence

            CurrentUndo += 1
            btnDeshacer.IsEnabled = True

            ' A new snapshot ends the redo steps that lay past it.
            SavedUndoCount = CurrentUndo + 1
            btnRehacer.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Restores the snapshot one step back into the day it was taken from. The selected channel is kept
    ''' across the restore, so the same track stays selected afterwards.
    ''' </summary>
    Private Sub menuEditUndo(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Static lasttrack As Int16 = 0
        Dim oldTrack As Integer = prog.currChannel

        IsUndoRedo = True

        ' Nothing happens until at least one snapshot has been saved.
        If SavedUndoCount > 0 Then

            ' If CurrentUndo has moved past the saved snapshots, it is pulled back to
            ' SavedUndoCount - 1, the newest slot.
            If CurrentUndo > SavedUndoCount Then
                CurrentUndo = SavedUndoCount - 1

            End If

            ' Restores slot CurrentUndo - 1: from CurrentUndo 2 the snapshot in slot 1 is loaded
            ' and CurrentUndo becomes 1. At 0 there is nothing older, so undo is disabled and redo
            ' stays available.
            If CurrentUndo > 0 Then
                ' The snapshot goes back into the day it was taken from, which becomes the current day.
                prog.currSequence = UndoSeq(CurrentUndo - 1)
                ProgramChanged = True

                ' Three cases by media: both the live sequence and the snapshot have media; the
                ' live one has media and the snapshot has none; or any other mix.
                If prog.sequences(prog.currSequence).SecuenceHaveMedia > 0 And CopyOfprog(CurrentUndo - 1).sequences(0).SecuenceHaveMedia > 0 Then
                    ' The snapshot gets only the track loaded now, so restoring it again adds no second one.
                    CopyOfprog(CurrentUndo - 1).sequences(0).videos = New cVideo(0) {}
                    CopyOfprog(CurrentUndo - 1).sequences(0).audios = New cAudio(0) {}

                    Try
                        ' A SecuenceHaveMedia of 1 is handled as a video track and 2 as an audio
                        ' track. A failure while building the track is swallowed, and the snapshot
                        ' is then restored without media.
                        If prog.sequences(prog.currSequence).SecuenceHaveMedia = 1 Then
                            Dim vid As New cVideo(prog.sequences(prog.currSequence).videos(0).Name, prog.sequences(prog.currSequence).videos(0).FileName, prog.sequences(prog.currSequence).videos(0).StartTime)
                            CopyOfprog(CurrentUndo - 1).sequences(0).addVideo(vid)
                        Else

                            If prog.sequences(prog.currSequence).SecuenceHaveMedia = 2 Then
                                Dim aud As New cAudio(prog.sequences(prog.currSequence).audios(0).Name, prog.sequences(prog.currSequence).audios(0).FileName, prog.sequences(prog.currSequence).audios(0).StartTime)
                                CopyOfprog(CurrentUndo - 1).sequences(0).addAudio(aud)
                            End If
                        End If
                    Catch
                    End Try

                    prog.resetSequence(prog.currSequence)
                    CopyOfprog(CurrentUndo - 1).CloneSeqToNewSeq(prog.sequences(prog.currSequence), True)

                    CurrentUndo -= 1
                    btnRehacer.IsEnabled = True
                Else

                    If prog.sequences(prog.currSequence).SecuenceHaveMedia > 0 And CopyOfprog(CurrentUndo - 1).sequences(0).SecuenceHaveMedia = 0 Then

                        prog.resetSequence(prog.currSequence)
                        CopyOfprog(CurrentUndo - 1).CloneSeqToNewSeq(prog.sequences(prog.currSequence), True)

                        CurrentUndo -= 1
                        btnRehacer.IsEnabled = True
                    Else
                        ' In the remaining case the snapshot is copied with False, and LastVideo
                        ' or LastAudio is added when the restored sequence reports media.
                        prog.resetSequence(prog.currSequence)
                        CopyOfprog(CurrentUndo - 1).CloneSeqToNewSeq(prog.sequences(prog.currSequence), False)

                        If prog.sequences(prog.currSequence).SecuenceHaveMedia = 1 Then
                            prog.sequences(prog.currSequence).addVideo(LastVideo)
                        Else
                            If prog.sequences(prog.currSequence).SecuenceHaveMedia = 2 Then
                                prog.sequences(prog.currSequence).addAudio(LastAudio)
                            End If
                        End If

                        CurrentUndo -= 1
                        btnRehacer.IsEnabled = True
                    End If
                End If
            Else
                btnDeshacer.IsEnabled = False
                btnRehacer.IsEnabled = True
            End If

            prog.currChannel = oldTrack
            ' The list and graph are redrawn after the channel index is put back, so they show the
            ' reverted data.
            refreshChannelList()
            refreshChannel()

        End If
    End Sub

End Class
