' Writes the editor's seven sequences into a fresh SQLite file built from a template database,
' after an optional check that lets the user abandon the save. GuardarConfig copies the template
' to a fixed temp path and opens one connection. For each sequence in turn it inserts PWM, output,
' input, group, RGB, RGBW, audio and video rows, then one SECUENCE row. A running counter gives
' PWM, output, RGB and RGBW channels ids that are unique across all sequences, and their point
' rows reuse that id to link back. A modeless status window stays open for the whole run and moves
' forward by 17 after each section. The two click handlers at the end both call the shared
' GuardarPrograma routine.
Imports System.Data.SQLite
Imports System.IO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Windows
Imports System.Windows.Threading

Partial Public Class MainWindow
    Inherits Window


    ''' <summary>
    ''' Returns True only when the check finds problems and the user does not accept the dialog; in
    ''' that case nothing is copied or written. Otherwise it builds the database and returns False.
    ''' An exception from any insert leaves the method before the Dispose and Close calls at the end
    ''' are reached.
    ''' </summary>
    Private Function GuardarConfig() As Boolean
        'Comprobar alvimexs
        '******************Generando el archivo*******************************
        Dim SaveStatusWindow As dlgSaveStatus
        Dim file As String
        Dim myConnection As New SQLiteConnection
        ' Progress base for the current section. It rises by 17 after each of the eight sections
        ' in a sequence, so it is 136 after sequence 0 and 952 after all seven.
        Dim AvanceGuardado As Integer = 0
        Dim myCommand, myCommand2 As SQLiteCommand
        ' Shared id counter for PWM, output, RGB and RGBW channels. It is set once before the
        ' sequence loop and never reset, so if sequence 0 saves three PWM channels (ids 0 to 2),
        ' its first output channel gets id 3.
        Dim dwChanNumTotal As Integer
        ' ComprobarAlvimex returns a two-dimensional array, and only its total element count is
        ' used here.
        Dim incoherencias As Integer(,) = ComprobarAlvimex()
        ' Length counts the elements of both dimensions together, so a 3x1 result passes straight
        ' on, while a 2x2 result (Length 4) opens the dialog.
        If Not incoherencias.Length <= 3 Then
            'Problemas alvimexs
            Dim diag As New dlgAlvimexInfo
            diag.setProg(prog)
            diag.SetIncoherencias(incoherencias)
            diag.ShowDialog()
            ' DialogResult is a nullable Boolean. Only an explicit True continues the save; False,
            ' or a window closed without a result, takes the Else branch.
            If diag.DialogResult = True Then
                diag.Close()
            Else
                ' Returning here happens before the template copy, so the temp database is not
                ' touched.
                Return True
            End If
        End If
        ' Copies the template to the fixed temp path. OnlyErrorDialogs shows UI only when an error
        ' occurs, and DoNothing means cancelling that UI does not throw.
        My.Computer.FileSystem.CopyFile("Database\New.db", "C:\PELTARO\temp\temp.db", FileIO.UIOption.OnlyErrorDialogs, FileIO.UICancelOption.DoNothing)
        file = "C:\PELTARO\temp\temp.db"
        ' Every later insert goes into this copy, not into the template.
        myConnection.ConnectionString = "Data Source=" + file + ";"
        myConnection.Open()
        ' myCommand carries channel, group, media and sequence rows, and myCommand2 carries point
        ' rows. Each insert simply replaces CommandText before executing.
        myCommand = myConnection.CreateCommand
        myCommand2 = myConnection.CreateCommand
        dwChanNumTotal = 0
        ' Show, unlike ShowDialog, returns at once, so the loop keeps running on this thread while
        ' the window is visible.
        SaveStatusWindow = New dlgSaveStatus
        SaveStatusWindow.Show()
        AvanceGuardado = 0
        ' Saves exactly seven sequences, prog(0) through prog(6). Each pass writes its sections in
        ' a fixed order and ends with the SECUENCE row.
        For itr As Integer = 0 To 6
            'PWM Channels
            For ichan As Integer = 0 To (prog(itr).pwmChannels.Length - 2)
                ' Every section loop stops at Length - 2, so the last element of each array is not
                ' saved: with five PWM channels, only indices 0 to 3 are written. The bar advances
                ' by 17/(Length-1) per item using floating division, so Length 5 and ichan 2 show
                ' base + 8.5. When Length is 1 or less, the loop body never runs and the division
                ' is not reached.
                SaveStatusWindow.ProgressBarValue = AvanceGuardado + 17 / (prog(itr).pwmChannels.Length - 1) * ichan
                SaveStatusWindow.UpdateLayout()
                ' Each item adds a fixed pause of 100 ms (50 ms in some sections) on this thread,
                ' so save time grows with item count; 20 PWM channels alone add about two seconds.
                Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub() System.Threading.Thread.Sleep(100)))
                Dim sName, sIDchannel, sIDSeq, sAddr, sType, sGroup, sDecima, sValue, sNotes As String
                sName = prog(itr).pwmChannels(ichan).Name
                ' idChannel comes from the shared counter, not from ichan, and the point rows
                ' below reuse it.
                sIDchannel = dwChanNumTotal.ToString
                sIDSeq = itr.ToString
                ' DMX channels are stored with 256 subtracted, so Channel 300 saves as address 44.
                ' HDLR channels keep their raw number.
                If prog(itr).pwmChannels(ichan).IsDMX Then
                    sType = "DMX"
                    sAddr = (prog(itr).pwmChannels(ichan).Channel - 256).ToString
                Else
                    sType = "HDLR"
                    sAddr = prog(itr).pwmChannels(ichan).Channel.ToString
                End If
                sGroup = prog(itr).pwmChannels(ichan).Group.ToString()

                ' Text goes in as SQL literals with single quotes doubled, so Bar's becomes
                ' Bar''s. Numeric fields are concatenated unquoted.
                myCommand.CommandText = "INSERT INTO PWMChannels (idChannel, idSeq, Name, ChannelAddr,Type, IsGroup) 
                 VALUES (" & sIDchannel & "," & sIDSeq & ",'" & Replace(sName, "'", "''") & "'," & sAddr & ",'" & sType & "'," & sGroup & ")"
                myCommand.ExecuteNonQuery()
                ' Points use the same Length - 2 bound, so each channel's last point is also
                ' skipped. Every point row is tied to its channel through sIDchannel.
                For ipoint As Integer = 0 To (prog(itr).pwmChannels(ichan).Points.Length - 2)
                    sDecima = prog(itr).pwmChannels(ichan).Points(ipoint).Decimas.ToString
                    sNotes = prog(itr).pwmChannels(ichan).Points(ipoint).Notes
                    sValue = prog(itr).pwmChannels(ichan).Points(ipoint).Value.ToString()
                    myCommand2.CommandText = "INSERT INTO PWMPoints(idChannel, Decima, Value, Notas) 
                     VALUES (" & sIDchannel & "," & sDecima & ",'" & sValue & "','" & Replace(sNotes, "'", "''") & "')"
                    myCommand2.ExecuteNonQuery()
                Next
                ' The counter advances only after this channel's points are written, so the
                ' channel and its points share one id.
                dwChanNumTotal += 1
            Next

            ' At the end of a section the base jumps a full 17, however many items were written.
            AvanceGuardado += 17
            SaveStatusWindow.ProgressBarValue = AvanceGuardado
            SaveStatusWindow.UpdateLayout()
            Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub() System.Threading.Thread.Sleep(100)))



            'OUT Channels
            For ichan As Integer = 0 To (prog(itr).outChannels.Length - 2)
                SaveStatusWindow.ProgressBarValue = AvanceGuardado + 17 / (prog(itr).outChannels.Length - 1) * ichan
                SaveStatusWindow.UpdateLayout()
                Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub() System.Threading.Thread.Sleep(100)))
                Dim sName, sIDchannel, sIDSeq, sAddr, sType, sGroup, sDecima, sState, sNotes As String
                sName = prog(itr).outChannels(ichan).Name
                sIDchannel = dwChanNumTotal.ToString
                sIDSeq = itr.ToString
                sAddr = prog(itr).outChannels(ichan).Channel.ToString
                sGroup = prog(itr).outChannels(ichan).Group.ToString()
                ' Here IsGroup is written as a quoted value, while the PWM insert writes it bare.
                myCommand.CommandText = "INSERT INTO OUTChannels (idChannel, idSeq, Name, ChannelAddr,IsGroup) 
                 VALUES (" & sIDchannel & "," & sIDSeq & ",'" & Replace(sName, "'", "''") & "'," & sAddr & ",'" & sGroup & "')"
                myCommand.ExecuteNonQuery()
                ' Each output point stores its State as quoted text, next to its Decimas value and
                ' notes.
                For ipoint As Integer = 0 To (prog(itr).outChannels(ichan).States.Length - 2)
                    sDecima = prog(itr).outChannels(ichan).States(ipoint).Decimas.ToString
                    sState = prog(itr).outChannels(ichan).States(ipoint).State
                    sNotes = prog(itr).outChannels(ichan).States(ipoint).Notes
                    myCommand2.CommandText = "INSERT INTO OUTPoints(idChannel, Decima, State, Notas) 
                     VALUES (" & sIDchannel & "," & sDecima & ",'" & sState & "','" & Replace(sNotes, "'", "''") & "')"
                    myCommand2.ExecuteNonQuery()
                Next
                dwChanNumTotal += 1
            Next
            AvanceGuardado += 17
            SaveStatusWindow.ProgressBarValue = AvanceGuardado
            SaveStatusWindow.UpdateLayout()
            Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub() System.Threading.Thread.Sleep(100)))

            'Input Channels
            For ichan As Integer = 0 To (prog(itr).inChannels.Length - 2)
                SaveStatusWindow.ProgressBarValue = AvanceGuardado + 17 / (prog(itr).inChannels.Length - 1) * ichan
                SaveStatusWindow.UpdateLayout()
                Application.Current.Dispatcher.Invoke(DispatcherPriority.Background, New Action(Sub() System.Threading.Thread.Sleep(50)))
                ' Input channels take no idChannel and do not advance the shared counter; only
                ' idSeq ties them to their sequence.
                Dim sName, sIDSeq, sAddr, sAction0, sAction1, sStarttime As String
                sName = prog(itr).inChannels(ichan).Name
                sIDSeq = itr.ToString
                sAddr = prog(itr).inChannels(ichan).Channel.ToString
                sAction0 = prog(itr).inChannels(ichan).Actions(0).ToString
                sAction1 = prog(itr).inChannels(ichan).Actions(1).ToString
                ' StartAtTime stays an empty string unless an action is remapped from 4.
                sStarttime = ""
                ' Action codes are renumbered on save: a 4 becomes 5 and records that slot's
                ' ActivateAtTenth value, and a 5 becomes 6. Only the first matching branch runs,
                ' checked in the order Action0=4, Action1=4, Action0=5, Action1=5. For example,
                ' Action0 5 with Action1 4 saves as 5 and 5, and two 4s save as 5 and 4.
                If sAction0.Equals("4") Then
                    sAction0 = "5"
                    sStarttime = prog(itr).inChannels(ichan).ActivateAtTenth(0).ToString()
                ElseIf sAction1.Equals("4") Then
                    sAction1 = "5"
                    sStarttime = prog(itr).inChannels(ichan).ActivateAtTenth(1).ToString()
                ElseIf sAction0.Equals("5") Then
                    sAction0 = "6"
                ElseIf sAction1.Equals("5") Then
                    sAction1 = "6"
                End If


                myCommand.CommandText = "INSERT INTO INPUTChannels (Name, ChannelAddr, Action0, Action1, StartAtTime, idSeq) 
                 VALUES ('" & Replace(sName, "'", "''") & "'," & sAddr & ",'" & sAction0 & "'," & sAction1 & ",'" & sStarttime & "'," & sIDSeq & ")"
                myCommand.ExecuteNonQuery()
            Next
            AvanceGuardado += 17
            SaveStatusWindow.ProgressBarValue = AvanceGuardado
            SaveStatusWindow.UpdateLayout()
            Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub() System.Threading.Thread.Sleep(100)))

            'Groups
            For ichan As Integer = 0 To (prog(itr).Groups.Length - 2)
                SaveStatusWindow.ProgressBarValue = AvanceGuardado + 17 / (prog(itr).Groups.Length - 1) * ichan
                SaveStatusWindow.UpdateLayout()
                Application.Current.Dispatcher.Invoke(DispatcherPriority.Background, New Action(Sub() System.Threading.Thread.Sleep(50)))
                ' A group is just a name. Its id is the array index ichan, so group ids restart at
                ' 0 in every sequence and are unique only together with idSeq.
                Dim sName As String = prog(itr).Groups(ichan)
                Dim sID As String = ichan.ToString()
                Dim sIDSeq As String = itr.ToString()

                myCommand.CommandText = "INSERT INTO GROUPS ( Name, idGroup, idSeq) 
                 VALUES ('" & Replace(sName, "'", "''") & "'," & sID & "," & sIDSeq & ")"
                myCommand.ExecuteNonQuery()
            Next
            AvanceGuardado += 17
            SaveStatusWindow.ProgressBarValue = AvanceGuardado
            SaveStatusWindow.UpdateLayout()
            Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub() System.Threading.Thread.Sleep(100)))
            'RGB Channels
            For ichan As Integer = 0 To (prog(itr).rgbChannels.Length - 2)
                SaveStatusWindow.ProgressBarValue = AvanceGuardado + 17 / (prog(itr).rgbChannels.Length - 1) * ichan
                SaveStatusWindow.UpdateLayout()
                Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub() System.Threading.Thread.Sleep(100)))
                Dim sName, sIDchannel, sIDSeq, sAddr, sType, sGroup, sDecima, sValue_R, sValue_G, sValue_B, sNotes, sCalRED, sCalGREEN, sCalBLUE As String
                sName = prog(itr).rgbChannels(ichan).Name
                sIDchannel = dwChanNumTotal.ToString
                sIDSeq = itr.ToString
                ' RGB addresses are saved as Channel * 4, so Channel 3 becomes address 12.
                sAddr = (prog(itr).rgbChannels(ichan).Channel * 4).ToString
                sGroup = prog(itr).rgbChannels(ichan).Group.ToString()
                myCommand.CommandText = "INSERT INTO RGBChannels (idChannel, idSeq, Name, ChannelAddr, IsGroup) 
                 VALUES (" & sIDchannel & "," & sIDSeq & ",'" & Replace(sName, "'", "''") & "'," & sAddr & "," & sGroup & ")"
                myCommand.ExecuteNonQuery()
                For ipoint As Integer = 0 To (prog(itr).rgbChannels(ichan).Points.Length - 2)
                    sDecima = prog(itr).rgbChannels(ichan).Points(ipoint).Decimas.ToString
                    sNotes = prog(itr).rgbChannels(ichan).Points(ipoint).Notes
                    ' Value is read at indices 0, 1 and 2 for R, G and B, so each RGB point needs
                    ' at least three entries.
                    sValue_R = prog(itr).rgbChannels(ichan).Points(ipoint).Value(0).ToString()
                    sValue_G = prog(itr).rgbChannels(ichan).Points(ipoint).Value(1).ToString()
                    sValue_B = prog(itr).rgbChannels(ichan).Points(ipoint).Value(2).ToString()
                    sCalRED = prog(itr).rgbChannels(ichan).Points(ipoint).CalRED.ToString()
                    sCalGREEN = prog(itr).rgbChannels(ichan).Points(ipoint).CalGREEN.ToString()
                    sCalBLUE = prog(itr).rgbChannels(ichan).Points(ipoint).CalBLUE.ToString()

                    myCommand2.CommandText = "INSERT INTO RGBPoints(idChannel, Decima, R, G, B, Notas, AjusteROJO, AjusteVERDE, AjusteAZUL) 
                     VALUES (" & sIDchannel & "," & sDecima & ",'" & sValue_R & "','" & sValue_G & "','" & sValue_B & "','" & Replace(sNotes, "'", "''") & "','" & sCalRED & "','" & sCalGREEN & "','" & sCalBLUE & "')"
                    myCommand2.ExecuteNonQuery()
                Next
                ' RGB ids continue from the PWM and output ids of the same pass.
                dwChanNumTotal += 1
            Next
            AvanceGuardado += 17
            SaveStatusWindow.ProgressBarValue = AvanceGuardado
            SaveStatusWindow.UpdateLayout()
            Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub() System.Threading.Thread.Sleep(100)))
            'RGBW Channels
            For ichan As Integer = 0 To (prog(itr).rgbwChannels.Length - 2)
                SaveStatusWindow.ProgressBarValue = AvanceGuardado + 17 / (prog(itr).rgbwChannels.Length - 1) * ichan
                SaveStatusWindow.UpdateLayout()
                Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub() System.Threading.Thread.Sleep(100)))
                Dim sName, sIDchannel, sIDSeq, sAddr, sType, sGroup, sDecima, sValue_R, sValue_G, sValue_B, sValue_W, sNotes, sCalRED, sCalGREEN, sCalBLUE As String
                sName = prog(itr).rgbwChannels(ichan).Name
                sIDchannel = dwChanNumTotal.ToString
                sIDSeq = itr.ToString
                ' RGBW addresses use the same Channel * 4 rule as RGB.
                sAddr = (prog(itr).rgbwChannels(ichan).Channel * 4).ToString
                sGroup = prog(itr).rgbwChannels(ichan).Group.ToString()
                myCommand.CommandText = "INSERT INTO RGBWChannels (idChannel, idSeq, Name, ChannelAddr, IsGroup) 
                 VALUES (" & sIDchannel & "," & sIDSeq & ",'" & Replace(sName, "'", "''") & "'," & sAddr & "," & sGroup & ")"
                myCommand.ExecuteNonQuery()
                For ipoint As Integer = 0 To (prog(itr).rgbwChannels(ichan).Points.Length - 2)
                    sDecima = prog(itr).rgbwChannels(ichan).Points(ipoint).Decimas.ToString
                    sNotes = prog(itr).rgbwChannels(ichan).Points(ipoint).Notes
                    sValue_R = prog(itr).rgbwChannels(ichan).Points(ipoint).Value(0).ToString()
                    sValue_G = prog(itr).rgbwChannels(ichan).Points(ipoint).Value(1).ToString()
                    sValue_B = prog(itr).rgbwChannels(ichan).Points(ipoint).Value(2).ToString()
                    ' RGBW points also need a fourth Value entry for W, but calibration is still
                    ' saved only for red, green and blue.
                    sValue_W = prog(itr).rgbwChannels(ichan).Points(ipoint).Value(3).ToString()
                    sCalRED = prog(itr).rgbwChannels(ichan).Points(ipoint).CalRED.ToString()
                    sCalGREEN = prog(itr).rgbwChannels(ichan).Points(ipoint).CalGREEN.ToString()
                    sCalBLUE = prog(itr).rgbwChannels(ichan).Points(ipoint).CalBLUE.ToString()
                    myCommand2.CommandText = "INSERT INTO RGBWPoints(idChannel, Decima, R, G, B, W,Notas, AjusteROJO, AjusteVERDE, AjusteAZUL) 
                     VALUES (" & sIDchannel & "," & sDecima & ",'" & sValue_R & "','" & sValue_G & "','" & sValue_B & "','" & sValue_W & "','" & Replace(sNotes, "'", "''") & "','" & sCalRED & "','" & sCalGREEN & "','" & sCalBLUE & "')"
                    myCommand2.ExecuteNonQuery()
                Next
                dwChanNumTotal += 1
            Next
            AvanceGuardado += 17
            SaveStatusWindow.ProgressBarValue = AvanceGuardado
            SaveStatusWindow.UpdateLayout()
            Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub() System.Threading.Thread.Sleep(100)))

            ' Audio and video both go into the Media table, told apart by TipoMedia, and neither
            ' uses the channel counter.
            For ichan As Integer = 0 To (prog(itr).audios.Length - 2)
                SaveStatusWindow.ProgressBarValue = AvanceGuardado + 17 / (prog(itr).audios.Length - 1) * ichan
                SaveStatusWindow.UpdateLayout()
                Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub() System.Threading.Thread.Sleep(50)))
                Dim sName As String = prog(itr).audios(ichan).Name
                Dim sFileName As String = prog(itr).audios(ichan).FileName
                ' GetFileName keeps only the name part, so C:\a\b\song.wav gives song.wav for
                ' FileName, while File keeps the full path as given.
                Dim sRelativeFileName As String = Path.GetFileName(sFileName)
                Dim sIDSeq As String = itr.ToString()
                Dim sTipoMedia As String = "Audio"
                ' StartTime is inserted unquoted, as a number.
                Dim sStartTime As String = prog(itr).audios(ichan).StartTime.ToString()

                myCommand.CommandText = "INSERT INTO Media (idSeq, Name, FileName, File, TipoMedia, StartTime) 
                 VALUES (" & sIDSeq & ",'" & Replace(sName, "'", "''") & "','" & Replace(sRelativeFileName, "'", "''") & "','" & Replace(sFileName, "'", "''") & "','" & sTipoMedia & "'," & sStartTime & ")"
                myCommand.ExecuteNonQuery()
            Next
            AvanceGuardado += 17
            SaveStatusWindow.ProgressBarValue = AvanceGuardado
            SaveStatusWindow.UpdateLayout()
            Application.Current.Dispatcher.Invoke(DispatcherPriority.Background, New Action(Sub() System.Threading.Thread.Sleep(100)))

            For ichan As Integer = 0 To (prog(itr).videos.Length - 2)
                SaveStatusWindow.ProgressBarValue = AvanceGuardado + 17 / (prog(itr).videos.Length - 1) * ichan
                SaveStatusWindow.UpdateLayout()
                Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub() System.Threading.Thread.Sleep(50)))
                Dim sName As String = prog(itr).videos(ichan).Name
                Dim sFileName As String = prog(itr).videos(ichan).FileName
                Dim sRelativeFileName As String = Path.GetFileName(sFileName)
                Dim sIDSeq As String = itr.ToString()
                Dim sTipoMedia As String = "Video"
                Dim sStartTime As String = prog(itr).videos(ichan).StartTime.ToString()

                myCommand.CommandText = "INSERT INTO Media (idSeq, Name, FileName, File, TipoMedia, StartTime) 
                 VALUES (" & sIDSeq & ",'" & Replace(sName, "'", "''") & "','" & Replace(sRelativeFileName, "'", "''") & "','" & Replace(sFileName, "'", "''") & "','" & sTipoMedia & "'," & sStartTime & ")"
                myCommand.ExecuteNonQuery()

            Next
            AvanceGuardado += 17
            SaveStatusWindow.ProgressBarValue = AvanceGuardado
            SaveStatusWindow.UpdateLayout()
            Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub() System.Threading.Thread.Sleep(100)))

            ' The sequence's settings row is written once per pass, after all of its items.
            Dim sSeqID, sCiclic, sCiclicDelay, sMode, sInitTime, sFinishTime, sModoAlim, sIsEmpty As String
            sSeqID = itr.ToString()
            sCiclic = prog(itr).Ciclic
            sCiclicDelay = prog(itr).CiclicDelayTime
            sMode = prog(itr).Mode
            sInitTime = prog(itr).AbsoluteStartTime
            sFinishTime = prog(itr).AbsoluteEndTime
            sModoAlim = prog(itr).ModoALIM
            ' IsEmpty comes from getTotalChannels: any positive count saves FALSE, and zero or
            ' less saves TRUE.
            If prog(itr).getTotalChannels > 0 Then
                sIsEmpty = "FALSE"
            Else
                sIsEmpty = "TRUE"
            End If

            myCommand.CommandText = "INSERT INTO SECUENCE (idSeq, Ciclic, CiclicDelay, IsEmpty, Mode, AbsoluteInit, AbsoluteEnd, ModeAlim, Language) 
                 VALUES (" & sSeqID & ",'" & sCiclic & "','" & sCiclicDelay & "','" & sIsEmpty & "','" & sMode & "','" & sInitTime & "','" & sFinishTime & "','" & sModoAlim & "','" & "')"
            myCommand.ExecuteNonQuery()
        Next




        ' Reached only when every insert succeeded. The commands are disposed before the
        ' connection is closed, and then the status window is closed.
        myCommand.Dispose()
        myCommand2.Dispose()
        myConnection.Close()
        SaveStatusWindow.Close()
        Return False


    End Function

    Private Sub Guardar_Archivo_Click(sender As Object, e As RoutedEventArgs)
        ' Calls the shared save routine and leaves LastSavedFileName unchanged.
        GuardarPrograma()
    End Sub

    Private Sub Guardar_como_Click(sender As Object, e As RoutedEventArgs) Handles Guardar_como.Click
        ' Clearing the stored name before the shared routine is the only difference from
        ' Guardar_Archivo_Click.
        LastSavedFileName = ""
        GuardarPrograma()
    End Sub

End Class
