' Menu, dialog and timer handlers for the main window's light-sequence editor. Most of them work
' on the shared `prog` object, which holds seven sequences (indices 0 to 6) and tracks the current
' sequence, channel and sub-channel. Editing handlers change the current sequence and then finish
' with the same tail: they store an undo snapshot with `SaveChangesInUndoChangesArray`, set
' `ProgramChanged`, and redraw through `refreshChannelList`/`refreshChannel`. During playback, a
' worker loop in `Timer100ms` marshals `ActualizarSlider` onto the UI thread, `PlayerTimer_Tick`
' steps `sliderTime`, and `sliderTime_ValueChanged` copies the slider's position into shared
' fields. A helper formats a count of tenths of a second as hh:mm:ss,t text.
Imports CSCore
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Threading
Imports System.Timers.Timer
Imports System.IO

Partial Public Class MainWindow
    Inherits System.Windows.Window

    '''convierte mDecimas a hh:mi:ss, FF
    Private Function ConvertDecimasAtime(ByVal mDecimas As Integer) As String

        ' Builds the text by repeated subtraction: first whole hours (36000 tenths each), then
        ' minutes (600), then seconds (10), with the remainder left as tenths. Example: 37234
        ' gives 1 hour, leaving 1234, then 2 minutes, leaving 34, then 3 seconds, leaving 4, so
        ' the result is "01:02:03,4". Hours are not wrapped at 24, so 100 or more hours print with
        ' three or more digits. A negative input skips every loop and shows up only in the tenths
        ' field.
        Dim cadRes As String = ""
        Dim s As Integer

        Dim h As Integer = 0
        Dim m As Integer = 0
        Dim ss As Integer = 0
        Dim f As Integer = 0
        Dim aux As Integer = 0
        Dim aux2 As String = ""
        Dim alt As Integer = 0

        ' Each loop runs until the remainder drops below its unit. The cost grows with the number
        ' of whole units, which is small for times within a day.
        Do Until mDecimas < 36000            'separo las Horas
            h = h + 1
            mDecimas = mDecimas - 36000
        Loop

        Do Until mDecimas < 600            'separo las Minutos
            m = m + 1
            mDecimas = mDecimas - 600
        Loop

        Do Until mDecimas < 10             'separo las Segundos
            ss = ss + 1
            mDecimas = mDecimas - 10
        Loop

        ' Only hours, minutes and seconds are padded to two digits. The tenths digit is appended
        ' as is, and after the loops it is always 0 to 9 for non-negative input.
        f = mDecimas                    'separo las decimas de seg
        If h < 10 Then aux2 = "0" + h.ToString() Else aux2 = h.ToString()
        cadRes = aux2 + ":"
        If m < 10 Then aux2 = "0" + m.ToString() Else aux2 = m.ToString()
        cadRes = cadRes + aux2 + ":"
        If ss < 10 Then aux2 = "0" + ss.ToString() Else aux2 = ss.ToString()
        cadRes = cadRes + aux2 + ","

        'DECIMAS DE SEG
        cadRes = cadRes & f.ToString()

        Return cadRes

    End Function

    'cuando se vence el tiempo de espera del 2do click -derecho- en la grilla, se permite un tercer click -derecho- para perder la selección de Grupo.
    Private Sub dispatcherTimer_1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Stopping `dt_1` here makes the timer act as a one-shot. It must be restarted elsewhere
        ' before it can re-enable the right-click again.
        CanvasMouseRightPressed = True
        dt_1.Stop()
    End Sub

    ''' <summary>
    ''' `gt` holds the current wall-clock tenth of a second, taken from the millisecond field. `gu`
    ''' holds the last tenth at which `PlayerTimer_Tick` moved the slider.
    ''' </summary>
    Private gt, gu As Double

    Private Sub PlayerTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' `Millisecond` / 100 lies between 0 and 9.99, and `Math.Round` rounds to the nearest even
        ' number on .5. So `gt` ranges from 0 to 10: 949 ms gives 9, while 950 ms and 999 ms give
        ' 10.
        gt = Math.Round(DateTime.Now.Millisecond / 100)
        If sliderTime.Value < sliderTime.Maximum Then

            ' The slider moves one step only when the rounded tenth differs from the last recorded
            ' one. Example: a tick at 420 ms (gt 4) after gu 3 advances it and sets gu to 4, and a
            ' second tick at 449 ms (still 4) does not. Advancing stops once `Value` reaches
            ' `Maximum`.
            If gu < gt Or gu > gt Then
                sliderTime.Value += 1
                gu = gt
            End If
        End If
    End Sub


    Private Sub canvasChannelList_SizeChanged(sender As System.Object, e As System.Windows.SizeChangedEventArgs) Handles canvasChannelList.SizeChanged
        ' Redraws the list whenever the canvas is resized, so the channel rows are laid out again
        ' for the new size.
        refreshChannelList()
    End Sub


    Private Sub menuFile_LoadSample(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' Fills sequence 0 with a fixed demo: PWM, RGB and output channels with time-stamped
        ' points, four more PWM channels, and four groups. It then selects the first channel and
        ' refreshes the view.
        Dim sampleChannel1 As New cPWMChannel(11, "", False)
        Dim sampleChannel2 As New cPWMChannel(12, "", False)
        Dim sampleChannel3 As New cRGBChannel(0, "")
        Dim sampleChannel4 As New cRGBChannel(1, "")
        Dim sampleChannel5 As New cOutputChannel(0, "")
        Dim sampleChannel6 As New cOutputChannel(1, "")


        ' The constructors take a time first. PWM points then take one level, and RGB points take
        ' three colour components, a label and three trailing zeros. Output states take an on/off
        ' flag and a label.
        Dim sampleChannel1Point1 As New cPWMPoint(10000, 30, "lala")
        Dim sampleChannel1Point2 As New cPWMPoint(100000, 70, "")
        Dim sampleChannel1Point3 As New cPWMPoint(120000, 10, "")
        Dim sampleChannel1Point4 As New cPWMPoint(10000, 90, "")
        Dim sampleChannel2Point1 As New cPWMPoint(80000, 30, "")
        Dim sampleChannel2Point2 As New cPWMPoint(110000, 80, "")
        Dim sampleChannel2Point3 As New cPWMPoint(130000, 30, "")
        Dim sampleChannel3Point1 As New cRGBPoint(20000, 200, 10, 180, "fucsia 302", 0, 0, 0)
        Dim sampleChannel3Point2 As New cRGBPoint(80000, 250, 230, 10, "", 0, 0, 0)
        Dim sampleChannel3Point3 As New cRGBPoint(120000, 10, 50, 220, "", 0, 0, 0)
        Dim sampleChannel4Point1 As New cRGBPoint(25000, 100, 110, 30, "", 0, 0, 0)
        Dim sampleChannel4Point2 As New cRGBPoint(30000, 10, 250, 70, "", 0, 0, 0)
        Dim sampleChannel4Point3 As New cRGBPoint(40000, 150, 62, 0, "", 0, 0, 0)
        Dim sampleChannel5Point1 As New cOutputState(20000, True, "")
        Dim sampleChannel5Point2 As New cOutputState(70000, False, "")
        Dim sampleChannel5Point3 As New cOutputState(100000, True, "")
        Dim sampleChannel5Point4 As New cOutputState(120000, False, "")
        Dim sampleChannel6Point1 As New cOutputState(80000, True, "")
        Dim sampleChannel6Point2 As New cOutputState(90000, False, "")

        ' PWM and RGB channels take points through `addPoint`, while output channels take on/off
        ' states through `addState`.
        sampleChannel1.addPoint(sampleChannel1Point1)
        sampleChannel1.addPoint(sampleChannel1Point2)
        sampleChannel1.addPoint(sampleChannel1Point3)
        sampleChannel1.addPoint(sampleChannel1Point4)
        sampleChannel2.addPoint(sampleChannel2Point1)
        sampleChannel2.addPoint(sampleChannel2Point2)
        sampleChannel2.addPoint(sampleChannel2Point3)
        sampleChannel3.addPoint(sampleChannel3Point1)
        sampleChannel3.addPoint(sampleChannel3Point2)
        sampleChannel3.addPoint(sampleChannel3Point3)
        sampleChannel4.addPoint(sampleChannel4Point1)
        sampleChannel4.addPoint(sampleChannel4Point2)
        sampleChannel4.addPoint(sampleChannel4Point3)
        sampleChannel5.addState(sampleChannel5Point1)
        sampleChannel5.addState(sampleChannel5Point2)
        sampleChannel5.addState(sampleChannel5Point3)
        sampleChannel5.addState(sampleChannel5Point4)
        sampleChannel6.addState(sampleChannel6Point1)
        sampleChannel6.addState(sampleChannel6Point2)


        prog(0).addPWMChannel(sampleChannel1)
        prog(0).addPWMChannel(sampleChannel2)
        prog(0).addRGBChannel(sampleChannel3)
        prog(0).addRGBChannel(sampleChannel4)
        prog(0).addOutputChannel(sampleChannel5)
        prog(0).addOutputChannel(sampleChannel6)


        '' ADD MORE channels to include a scroll test. + grupos.
        Dim s As New cPWMChannel(13, "", False)
        Dim m As New cPWMChannel(14, "", False)
        Dim t As New cPWMChannel(15, "", False)
        Dim v As New cPWMChannel(16, "", False)

        prog(0).addPWMChannel(s)
        prog(0).addPWMChannel(m)
        prog(0).addPWMChannel(t)
        prog(0).addPWMChannel(v)

        ' The groups are added in the order "pwm g1", "pwm g2", "rgb", "salidas", and the `Group`
        ' numbers 0, 1, 2 and 3 set on the channels follow that same order.
        prog(0).addGroup("pwm g1")
        prog(0).addGroup("pwm g2")

        s.Group = 0 : sampleChannel1.Group = 0 : v.Group = 0
        m.Group = 1 : t.Group = 1

        Dim j As New cRGBChannel(2, "")
        j.Group = 2
        prog(0).addRGBChannel(j)
        prog(0).addGroup("rgb")

        ' The two RGB channels added earlier are reached through `prog(0).rgbChannels` by position
        ' rather than through their local variables, and both are put in group 2 beside `j`.
        prog(0).rgbChannels(0).Group = 2 : prog(0).rgbChannels(1).Group = 2

        Dim k As New cOutputChannel(3, "")
        Dim l As New cOutputChannel(4, "")

        prog(0).addGroup("salidas")
        k.Group = 3 : l.Group = 3
        prog(0).addOutputChannel(k)
        prog(0).addOutputChannel(l)

        ' the following two lines will jump to the first sequence channel, if there's any.
        prog.currSequence = 0
        prog.currChannel = 0

        refreshChannelList()
        refreshChannel()


    End Sub

    Private Sub menuFile_New(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' Clears all seven sequences first and then records the emptied program as an undo
        ' snapshot, so an undo after New starts from the blank state.
        ResetParameters()
        SaveChangesInUndoChangesArray()
        Me.Title = "PELTARO L800"

    End Sub

    Public Sub ResetParameters()
        Dim i As Integer
        ' Sequences 0 to 6 are the same seven indices that the copySeq2Mon to copySeq2Sun handlers
        ' target. Both refresh calls run inside the loop, so the views are redrawn once per
        ' sequence.
        For i = 0 To 6
            prog.resetSequence(i)
            ' `New String(0) {}` creates an array with one element that is `Nothing`, not an empty
            ' array.
            prog(i).Groups = New String(0) {}
            refreshChannel()
            refreshChannelList()
        Next i

        'save file name reset
        LastSavedFileName = ""

    End Sub


    Private Sub cmdManageInputs_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim j As Integer
        'vemos si hay canales de entrada.
        If prog(prog.currSequence).inChannels.Length < 2 Then
            ' Input channels are created only when the current sequence holds fewer than two. In
            ' that case eight channels numbered 0 to 7 are appended, each with zeroed
            ' three-element integer and long arrays, and the list is redrawn so they appear.
            For j = 0 To 7
                prog(prog.currSequence).addInputChannel(New cInputChannel(j, "", New Integer() {0, 0, 0}, New Long() {0, 0, 0}))
            Next j
            refreshChannelList()
        End If

        ' All dialog captions come from the `lang.rm` resource manager, so they follow the
        ' language currently chosen in preferences.
        Dim dlg As New dlgInputs : dlg.Title = lang.rm.GetString("dlgInputs_Title")
        dlg.dlgInputs_Alias.Content = lang.rm.GetString("dlgInputs_Alias")
        dlg.dlgInputs_RisingEdge.Content = lang.rm.GetString("dlgInputs_RisingEdge") : dlg.dlgInputs_FallingEdge.Content = lang.rm.GetString("dlgInputs_FallingEdge")
        dlg.dlgInputs_Time1.Content = lang.rm.GetString("dlgInputs_Time") : dlg.dlgInputs_Time2.Content = lang.rm.GetString("dlgInputs_Time")
        dlg.cmdCancel.Content = lang.rm.GetString("dlgInputs_BtnCancel") : dlg.cmdOk.Content = lang.rm.GetString("dlgInputs_BtnSave")
        dlg.dlgInputs_Input1.Content = lang.rm.GetString("dlgInputs_Input") & " 1:" : dlg.dlgInputs_Input2.Content = lang.rm.GetString("dlgInputs_Input") & " 2:"
        dlg.dlgInputs_Input3.Content = lang.rm.GetString("dlgInputs_Input") & " 3:" : dlg.dlgInputs_Input4.Content = lang.rm.GetString("dlgInputs_Input") & " 4:"
        dlg.dlgInputs_Input5.Content = lang.rm.GetString("dlgInputs_Input") & " 5:" : dlg.dlgInputs_Input6.Content = lang.rm.GetString("dlgInputs_Input") & " 6:"
        dlg.dlgInputs_Input7.Content = lang.rm.GetString("dlgInputs_Input") & " 7:" : dlg.dlgInputs_Input8.Content = lang.rm.GetString("dlgInputs_Input") & " 8:"

        ' Each of the sixteen lists (falling and rising edge for inputs 1 to 8) is cleared and
        ' then filled with the same six resource strings in the same order. So a given selected
        ' index names the same option in every list.
        dlg.comboFEInput1.Items.Clear()
        dlg.comboFEInput1.Items.Add(lang.rm.GetString("dlgInputs_Combo1")) : dlg.comboFEInput1.Items.Add(lang.rm.GetString("dlgInputs_Combo2"))
        dlg.comboFEInput1.Items.Add(lang.rm.GetString("dlgInputs_Combo3")) : dlg.comboFEInput1.Items.Add(lang.rm.GetString("dlgInputs_Combo4"))
        dlg.comboFEInput1.Items.Add(lang.rm.GetString("dlgInputs_Combo5")) : dlg.comboFEInput1.Items.Add(lang.rm.GetString("dlgInputs_Combo6"))
        dlg.comboREInput1.Items.Clear()
        dlg.comboREInput1.Items.Add(lang.rm.GetString("dlgInputs_Combo1")) : dlg.comboREInput1.Items.Add(lang.rm.GetString("dlgInputs_Combo2"))
        dlg.comboREInput1.Items.Add(lang.rm.GetString("dlgInputs_Combo3")) : dlg.comboREInput1.Items.Add(lang.rm.GetString("dlgInputs_Combo4"))
        dlg.comboREInput1.Items.Add(lang.rm.GetString("dlgInputs_Combo5")) : dlg.comboREInput1.Items.Add(lang.rm.GetString("dlgInputs_Combo6"))
        'CANAL 2
        dlg.comboFEInput2.Items.Clear()
        dlg.comboFEInput2.Items.Add(lang.rm.GetString("dlgInputs_Combo1")) : dlg.comboFEInput2.Items.Add(lang.rm.GetString("dlgInputs_Combo2"))
        dlg.comboFEInput2.Items.Add(lang.rm.GetString("dlgInputs_Combo3")) : dlg.comboFEInput2.Items.Add(lang.rm.GetString("dlgInputs_Combo4"))
        dlg.comboFEInput2.Items.Add(lang.rm.GetString("dlgInputs_Combo5")) : dlg.comboFEInput2.Items.Add(lang.rm.GetString("dlgInputs_Combo6"))
        dlg.comboREInput2.Items.Clear()
        dlg.comboREInput2.Items.Add(lang.rm.GetString("dlgInputs_Combo1")) : dlg.comboREInput2.Items.Add(lang.rm.GetString("dlgInputs_Combo2"))
        dlg.comboREInput2.Items.Add(lang.rm.GetString("dlgInputs_Combo3")) : dlg.comboREInput2.Items.Add(lang.rm.GetString("dlgInputs_Combo4"))
        dlg.comboREInput2.Items.Add(lang.rm.GetString("dlgInputs_Combo5")) : dlg.comboREInput2.Items.Add(lang.rm.GetString("dlgInputs_Combo6"))
        'CANAL 3
        dlg.comboFEInput3.Items.Clear()
        dlg.comboFEInput3.Items.Add(lang.rm.GetString("dlgInputs_Combo1")) : dlg.comboFEInput3.Items.Add(lang.rm.GetString("dlgInputs_Combo2"))
        dlg.comboFEInput3.Items.Add(lang.rm.GetString("dlgInputs_Combo3")) : dlg.comboFEInput3.Items.Add(lang.rm.GetString("dlgInputs_Combo4"))
        dlg.comboFEInput3.Items.Add(lang.rm.GetString("dlgInputs_Combo5")) : dlg.comboFEInput3.Items.Add(lang.rm.GetString("dlgInputs_Combo6"))
        dlg.comboREInput3.Items.Clear()
        dlg.comboREInput3.Items.Add(lang.rm.GetString("dlgInputs_Combo1")) : dlg.comboREInput3.Items.Add(lang.rm.GetString("dlgInputs_Combo2"))
        dlg.comboREInput3.Items.Add(lang.rm.GetString("dlgInputs_Combo3")) : dlg.comboREInput3.Items.Add(lang.rm.GetString("dlgInputs_Combo4"))
        dlg.comboREInput3.Items.Add(lang.rm.GetString("dlgInputs_Combo5")) : dlg.comboREInput3.Items.Add(lang.rm.GetString("dlgInputs_Combo6"))
        'CANAL 4
        dlg.comboFEInput4.Items.Clear()
        dlg.comboFEInput4.Items.Add(lang.rm.GetString("dlgInputs_Combo1")) : dlg.comboFEInput4.Items.Add(lang.rm.GetString("dlgInputs_Combo2"))
        dlg.comboFEInput4.Items.Add(lang.rm.GetString("dlgInputs_Combo3")) : dlg.comboFEInput4.Items.Add(lang.rm.GetString("dlgInputs_Combo4"))
        dlg.comboFEInput4.Items.Add(lang.rm.GetString("dlgInputs_Combo5")) : dlg.comboFEInput4.Items.Add(lang.rm.GetString("dlgInputs_Combo6"))
        dlg.comboREInput4.Items.Clear()
        dlg.comboREInput4.Items.Add(lang.rm.GetString("dlgInputs_Combo1")) : dlg.comboREInput4.Items.Add(lang.rm.GetString("dlgInputs_Combo2"))
        dlg.comboREInput4.Items.Add(lang.rm.GetString("dlgInputs_Combo3")) : dlg.comboREInput4.Items.Add(lang.rm.GetString("dlgInputs_Combo4"))
        dlg.comboREInput4.Items.Add(lang.rm.GetString("dlgInputs_Combo5")) : dlg.comboREInput4.Items.Add(lang.rm.GetString("dlgInputs_Combo6"))
        'CANAL 5
        dlg.comboFEInput5.Items.Clear()
        dlg.comboFEInput5.Items.Add(lang.rm.GetString("dlgInputs_Combo1")) : dlg.comboFEInput5.Items.Add(lang.rm.GetString("dlgInputs_Combo2"))
        dlg.comboFEInput5.Items.Add(lang.rm.GetString("dlgInputs_Combo3")) : dlg.comboFEInput5.Items.Add(lang.rm.GetString("dlgInputs_Combo4"))
        dlg.comboFEInput5.Items.Add(lang.rm.GetString("dlgInputs_Combo5")) : dlg.comboFEInput5.Items.Add(lang.rm.GetString("dlgInputs_Combo6"))
        dlg.comboREInput5.Items.Clear()
        dlg.comboREInput5.Items.Add(lang.rm.GetString("dlgInputs_Combo1")) : dlg.comboREInput5.Items.Add(lang.rm.GetString("dlgInputs_Combo2"))
        dlg.comboREInput5.Items.Add(lang.rm.GetString("dlgInputs_Combo3")) : dlg.comboREInput5.Items.Add(lang.rm.GetString("dlgInputs_Combo4"))
        dlg.comboREInput5.Items.Add(lang.rm.GetString("dlgInputs_Combo5")) : dlg.comboREInput5.Items.Add(lang.rm.GetString("dlgInputs_Combo6"))
        'CANAL 6
        dlg.comboFEInput6.Items.Clear()
        dlg.comboFEInput6.Items.Add(lang.rm.GetString("dlgInputs_Combo1")) : dlg.comboFEInput6.Items.Add(lang.rm.GetString("dlgInputs_Combo2"))
        dlg.comboFEInput6.Items.Add(lang.rm.GetString("dlgInputs_Combo3")) : dlg.comboFEInput6.Items.Add(lang.rm.GetString("dlgInputs_Combo4"))
        dlg.comboFEInput6.Items.Add(lang.rm.GetString("dlgInputs_Combo5")) : dlg.comboFEInput6.Items.Add(lang.rm.GetString("dlgInputs_Combo6"))
        dlg.comboREInput6.Items.Clear()
        dlg.comboREInput6.Items.Add(lang.rm.GetString("dlgInputs_Combo1")) : dlg.comboREInput6.Items.Add(lang.rm.GetString("dlgInputs_Combo2"))
        dlg.comboREInput6.Items.Add(lang.rm.GetString("dlgInputs_Combo3")) : dlg.comboREInput6.Items.Add(lang.rm.GetString("dlgInputs_Combo4"))
        dlg.comboREInput6.Items.Add(lang.rm.GetString("dlgInputs_Combo5")) : dlg.comboREInput6.Items.Add(lang.rm.GetString("dlgInputs_Combo6"))
        'CANAL 7
        dlg.comboFEInput7.Items.Clear()
        dlg.comboFEInput7.Items.Add(lang.rm.GetString("dlgInputs_Combo1")) : dlg.comboFEInput7.Items.Add(lang.rm.GetString("dlgInputs_Combo2"))
        dlg.comboFEInput7.Items.Add(lang.rm.GetString("dlgInputs_Combo3")) : dlg.comboFEInput7.Items.Add(lang.rm.GetString("dlgInputs_Combo4"))
        dlg.comboFEInput7.Items.Add(lang.rm.GetString("dlgInputs_Combo5")) : dlg.comboFEInput7.Items.Add(lang.rm.GetString("dlgInputs_Combo6"))
        dlg.comboREInput7.Items.Clear()
        dlg.comboREInput7.Items.Add(lang.rm.GetString("dlgInputs_Combo1")) : dlg.comboREInput7.Items.Add(lang.rm.GetString("dlgInputs_Combo2"))
        dlg.comboREInput7.Items.Add(lang.rm.GetString("dlgInputs_Combo3")) : dlg.comboREInput7.Items.Add(lang.rm.GetString("dlgInputs_Combo4"))
        dlg.comboREInput7.Items.Add(lang.rm.GetString("dlgInputs_Combo5")) : dlg.comboREInput7.Items.Add(lang.rm.GetString("dlgInputs_Combo6"))
        'CANAL 8
        dlg.comboFEInput8.Items.Clear()
        dlg.comboFEInput8.Items.Add(lang.rm.GetString("dlgInputs_Combo1")) : dlg.comboFEInput8.Items.Add(lang.rm.GetString("dlgInputs_Combo2"))
        dlg.comboFEInput8.Items.Add(lang.rm.GetString("dlgInputs_Combo3")) : dlg.comboFEInput8.Items.Add(lang.rm.GetString("dlgInputs_Combo4"))
        dlg.comboFEInput8.Items.Add(lang.rm.GetString("dlgInputs_Combo5")) : dlg.comboFEInput8.Items.Add(lang.rm.GetString("dlgInputs_Combo6"))
        dlg.comboREInput8.Items.Clear()
        dlg.comboREInput8.Items.Add(lang.rm.GetString("dlgInputs_Combo1")) : dlg.comboREInput8.Items.Add(lang.rm.GetString("dlgInputs_Combo2"))
        dlg.comboREInput8.Items.Add(lang.rm.GetString("dlgInputs_Combo3")) : dlg.comboREInput8.Items.Add(lang.rm.GetString("dlgInputs_Combo4"))
        dlg.comboREInput8.Items.Add(lang.rm.GetString("dlgInputs_Combo5")) : dlg.comboREInput8.Items.Add(lang.rm.GetString("dlgInputs_Combo6"))
        ' The dialog receives the whole program and then the current sequence's input channels
        ' before it is shown modally.
        dlg.SetProgram(prog)
        dlg.SetChannels(prog(prog.currSequence).inChannels)
        dlg.ShowDialog()
        If dlg.DialogResult = True Then
            ' On Save, the program returned by the dialog replaces `prog` outright, and only then
            ' are the undo snapshot, the changed flag and the list redraw applied. On Cancel,
            ' nothing from the dialog is taken.
            prog = dlg.GetProg
            SaveChangesInUndoChangesArray()
            ProgramChanged = True
            refreshChannelList()
        End If
    End Sub


    ''' <summary>
    ''' The single `Object` parameter gives this method the shape of a thread or thread-pool start
    ''' callback, and the method itself never reads it.
    ''' </summary>
    Public Sub Timer100ms(ByVal obj As Object)
        Do
            ' Invoke blocks until the UI thread has moved the slider. The body runs at least
            ' once, even when playback is already stopped. The loop ends once playback stops or
            ' the program is exiting.
            Me.Dispatcher.Invoke(New Action(AddressOf ActualizarSlider))
            ' Despite the method name, each pass pauses 10 ms after the blocking Invoke. The
            ' slider update therefore repeats about every 10 ms plus the UI thread's turnaround.
            System.Threading.Thread.Sleep(10)
        Loop While (Reproduciendo = True And ExitProgram = False)


    End Sub

    Private Sub menuEditCloneChannel(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' All the cloning work is done by `CopyChannelAux`.
        CopyChannelAux()
    End Sub

    Private Sub menuEditClearChannel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles menuEditClearChannel.Click
        'removes the selected channel (this clears the selected channel)
        If prog.currChannel = -1 Then Exit Sub

        ' `getChannelType` maps the selected row to a type code: 0 is PWM, 1 is RGB, 2 is RGBW, 3
        ' is outputs and 4 is inputs. `currSubChannel` is then the index within that type's own
        ' array.
        Select Case prog(prog.currSequence).getChannelType(prog.currChannel)

            Case 0 'PWM

                Dim myPoints() As cPWMPoint = prog(prog.currSequence).pwmChannels(prog.currSubChannel).Points
                Dim u As Integer
                ' The loop bound is `Length - 2`, so the last entry of the array read above is not
                ' passed to `removePoint`. With 4 points, indices 0, 1 and 2 are removed. With 0
                ' or 1 points, the bound is negative and nothing is removed.
                For u = 0 To myPoints.Length - 2
                    prog(prog.currSequence).pwmChannels(prog.currSubChannel).removePoint(myPoints(u))
                Next

            Case 1 'RGB

                Dim myPoints() As cRGBPoint = prog(prog.currSequence).rgbChannels(prog.currSubChannel).Points
                Dim u As Integer
                For u = 0 To myPoints.Length - 2
                    prog(prog.currSequence).rgbChannels(prog.currSubChannel).removePoint(myPoints(u))
                Next

            Case 2 'RGBW
                Dim myPoints() As cRGBWPoint = prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points
                Dim u As Integer
                For u = 0 To myPoints.Length - 2
                    prog(prog.currSequence).rgbwChannels(prog.currSubChannel).removePoint(myPoints(u))
                Next


            Case 3 'salidas

                Dim myPoints() As cOutputState = prog(prog.currSequence).outChannels(prog.currSubChannel).States
                Dim u As Integer
                For u = 0 To myPoints.Length - 2
                    prog(prog.currSequence).outChannels(prog.currSubChannel).removeState(myPoints(u))
                Next


            ' No points are removed for input channels, yet the undo snapshot and changed flag
            ' below are still applied.
            Case 4 'entradas

        End Select

        ' Every case, including inputs, reaches this tail, which snapshots the edit for undo,
        ' marks the program as modified and redraws both views.
        SaveChangesInUndoChangesArray()
        ProgramChanged = True
        refreshChannel()
        refreshChannelList()
    End Sub

    Private Sub menuEditCloneSeq(ByVal sender As Object, ByVal e As RoutedEventArgs)

    End Sub

    Private Sub menuEditRemoveChannel(ByVal sender As Object, ByVal e As RoutedEventArgs)
        'removes the selected channel (this deletes the channel - physical removal.)
        If prog.currChannel = -1 Then Exit Sub

        ' Uses the same type codes as the clear handler and deletes the channel at
        ' `currSubChannel` from the matching per-type array.
        Select Case prog(prog.currSequence).getChannelType(prog.currChannel)

            Case 0
                prog(prog.currSequence).removePWMChannel(prog.currSubChannel)

            Case 1
                prog(prog.currSequence).removeRGBChannel(prog.currSubChannel)

            Case 2
                prog(prog.currSequence).removeRGBWChannel(prog.currSubChannel)

            Case 3
                prog(prog.currSequence).removeOutputChannel(prog.currSubChannel)

            Case 4
                prog(prog.currSequence).removeInputChannel(prog.currSubChannel)
        End Select

        SaveChangesInUndoChangesArray()
        ' The snapshot is taken after the removal. The selection is then set to -1 so that nothing
        ' refers to the deleted channel's position before the list is redrawn.
        prog.currChannel = -1

        refreshChannelList()
    End Sub

    Private Sub menuEditResetSeq(ByVal sender As Object, ByVal e As RoutedEventArgs)
        'resets the current sequence preparing it to recieve new channels.

        Dim dlg As New dlgVerifyDelete

        dlg.label.Content = "    SEGURO QUE DESEA ELIMINAR TODOS LOS CANALES?"

        ' The whole sequence is reset only if the confirmation dialog returns True. Closing the
        ' dialog any other way leaves everything unchanged.
        dlg.ShowDialog()
        If dlg.DialogResult = True Then
            ' The media player is closed before the sequence is reset. The snapshot and flag are
            ' applied after the selection is cleared, and both views are then redrawn.
            CloseMediaPlayer()
            prog.resetSequence(prog.currSequence)
            prog.currChannel = -1
            SaveChangesInUndoChangesArray()
            ProgramChanged = True
            refreshChannel()
            refreshChannelList()
        End If
    End Sub

    Private Sub copySeq2Mon(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Each copy handler passes a fixed target index that follows its name, from Monday 0 to
        ' Sunday 6. Unlike copySeq2All, these handlers do not call `resetSequence` on the target
        ' first.
        prog.CloneSeq(0)
        ProgramChanged = True
    End Sub

    Private Sub copySeq2Tue(ByVal sender As Object, ByVal e As RoutedEventArgs)
        prog.CloneSeq(1)
        ProgramChanged = True
    End Sub

    Private Sub copySeq2Wed(ByVal sender As Object, ByVal e As RoutedEventArgs)
        prog.CloneSeq(2)
        ProgramChanged = True
    End Sub

    Private Sub copySeq2Thu(ByVal sender As Object, ByVal e As RoutedEventArgs)
        prog.CloneSeq(3)
        ProgramChanged = True
    End Sub

    Private Sub copySeq2Fri(ByVal sender As Object, ByVal e As RoutedEventArgs)
        prog.CloneSeq(4)
        ProgramChanged = True
    End Sub

    Private Sub copySeq2Sat(ByVal sender As Object, ByVal e As RoutedEventArgs)
        prog.CloneSeq(5)
        ProgramChanged = True
    End Sub

    Private Sub copySeq2Sun(ByVal sender As Object, ByVal e As RoutedEventArgs)
        prog.CloneSeq(6)
        ProgramChanged = True
    End Sub

    Private Sub copySeq2All(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim f As Integer
        ' Every sequence except the current one is reset and then cloned into. Example: with
        ' `currSequence` 2, the targets are 0, 1, 3, 4, 5 and 6.
        For f = 0 To 6
            If f <> prog.currSequence Then 'do not reset THIS sequence
                prog.resetSequence(f) 'reset all other sequences
                prog.CloneSeq(f)
            End If
        Next
        ProgramChanged = True
    End Sub


    Private Sub menuEditGroups(ByVal sender As Object, ByVal e As RoutedEventArgs)
        'For now, the group handling interface will be a separate Dialog. Since Groups are only used by outputs and inputs too 'dimmable' outputs may add groups.
        ' It makes less sense to add groups to PWM channels which are not dimmable anyway.

        Dim dialog As New dlgGroups
        ' The dialog receives the current sequence object and reports through `mustSave` whether
        ' anything was changed.
        dialog.setSequence(prog(prog.currSequence))
        dialog.Title = lang.rm.GetString("dlgGroups_Title")
        dialog.label.Content = lang.rm.GetString("dlgGroups_Groups") & ":" : dialog.label1.Content = lang.rm.GetString("dlgGroups_GroupsChannels") & ":" : dialog.label2.Content = lang.rm.GetString("dlgGroups_ChannelsWithoutGroup") & ":"
        dialog.cmdDel.Content = lang.rm.GetString("dlgGroups_BtDeleteGroup") : dialog.cmdCreate.Content = lang.rm.GetString("dlgGroups_BtCreateGroup") : dialog.cmdOK.Content = lang.rm.GetString("dlgGroups_BtOk")
        dialog.ShowDialog()

        ' In a single-line `If`, all statements joined by colons belong to the `Then` part, so
        ' both the snapshot and the changed flag depend on `mustSave`. The list redraw on the next
        ' line runs in every case.
        If dialog.mustSave = True Then SaveChangesInUndoChangesArray() : ProgramChanged = True
        refreshChannelList()

    End Sub

    Private Sub menuEditPrefs(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim dialog As New dlgPrefs
        dialog.Title = lang.rm.GetString("menuPrefs")

        dialog.lblLanguage.Content = lang.rm.GetString("menuPrefsLang") : dialog.chkStartOnPower.Content = lang.rm.GetString("menuPrefsPlayOnStartMode")
        dialog.chkCyclic.Content = lang.rm.GetString("menuPrefsCyclicMode") : dialog.lblReplayDelay.Content = lang.rm.GetString("menuPrefsBetweenReprodTime")
        dialog.cmdCancel.Content = lang.rm.GetString("menuPrefsCancel") : dialog.cmdAdd.Content = lang.rm.GetString("menuPrefsAccept")

        ' Cyclic mode and start-on-power mode are stored as the strings "TRUE" and "FALSE". Any
        ' other stored value shows as unchecked.
        If prog(prog.currSequence).Ciclic = "TRUE" Then dialog.chkCyclic.IsChecked = True Else dialog.chkCyclic.IsChecked = False

        If prog(prog.currSequence).ModoALIM = "TRUE" Then dialog.chkStartOnPower.IsChecked = True Else dialog.chkStartOnPower.IsChecked = False


        dialog.CyclicDelayTenths = prog(prog.currSequence).CiclicDelayTime ' replay delay in tenths

        dialog.ShowDialog()

        If dialog.DialogResult = True Then    'save chages and close

            If dialog.chkCyclic.IsChecked = True Then prog(prog.currSequence).Ciclic = "TRUE" Else prog(prog.currSequence).Ciclic = "FALSE"

            ' In this single-line form, `CiclicDelayTime = 0` belongs to the `Else` branch and
            ' runs only when start-on-power is unchecked. The later assignment from
            ' `CyclicDelayTenths` then sets the delay again in every case.
            If dialog.chkStartOnPower.IsChecked = True Then prog(prog.currSequence).ModoALIM = "TRUE" Else prog(prog.currSequence).ModoALIM = "FALSE" : prog(prog.currSequence).CiclicDelayTime = 0


            ' The language is switched and all UI captions are reapplied before the delay is
            ' stored and the snapshot is taken.
            lang.changeLanguage()
            updateLangUI()


            prog(prog.currSequence).CiclicDelayTime = dialog.CyclicDelayTenths
            SaveChangesInUndoChangesArray()
            ProgramChanged = True
        End If

    End Sub

    Private Sub sliderTime_ValueChanged(sender As System.Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Double)) Handles sliderTime.ValueChanged
        ' Both the slider's maximum and its value are copied into shared fields on every change,
        ' including the one-step moves made by `PlayerTimer_Tick`.
        ValorMaxSlider = sliderTime.Maximum
        ValorSlider = sliderTime.Value
    End Sub


End Class
