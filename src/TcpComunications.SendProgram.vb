' Drives the export of a program over TCP. SendProgramByTCP asks for a name in dlgExport and saves
' the configuration with GuardarConfig. It then runs a step machine kept in the Static mStep,
' which can stream one media set (audio or video) and then temp.db, in packets of up to 60000
' bytes. Each network action is started by a Request or Send call and then polled until
' ThreadRunning is False, with ThreadSucces read as its result, so every step is a start followed
' by a wait. The other Send methods and DisConnect run a worker routine on ComunicationsThread;
' all except SendClear refuse to start while ThreadRunning is True and set it before starting.
Imports System.IO
Imports System.Net.Sockets
Imports System.Windows

Partial Public Class TcpComunications


    Public Function SendProgramByTCP(prog As cProgram) As Object
        ' These Static locals keep their values between calls. mStep is set back to 0 only at the
        ' end of the transfer branch. exportName keeps the last name typed, which pre-fills the dialog on
        ' the next call.
        Static mStep = 0
        ' Sub-step of the packet loops: 0 reads and sends a chunk, 1 waits for that send to
        ' finish. Because it is Static, it is set back to 0 at steps 5, 10 and 14 and after a
        ' failed send, not on entry.
        Static processStep = 0
        Static exportName As String = ""

        'DECLARACIONS VARIABLES
        Dim dl As dlgExport

        Dim ArchivoTempConfig As String
        Dim saveCancelled As Boolean

        Dim setModeResult As Nullable(Of Boolean)

        Dim i2 As Integer
        Dim FinalModeResult As Boolean
        '-1-GRAVAR FITXER CONFIG

        ArchivoTempConfig = "C:\PELTARO\temp\temp.db"


        dl = New dlgExport


        ' Pre-fills the dialog with the name from the last export that passed the save step, since
        ' exportName is Static and only updated there.
        If (exportName <> "") Then
            dl.textBox.Text = exportName
        End If

        ' The export dialog is shared with other uses; for TCP export the combo and its label are
        ' hidden.
        dl.comboBox.Visibility = System.Windows.Visibility.Hidden
        dl.label.Visibility = System.Windows.Visibility.Hidden

        ' The media checkbox appears only when the first program has exactly two audio or exactly
        ' two video entries. With two entries, the send loops below, which stop at Length - 2,
        ' send only entry 0.
        If prog(0).audios.Length = 2 Or prog(0).videos.Length = 2 Then
            dl.checkBoxSendMedia.Visibility = System.Windows.Visibility.Visible
        End If


        dl.SetIsTCPexport(True) 'ens indica que sha de fer linterface per mostrar la barra de progres enviant al visualitzador


        ' ShowDialog returns a Nullable(Of Boolean). Comparing it with True treats Nothing like
        ' False, so closing or cancelling the dialog skips everything and the method returns
        ' False.
        setModeResult = dl.ShowDialog()

        If (setModeResult = True) Then
            ' Now write to file

            'Modificacio */*/* aquesta linea nomes es per master i slave
            saveCancelled = GuardarConfig(prog) 'OK
            'la linea anterior 13-02-2019

            '-2-COPY DATABASE 
            If (saveCancelled = False) Then

                ' Saved only after GuardarConfig reports no cancel, so a cancelled save keeps the
                ' previous name for the next pre-fill.
                exportName = dl.textBox.Text
                Dim dbName As String
                dbName = exportName

                'Pasos que hay que hacer para enviar programa
                '0 guardar programa
                'X enviar archivos de multimedia si hace falta 
                'X enviar archivo de multimedia propiamente (paquetes) bucle
                'XXX pedir enviar base de datos espereta resultado:
                '3 enviar archivo de base de datos (paquetes) bucle
                '5 fin de transmison de base de datos

                Dim IsCheckBoxSendMediaChecked As Boolean

                ' IsChecked is nullable; testing for True maps an indeterminate or unset state to
                ' False.
                If (dl.checkBoxSendMedia.IsChecked = True) Then
                    IsCheckBoxSendMediaChecked = True
                Else
                    IsCheckBoxSendMediaChecked = False
                End If

                Dim NumVidFiles As Integer = 0
                Dim NumAudFiles As Integer = 0

                Dim max_progressBar As Integer = 0
                Dim progIndex As Integer

                ' Shown modeless, so the loop below keeps running. It is closed in steps 20 or 21,
                ' or when a media file is missing.
                Dim dlgStatus As New dlgSaveStatus
                dlgStatus.Show()

                'SI CHECKBOX ENVIAR VIDEOS ESTA CLICADO, LEER VIDEOS Y CONTINUAR
                'SI NO ESTA CLICADO A


                While (mStep < 25)
                    ' Each pass of the While runs one step. Wait steps leave mStep unchanged until
                    ' ThreadRunning is False, so the loop spins on the UI thread until the worker
                    ' finishes.
                    Select Case mStep

                        'CHECK CHECKBOX
                        Case 0
                            ' Without media the machine jumps straight to step 12, the database
                            ' transfer.
                            If (IsCheckBoxSendMediaChecked = True) Then
                                mStep = 1
                            Else
                                mStep = 12
                            End If

                            'SET TXT BEFORE POSSIBLE CHANGE ON BASE CASES
                        Case 1

                            'Load carpeta media files each time
                            progIndex = 0

                            ' When both lists have more than one entry, the second test overwrites
                            ' mStep, so the video set is sent and the audio set is not.
                            If (prog(progIndex).audios.Length > 1) Then
                                mStep = 2
                            End If

                            If (prog(progIndex).videos.Length > 1) Then
                                mStep = 7
                            End If


                        Case 2
                            ' i2 has not been assigned yet on this path, so this is entry 0.
                            Dim audioFile As String = prog(progIndex).audios(i2).FileName

                            If My.Computer.FileSystem.FileExists(audioFile) Then
                                audioFile = Path.GetFileName(audioFile)

                                ' The name sent comes from entry i2 and the size from entry 0;
                                ' both are entry 0 here.
                                Dim infoFile As New System.IO.FileInfo(prog(progIndex).audios(0).FileName)

                                ' ThreadSucces is cleared first so that step 3 cannot read a True
                                ' left over from an earlier operation as the result of this
                                ' request.
                                ThreadSucces = False
                                RequestSendMultimedia(audioFile, infoFile.Length.ToString)

                                mStep = 3
                            Else

                                dlgStatus.Close()
                                ' Exit While skips steps 20 and 21, so FinalModeResult stays
                                ' False. The mStep reset after the loop still runs.
                                MessageBox.Show(lang.rm.GetString("msgBoxText2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Warning)
                                Exit While
                            End If


                        Case 3
                            ' Leaves mStep at 3 while the request is still running, so this step
                            ' repeats until the worker has finished.
                            If (ThreadRunning = False) Then
                                If (ThreadSucces = True) Then
                                    mStep = 4
                                Else
                                    mStep = 20
                                End If
                            End If


                        Case 4

                            progIndex = 0

                            'PROGRESS BAR 

                            Dim progressAudio As Integer
                            ' Each file is worth 0 to 1000 progress units, and the label divides
                            ' by 10 to show a percent. In the shown code NumAudFiles stays 0, so
                            ' the bar starts at 0. For example, Position 30000 of a 60000-byte file
                            ' gives 500, shown as 50%.
                            progressAudio = NumAudFiles * 1000
                            dlgStatus.ProgressBarValue = progressAudio
                            dlgStatus.lblGuardando.Content = "Copiando archivos media... " & (dlgStatus.ProgressBarValue \ 10).ToString & "%"
                            dlgStatus.UpdateLayout()

                            ' Invoking at Background priority from the UI thread first runs queued
                            ' work of higher priority, such as layout and rendering, and then
                            ' UpdateProgressBar. This lets the dialog repaint while this method
                            ' holds the thread.
                            Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Background, New Action(AddressOf dlgStatus.UpdateProgressBar))

                            max_progressBar = dlgStatus.ProgressBarValue


                            'LOOP MEDIA 30 BENVIDA
                            For i2 = 0 To prog(progIndex).audios.Length - 2

                                Dim DataBaseMediaFileName As String = ""
                                DataBaseMediaFileName = prog(progIndex).audios(i2).FileName

                                Dim fs = New FileStream(DataBaseMediaFileName,
                                                         FileMode.Open, FileAccess.Read)

                                ' The loop runs while Position is at most Length - 1, so while a byte
                                ' is left. Together with the ReDim below, this sends the whole file.
                                ' An empty file never enters the loop and sends no packets.
                                Dim fileLenght As Int64 = fs.Length - 1 'per indicar el final del arxiu

                                ' Declared inside the For body, so each file starts with a fresh
                                ' 60000-byte buffer even after the previous file shrank it with
                                ' ReDim.
                                Dim filebytes(59999) As Byte
                                Dim sendBytes As Integer

                                While ((fileLenght >= fs.Position) And (mStep <> 20)) 'bucle 

                                    'Enviar un trocito tamaño TamPaque

                                    Select Case processStep
                                        Case 0
                                            ' For a 150000-byte file, fileLenght is 149999.
                                            ' Position 0 leaves 149999 and reads 60000. Position
                                            ' 60000 leaves 89999 and reads 60000. Position 120000
                                            ' leaves 29999, so the Else branch reads the last
                                            ' 30000.
                                            If ((fileLenght - fs.Position) >= 60000) Then
                                                sendBytes = fs.Read(filebytes, 0, 60000)
                                            Else
                                                ' ReDim(n) creates n + 1 elements, so the buffer
                                                ' equals the bytes left (Length - Position). A
                                                ' remainder of exactly 60000 also lands here and
                                                ' gets a 60000-byte buffer.
                                                ReDim filebytes(fileLenght - fs.Position)
                                                sendBytes = fs.Read(filebytes, 0, filebytes.Length)
                                            End If




                                            'PROGRESS_BAR BAREJANT PER TOT
                                            dlgStatus.ProgressBarValue = max_progressBar + CInt(fs.Position / fs.Length * 1000)
                                            dlgStatus.lblGuardando.Content = "Copiando archivos media... " & (dlgStatus.ProgressBarValue \ 10).ToString & "%"
                                            dlgStatus.UpdateLayout()
                                            Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Background, New Action(AddressOf dlgStatus.UpdateProgressBar))

                                            ThreadSucces = False
                                            ' The whole array is passed, so its length is the
                                            ' chunk length: 60000, or the remainder after the
                                            ' ReDim.
                                            SendMultimediaPacket(filebytes)

                                            processStep = 1

                                        Case 1
                                            ' An audio send failure ends the transfer at once,
                                            ' with no retry. Any files left in the For are then
                                            ' opened and closed without sending, because the While
                                            ' also tests mStep <> 20.
                                            If ((ThreadRunning = False)) Then
                                                If (ThreadSucces = True) Then
                                                    processStep = 0
                                                Else
                                                    processStep = 0
                                                    mStep = 20
                                                    Exit While
                                                End If
                                            End If

                                    End Select
                                End While

                                ''X 5 ENVIAR OK O FI
                                If (mStep <> 20) Then
                                    ' Set after each file, but the outer Select only sees step 5
                                    ' once the For has gone through every file.
                                    mStep = 5
                                End If

                                'Close FI
                                fs.Close()

                            Next

                        Case 5
                            ' Clears the packet sub-step so the next packet loop starts by
                            ' reading.
                            processStep = 0

                            If (ThreadRunning = False) Then
                                If (ThreadSucces = True) Then
                                    ThreadSucces = False
                                    ' ThreadSucces is cleared before the end message so step 6
                                    ' judges that message alone.
                                    SendMultimediaEnd()

                                    mStep = 6
                                Else
                                    mStep = 20
                                End If
                            End If

                            'FER LO MATEIX PER AVI
                        Case 6
                            If (ThreadRunning = False) Then
                                If (ThreadSucces = True) Then
                                    ' The audio path goes to step 11 and skips the video steps 7
                                    ' to 10.
                                    mStep = 11
                                Else
                                    mStep = 20
                                End If
                            End If
                            'Continue with Media 2

                            'Add into Media 2 branch
                        Case 7
                            ' Step 1 jumps here directly, so i2 is still 0 and this is entry 0.
                            Dim videoFile As String = prog(progIndex).videos(i2).FileName

                            If My.Computer.FileSystem.FileExists(videoFile) Then

                                videoFile = Path.GetFileName(videoFile)

                                ThreadSucces = False
                                ' As in the audio branch, the size comes from entry 0.
                                Dim infoFile As New System.IO.FileInfo(prog(progIndex).videos(0).FileName)
                                RequestSendMultimedia(videoFile, infoFile.Length.ToString)
                                mStep = 8
                            Else

                                dlgStatus.Close()
                                MessageBox.Show(lang.rm.GetString("msgBoxText2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Warning)
                                Exit While

                            End If

                        Case 8
                            If (ThreadRunning = False) Then
                                If (ThreadSucces = True) Then
                                    mStep = 9
                                Else
                                    mStep = 20
                                End If
                            End If

                        Case 9
                            progIndex = 0

                            'PROGRESS BAR 
                            Dim progressVideo As Integer
                            progressVideo = NumVidFiles * 1000
                            dlgStatus.ProgressBarValue = progressVideo
                            dlgStatus.lblGuardando.Content = "Copiando archivos media... " & (dlgStatus.ProgressBarValue \ 10).ToString & "%"
                            dlgStatus.UpdateLayout()

                            Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Background, New Action(AddressOf dlgStatus.UpdateProgressBar))


                            max_progressBar = dlgStatus.ProgressBarValue


                            'LOOP 2 
                            For i2 = 0 To prog(progIndex).videos.Length - 2

                                Dim DataBaseMediaFileName As String
                                DataBaseMediaFileName = prog(progIndex).videos(i2).FileName

                                Dim fs = New FileStream(DataBaseMediaFileName,
                            FileMode.Open, FileAccess.Read)

                                Dim fileLenght As Int64 = fs.Length - 1 'per indicar el final del arxiu

                                Dim filebytes(59999) As Byte
                                Dim sendBytes As Integer
                                ' Counts failed sends of the current chunk in a row; a success
                                ' sets it back to 0.
                                Dim auxComptador As Integer = 0

                                While ((fileLenght >= fs.Position) And (mStep <> 20)) 'bucle 

                                    'Enviar un trocito tamañó TamPaque

                                    Select Case processStep
                                        Case 0
                                            ' On a retry the chunk is not read again, so the same
                                            ' buffer is sent again and the file position stays
                                            ' put.
                                            If (auxComptador = 0) Then

                                                If ((fileLenght - fs.Position) >= 60000) Then
                                                    sendBytes = fs.Read(filebytes, 0, 60000)
                                                Else
                                                    ReDim filebytes(fileLenght - fs.Position)
                                                    sendBytes = fs.Read(filebytes, 0, filebytes.Length)
                                                End If

                                                'PROGRESS_BAR BAREJANT PER TOT
                                                dlgStatus.ProgressBarValue = max_progressBar + CInt(fs.Position / fs.Length * 1000)
                                                dlgStatus.lblGuardando.Content = "Copiando archivos media... " & (dlgStatus.ProgressBarValue \ 10).ToString & "%"
                                                dlgStatus.UpdateLayout()
                                                Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Background, New Action(AddressOf dlgStatus.UpdateProgressBar))

                                            End If

                                            ThreadSucces = False
                                            SendMultimediaPacket(filebytes)

                                            processStep = 1


                                        Case 1
                                            If ((ThreadRunning = False)) Then
                                                If (ThreadSucces = True) Then
                                                    processStep = 0
                                                    auxComptador = 0
                                                Else
                                                    processStep = 0
                                                    auxComptador += 1

                                                    ' Nine failures followed by a success reset the
                                                    ' counter to 0. Ten failures in a row close the
                                                    ' connection, show the warning and end the transfer
                                                    ' through step 20.
                                                    If auxComptador = 10 Then
                                                        auxComptador = 0
                                                        Try
                                                            ' Nested so that tcpClient.Close runs only if
                                                            ' networkStream.Close succeeds. Exceptions from
                                                            ' either are only written to the console.
                                                            networkStream.Close()

                                                            Try
                                                                tcpClient.Close()
                                                            Catch ex As Exception
                                                                Console.WriteLine("tcp tancat")
                                                                Console.WriteLine(ex.Message)

                                                            End Try
                                                        Catch ex As Exception
                                                            Console.WriteLine("network tancada")
                                                            Console.WriteLine(ex.Message)

                                                        End Try


                                                        MessageBox.Show(lang.rm.GetString("msgBoxText11_1") & vbCrLf & lang.rm.GetString("msgBoxText11_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Warning)
                                                        ' Setting 20 stops the While. The check after it
                                                        ' then keeps mStep at 20 instead of moving on to
                                                        ' step 10.
                                                        mStep = 20


                                                    End If

                                                End If
                                            End If

                                    End Select
                                End While

                                ''X 5 ENVIAR OK O FI
                                If (mStep <> 20) Then
                                    ' As with audio, the end step is only seen once every file in
                                    ' the For has been handled.
                                    mStep = 10
                                End If

                                'Close FI
                                fs.Close()


                            Next

                        Case 10
                            processStep = 0
                            If (ThreadRunning = False) Then
                                If (ThreadSucces = True) Then
                                    ThreadSucces = False
                                    ' The end message is sent only after the last packet's thread
                                    ' has finished successfully; step 11 then waits for its
                                    ' result.
                                    SendMultimediaEnd()

                                    mStep = 11
                                Else
                                    mStep = 20
                                End If

                            End If

                        Case 11

                            If (ThreadRunning = False) Then
                                If (ThreadSucces = True) Then
                                    ' Both media paths meet here before the database transfer.
                                    mStep = 12
                                Else
                                    mStep = 20
                                End If
                            End If

                            'SET TEXT
                        Case 12

                            Dim name As String
                            ' The copy is named after the exported name inside the same temp
                            ' folder.
                            name = "C:\PELTARO\temp\" & exportName
                            ' With OnlyErrorDialogs, errors are reported in a shell dialog. With
                            ' UICancelOption.DoNothing, a cancel in that dialog raises no
                            ' exception, and the machine goes on to the request.
                            My.Computer.FileSystem.CopyFile("C:\PELTARO\temp\temp.db", name, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)


                            ThreadSucces = False
                            ' dbName is the dialog text captured before the loop. This is
                            ' the name the player is given for the database.
                            RequestSendDataBase(dbName)

                            mStep = 13

                        Case 13
                            If (ThreadRunning = False) Then
                                If (ThreadSucces = True) Then
                                    mStep = 14
                                Else
                                    mStep = 20
                                End If
                            End If

                        Case 14
                            ' The packets are read from temp.db itself; the named copy made in
                            ' step 12 is not streamed.
                            Dim dbStream = New FileStream("C:\PELTARO\temp\temp.db",
                                              FileMode.Open, FileAccess.Read)

                            Dim fileLenght As Int64 = dbStream.Length - 1 'per indicar el final del arxiu

                            Dim filebytes(59999) As Byte
                            Dim sendBytes As Integer
                            ' Same retry counter as the video loop, set to 0 before the first
                            ' chunk.
                            Dim auxComptador As Integer

                            auxComptador = 0
                            processStep = 0
                            While ((fileLenght >= dbStream.Position) And (mStep <> 20)) 'bucle 


                                'Barres de progreso 
                                Select Case processStep
                                    Case 0
                                        ' A retry resends the unchanged buffer without reading or
                                        ' updating the progress.
                                        If (auxComptador = 0) Then
                                            If ((fileLenght - dbStream.Position) >= 60000) Then
                                                sendBytes = dbStream.Read(filebytes, 0, 60000)
                                            Else
                                                ReDim filebytes(fileLenght - dbStream.Position)
                                                sendBytes = dbStream.Read(filebytes, 0, filebytes.Length)
                                            End If


                                            ' The divisor here is fileLenght (Length - 1), unlike
                                            ' the media loops, which divide by Length. For a
                                            ' 120001-byte database, the first chunk gives 60000 /
                                            ' 120000 * 1000 = 500, shown as 50%.
                                            dlgStatus.ProgressBarValue = max_progressBar + CInt(dbStream.Position / fileLenght * 1000)
                                            dlgStatus.lblGuardando.Content = "Copiando archivos de base de datos.. " & (dlgStatus.ProgressBarValue \ 10).ToString & "%"
                                            dlgStatus.UpdateLayout()
                                            Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Background, New Action(AddressOf dlgStatus.UpdateProgressBar))

                                        End If

                                        ThreadSucces = False
                                        SendDataBasePacket(filebytes)

                                        processStep = 1

                                    Case 1
                                        If ((ThreadRunning = False)) Then
                                            If (ThreadSucces = True) Then
                                                processStep = 0
                                                auxComptador = 0

                                            Else
                                                processStep = 0
                                                auxComptador += 1
                                                ' After ten failed sends in a row, the connection is
                                                ' closed and the transfer ends as in the video loop.
                                                If auxComptador = 10 Then
                                                    auxComptador = 0
                                                    Try
                                                        networkStream.Close()

                                                        Try
                                                            tcpClient.Close()
                                                        Catch ex As Exception
                                                            Console.WriteLine("tcp tancat")
                                                            Console.WriteLine(ex.Message)

                                                        End Try
                                                    Catch ex As Exception
                                                        Console.WriteLine("network tancada")
                                                        Console.WriteLine(ex.Message)

                                                    End Try

                                                    MessageBox.Show(lang.rm.GetString("msgBoxText11_1") & vbCrLf & lang.rm.GetString("msgBoxText11_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Warning)
                                                    mStep = 20

                                                End If
                                            End If
                                        End If
                                End Select
                            End While

                            '5 ENVIAR OK O FI
                            processStep = 0

                            If (mStep <> 20) Then
                                mStep = 15
                            End If

                            'Close FI
                            dbStream.Close()



                        Case 15

                            If (ThreadRunning = False) Then
                                If (ThreadSucces = True) Then
                                    ThreadSucces = False
                                    ' The end-of-database message is sent only after the last
                                    ' packet succeeded; step 16 waits for its answer.
                                    SendDataBaseEnd()

                                    mStep = 16
                                Else
                                    mStep = 20
                                End If
                            End If

                        Case 16

                            If (ThreadRunning = False) Then
                                If (ThreadSucces = True) Then
                                    ' Step 21 is the only place FinalModeResult becomes True.
                                    mStep = 21
                                Else
                                    mStep = 20
                                End If
                            End If

                            'SET END 
                        Case 20
                            ' Step 20 is reached from every failed wait and from the ten-retry
                            ' limit. Errors while closing the status dialog are swallowed so the
                            ' loop can still reach 25.
                            Try

                                FinalModeResult = False
                                dlgStatus.Close()

                            Catch ex As Exception

                            End Try

                            ' 25 ends the While, because the loop runs only while mStep is below
                            ' 25.
                            mStep = 25

                        Case 21

                            Try

                                FinalModeResult = True
                                dlgStatus.Close()

                            Catch ex As Exception

                            End Try
                            mStep = 25

                        ' Empty on purpose: the While condition stops the loop before this case
                        ' would run again.
                        Case 25

                    End Select
                End While


                ' Also reached after an Exit While on a missing media file, so the next call
                ' starts from step 0.
                mStep = 0

            End If

        End If

        ' Boxed Boolean. It is False when the dialog is dismissed, the save is cancelled, a file
        ' is missing or a step fails, and True only after step 21.
        Return FinalModeResult

    End Function


    ''' <summary>
    ''' Unlike the methods below, it neither checks nor sets ThreadRunning before starting, and it
    ''' replaces the thread held in ComunicationsThread.
    ''' </summary>
    Public Sub SendClear()
        ComunicationsThread = New System.Threading.Thread(AddressOf mSendClear)
        ComunicationsThread.Start()
    End Sub


    Public Sub SendColorHDLR(ByVal mChannel As Byte, ByVal color As Integer)
        ' A call made while another operation runs is dropped without notice. Setting the flag
        ' before Start refuses a second call even before the new thread begins.
        If ThreadRunning = False Then
            ThreadRunning = True
            ' The lambda captures the arguments, so the worker gets the values passed to this
            ' call.
            ComunicationsThread = New System.Threading.Thread(Sub() mSendColorHDLR(mChannel, color))
            ComunicationsThread.Start()

        End If
    End Sub

    Public Sub SendColorHDLR_NC(ByVal mChannel As Byte, ByVal color As Integer)
        If ThreadRunning = False Then
            ThreadRunning = True
            ComunicationsThread = New System.Threading.Thread(Sub() mSendColorHDLR_NC(mChannel, color))
            ComunicationsThread.Start()
        End If
    End Sub

    Public Sub SendColorDMX(ByVal mChannel As Byte, ByVal color As Byte)
        If ThreadRunning = False Then
            ThreadRunning = True
            ComunicationsThread = New System.Threading.Thread(Sub() mSendColorDMX(mChannel, color))
            ComunicationsThread.Start()
        End If
    End Sub

    Public Sub SendColorDMX_NC(ByVal mChannel As Byte, ByVal color As Byte)
        If ThreadRunning = False Then
            ThreadRunning = True
            ComunicationsThread = New System.Threading.Thread(Sub() mSendColorDMX_NC(mChannel, color))
            ComunicationsThread.Start()
        End If
    End Sub
    Public Sub SendStateOUT(ByVal mChannel As Byte, ByVal color As Byte)
        If ThreadRunning = False Then
            ThreadRunning = True
            ComunicationsThread = New System.Threading.Thread(Sub() mSendStateOUT(mChannel, color))
            ComunicationsThread.Start()
        End If
    End Sub

    Public Sub SendStateOUT_NC(ByVal mChannel As Byte, ByVal color As Byte)
        If ThreadRunning = False Then
            ThreadRunning = True
            ComunicationsThread = New System.Threading.Thread(Sub() mSendStateOUT_NC(mChannel, color))
            ComunicationsThread.Start()
        End If
    End Sub

    Public Sub SendColorRGB(ByVal mChannel As Byte, ByVal colorR As Byte, ByVal colorG As Byte, ByVal colorB As Byte)
        If ThreadRunning = False Then
            ThreadRunning = True
            ComunicationsThread = New System.Threading.Thread(Sub() mSendColorRGB(mChannel, colorR, colorG, colorB))
            ComunicationsThread.Start()
        End If
    End Sub

    Public Sub SendColorRGB_NC(ByVal mChannel As Byte, ByVal colorR As Byte, ByVal colorG As Byte, ByVal colorB As Byte)
        If ThreadRunning = False Then
            ThreadRunning = True
            ComunicationsThread = New System.Threading.Thread(Sub() mSendColorRGB_NC(mChannel, colorR, colorG, colorB))
            ComunicationsThread.Start()
        End If
    End Sub

    Public Sub SendColorRGBW(ByVal mChannel As Byte, ByVal colorR As Byte, ByVal colorG As Byte, ByVal colorB As Byte, ByVal colorW As Decimal)
        If ThreadRunning = False Then
            ThreadRunning = True
            ComunicationsThread = New System.Threading.Thread(Sub() mSendColorRGBW(mChannel, colorR, colorG, colorB, colorW))
            ComunicationsThread.Start()
        End If
    End Sub

    Public Sub SendColorRGBW_NC(ByVal mChannel As Byte, ByVal colorR As Byte, ByVal colorG As Byte, ByVal colorB As Byte, ByVal colorW As Decimal)
        If ThreadRunning = False Then
            ThreadRunning = True
            ComunicationsThread = New System.Threading.Thread(Sub() mSendColorRGBW_NC(mChannel, colorR, colorG, colorB, colorW))
            ComunicationsThread.Start()
        End If
    End Sub

    Public Sub DisConnect()
        If ThreadRunning = False Then
            ThreadRunning = True
            ComunicationsThread = New System.Threading.Thread(AddressOf DisconnectToserver)
            ComunicationsThread.Start()
            ' Busy-waits on the calling thread until DisconnectToserver returns. The Join after it
            ' then returns at once, so DisConnect blocks until the disconnect is done.
            Do While (ComunicationsThread.IsAlive)
            Loop
            ComunicationsThread.Join()

        End If
    End Sub

End Class
