Imports System.Text
Imports Microsoft.Win32
Imports CSCore
Imports CSCore.SoundOut
Imports CSCore.Streams
Imports System.Media
Imports System.Windows.Threading
Imports System.Data.SQLite
Imports System.Windows.Resources

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''Este menú controla el rehacer accion de undo
    Private Sub menuEditRedo(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim currChannel As Integer = prog.currChannel
        If SavedUndoCount > 0 Then
            IsUndoRedo = True   'Controla si es una acción del proceso de deshacer o rehacer     
            If CurrentUndo < (SavedUndoCount - 1) Then
                prog.currSequence = UndoSeq(CurrentUndo + 1)
                ProgramChanged = True
                ' This is the same logic as redoCmd, so a change to one has to be made in the
                ' other.
                If ((prog(prog.currSequence).SecuenceHaveMedia > 0) And (CopyOfprog(CurrentUndo + 1)(0).SecuenceHaveMedia > 0)) Then
                    ' The snapshot gets only the track loaded now, so restoring it again adds no second one.
                    CopyOfprog(CurrentUndo + 1)(0).videos = New cVideo(0) {}
                    CopyOfprog(CurrentUndo + 1)(0).audios = New cAudio(0) {}
                    'Si tienen el mismo video o audio se salva el audio o el video solamente
                    If prog(prog.currSequence).SecuenceHaveMedia = 1 Then
                        'Guardar el video
                        Dim tmpVideo As New cVideo(prog(prog.currSequence).videos(0).Name, prog(prog.currSequence).videos(0).FileName, prog(prog.currSequence).videos(0).StartTime)
                        CopyOfprog(CurrentUndo + 1)(0).addVideo(tmpVideo)
                    Else 'Si el programa actual tiene audio
                        'Guardar el audio
                        Dim tmpAudio As New cAudio(prog(prog.currSequence).audios(0).Name, prog(prog.currSequence).audios(0).FileName, prog(prog.currSequence).audios(0).StartTime)
                        CopyOfprog(CurrentUndo + 1)(0).addAudio(tmpAudio)
                    End If

                    prog.resetSequence(prog.currSequence)
                    CopyOfprog(CurrentUndo + 1).CloneSeqToNewSeq(prog(prog.currSequence), True)   'Esto debe rehacer el objeto prog con el anterior, aunque no debe de cargar el último video ya que el que se va a guardar es el mismo
                    CurrentUndo += 1
                Else
                    If ((prog(prog.currSequence).SecuenceHaveMedia = 0) And (CopyOfprog(CurrentUndo + 1)(0).SecuenceHaveMedia > 0)) Then     'Si tiene un video o audio cargado en la experiencia
                        prog.resetSequence(prog.currSequence)
                        CopyOfprog(CurrentUndo + 1).CloneSeqToNewSeq(prog(prog.currSequence), True)   'Esto debe rehacer el objeto prog con el anterior, aunque no debe de cargar el último video ya que el que se va a guardar es el mismo
                        CurrentUndo += 1
                    Else
                        prog.resetSequence(prog.currSequence)
                        CopyOfprog(CurrentUndo + 1).CloneSeqToNewSeq(prog(prog.currSequence), False)   'Esto debe rehacer el objeto prog con el anterior, aunque no debe de cargar el último video ya que el que se va a guardar es el mismo
                        CurrentUndo += 1
                    End If
                End If
                If CurrentUndo = (SavedUndoCount - 1) Then btnRehacer.IsEnabled = False    'Means all redo has been done
                btnDeshacer.IsEnabled = True
            Else
                btnRehacer.IsEnabled = False    'Means all redo has been done
                btnDeshacer.IsEnabled = True
            End If
            ' The selected channel is captured before the restore and put back afterwards, so the
            ' same channel stays selected.
            prog.currChannel = currChannel
            Me.refreshChannelList()
            refreshChannel()
        End If
    End Sub
    Private Sub ZoomIn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ZoomIn.Click
        If ZoomValue < MAX_ZOOM Then
            sliderZoom.Value += 1
        End If
    End Sub

    Private Sub ZoomOut_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ZoomOut.Click
        If ZoomValue > 0 Then
            sliderZoom.Value -= 1
        End If
    End Sub
    Private Sub menuEditDelaySequece_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles menuEditDelaySequece.Click
        Dim dlgDelaySeq As New dlgDelayInitSeq

        dlgDelaySeq.Title = rm.GetString("dlgDelayInitSec_Title")
        dlgDelaySeq.dlgDelayInitSeq_SecondsToDelayLabel.Content = rm.GetString("dlgDelayInitSec_SecondsToDelay")
        dlgDelaySeq.button_cancel.Content = rm.GetString("dlgDelayInitSec_BtnCancel")
        dlgDelaySeq.button_ok.Content = rm.GetString("dlgDelayInitSec_BtnOk")

        'show a modal dialog
        dlgDelaySeq.ShowDialog()
        'Check if the user clicked ok (if clicked cancel or closed the dialog by clicking the "x" in the window, do nothing)
        If dlgDelaySeq.DialogResult = True Then
            ' Decimas are tenths of a second, so 2.5 seconds becomes 25.
            Dim addTime As Long = dlgDelaySeq.SegundosAdesplazar.Value * 10
            ' A zero or negative delay changes nothing and saves no undo step, so a sequence can
            ' only be moved later.
            If addTime > 0 Then              'Si el tiempo añadido es mayor que 0 entra la condición
                'Recorremos todos los canales
                For ch1 As Integer = 0 To prog(prog.currSequence).pwmChannels.Length - 2
                    ' The loops stop at Length - 2, so the last element of each channel array and
                    ' each point array is never shifted. Points are shifted by the same amount as
                    ' addTime.
                    For pt1 As Integer = prog(prog.currSequence).pwmChannels(ch1).Points.Length - 2 To 0 Step -1
                        prog(prog.currSequence).pwmChannels(ch1).Points(pt1).Decimas += (dlgDelaySeq.SegundosAdesplazar.Value * 10)
                    Next
                    If prog(prog.currSequence).pwmChannels(ch1).Points.Length > 1 Then
                        ' After the shift, the first point starts at the delay time. A new point
                        ' at time 0 with the first point's value and notes keeps that value from
                        ' the start. It is only added when the channel had at least one point.
                        Dim aPoint As New cPWMPoint(0, prog(prog.currSequence).pwmChannels(ch1).Points(0).Value, prog(prog.currSequence).pwmChannels(ch1).Points(0).Notes)
                        prog(prog.currSequence).pwmChannels(ch1).addPoint(aPoint)
                    End If
                Next
                For ch2 As Integer = 0 To prog(prog.currSequence).rgbChannels.Length - 2
                    For pt2 As Integer = prog(prog.currSequence).rgbChannels(ch2).Points.Length - 2 To 0 Step -1
                        prog(prog.currSequence).rgbChannels(ch2).Points(pt2).Decimas += (dlgDelaySeq.SegundosAdesplazar.Value * 10)
                    Next
                    If prog(prog.currSequence).rgbChannels(ch2).Points.Length > 1 Then
                        Dim aPoint As New cRGBPoint(0, prog(prog.currSequence).rgbChannels(ch2).Points(0).Value(0), prog(prog.currSequence).rgbChannels(ch2).Points(0).Value(1), prog(prog.currSequence).rgbChannels(ch2).Points(0).Value(2), prog(prog.currSequence).rgbChannels(ch2).Points(0).Notes, 0, 0, 0)
                        prog(prog.currSequence).rgbChannels(ch2).addPoint(aPoint)
                    End If
                Next

                For ch3 As Integer = 0 To prog(prog.currSequence).rgbwChannels.Length - 2
                    For pt3 As Integer = prog(prog.currSequence).rgbwChannels(ch3).Points.Length - 2 To 0 Step -1
                        prog(prog.currSequence).rgbwChannels(ch3).Points(pt3).Decimas += (dlgDelaySeq.SegundosAdesplazar.Value * 10)
                    Next
                    If prog(prog.currSequence).rgbwChannels(ch3).Points.Length > 1 Then
                        Dim aPoint As New cRGBWPoint(0, prog(prog.currSequence).rgbwChannels(ch3).Points(0).Value(0), prog(prog.currSequence).rgbwChannels(ch3).Points(0).Value(1), prog(prog.currSequence).rgbwChannels(ch3).Points(0).Value(2), prog(prog.currSequence).rgbwChannels(ch3).Points(0).Value(3), prog(prog.currSequence).rgbwChannels(ch3).Points(0).Notes, 0, 0, 0)
                        prog(prog.currSequence).rgbwChannels(ch3).addPoint(aPoint)
                    End If
                Next
                For ch4 As Integer = 0 To prog(prog.currSequence).outChannels.Length - 2
                    For pt4 As Integer = prog(prog.currSequence).outChannels(ch4).States.Length - 2 To 0 Step -1
                        prog(prog.currSequence).outChannels(ch4).States(pt4).Decimas += (dlgDelaySeq.SegundosAdesplazar.Value * 10)
                    Next
                    ' Output channels get no extra state. Instead, the first state's Time is set
                    ' to 0 after its Decimas were shifted.
                    If prog(prog.currSequence).outChannels(ch4).States.Length > 1 Then prog(prog.currSequence).outChannels(ch4).States(0).Time = CStr(0)
                Next
                ' The delay is recorded as one undo step only after every channel type has been
                ' shifted.
                SaveChangesInUndoChangesArray()
                ProgramChanged = True
                Me.refreshChannelList()         'Me suministra una referencia a la ventana
                Me.refreshChannel()
            End If
        End If
    End Sub
    Private Sub undoCmd()
        Static lastAud As Int16 = 0
        Dim cChannel As Integer = prog.currChannel

        'Si el undo es mayor que cero entonces comenzará a situar el programa en el paso anterior
        'CurrentUndo hace referencia a el último realizado
        'SavedUndoCount hace referencia a la cantidad de pasos que se han guardado
        'Por lo tanto si el usuario llega a los 30 pasos a deshacer no se harán más pasos
        IsUndoRedo = True    'Controla si es una acción del proceso de deshacer o rehacer
        If SavedUndoCount > 0 Then

            ' A position past the saved count is pulled back to the last saved step before it is
            ' used as an index.
            If CurrentUndo > SavedUndoCount Then CurrentUndo = SavedUndoCount - 1

            ' Step 0 is the oldest snapshot. At 0 nothing is restored, Undo is disabled and Redo
            ' is enabled.
            If CurrentUndo > 0 Then
                prog.currSequence = UndoSeq(CurrentUndo - 1)
                ProgramChanged = True
                'Si en ambos casos tienen el mismo audio no se hace nada pero en el caso de que el próximo paso
                If ((prog(prog.currSequence).SecuenceHaveMedia > 0) And (CopyOfprog(CurrentUndo - 1)(0).SecuenceHaveMedia > 0)) Then
                    ' The snapshot gets only the track loaded now, so restoring it again adds no second one.
                    CopyOfprog(CurrentUndo - 1)(0).videos = New cVideo(0) {}
                    CopyOfprog(CurrentUndo - 1)(0).audios = New cAudio(0) {}
                    ' Any exception while copying the media is swallowed, so the restore below
                    ' still runs.
                    Try
                        If prog(prog.currSequence).SecuenceHaveMedia = 1 Then
                            Dim tmpVideo As New cVideo(prog(prog.currSequence).videos(0).Name, prog(prog.currSequence).videos(0).FileName, prog(prog.currSequence).videos(0).StartTime)
                            CopyOfprog(CurrentUndo - 1)(0).addVideo(tmpVideo)
                        Else
                            If prog(prog.currSequence).SecuenceHaveMedia = 2 Then
                                Dim tmpAudio As New cAudio(prog(prog.currSequence).audios(0).Name, prog(prog.currSequence).audios(0).FileName, prog(prog.currSequence).audios(0).StartTime)
                                CopyOfprog(CurrentUndo - 1)(0).addAudio(tmpAudio)
                            End If
                        End If
                    Catch

                    End Try

                    prog.resetSequence(prog.currSequence)
                    ' In undo, True is passed whenever the current sequence has media, so its
                    ' media is not reloaded from the snapshot.
                    CopyOfprog(CurrentUndo - 1).CloneSeqToNewSeq(prog(prog.currSequence), True)    'Pasa la copya a la actual
                    CurrentUndo -= 1    'Disminuye un paso hacia atrás el deshacer 
                    btnRehacer.IsEnabled = True
                Else
                    If ((prog(prog.currSequence).SecuenceHaveMedia > 0) And (CopyOfprog(CurrentUndo - 1)(0).SecuenceHaveMedia = 0)) Then
                        prog.resetSequence(prog.currSequence)
                        CopyOfprog(CurrentUndo - 1).CloneSeqToNewSeq(prog(prog.currSequence), True)    'Pasa la copya a la actual
                        CurrentUndo -= 1    'Disminuye un paso hacia atrás el deshacer 
                        btnRehacer.IsEnabled = True
                    Else
                        prog.resetSequence(prog.currSequence)
                        ' The current sequence had no media, so it is restored with False.
                        ' LastVideo or LastAudio is then attached again if the restored sequence
                        ' has media.
                        CopyOfprog(CurrentUndo - 1).CloneSeqToNewSeq(prog(prog.currSequence), False)  'Pasa la copya a la actual
                        If prog(prog.currSequence).SecuenceHaveMedia = 1 Then     'Video
                            prog(prog.currSequence).addVideo(LastVideo)
                        Else
                            If prog(prog.currSequence).SecuenceHaveMedia = 2 Then
                                prog(prog.currSequence).addAudio(LastAudio)
                            End If
                        End If
                        CurrentUndo -= 1    'Disminuye un paso hacia atrás el deshacer 
                        btnRehacer.IsEnabled = True
                    End If
                End If
            Else    'Este es el último paso de deshacer disponible que se pueda hacer al no ser que el usuario vuelva rehacer
                btnDeshacer.IsEnabled = False
                btnRehacer.IsEnabled = True
            End If
            ' The channel selected before undo is put back after the sequence is replaced.
            prog.currChannel = cChannel
            Me.refreshChannelList()         'Me suministra una referencia a la ventana
            Me.refreshChannel()
        End If
    End Sub
    Private Sub cmdUndoBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdUndoBtn.Click
        undoCmd()
    End Sub
    Private Sub redoCmd()
        Dim currChannel As Integer = prog.currChannel
        If SavedUndoCount > 0 Then
            IsUndoRedo = True   'Controla si es una acción del proceso de deshacer o rehacer
            ' Redo is possible only while a later snapshot exists, that is, while CurrentUndo is
            ' below SavedUndoCount - 1.
            If CurrentUndo < (SavedUndoCount - 1) Then
                prog.currSequence = UndoSeq(CurrentUndo + 1)
                ProgramChanged = True
                ' When both the current sequence and the next snapshot have media, the current
                ' media is added to the snapshot before restoring, so the restored sequence keeps
                ' it. SecuenceHaveMedia 1 means video; any other non-zero value is taken as audio
                ' here.
                If ((prog(prog.currSequence).SecuenceHaveMedia > 0) And (CopyOfprog(CurrentUndo + 1)(0).SecuenceHaveMedia > 0)) Then
                    ' The snapshot gets only the track loaded now, so restoring it again adds no second one.
                    CopyOfprog(CurrentUndo + 1)(0).videos = New cVideo(0) {}
                    CopyOfprog(CurrentUndo + 1)(0).audios = New cAudio(0) {}
                    'Si tienen el mismo audio se salva el audio solamente
                    If prog(prog.currSequence).SecuenceHaveMedia = 1 Then
                        'Guardar el video
                        Dim tmpVideo As New cVideo(prog(prog.currSequence).videos(0).Name, prog(prog.currSequence).videos(0).FileName, prog(prog.currSequence).videos(0).StartTime)
                        CopyOfprog(CurrentUndo + 1)(0).addVideo(tmpVideo)
                    Else
                        'Guardar audio Siempre se va a añadir un audio
                        Dim tmpAudio As New cAudio(prog(prog.currSequence).audios(0).Name, prog(prog.currSequence).audios(0).FileName, prog(prog.currSequence).audios(0).StartTime)
                        CopyOfprog(CurrentUndo + 1)(0).addAudio(tmpAudio)
                    End If

                    prog.resetSequence(prog.currSequence)
                    ' True is passed whenever the snapshot being restored has media, and False
                    ' when it has none.
                    CopyOfprog(CurrentUndo + 1).CloneSeqToNewSeq(prog(prog.currSequence), True)    'Esto debe rehacer el objeto prog con el anterior, aunque no debe de cargar el último video ya que el que se va a guardar es el mismo
                    CurrentUndo += 1
                Else
                    If ((prog(prog.currSequence).SecuenceHaveMedia = 0) And (CopyOfprog(CurrentUndo + 1)(0).SecuenceHaveMedia > 0)) Then
                        prog.resetSequence(prog.currSequence)
                        CopyOfprog(CurrentUndo + 1).CloneSeqToNewSeq(prog(prog.currSequence), True)    'Esto debe rehacer el objeto prog con el anterior, aunque no debe de cargar el último video ya que el que se va a guardar es el mismo
                        CurrentUndo += 1
                    Else
                        prog.resetSequence(prog.currSequence)
                        CopyOfprog(CurrentUndo + 1).CloneSeqToNewSeq(prog(prog.currSequence), False)    'Esto debe rehacer el objeto prog con el anterior, aunque no debe de cargar el último video ya que el que se va a guardar es el mismo
                        CurrentUndo += 1
                    End If
                End If
                If CurrentUndo = (SavedUndoCount - 1) Then btnRehacer.IsEnabled = False    'Means all redo has been done
                btnDeshacer.IsEnabled = True
            Else
                btnRehacer.IsEnabled = False    'Means all redo has been done
                btnDeshacer.IsEnabled = True
            End If
            prog.currChannel = currChannel
            Me.refreshChannelList()
            refreshChannel()
        End If
    End Sub
    Private Sub cmdRedoBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdRedoBtn.Click
        redoCmd()
    End Sub
    Private Sub sliderZoom_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Double)) Handles sliderZoom.ValueChanged
        ' This is captured once, on the first value change, and is never updated, so any later
        ' change to the canvas width outside this handler is not taken into account.
        Static CustomImageWidth As Double = canvasChannelGraph.Width
        ZoomValue = sliderZoom.Value
        ' The canvas width grows with the square of the zoom step, from the width captured on the
        ' first call. For example, a base of 1000 at step 3 gives 1000 * 16 = 16000, and step 15
        ' gives 256 times the base.
        canvasChannelGraph.Width = CustomImageWidth * ((ZoomValue + 1) ^ 2)
        ' Zoom In is enabled up to step MAX_ZOOM here, the same limit ZoomIn_Click checks.
        If ZoomValue < MAX_ZOOM Then
            ZoomIn.IsEnabled = True
        Else
            ZoomIn.IsEnabled = False
        End If
        If ZoomValue > 0 Then
            ZoomOut.IsEnabled = True
        Else
            ZoomOut.IsEnabled = False
        End If
        Console.WriteLine(sliderZoom.Value)
    End Sub

    Private Sub CopyChannelAux()
        Dim dlgCopyChannel As New dlgClonarCanal
        Dim channelType As Integer = prog(prog.currSequence).getChannelType(prog.currChannel)
        ' The candidate list holds at most 256 entries, the range of the Byte index. Unused
        ' entries stay -1.
        Dim addedChannels(255) As Integer
        Dim addedNames(255) As String
        Dim addedChannelIndex As Byte = 0
        For j = 0 To addedChannels.Length - 1
            addedChannels(j) = -1
        Next
        ' currChannel counts channels across PWM, RGB, RGBW and output channels, in that order.
        ' Each channel array is taken to hold Length - 1 channels, so subtracting those counts in
        ' turn gives the index inside each array. For example, with pwmChannels.Length 5 and
        ' currChannel 5, the RGB index is 5 - 4 = 1. The index used for each type is
        ' sltLocalOriginChannel for PWM, sltRGBOriginChannel for RGB, sltPWMOriginChannel for RGBW
        ' and sltRGBWOriginChannel for output channels.
        Dim sltLocalOriginChannel As Integer = 0
        Dim sltRGBOriginChannel As Integer = 0
        Dim sltPWMOriginChannel As Integer = 0
        Dim sltRGBWOriginChannel As Integer = 0
        Dim tmpNameOriginChannel As String = ""
        'i tiene dos variables que se definen que será el local index
        sltLocalOriginChannel = prog.currChannel

        'j tiene dos  variables que se definen que será el RGB index
        sltRGBOriginChannel = prog.currChannel - (prog(prog.currSequence).pwmChannels.Length - 1)

        'k tiene dos variables que se definen que será el PWM index
        sltPWMOriginChannel = sltRGBOriginChannel - (prog(prog.currSequence).rgbChannels.Length - 1)

        'l tiene dos variables que se definen que será el RGBW index
        sltRGBWOriginChannel = sltPWMOriginChannel - (prog(prog.currSequence).rgbwChannels.Length - 1)

        dlgCopyChannel.Title = rm.GetString("dlgImportChannel_Title")
        dlgCopyChannel.label.Content = rm.GetString("dlgImportChannel_OrigChannelLabel") + ":"
        dlgCopyChannel.label_Copy.Content = rm.GetString("dlgImportChannel_DestChannelLabel") + ":"
        dlgCopyChannel.button_ok.Content = rm.GetString("dlgImportChannel_BtnImport")
        dlgCopyChannel.button_cancel.Content = rm.GetString("dlgImportChannel_BtnCancel")

        'Buscar los canales que no estén repetidos
        Select Case channelType
            Case 0
                For i4 = 0 To prog(prog.currSequence).pwmChannels.Length - 1
                    If Not prog(prog.currSequence).pwmChannels(i4) Is Nothing Then
                        ' Every channel with the same Channel number as the origin is left out of
                        ' the candidates, including the origin itself. The name of the last such
                        ' match is shown as the origin.
                        If Not prog(prog.currSequence).pwmChannels(sltLocalOriginChannel).Channel = prog(prog.currSequence).pwmChannels(i4).Channel Then
                            addedChannels(addedChannelIndex) = i4
                            addedNames(addedChannelIndex) = prog(prog.currSequence).pwmChannels(i4).Name
                            addedChannelIndex += 1
                        Else
                            tmpNameOriginChannel = prog(prog.currSequence).pwmChannels(i4).Name
                        End If
                    End If
                Next
            Case 1
                For i4 = 0 To prog(prog.currSequence).rgbChannels.Length - 1
                    If Not prog(prog.currSequence).rgbChannels(i4) Is Nothing Then
                        If Not prog(prog.currSequence).rgbChannels(sltRGBOriginChannel).Channel = prog(prog.currSequence).rgbChannels(i4).Channel Then
                            addedChannels(addedChannelIndex) = i4
                            addedNames(addedChannelIndex) = prog(prog.currSequence).rgbChannels(i4).Name
                            addedChannelIndex += 1
                        Else
                            tmpNameOriginChannel = prog(prog.currSequence).rgbChannels(i4).Name
                        End If
                    End If
                Next
            Case 2
                For i4 = 0 To prog(prog.currSequence).rgbwChannels.Length - 1
                    If Not prog(prog.currSequence).rgbwChannels(i4) Is Nothing Then
                        If Not prog(prog.currSequence).rgbwChannels(sltPWMOriginChannel).Channel = prog(prog.currSequence).rgbwChannels(i4).Channel Then
                            addedChannels(addedChannelIndex) = i4
                            addedNames(addedChannelIndex) = prog(prog.currSequence).rgbwChannels(i4).Name
                            addedChannelIndex += 1
                        Else
                            tmpNameOriginChannel = prog(prog.currSequence).rgbwChannels(i4).Name
                        End If
                    End If
                Next
            Case 3
                For i4 = 0 To prog(prog.currSequence).outChannels.Length - 1
                    If Not prog(prog.currSequence).outChannels(i4) Is Nothing Then
                        If Not prog(prog.currSequence).outChannels(sltRGBWOriginChannel).Channel = prog(prog.currSequence).outChannels(i4).Channel Then
                            addedChannels(addedChannelIndex) = i4
                            addedNames(addedChannelIndex) = prog(prog.currSequence).outChannels(i4).Name
                            addedChannelIndex += 1
                        Else
                            tmpNameOriginChannel = prog(prog.currSequence).outChannels(i4).Name
                        End If
                    End If
                Next
        End Select
        dlgCopyChannel.setChannels(addedChannels, addedNames, tmpNameOriginChannel)
        dlgCopyChannel.ShowDialog()
        If dlgCopyChannel.DialogResult = True Then
            Dim sltOriginChannel As Integer = 0

            Select Case channelType
                Case 0
                    For i7 = 0 To prog(prog.currSequence).pwmChannels.Length - 1
                        If Not prog(prog.currSequence).pwmChannels(i7) Is Nothing Then
                            ' The first channel whose name matches the dialog choice is used. If
                            ' no name matches, index 0 is used.
                            If prog(prog.currSequence).pwmChannels(i7).Name = dlgCopyChannel.textOrigChannel Then
                                sltOriginChannel = i7
                                Exit For
                            End If
                        End If
                    Next
                    ' The current channel's points are replaced with a single empty slot before
                    ' the source points are added, so the old points are discarded. The source
                    ' group is copied as well.
                    prog(prog.currSequence).pwmChannels(sltLocalOriginChannel).Points = New cPWMPoint(0) {}
                    prog(prog.currSequence).pwmChannels(sltLocalOriginChannel).Group = prog(prog.currSequence).pwmChannels(sltOriginChannel).Group
                    For i7 = 0 To prog(prog.currSequence).pwmChannels(sltOriginChannel).Points.Length - 1
                        If Not prog(prog.currSequence).pwmChannels(sltOriginChannel).Points(i7) Is Nothing Then
                            prog(prog.currSequence).pwmChannels(sltLocalOriginChannel).addPoint(prog(prog.currSequence).pwmChannels(sltOriginChannel).Points(i7))
                        End If
                    Next
                Case 1
                    For i8 = 0 To prog(prog.currSequence).rgbChannels.Length - 1
                        If Not prog(prog.currSequence).rgbChannels(i8) Is Nothing Then
                            If prog(prog.currSequence).rgbChannels(i8).Name = dlgCopyChannel.textOrigChannel Then
                                sltOriginChannel = i8
                                Exit For
                            End If
                        End If
                    Next
                    prog(prog.currSequence).rgbChannels(sltRGBOriginChannel).Points = New cRGBPoint(0) {}
                    prog(prog.currSequence).rgbChannels(sltRGBOriginChannel).Group = prog(prog.currSequence).rgbChannels(sltOriginChannel).Group
                    For i8 = 0 To prog(prog.currSequence).rgbChannels(sltOriginChannel).Points.Length - 1
                        If Not prog(prog.currSequence).rgbChannels(sltOriginChannel).Points(i8) Is Nothing Then
                            prog(prog.currSequence).rgbChannels(sltRGBOriginChannel).addPoint(prog(prog.currSequence).rgbChannels(sltOriginChannel).Points(i8))
                        End If
                    Next
                Case 2
                    For i9 = 0 To prog(prog.currSequence).rgbwChannels.Length - 1
                        If Not prog(prog.currSequence).rgbwChannels(i9) Is Nothing Then
                            If prog(prog.currSequence).rgbwChannels(i9).Name = dlgCopyChannel.textOrigChannel Then
                                sltOriginChannel = i9
                                Exit For
                            End If
                        End If
                    Next
                    prog(prog.currSequence).rgbwChannels(sltPWMOriginChannel).Points = New cRGBWPoint(0) {}
                    prog(prog.currSequence).rgbwChannels(sltPWMOriginChannel).Group = prog(prog.currSequence).rgbwChannels(sltOriginChannel).Group
                    For i9 = 0 To prog(prog.currSequence).rgbwChannels(sltOriginChannel).Points.Length - 1
                        If Not prog(prog.currSequence).rgbwChannels(sltOriginChannel).Points(i9) Is Nothing Then
                            prog(prog.currSequence).rgbwChannels(sltPWMOriginChannel).addPoint(prog(prog.currSequence).rgbwChannels(sltOriginChannel).Points(i9))
                        End If
                    Next
                Case 3
                    For i10 = 0 To prog(prog.currSequence).outChannels.Length - 1
                        If Not prog(prog.currSequence).outChannels(i10) Is Nothing Then
                            If prog(prog.currSequence).outChannels(i10).Name = dlgCopyChannel.textOrigChannel Then
                                sltOriginChannel = i10
                                Exit For
                            End If
                        End If
                    Next
                    ' Output channels are cleared and refilled through addState instead of
                    ' addPoint.
                    prog(prog.currSequence).outChannels(sltRGBWOriginChannel).States = New cOutputState(0) {}
                    prog(prog.currSequence).outChannels(sltRGBWOriginChannel).Group = prog(prog.currSequence).outChannels(sltOriginChannel).Group
                    For i10 = 0 To prog(prog.currSequence).outChannels(sltOriginChannel).States.Length - 1
                        If Not prog(prog.currSequence).outChannels(sltOriginChannel).States(i10) Is Nothing Then
                            prog(prog.currSequence).outChannels(sltRGBWOriginChannel).addState(prog(prog.currSequence).outChannels(sltOriginChannel).States(i10))
                        End If
                    Next
            End Select
            refreshChannelList()
            refreshChannel()
            SaveChangesInUndoChangesArray()
            ' Undo and then redo run right after the snapshot is saved, so prog is reloaded from
            ' the undo snapshots through CloneSeqToNewSeq. The Undo and Redo buttons are also left
            ' in the state those two methods set. Keep this after SaveChangesInUndoChangesArray,
            ' or the reload would use the snapshot from before the copy.
            undoCmd()
            redoCmd()
            ProgramChanged = True
        End If
    End Sub

    Private Sub cmdImport_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdImport.Click
        ''In the specific implementation of this function one window is show 
        '' This window provides information about what channel copy and where is going to be pasted.
        '' The first part of the implementation checks the channel type to properly copy the information indicated by the user
        CopyChannelAux()
    End Sub


End Class
