' Loads a project from a SQLite .db file into the prog sequences, and exports the loaded project
' as a .db plus its media files into a chosen folder. Opening reads each channel table, then the
' point rows of each channel, and hands every channel to prog(idSeq). Groups, sequence settings
' and media follow, and only then is an undo snapshot taken and the channel lists redrawn.
' Exporting writes Media rows into a temporary copy of a template database and rebuilds the target
' folder. It copies each audio and video file into that folder while a progress dialog is kept
' drawing on the UI thread, and finally copies the temporary database there.
Imports System.Text
Imports System.Xaml
Imports System.IO
Imports System.Data.SQLite
Imports System.Windows
Imports Microsoft.Win32

Partial Public Class MainWindow
    Inherits Window



    ''' <summary>
    ''' Runs on the open command and fills prog table by table once the user picks a .db. Each table
    ''' block opens and closes the same connection, and the inner point queries reuse the sql
    ''' variable while the outer reader stays open. Every idSeq in the file must be a valid index
    ''' into prog. A missing column or a failed cast throws out of the handler after some channels
    ''' have already been added.
    ''' </summary>
    Private Sub Abrir_Archivo_Click(sender As Object, e As RoutedEventArgs)
        Dim db As New SQLiteConnection()
        Dim sql As SQLiteCommand
        Dim seq As Integer
        Dim path As String
        Dim reader As SQLiteDataReader

        Dim dlg As New OpenFileDialog()
        ' lastPathOpened holds the full path of the last opened file, not a folder. It is saved
        ' before any table is read, so it is kept even if loading then fails.
        dlg.InitialDirectory = My.Settings.lastPathOpened
        dlg.Filter = "PELTARO files|*.db"
        dlg.RestoreDirectory = True

        Dim result = dlg.ShowDialog()
        Dim idSeq As Integer
        If result = True Then
            ' ResetParameters runs only after the user has confirmed a file, so cancelling the
            ' dialog leaves the current project untouched.
            Call ResetParameters()
            path = dlg.FileName

            My.Settings.lastPathOpened = path
            My.Settings.Save()

            Title = "PELTARO L800 (" & System.IO.Path.GetFileNameWithoutExtension(path) & ")"

            ' The chosen path goes straight into the connection string. Every table block below
            ' opens this one connection again and closes it at its end.
            db.ConnectionString = "Data Source=" & path & ";"
            db.Open()
            sql = db.CreateCommand
            sql.CommandText = "Select * FROM RGBChannels"
            reader = sql.ExecuteReader()
            While reader.Read()
                ' RGB addresses are stored as four times the in-memory value, so a stored 8
                ' becomes 2. CInt rounds the quotient, so a stored 10 (2.5) becomes 2 under
                ' banker's rounding.
                Dim rgbChannel As New cRGBChannel(CInt(reader("ChannelAddr") / 4), CStr(reader("Name")))
                rgbChannel.Group = CInt(reader("IsGroup"))
                seq = CInt(reader("idChannel"))
                sql = db.CreateCommand
                ' Points are matched to their channel by idChannel. Each finished channel goes to
                ' the sequence named by its own row's idSeq, not by its position in the table.
                sql.CommandText = "Select * FROM RGBPoints WHERE idChannel='" & seq.ToString & "'"
                idSeq = CInt(reader("idSeq"))
                Dim rgbPoints As SQLiteDataReader = sql.ExecuteReader()
                While rgbPoints.Read()
                    Dim rgbPoint As New cRGBPoint(CInt(rgbPoints("Decima")), CByte(rgbPoints("R")), CByte(rgbPoints("G")), CByte(rgbPoints("B")), rgbPoints("Notas").ToString(), CInt(rgbPoints("AjusteROJO")), CInt(rgbPoints("AjusteVERDE")), CInt(rgbPoints("AjusteAZUL")))
                    rgbChannel.addPoint(rgbPoint)
                End While
                prog(idSeq).addRGBChannel(rgbChannel)
            End While
            sql.Dispose()
            db.Close()

            db.Open()
            sql = db.CreateCommand
            sql.CommandText = "SELECT * FROM RGBWChannels"
            reader = sql.ExecuteReader()
            While reader.Read()
                ' RGBW channels are read like RGB ones, with the same division of the address by
                ' 4. Colour values are read as Decimal, and a fourth W value is kept.
                Dim rgbwChannel As New cRGBWChannel(CInt(reader("ChannelAddr") / 4), CStr(reader("Name")))
                rgbwChannel.Group = CInt(reader("IsGroup"))
                seq = CInt(reader("idChannel"))
                sql = db.CreateCommand
                sql.CommandText = "SELECT * FROM RGBWPoints WHERE idChannel='" & seq.ToString & "'"
                idSeq = CInt(reader("idSeq"))
                Dim rgbwPoints As SQLiteDataReader = sql.ExecuteReader()
                While rgbwPoints.Read()
                    Dim rgbwPoint As New cRGBWPoint(CInt(rgbwPoints("Decima")), CDec(rgbwPoints("R")), CDec(rgbwPoints("G")), CDec(rgbwPoints("B")), CDec(rgbwPoints("W")), CStr(rgbwPoints("Notas")), CInt(rgbwPoints("AjusteROJO")), CInt(rgbwPoints("AjusteVERDE")), CInt(rgbwPoints("AjusteAZUL")))
                    rgbwChannel.addPoint(rgbwPoint)
                End While
                prog(idSeq).addRGBWChannel(rgbwChannel)
            End While
            sql.Dispose()
            db.Close()

            db.Open()
            sql = db.CreateCommand
            sql.CommandText = "SELECT * FROM PWMChannels"
            reader = sql.ExecuteReader()
            Dim isDmx As Boolean
            Dim channelAddr As Integer
            While reader.Read()
                ' A Type of DMX shifts the address up by 256, so a stored 10 is held as 266. Any
                ' other Type keeps the stored address.
                If reader("Type").Equals("DMX") Then
                    isDmx = True
                    channelAddr = CInt(reader("ChannelAddr"))
                    channelAddr = channelAddr + 256
                Else
                    isDmx = False
                    channelAddr = CInt(reader("ChannelAddr"))
                End If
                Dim pwmChannel As New cPWMChannel(channelAddr, CStr(reader("Name")), isDmx)
                pwmChannel.Group = CInt(reader("IsGroup"))
                seq = CInt(reader("idChannel"))
                sql = db.CreateCommand
                sql.CommandText = "SELECT * FROM PWMPoints WHERE idChannel='" & seq.ToString & "'"
                idSeq = CInt(reader("idSeq"))
                Dim pwmPoints As SQLiteDataReader = sql.ExecuteReader()
                While pwmPoints.Read()
                    Dim pwmPoint As New cPWMPoint(CInt(pwmPoints("Decima")), CDec(pwmPoints("Value")), CStr(pwmPoints("Notas")))
                    pwmChannel.addPoint(pwmPoint)
                End While
                prog(idSeq).addPWMChannel(pwmChannel)
            End While
            sql.Dispose()
            db.Close()

            db.Open()
            sql = db.CreateCommand
            sql.CommandText = "SELECT * FROM OUTChannels"
            reader = sql.ExecuteReader()
            Dim state As Boolean
            While reader.Read()
                ' Output channel addresses are used as stored, with no scaling.
                Dim outputChannel As New cOutputChannel(CInt(reader("ChannelAddr")), CStr(reader("Name")))
                outputChannel.Group = CInt(reader("IsGroup"))
                seq = CInt(reader("idChannel"))
                sql = db.CreateCommand
                sql.CommandText = "SELECT * FROM OUTPoints WHERE idChannel='" & seq.ToString & "'"
                idSeq = CInt(reader("idSeq"))
                Dim outPoints As SQLiteDataReader = sql.ExecuteReader()
                While outPoints.Read()
                    ' State is compared as text. Only the exact value True turns the output on;
                    ' anything else reads as off.
                    If outPoints("State").Equals("True") Then
                        state = True
                    Else
                        state = False
                    End If
                    Dim outputState As New cOutputState(CLng(outPoints("Decima")), state, CStr(outPoints("Notas")))
                    outputChannel.addState(outputState)
                End While
                prog(idSeq).addOutputChannel(outputChannel)
            End While
            sql.Dispose()
            db.Close()

            db.Open()
            sql = db.CreateCommand
            sql.CommandText = "SELECT * FROM INPUTChannels"
            reader = sql.ExecuteReader()
            While reader.Read()
                ' actions and times have three slots each (indices 0 to 2). Only slots 0 and 1 are
                ' filled, so slot 2 stays 0.
                Dim actions(2) As Integer
                actions(0) = CInt(reader("Action0"))
                actions(1) = CInt(reader("Action1"))
                Dim times(2) As Long
                ' Action codes 5 and 6 are stored one higher than the in-memory codes 4 and 5, in
                ' both actions. For such an Action0 StartAtTime goes in times(0). For example,
                ' Action0 = 6 with StartAtTime = 300 gives actions(0) = 5 and times = {300, 0, 0}.
                ' For every other Action0 StartAtTime goes in times(1).
                If actions(0) = 5 Then
                    actions(0) = 4
                    times(0) = CLng(reader("StartAtTime"))
                    times(1) = 0
                ElseIf actions(0) = 6 Then
                    actions(0) = 5
                    times(0) = CLng(reader("StartAtTime"))
                    times(1) = 0
                Else
                    times(0) = 0
                    times(1) = CLng(reader("StartAtTime"))
                End If
                If actions(1) = 5 Then
                    actions(1) = 4
                ElseIf actions(1) = 6 Then
                    actions(1) = 5
                End If
                Dim inputChannel As New cInputChannel(CInt(reader("ChannelAddr")), CStr(reader("Name")), actions, times)
                ' Each input goes to the sequence saved in its idSeq. A file saved before inputs
                ' carried it has no idSeq column; its inputs keep the idSeq of the last channel row
                ' read above.
                For col As Integer = 0 To reader.FieldCount - 1
                    If reader.GetName(col).Equals("idSeq") Then idSeq = CInt(reader("idSeq"))
                Next
                prog(idSeq).addInputChannel(inputChannel)
            End While
            sql.Dispose()
            db.Close()

            db.Open()
            sql = db.CreateCommand
            sql.CommandText = "SELECT * FROM GROUPS"
            reader = sql.ExecuteReader()
            While reader.Read()
                ' The name is turned into a Char array and back into a String, which gives the
                ' stored text unchanged.
                Dim groupName As String = New String(CType(reader("Name"), Char()))
                idSeq = CInt(reader("idSeq"))
                prog(idSeq).addGroup(groupName)
            End While
            sql.Dispose()
            db.Close()

            db.Open()
            sql = db.CreateCommand
            sql.CommandText = "SELECT * FROM SECUENCE"
            reader = sql.ExecuteReader()
            ' Each SECUENCE row updates the sequence named by its idSeq. Sequences with no row
            ' here keep the values they already had.
            While reader.Read()
                sql = db.CreateCommand
                idSeq = CInt(reader("idSeq"))
                prog(idSeq).Ciclic = CStr(reader("Ciclic"))
                ' A missing or unconvertible CiclicDelay, such as a NULL that CLng rejects, falls
                ' back to a delay of 0 instead of aborting the load.
                Try
                    prog(idSeq).CiclicDelayTime = CLng(reader("CiclicDelay"))
                Catch ex As Exception
                    prog(idSeq).CiclicDelayTime = 0
                End Try
                prog(idSeq).IsEmpty = CStr(reader("IsEmpty"))
                prog(idSeq).Mode = CStr(reader("Mode"))
                prog(idSeq).AbsoluteStartTime = CStr(reader("AbsoluteInit"))
                prog(idSeq).AbsoluteEndTime = CStr(reader("AbsoluteEnd"))
                prog(idSeq).ModoALIM = CStr(reader("ModeAlim"))
            End While
            sql.Dispose()
            db.Close()

            db.Open()
            sql = db.CreateCommand
            sql.CommandText = "SELECT * FROM Media"
            reader = sql.ExecuteReader()
            While reader.Read()
                sql = db.CreateCommand
                idSeq = CInt(reader("idSeq"))
                ' TipoMedia picks the media kind. A row whose value is neither Video nor Audio is
                ' read and skipped.
                Dim mediaType As String = New String(CType(reader("TipoMedia"), Char()))
                ' Only the file name of the stored path is kept, and it is joined to the folder of
                ' the opened .db. With D:\show\p.db and File "C:\x\song.mp3" the result is
                ' D:\show\song.mp3, where save and export put it; media not found there keeps the
                ' stored path.
                Dim mediaFile As String = System.IO.Path.GetDirectoryName(path) & "\" & System.IO.Path.GetFileName(CStr(reader("File")))
                If Not System.IO.File.Exists(mediaFile) Then mediaFile = CStr(reader("File"))
                ' LastVideo and LastAudio end up holding the last video and the last audio read,
                ' across all sequences.
                If mediaType.Equals("Video") Then
                    Dim video As New cVideo(CStr(reader("Name")), mediaFile, CInt(reader("StartTime")))
                    prog(idSeq).addVideo(video)
                    LastVideo = video
                ElseIf mediaType.Equals("Audio") Then
                    Dim audio As New cAudio(CStr(reader("Name")), mediaFile, CLng(reader("StartTime")))
                    prog(idSeq).addAudio(audio)
                    LastAudio = audio
                End If
            End While
            sql.Dispose()
            db.Close()

            ' The undo snapshot is taken only after every table is loaded, so the first undo step
            ' is the opened project. The channel list and the channel view are then redrawn.
            SaveChangesInUndoChangesArray()
            refreshChannelList()
            refreshChannel()
        End If
    End Sub

    ''' <summary>
    ''' Runs on the export command. A copy of the template database is made in the temp folder and
    ''' kept open on db for the whole export. After the dialog gives the target, media rows go into
    ''' the copy and the files are copied. The copy is placed in the target folder last.
    ''' </summary>
    Private Sub Exportar_Archivo_Click(sender As Object, e As RoutedEventArgs)
        Dim db As New SQLiteConnection()
        My.Computer.FileSystem.CopyFile("Database\New.db", "C:\PELTARO\temp\temp.db", FileIO.UIOption.OnlyErrorDialogs, FileIO.UICancelOption.DoNothing)
        Dim path = "C:\PELTARO\temp\temp.db"
        Dim sql As SQLiteCommand
        db.ConnectionString = "Data Source=" & path & ";"
        db.Open()
        sql = db.CreateCommand

        Dim status As Boolean

        '########################################'
        '#---- Seleccionar la carpeta destino ----'
        Dim dlg As New dlgExport
        dlg.Title = lang.rm.GetString("dlgExport_title")
        dlg.label.Content = lang.rm.GetString("dlgExport_selectUnit") & ":"
        dlg.label1.Content = lang.rm.GetString("dlgExport_projectName") & ":"
        dlg.textBox.Text = lang.rm.GetString("dlgExport_projectNameDefault")
        dlg.button_cancel.Content = lang.rm.GetString("dlgExport_cancel")
        dlg.button_ok.Content = lang.rm.GetString("dlgExport_export")
        ' Fixed drives are listed first, and the first of them is preselected. Removable drives
        ' follow, unselected.
        Dim Drives As System.IO.DriveInfo() = System.IO.DriveInfo.GetDrives()
        For Each dr As System.IO.DriveInfo In Drives
            If dr.DriveType = DriveType.Fixed Then
                Dim MyItem As String = dr.Name & " - " & dr.VolumeLabel
                dlg.comboBox.Items.Add(MyItem)
                dlg.comboBox.SelectedIndex = 0 '// select the first item selected by defaut
            End If
        Next
        'différents disques disklettes physique
        For Each dr As System.IO.DriveInfo In System.IO.DriveInfo.GetDrives()
            If dr.DriveType = DriveType.Removable Then
                Dim MyItem As String = dr.Name & " - " & dr.VolumeLabel
                dlg.comboBox.Items.Add(MyItem)
            End If
        Next

        Dim result = dlg.ShowDialog()
        If result = True Then
            ' GuardarConfig runs only after the dialog is confirmed. When it returns True the
            ' export ends here, before the target folder is touched.
            status = GuardarConfig()

            If status = True Then
                Exit Sub
            End If

            Dim ProgressBarValue As Integer
            Dim Tot As Integer

            Dim path2 = dlg.FileName

            ' The target folder is the folder of dlg.FileName. It is deleted with all its contents
            ' and recreated, so anything already in it is lost, unless a media file of the program
            ' sits in it (a program opened from this folder and exported back to it): then it is
            ' kept, and the copy below skips the media already there.
            Dim mediaEnCarpeta As Boolean = False
            ' Each sequence 0 to 6 is scanned over indices 0 to Length - 2 of its audios and
            ' videos arrays. The final slot of each array is not read, here or in the counting and
            ' copy loops below.
            For seq = 0 To 6
                For i = 0 To prog(seq).audios.Length - 2
                    If prog(seq).audios(i).FileName.StartsWith(System.IO.Path.GetDirectoryName(path2) & "\", StringComparison.OrdinalIgnoreCase) Then mediaEnCarpeta = True
                Next
                For i = 0 To prog(seq).videos.Length - 2
                    If prog(seq).videos(i).FileName.StartsWith(System.IO.Path.GetDirectoryName(path2) & "\", StringComparison.OrdinalIgnoreCase) Then mediaEnCarpeta = True
                Next
            Next
            If My.Computer.FileSystem.DirectoryExists(System.IO.Path.GetDirectoryName(path2)) = True And Not mediaEnCarpeta Then
                'Delete if the folder exists
                My.Computer.FileSystem.DeleteDirectory(System.IO.Path.GetDirectoryName(path2), FileIO.DeleteDirectoryOption.DeleteAllContents)
            Else
            End If
            'Create the folder
            My.Computer.FileSystem.CreateDirectory(System.IO.Path.GetDirectoryName(path2))

            ''en cours de copie
            Dim dlgSaving As New dlgSaveStatus()
            ' dlgSaving is shown without blocking, so this method keeps running on the UI thread
            ' while the dialog is on screen.
            dlgSaving.Show()

            ' The template's Media rows are removed, so the table ends up holding only the rows
            ' inserted below.
            sql.CommandText = "DELETE FROM Media"
            sql.ExecuteNonQuery()

            Dim doneCount As Integer = 0
            ProgressBarValue = 0
            ' Tot counts the media entries across all seven sequences and is the divisor of every
            ' progress value. With no media, the copy block is skipped and an empty Media table is
            ' exported.
            For seq = 0 To 6
                For i = 0 To prog(seq).audios.Length - 2
                    Tot = Tot + 1
                Next

                For i = 0 To prog(seq).videos.Length - 2
                    Tot = Tot + 1
                Next
            Next

            'Si hay un archivo media para copiar

            If Tot > 0 Then
                For seq = 0 To 6
                    'Etat de la copie
                    dlgSaving.ProgressBarValue = (doneCount * 1000) / Tot
                    ' Progress runs on a 0 to 1000 scale, and the label shows it divided by 10.
                    ' With Tot = 4 and two files done, 2 * 1000 / 4 = 500, which is shown as 50%.
                    dlgSaving.lblGuardando.Content = "Copiando archivos media... " & ((dlgSaving.ProgressBarValue \ 10).ToString) & "%"
                    dlgSaving.UpdateLayout()
                    ' Invoking an empty action at Background priority returns only after the
                    ' dispatcher has handled the higher-priority layout and render work queued
                    ' before it. This lets the dialog redraw even though the copy runs on the UI
                    ' thread.
                    Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Background, New Action(Sub()

                                                                                                              End Sub))

                    ' The base for the in-file progress below is taken once per sequence, from the
                    ' bar value at the start of that sequence.
                    ProgressBarValue = dlgSaving.ProgressBarValue
                    'Copie et enregistrement des fichiers audio
                    For i = 0 To prog(seq).audios.Length - 2
                        'Preparer les paramàtres
                        Dim sourcePath As String = prog(seq).audios(i).FileName
                        ' Only the file name is kept, and the copy goes directly into the target
                        ' folder, so media files with the same name from different folders share
                        ' one destination path.
                        Dim name As String = System.IO.Path.GetFileName(sourcePath)
                        Dim destPath = System.IO.Path.GetDirectoryName(path2) & "\" & name
                        Dim name1 = prog(seq).audios(i).Name
                        Dim seq1 As String = seq.ToString
                        Dim Type As String = "Audio"
                        Dim time As String = prog(seq).audios(i).StartTime.ToString

                        'Enregistrer les informations dans le fichier
                        sql.CommandText = "INSERT INTO Media (idSeq, Name, FileName, File, TipoMedia, StartTime) " & vbCrLf & "                 VALUES (@idSeq, @Name, @FileName, @File, @TipoMedia, @StartTime)"
                        ' Parameters are cleared before each insert because the one command object
                        ' is reused for every row. idSeq and StartTime are bound as strings. File
                        ' gets the destination path and FileName gets just the name, which is what
                        ' opening joins to the .db folder.
                        sql.Parameters.Clear()
                        sql.Parameters.AddWithValue("@idSeq", seq1)
                        sql.Parameters.AddWithValue("@Name", name1)
                        sql.Parameters.AddWithValue("@FileName", name)
                        sql.Parameters.AddWithValue("@File", destPath)
                        sql.Parameters.AddWithValue("@TipoMedia", Type)
                        sql.Parameters.AddWithValue("@StartTime", time)
                        sql.ExecuteNonQuery()

                        ' If the file is already at the destination (the same path in any letter
                        ' case, as Windows compares them), nothing is copied. Opening the
                        ' destination with FileMode.Create would truncate the very file being read.
                        If String.Equals(sourcePath, destPath, StringComparison.OrdinalIgnoreCase) Then
                        Else
                            'Copier le fichier
                            Dim sourceStream As New IO.FileStream(sourcePath, IO.FileMode.Open, System.IO.FileAccess.Read)
                            ' FileMode.Create creates or truncates the destination, so a file of
                            ' that name already in the target folder is overwritten.
                            Dim destStream As New IO.FileStream(destPath, IO.FileMode.Create)

                            Dim length As Long = sourceStream.Length
                            Dim buffer(102400) As Byte
                            Dim bytesRead As Integer

                            ' The file is copied in blocks of up to 102400 bytes until the read
                            ' position reaches the length taken at the start. Each pass adds this
                            ' file's share to the base: with Tot = 4, a base of 250 and half the
                            ' file read, 250 + 500 / 4 = 375, shown as 37%.
                            While sourceStream.Position < length
                                'Lire un bloc de 102400 bytes du fichier
                                bytesRead = sourceStream.Read(buffer, 0, 102400)

                                'Ecrire le bloc de bytes lu
                                destStream.Write(buffer, 0, bytesRead)

                                'Afficher le status de la copie
                                dlgSaving.ProgressBarValue = ProgressBarValue + (CInt(sourceStream.Position / length * 1000) / Tot)
                                dlgSaving.lblGuardando.Content = "Copiando archivos media... " & ((dlgSaving.ProgressBarValue \ 10).ToString) & "%"
                                dlgSaving.UpdateLayout()
                                Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Background, New Action(Sub()

                                                                                                                          End Sub))
                            End While

                            ' The destination is flushed and both streams are closed before the
                            ' next entry is handled.
                            destStream.Flush()
                            destStream.Close()
                            sourceStream.Close()
                        End If
                        ' doneCount rises for every entry, whether copied or skipped, so skipped
                        ' files still advance the bar.
                        doneCount = doneCount + 1
                    Next

                    'Copie et enregistrement des fichiers vidéo
                    For i = 0 To prog(seq).videos.Length - 2
                        'Preparer les paramètres
                        Dim sourcePath As String = prog(seq).videos(i).FileName
                        ' Videos go through the same steps as audios, with TipoMedia set to Video,
                        ' after all audios of the same sequence.
                        Dim name As String = System.IO.Path.GetFileName(sourcePath)
                        Dim destPath = System.IO.Path.GetDirectoryName(path2) & "\" & name
                        Dim name1 = prog(seq).videos(i).Name
                        Dim seq1 As String = seq.ToString
                        Dim Type As String = "Video"
                        Dim time As String = prog(seq).videos(i).StartTime.ToString

                        'Enregistrer les informations dans le fichier
                        sql.CommandText = "INSERT INTO Media (idSeq, Name, FileName, File, TipoMedia, StartTime) " & vbCrLf & "                 VALUES (@idSeq, @Name, @FileName, @File, @TipoMedia, @StartTime)"
                        sql.Parameters.Clear()
                        sql.Parameters.AddWithValue("@idSeq", seq1)
                        sql.Parameters.AddWithValue("@Name", name1)
                        sql.Parameters.AddWithValue("@FileName", name)
                        sql.Parameters.AddWithValue("@File", destPath)
                        sql.Parameters.AddWithValue("@TipoMedia", Type)
                        sql.Parameters.AddWithValue("@StartTime", time)
                        sql.ExecuteNonQuery()

                        ' Same-path check as for audios: a video already in the target folder is
                        ' recorded but not copied.
                        If String.Equals(sourcePath, destPath, StringComparison.OrdinalIgnoreCase) Then
                        Else
                            'Copier le fichier
                            Dim sourceStream As New IO.FileStream(sourcePath, IO.FileMode.Open, System.IO.FileAccess.Read)
                            Dim destStream As New IO.FileStream(destPath, IO.FileMode.Create)

                            Dim length As Long = sourceStream.Length
                            Dim buffer(102400) As Byte
                            Dim bytesRead As Integer

                            While sourceStream.Position < length
                                'Lire un bloc de 102400 bytes du fichier
                                bytesRead = sourceStream.Read(buffer, 0, 102400)

                                'Ecrire le bloc de bytes lu
                                destStream.Write(buffer, 0, bytesRead)

                                'Afficher le status de la copie
                                dlgSaving.ProgressBarValue = ProgressBarValue + (CInt(sourceStream.Position / length * 1000) / Tot)
                                dlgSaving.lblGuardando.Content = "Copiando archivos media... " & ((dlgSaving.ProgressBarValue \ 10).ToString) & "%"
                                dlgSaving.UpdateLayout()
                                Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Background, New Action(Sub()

                                                                                                                          End Sub))
                            End While

                            destStream.Flush()
                            destStream.Close()
                            sourceStream.Close()
                        End If
                        doneCount = doneCount + 1
                    Next
                Next
            End If

            ' The temp database is closed before it is copied, so the copy holds every inserted
            ' Media row.
            sql.Dispose()
            db.Close()

            ' The progress dialog closes once all media are handled. The temp database is then
            ' copied to dlg.FileName inside the recreated folder.
            dlgSaving.Close()

            'Copier le fichier temp.db a la carpeta p
            'Export File
            My.Computer.FileSystem.CopyFile("C:\PELTARO\temp\temp.db", path2, FileIO.UIOption.OnlyErrorDialogs, FileIO.UICancelOption.DoNothing)
        End If
    End Sub
End Class
