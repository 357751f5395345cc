' Writes a seven-sequence channel and media program into a new SQLite database copied from a
' template, after an optional confirmation dialog. GuardarConfig first runs ComprobarAlvimex on
' the program and lets the user cancel through dlgAlvimexInfo when that check returns enough
' entries. It then walks each sequence in a fixed order (PWM, output, input, groups, RGB, RGBW,
' audio, video, then the sequence row itself), inserting one row per channel and, for timed
' channels, one row per point that refers back to the channel's id. A single counter hands out
' channel ids across all sequences so point rows stay linked to their parent, and a modeless
' dlgSaveStatus window is advanced as each category finishes.
Imports System.Net.Sockets

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports System.IO
Imports System.IO.Directory
Imports System.Windows.Resources
Imports System.Data.SQLite
Imports System.ServiceProcess

Partial Public Class TcpComunications


    ''' <summary>
    ''' Returns True when the user declined at the confirmation dialog, in which case the template
    ''' is not copied and nothing is written; otherwise it returns False after every insert has run
    ''' and the status window has been closed.
    ''' </summary>
    Private Function GuardarConfig(ByVal prog As cProgram) As Boolean
        Dim con As New SQLiteConnection()
        ' Shared idChannel source for PWM, output, RGB and RGBW channels; it starts at 0 and is
        ' never reset, so ids keep rising across categories and sequences (two PWM channels in
        ' sequence 0 take 0 and 1, and the first output channel then takes 2).
        Dim count As Integer
        ' Running base for the progress bar; it grows by 17 after each of the eight categories in
        ' every sequence and is not reset between sequences, so it reaches 7 × 8 × 17 = 952 after
        ' the last one.
        Dim progressCounter As Integer = 0

        ' cmd writes the channel-level rows and cmdPointer the per-point rows; both objects are
        ' reused for every insert, which is why each insert clears the parameter list before
        ' adding its own.
        Dim cmd As SQLiteCommand

        Dim cmdPointer As SQLiteCommand
        ' Static keeps the path between calls, but it is reassigned before use on every save that
        ' goes ahead.
        Static db As String
        Dim saveCancelled As Boolean = False
        Dim alvimexResults(,) As Integer

        alvimexResults = ComprobarAlvimex(prog)

        ' Length counts every element of the two-dimensional result, so a 2 by 2 result (4
        ' elements) opens the dialog while a 1 by 3 result (3 elements) does not.
        If alvimexResults.Length > 3 Then
            Dim alvimexInfo As New dlgAlvimexInfo()
            alvimexInfo.setProg(prog)
            alvimexInfo.SetIncoherencias(alvimexResults)
            alvimexInfo.ShowDialog()
            ' DialogResult is a nullable Boolean, so closing the dialog without setting it is
            ' treated like False and cancels the save.
            If alvimexInfo.DialogResult Then
                alvimexInfo.Close()
            Else
                saveCancelled = True
            End If
        End If

        If Not saveCancelled Then


            ' Only INSERT statements follow, so the rows written here are added to whatever the
            ' copied template already holds; the connection below opens the copy, not the
            ' template.
            My.Computer.FileSystem.CopyFile("Database\New.db", "C:\PELTARO\temp\temp.db", Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)


            db = "C:\PELTARO\temp\temp.db"
            con.ConnectionString = "Data Source=" & db & ";"


            con.Open()
            cmd = con.CreateCommand
            cmdPointer = con.CreateCommand
            Dim i As Integer
            Dim statusBar As New dlgSaveStatus()


            ' Show rather than ShowDialog keeps the status window modeless so this method carries
            ' on while it is displayed; it is closed after the last sequence.
            statusBar.Show()
            ' Seven sequences are written, indexed 0 to 6 through the program's default indexer;
            ' that index becomes idSeq in every row of the sequence.
            For i = 0 To 6

                Dim j As Integer
                ' Each channel array is walked only up to Length - 2, so its final element is not
                ' written; the same bound is used for points, states, groups and media below, and
                ' an array of length 0 or 1 produces no rows.
                For j = 0 To prog(i).pwmChannels.Length() - 2
                    ' Spreads the 17-unit step over the rows of this category: with five PWM
                    ' channels the divisor is 4 and j runs 0 to 3, giving offsets 0, 4.25, 8.5 and
                    ' 12.75 above progressCounter. A length of 1 would divide by zero, but the
                    ' loop body does not run then.
                    statusBar.ProgressBarValue = progressCounter + (17 / (prog(i).pwmChannels.Length() - 1)) * j
                    statusBar.UpdateLayout()
                    ' Invoke blocks until the status window's method has run on the application
                    ' dispatcher, giving the window a chance to show the new value during this
                    ' long synchronous loop.
                    Application.Current.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Action(AddressOf statusBar.Update))

                    Dim name As String = prog(i).pwmChannels(j).Name
                    ' The id is taken from count before it is incremented below, and every point
                    ' row in the inner loop reuses it to link back to this channel.
                    Dim id As String = count.ToString()
                    Dim idSeq As String = i.ToString()
                    Dim type As String
                    Dim chan As String
                    ' DMX channels are stored with 256 subtracted, so Channel 260 is saved as 4;
                    ' other channels keep their raw number and are typed HDLR.
                    If (prog(i).pwmChannels(j).IsDMX) Then
                        type = "DMX"
                        chan = (prog(i).pwmChannels(j).Channel - 256).ToString()
                    Else
                        type = "HDLR"
                        chan = prog(i).pwmChannels(j).Channel.ToString()
                    End If
                    Dim isGroup As String = prog(i).pwmChannels(j).Group.ToString

                    ' Numbers and the type are concatenated straight into the SQL, while the
                    ' free-text name goes through the @name parameter with Nothing replaced by an
                    ' empty string.
                    cmd.CommandText = "INSERT INTO PWMChannels (idChannel, idSeq, Name, ChannelAddr,Type, IsGroup) 
                 VALUES (" & id & "," & idSeq & ",@name," & chan & ",'" & type & "'," & isGroup & ")"
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@name", If(name, ""))

                    cmd.ExecuteNonQuery()

                    Dim decima As String
                    Dim notas As String
                    Dim value As String

                    Dim k As Integer
                    ' One PWMPoints row per point, each carrying Decimas, the value as quoted text
                    ' and the notes parameter, all under the parent channel's id.
                    For k = 0 To prog(i).pwmChannels(j).Points.Length() - 2


                        decima = prog(i).pwmChannels(j).Points(k).Decimas.ToString()
                        notas = prog(i).pwmChannels(j).Points(k).Notes
                        value = prog(i).pwmChannels(j).Points(k).Value.ToString()

                        cmdPointer.CommandText = "INSERT INTO PWMPoints(idChannel, Decima, Value, Notas) 
                     VALUES (" & id & "," & decima & ",'" & value & "',@notas)"
                        cmdPointer.Parameters.Clear()
                        cmdPointer.Parameters.AddWithValue("@notas", If(notas, ""))

                        cmdPointer.ExecuteNonQuery()

                    Next
                    ' Advanced only after the channel and all its points are written, so the next
                    ' counted channel of any category gets the next id.
                    count += 1

                Next
                ' The category's fixed 17-unit share is added whether or not it had any rows.
                progressCounter += 17

                ' At the end of each category the bar is set to the exact running total, replacing
                ' the fractional per-row value.
                statusBar.ProgressBarValue = progressCounter
                statusBar.UpdateLayout()
                Application.Current.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Action(AddressOf statusBar.updateProgressBar))


                For j = 0 To prog(i).outChannels.Length() - 2
                    statusBar.ProgressBarValue = progressCounter + (17 / (prog(i).outChannels.Length() - 1)) * j
                    statusBar.UpdateLayout()
                    Application.Current.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Action(AddressOf statusBar.Update))

                    Dim name As String = prog(i).outChannels(j).Name
                    Dim id As String = count.ToString()
                    Dim idSeq As String = i.ToString()
                    Dim chan As String = prog(i).outChannels(j).Channel.ToString()
                    Dim group As String = prog(i).outChannels(j).Group.ToString()
                    ' Unlike the PWM row, IsGroup is quoted here and no type column is written for
                    ' output channels.
                    cmd.CommandText = "INSERT INTO OUTChannels (idChannel, idSeq, Name, ChannelAddr,IsGroup) 
                 VALUES (" & id & "," & idSeq & ",@name," & chan & ",'" & group & "')"
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@name", If(name, ""))

                    cmd.ExecuteNonQuery()


                    Dim decima As String
                    Dim state As String
                    Dim notas As String

                    Dim k As Integer
                    ' Each state becomes an OUTPoints row under the same id; State is placed
                    ' inside quotes as read.
                    For k = 0 To prog(i).outChannels(j).States.Length() - 2


                        decima = prog(i).outChannels(j).States(k).Decimas.ToString()
                        state = prog(i).outChannels(j).States(k).State
                        notas = prog(i).outChannels(j).States(k).Notes

                        cmdPointer.CommandText = "INSERT INTO OUTPoints(idChannel, Decima, State, Notas) 
                     VALUES (" & id & "," & decima & ",'" & state & "',@notas)"
                        cmdPointer.Parameters.Clear()
                        cmdPointer.Parameters.AddWithValue("@notas", If(notas, ""))

                        cmdPointer.ExecuteNonQuery()

                    Next
                    count += 1
                Next
                progressCounter += 17

                statusBar.ProgressBarValue = progressCounter
                statusBar.UpdateLayout()
                Application.Current.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Action(AddressOf statusBar.updateProgressBar))

                For j = 0 To prog(i).inChannels.Length() - 2
                    statusBar.ProgressBarValue = progressCounter + (17 / (prog(i).inChannels.Length() - 1)) * j
                    statusBar.UpdateLayout()
                    ' VB method names are case-insensitive, so update here and Update in the
                    ' earlier loops call the same method.
                    Application.Current.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Background, New Action(AddressOf statusBar.update))

                    Dim name As String = prog(i).inChannels(j).Name
                    Dim idSeq As String = i.ToString()
                    Dim chan As String = prog(i).inChannels(j).Channel.ToString()
                    ' Exactly two actions are read, so Actions must hold at least two entries for
                    ' every input channel that is written.
                    Dim action As String = prog(i).inChannels(j).Actions(0).ToString()
                    Dim action1 As String = prog(i).inChannels(j).Actions(1).ToString()

                    ' Only the first matching branch applies: a 4 becomes 5 and records the
                    ' matching ActivateAtTenth value, otherwise a 5 becomes 6. With actions (4, 5)
                    ' only the first changes, giving (5, 5) and StartAtTime from
                    ' ActivateAtTenth(0); with (5, 4) the second branch wins, giving (5, 5) with
                    ' StartAtTime from ActivateAtTenth(1).
                    Dim startAt As String = ""
                    If action.Equals("4") Then
                        action = "5"
                        startAt = prog(i).inChannels(j).ActivateAtTenth(0).ToString()
                    ElseIf action1.Equals("4") Then
                        action1 = "5"
                        startAt = prog(i).inChannels(j).ActivateAtTenth(1).ToString()
                    ElseIf action.Equals("5") Then
                        action = "6"
                    ElseIf action1.Equals("5") Then
                        action1 = "6"
                    End If

                    ' Input rows carry their idSeq but no idChannel and do not advance the count.
                    ' StartAtTime stays empty unless a 4 was remapped.
                    cmd.CommandText = "INSERT INTO INPUTChannels (Name, ChannelAddr, Action0, Action1, StartAtTime, idSeq) 
                 VALUES (@name," & chan & ",'" & action & "'," & action1 & ",'" & startAt & "'," & idSeq & ")"
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@name", If(name, ""))

                    cmd.ExecuteNonQuery()
                Next
                progressCounter += 17

                statusBar.ProgressBarValue = progressCounter
                statusBar.UpdateLayout()
                Application.Current.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Action(AddressOf statusBar.updateProgressBar))

                ' Groups are plain strings; their position j becomes idGroup, so groups are
                ' numbered from 0 again in every sequence and take nothing from count.
                For j = 0 To prog(i).Groups.Length() - 2
                    statusBar.ProgressBarValue = progressCounter + (17 / (prog(i).Groups.Length() - 1)) * j
                    statusBar.UpdateLayout()
                    Application.Current.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Background, New Action(AddressOf statusBar.updateGroups))

                    Dim name As String = prog(i).Groups(j)
                    Dim idGroup As String = j.ToString()
                    Dim idSeq As String = i.ToString()

                    cmd.CommandText = "INSERT INTO GROUPS ( Name, idGroup, idSeq) 
                 VALUES (@name," & idGroup & "," & idSeq & ")"
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@name", If(name, ""))

                    cmd.ExecuteNonQuery()
                Next
                progressCounter += 17

                statusBar.ProgressBarValue = progressCounter
                statusBar.UpdateLayout()
                Application.Current.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Action(AddressOf statusBar.updateProgressBar))

                For j = 0 To prog(i).rgbChannels.Length() - 2
                    statusBar.ProgressBarValue = progressCounter + (17 / (prog(i).rgbChannels.Length() - 1)) * j
                    statusBar.UpdateLayout()
                    Application.Current.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Action(AddressOf statusBar.updateRGB))

                    Dim name As String = prog(i).rgbChannels(j).Name
                    Dim id As String = count.ToString()
                    Dim idSeq As String = i.ToString()
                    ' RGB channel numbers are multiplied by 4 before saving, so Channel 3 is
                    ' stored as address 12.
                    Dim chan As String = (prog(i).rgbChannels(j).Channel * 4).ToString()
                    Dim isGroup As String = prog(i).rgbChannels(j).Group.ToString

                    cmd.CommandText = "INSERT INTO RGBChannels (idChannel, idSeq, Name, ChannelAddr, IsGroup) 
                 VALUES (" & id & "," & idSeq & ",@name," & chan & "," & isGroup & ")"
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@name", If(name, ""))

                    cmd.ExecuteNonQuery()

                    Dim decima As String
                    Dim notas As String
                    Dim red As String
                    Dim green As String
                    Dim blue As String
                    Dim calRed As String
                    Dim calGreen As String
                    Dim calBlue As String

                    Dim k As Integer
                    For k = 0 To prog(i).rgbChannels(j).Points.Length() - 2


                        decima = prog(i).rgbChannels(j).Points(k).Decimas.ToString()
                        notas = prog(i).rgbChannels(j).Points(k).Notes
                        ' Value holds the colour components by index 0 to 2; the three calibration
                        ' values are written alongside each point, all as quoted text.
                        red = prog(i).rgbChannels(j).Points(k).Value(0).ToString()
                        green = prog(i).rgbChannels(j).Points(k).Value(1).ToString()
                        blue = prog(i).rgbChannels(j).Points(k).Value(2).ToString()
                        calRed = prog(i).rgbChannels(j).Points(k).CalRED.ToString()
                        calGreen = prog(i).rgbChannels(j).Points(k).CalGREEN.ToString()
                        calBlue = prog(i).rgbChannels(j).Points(k).CalBLUE.ToString()

                        cmdPointer.CommandText = "INSERT INTO RGBPoints(idChannel, Decima, R, G, B, Notas, AjusteROJO, AjusteVERDE, AjusteAZUL) 
                     VALUES (" & id & "," & decima & ",'" & red & "','" & green & "','" & blue & "',@notas,'" & calRed & "','" & calGreen & "','" & calBlue & "')"
                        cmdPointer.Parameters.Clear()
                        cmdPointer.Parameters.AddWithValue("@notas", If(notas, ""))

                        cmdPointer.ExecuteNonQuery()

                    Next
                    count += 1

                Next
                progressCounter += 17

                statusBar.ProgressBarValue = progressCounter
                statusBar.UpdateLayout()
                Application.Current.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Action(AddressOf statusBar.updateProgressBar))

                For j = 0 To prog(i).rgbwChannels.Length() - 2
                    statusBar.ProgressBarValue = progressCounter + (17 / (prog(i).rgbwChannels.Length() - 1)) * j
                    statusBar.UpdateLayout()
                    Application.Current.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Action(AddressOf statusBar.updateRGBW))

                    Dim name As String = prog(i).rgbwChannels(j).Name
                    Dim id As String = count.ToString()
                    Dim idSeq As String = i.ToString()
                    ' Same ×4 address scaling as the RGB channels.
                    Dim chan As String = (prog(i).rgbwChannels(j).Channel * 4).ToString()
                    Dim isGroup As String = prog(i).rgbwChannels(j).Group.ToString

                    cmd.CommandText = "INSERT INTO RGBWChannels (idChannel, idSeq, Name, ChannelAddr, IsGroup) 
                 VALUES (" & id & "," & idSeq & ",@name," & chan & "," & isGroup & ")"
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@name", If(name, ""))

                    cmd.ExecuteNonQuery()

                    Dim decima As String
                    Dim notas As String
                    Dim red As String
                    Dim green As String
                    Dim blue As String
                    Dim white As String
                    Dim calRed As String
                    Dim calGreen As String
                    Dim calBlue As String

                    Dim k As Integer
                    For k = 0 To prog(i).rgbwChannels(j).Points.Length() - 2

                        decima = prog(i).rgbwChannels(j).Points(k).Decimas.ToString()
                        notas = prog(i).rgbwChannels(j).Points(k).Notes
                        red = prog(i).rgbwChannels(j).Points(k).Value(0).ToString()
                        green = prog(i).rgbwChannels(j).Points(k).Value(1).ToString()
                        blue = prog(i).rgbwChannels(j).Points(k).Value(2).ToString()
                        ' RGBW points add a fourth component for white but still carry only three
                        ' calibration values.
                        white = prog(i).rgbwChannels(j).Points(k).Value(3).ToString()
                        calRed = prog(i).rgbwChannels(j).Points(k).CalRED.ToString()
                        calGreen = prog(i).rgbwChannels(j).Points(k).CalGREEN.ToString()
                        calBlue = prog(i).rgbwChannels(j).Points(k).CalBLUE.ToString()

                        cmdPointer.CommandText = "INSERT INTO RGBWPoints(idChannel, Decima, R, G, B, W,Notas, AjusteROJO, AjusteVERDE, AjusteAZUL) 
                     VALUES (" & id & "," & decima & ",'" & red & "','" & green & "','" & blue & "','" & white & "',@notas,'" & calRed & "','" & calGreen & "','" & calBlue & "')"
                        cmdPointer.Parameters.Clear()
                        cmdPointer.Parameters.AddWithValue("@notas", If(notas, ""))

                        cmdPointer.ExecuteNonQuery()

                    Next
                    count += 1

                Next
                progressCounter += 17

                statusBar.ProgressBarValue = progressCounter
                statusBar.UpdateLayout()
                ' UpdateAudio here and updateAudio inside the loop name the same method, since VB
                ' ignores case.
                Application.Current.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Action(AddressOf statusBar.UpdateAudio))

                For j = 0 To prog(i).audios.Length() - 2
                    statusBar.ProgressBarValue = progressCounter + (17 / (prog(i).audios.Length() - 1)) * j
                    statusBar.UpdateLayout()
                    Application.Current.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Action(AddressOf statusBar.updateAudio))

                    Dim name As String = prog(i).audios(j).Name
                    Dim fullPath As String = prog(i).audios(j).FileName
                    ' Media rows keep both the bare file name and the full path; Path.GetFileName
                    ' returns Nothing for a Nothing path, which the parameter then stores as an
                    ' empty string.
                    Dim fileName = System.IO.Path.GetFileName(fullPath)
                    Dim idSeq As String = i.ToString()
                    Dim type = "Audio"
                    Dim startTime As String = prog(i).audios(j).StartTime.ToString()

                    ' Audio and video share the Media table and are told apart by TipoMedia; idSeq
                    ' and StartTime go in unquoted.
                    cmd.CommandText = "INSERT INTO Media (idSeq, Name, FileName, File, TipoMedia, StartTime) 
                 VALUES (" & idSeq & ",@name,@fileName,@file,'" & type & "'," & startTime & ")"
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@name", If(name, ""))
                    cmd.Parameters.AddWithValue("@fileName", If(fileName, ""))
                    cmd.Parameters.AddWithValue("@file", If(fullPath, ""))

                    cmd.ExecuteNonQuery()
                Next
                progressCounter += 17

                statusBar.ProgressBarValue = progressCounter
                statusBar.UpdateLayout()
                Application.Current.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Background, New Action(AddressOf statusBar.updateVideos))

                ' Videos are written exactly like audio, only with TipoMedia set to Video.
                For j = 0 To prog(i).videos.Length() - 2
                    statusBar.ProgressBarValue = progressCounter + (17 / (prog(i).videos.Length() - 1)) * j
                    statusBar.UpdateLayout()
                    Application.Current.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Action(AddressOf statusBar.updateVideo))

                    Dim name As String = prog(i).videos(j).Name
                    Dim fullPath As String = prog(i).videos(j).FileName
                    Dim fileName = System.IO.Path.GetFileName(fullPath)
                    Dim idSeq As String = i.ToString()
                    Dim type = "Video"
                    Dim startTime As String = prog(i).videos(j).StartTime.ToString()

                    cmd.CommandText = "INSERT INTO Media (idSeq, Name, FileName, File, TipoMedia, StartTime) 
                 VALUES (" & idSeq & ",@name,@fileName,@file,'" & type & "'," & startTime & ")"
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@name", If(name, ""))
                    cmd.Parameters.AddWithValue("@fileName", If(fileName, ""))
                    cmd.Parameters.AddWithValue("@file", If(fullPath, ""))

                    cmd.ExecuteNonQuery()
                Next
                progressCounter += 17

                statusBar.ProgressBarValue = progressCounter
                statusBar.UpdateLayout()
                Application.Current.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Action(AddressOf statusBar.updateSeq))

                ' One SECUENCE row per sequence, written after all of its children, holding the
                ' sequence-level settings.
                Dim seqId As String = i.ToString()
                Dim ciclic As String = prog(i).Ciclic
                ' CType turns CiclicDelayTime into text, which is then inserted inside quotes.
                Dim cilicDelay As String = CType(prog(i).CiclicDelayTime, String)
                Dim mode As String = prog(i).Mode
                Dim absInit As String = prog(i).AbsoluteStartTime
                Dim absEnd As String = prog(i).AbsoluteEndTime
                Dim modeAlim As String = prog(i).ModoALIM
                Dim isEmpty As String

                ' IsEmpty is stored as the text TRUE or FALSE depending only on whether
                ' getTotalChannels is above zero.
                If prog(i).getTotalChannels > 0 Then
                    isEmpty = "FALSE"
                Else
                    isEmpty = "TRUE"
                End If

                cmd.CommandText = "INSERT INTO SECUENCE (idSeq, Ciclic, CiclicDelay, IsEmpty, Mode, AbsoluteInit, AbsoluteEnd, ModeAlim) 
                 VALUES (" & seqId & ",@ciclic,'" & cilicDelay & "','" & isEmpty & "',@mode,@absInit,@absEnd,@modeAlim)"
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@ciclic", If(ciclic, ""))
                cmd.Parameters.AddWithValue("@mode", If(mode, ""))
                cmd.Parameters.AddWithValue("@absInit", If(absInit, ""))
                cmd.Parameters.AddWithValue("@absEnd", If(absEnd, ""))
                cmd.Parameters.AddWithValue("@modeAlim", If(modeAlim, ""))

                cmd.ExecuteNonQuery()
            Next i
            ' The commands, connection and status window are released only on this normal path,
            ' after all seven sequences; the temp database stays on disk.
            cmd.Dispose()
            cmdPointer.Dispose()
            con.Close()

            statusBar.Close()

        End If

        ' False means the program was saved; True means the user declined at the dialog and no
        ' file was touched.
        Return saveCancelled
    End Function
End Class
