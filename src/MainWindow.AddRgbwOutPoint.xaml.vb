' Handles clicks and hovers on the channel graph for RGBW, RGB, PWM and on/off output channels of
' the current sequence and sub-channel. A click on an RGBW or output graph first hit-tests the
' existing points, using a time tolerance derived from deltaT and the canvas width. It then opens
' a localized dialog in add or edit mode and, when connected and not playing, previews the values
' through Comunication. On confirmation it adds, deletes, retimes or shifts points, extends the
' end label, saves undo, refreshes the views and sets ProgramChanged. Hover routines repeat the
' hit test to write a caption, and the timer tick clears the double-click counter.
Imports System
Imports System.IO.Ports
Imports System.Windows.Markup
Imports System.Xaml
Imports System.Windows.Threading

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "FUNCIONES DE CONTROL DE DIALOGOS Y MENSAJES SOBRE EL GRAFICO"
    ''' <summary>
    ''' Opens the point dialog for a click on an RGBW channel graph. The click either picks an
    ''' existing point of the current sub-channel for editing or proposes a new one at the clicked
    ''' time and colour. The channel's Points change only after the dialog returns True, and every
    ''' confirmed change ends with the end-label check, the undo save, the refreshes and
    ''' ProgramChanged.
    ''' </summary>
    Private Sub addRGBWPoint(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim frmAddRGBWPoint As New dlgAddRGBWPoint
        ' Permit decides whether the dialog opens at all. It is cleared when a point lies within
        ' the time tolerance but the click is far from it vertically. Nothing sets it back, so
        ' such a click opens nothing even if a later point in the loop matches.
        Dim Permit As Boolean = True

        ' Every caption comes from lang.rm. The field labels get a trailing colon, and the white
        ' label starts at 0%.
        frmAddRGBWPoint.Title = lang.rm.GetString("dlgAddRGBWPoint_Title1")
        frmAddRGBWPoint.LabelMostrarSalidas.Content = lang.rm.GetString("dlgAddRGBWPoint_CheckboxText")
        frmAddRGBWPoint.cmdAdd.Content = lang.rm.GetString("dlgAddRGBWPoint_BtnAdd")
        frmAddRGBWPoint.button.Content = lang.rm.GetString("dlgAddRGBWPoint_BtnCancel")
        frmAddRGBWPoint.dlgAddRGBWPoint_Time.Content = lang.rm.GetString("dlgAddRGBWPoint_Time") & ":"
        frmAddRGBWPoint.dlgAddRGBWPoint_Tenth.Content = lang.rm.GetString("dlgAddRGBWPoint_Tenth") & ":"
        frmAddRGBWPoint.dlgAddRGBWPoint_ColorRGB.Content = lang.rm.GetString("dlgAddRGBWPoint_ColorRGB") & ":"
        frmAddRGBWPoint.dlgAddRGBWPoint_ColorW.Content = lang.rm.GetString("dlgAddRGBWPoint_ColorW") & ":"
        frmAddRGBWPoint.label.Content = lang.rm.GetString("dlgAddRGBWPoint_Notes") & ":"
        frmAddRGBWPoint.lblRed_Copy.Content = lang.rm.GetString("dlgAddRGBWPoint_CalibRed") & ":"
        frmAddRGBWPoint.lblRed_Copy1.Content = lang.rm.GetString("dlgAddRGBWPoint_CalibGreen") & ":"
        frmAddRGBWPoint.lblRed_Copy2.Content = lang.rm.GetString("dlgAddRGBWPoint_CalibBlue") & ":"
        frmAddRGBWPoint.lblWhite.Content = lang.rm.GetString("dlgAddRGBWPoint_WhiteColor") & ": 0%"
        ' The dialog receives the communication object, the hardware channel number, the whole
        ' program and the channel object itself. With these it can preview colours and read the
        ' channel while it is open.
        frmAddRGBWPoint.SetComms(Comunication)
        frmAddRGBWPoint.SetChannel(Me.prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Channel)
        frmAddRGBWPoint.setProgram(prog)
        frmAddRGBWPoint.rgbwChannel = Me.prog(prog.currSequence).rgbwChannels(prog.currSubChannel)

        'se comprueba si el punto ya existe en el grafico
        Dim i As Integer
        ' -1 means no existing point was hit. Any other value is an index into the Points snapshot
        ' below, and the rest of the method branches on it to add or edit.
        Dim indexPoint As Integer = -1
        Dim pointPosition As Integer
        Dim tmpRGBWPoint As cRGBWPoint()
        ' tmpRGBWPoint is the array read before the dialog opens. Deletion later passes an element
        ' of this array, while edits go back through the channel's Points.
        tmpRGBWPoint = Me.prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points

        ' The upper bound Length - 2 leaves the last element out of the search, so it cannot be
        ' picked for editing here. With fewer than two elements the loop does not run and the
        ' click always proposes a new point.
        For i = 0 To tmpRGBWPoint.Length - 2
            ' The time tolerance is 20 * deltaT / canvas width, in tenths. For example, deltaT
            ' 6000 on a 600-pixel-wide canvas allows 200 tenths either side of the clicked time.
            If Math.Abs(tmpRGBWPoint(i).Decimas - convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)) <= 20 * prog.deltaT / canvasChannelGraph.ActualWidth Then
                ' A hit needs one of two conditions. Either the click is within 10 of the colour
                ' curve's Y, or the white component Value(3) is within 10 of the level
                ' convertYtoPWM reads from the click height.
                If Math.Abs(convertRGBWtoY(tmpRGBWPoint(i).Value) - e.GetPosition(canvasChannelGraph).Y) <= 10 Or Math.Abs(tmpRGBWPoint(i).Value(3) - convertYtoPWM(e.GetPosition(canvasChannelGraph).Y)) <= 10 Then
                    ' Edit mode shows the shift controls and the delete and modify captions, and
                    ' setModeUpdate switches the dialog before it is shown.
                    frmAddRGBWPoint.LabelDesplazar.Visibility = System.Windows.Visibility.Visible
                    frmAddRGBWPoint.SegundosAdesplazar.Visibility = System.Windows.Visibility.Visible
                    frmAddRGBWPoint.Title = lang.rm.GetString("dlgAddRGBWPoint_Title2")
                    frmAddRGBWPoint.cmdDelete.Content = lang.rm.GetString("dlgAddRGBWPoint_BtnDelete")
                    frmAddRGBWPoint.LabelDesplazar.Content = lang.rm.GetString("dlgAddRGBWPoint_Delay") & ":"
                    frmAddRGBWPoint.cmdAdd.Content = lang.rm.GetString("dlgAddRGBWPoint_BtnModify")
                    frmAddRGBWPoint.setModeUpdate()
                    indexPoint = i
                    Exit For
                Else
                    Permit = False
                End If
            End If
        Next
        If indexPoint = -1 Then
            ' A new point's time is the slider start plus the clicked offset, both in tenths. For
            ' example, start 600 and a click converting to 150 give 750, which is also the preview
            ' position.
            pointPosition = str2Tenths(lblSliderBegin.Content) + convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)
            frmAddRGBWPoint.Hour = tenths2String(str2Tenths(lblSliderBegin.Content) + convertXtoDecimas(e.GetPosition(canvasChannelGraph).X))
            ' The starting colour is derived from the click height. Notes start empty, and the
            ' three calibration values and the white calibration slider start at 0.
            frmAddRGBWPoint.RGBWColor = convertYtoRGBW(e.GetPosition(canvasChannelGraph).Y)
            frmAddRGBWPoint.Notes = ""
            frmAddRGBWPoint.RGBWAdjustRojo = 0
            frmAddRGBWPoint.RGBWAdjustVerde = 0
            frmAddRGBWPoint.RGBWAdjustAzul = 0
            frmAddRGBWPoint.sliderCalibracionBlanco.Value = 0
        Else
            ' For an existing point, its stored Decimas is the preview position, and its time,
            ' colour, notes and calibration are loaded into the dialog.
            pointPosition = tmpRGBWPoint(indexPoint).Decimas
            frmAddRGBWPoint.Hour = tmpRGBWPoint(indexPoint).Time
            frmAddRGBWPoint.RGBWColor = tmpRGBWPoint(indexPoint).Value
            frmAddRGBWPoint.Notes = tmpRGBWPoint(indexPoint).Notes
            ' SetPointIndex gives the dialog the index of the edited point within the channel's
            ' Points.
            frmAddRGBWPoint.SetPointIndex(indexPoint)
            frmAddRGBWPoint.RGBWAdjustRojo = tmpRGBWPoint(indexPoint).CalRED
            frmAddRGBWPoint.RGBWAdjustVerde = tmpRGBWPoint(indexPoint).CalGREEN
            frmAddRGBWPoint.RGBWAdjustAzul = tmpRGBWPoint(indexPoint).CalBLUE

        End If
        ' The preview goes out before the dialog opens, and only while connected and not playing.
        ' Here both trailing arguments are -1, whereas the output dialog passes a channel and a
        ' level.
        If Comunication.ConnectionState And Not Reproduciendo Then
            Comunication.SendAllCurrentColors(prog, pointPosition, -1, -1)
        End If
        If Permit Then
            ' ShowDialog blocks until the dialog closes. Only a DialogResult of True leads to a
            ' change; cancelling or closing leaves the program untouched.
            frmAddRGBWPoint.ShowDialog()
            If frmAddRGBWPoint.DialogResult Then
                If indexPoint = -1 Then
                    'si no existe el punto se añade
                    If tmpRGBWPoint.Length = 1 Then
                        ' When the channel holds a single element, the chosen colour is added
                        ' twice: once at time 0 and once as a closing point further along the
                        ' timeline.
                        Dim aa(3) As Decimal
                        aa = frmAddRGBWPoint.RGBWColor
                        Dim bb As New cRGBWPoint(0, aa(0), aa(1),
                                               aa(2), aa(3), frmAddRGBWPoint.Notes,
                                               frmAddRGBWPoint.RGBWAdjustRojo,
                                               frmAddRGBWPoint.RGBWAdjustVerde,
                                               frmAddRGBWPoint.RGBWAdjustAzul)
                        prog(prog.currSequence).rgbwChannels(prog.currSubChannel).addPoint(bb)
                        ' With a positive slider maximum, the closing point goes at the later of
                        ' the entered time and sliderTime.Maximum. For example, maximum 3000 and
                        ' an entered time of 1200 give points at 0 and 3000, while an entered time
                        ' of 4000 gives 0 and 4000.
                        If sliderTime.Maximum > 0 Then
                            If (str2Tenths(frmAddRGBWPoint.Hour) > sliderTime.Maximum) Then
                                Dim bb2 As New cRGBWPoint(str2Tenths(frmAddRGBWPoint.Hour), aa(0), aa(1),
                                                          aa(2), aa(3), frmAddRGBWPoint.Notes,
                                                          frmAddRGBWPoint.RGBWAdjustRojo,
                                                          frmAddRGBWPoint.RGBWAdjustVerde,
                                                          frmAddRGBWPoint.RGBWAdjustAzul)
                                prog(prog.currSequence).rgbwChannels(prog.currSubChannel).addPoint(bb2)
                            Else
                                Dim bb2 As New cRGBWPoint(sliderTime.Maximum, aa(0), aa(1),
                                                          aa(2), aa(3), frmAddRGBWPoint.Notes,
                                                          frmAddRGBWPoint.RGBWAdjustRojo,
                                                          frmAddRGBWPoint.RGBWAdjustVerde,
                                                          frmAddRGBWPoint.RGBWAdjustAzul)
                                prog(prog.currSequence).rgbwChannels(prog.currSubChannel).addPoint(bb2)

                            End If
                        Else
                            ' Without a positive slider maximum, the closing point uses the
                            ' entered time if it exceeds the maximum, and otherwise 1 tenth, just
                            ' after the point at 0.
                            If str2Tenths(frmAddRGBWPoint.Hour) > sliderTime.Maximum Then
                                Dim bb2 As New cRGBWPoint(str2Tenths(frmAddRGBWPoint.Hour), aa(0), aa(1),
                                                          aa(2), aa(3), frmAddRGBWPoint.Notes,
                                                          frmAddRGBWPoint.RGBWAdjustRojo,
                                                          frmAddRGBWPoint.RGBWAdjustVerde,
                                                          frmAddRGBWPoint.RGBWAdjustAzul)
                                prog(prog.currSequence).rgbwChannels(prog.currSubChannel).addPoint(bb2)
                            Else
                                Dim bb2 As New cRGBWPoint(1, aa(0), aa(1),
                                                          aa(2), aa(3), frmAddRGBWPoint.Notes,
                                                          frmAddRGBWPoint.RGBWAdjustRojo,
                                                          frmAddRGBWPoint.RGBWAdjustVerde,
                                                          frmAddRGBWPoint.RGBWAdjustAzul)
                                prog(prog.currSequence).rgbwChannels(prog.currSubChannel).addPoint(bb2)
                            End If

                        End If
                    Else
                        Dim aa(3) As Decimal
                        aa = frmAddRGBWPoint.RGBWColor
                        ' Points added to a non-empty channel are stored relative to the slider
                        ' start. For example, a dialog time of 1800 with a start of 600 is stored
                        ' at 1200.
                        Dim bb As New cRGBWPoint(str2Tenths(frmAddRGBWPoint.Hour) - str2Tenths(lblSliderBegin.Content), aa(0), aa(1),
                                               aa(2), aa(3), frmAddRGBWPoint.Notes,
                                               frmAddRGBWPoint.RGBWAdjustRojo,
                                               frmAddRGBWPoint.RGBWAdjustVerde,
                                               frmAddRGBWPoint.RGBWAdjustAzul)
                        prog(prog.currSequence).rgbwChannels(prog.currSubChannel).addPoint(bb)
                    End If
                Else
                    'eliminar
                    If frmAddRGBWPoint.Delete Then
                        ' Removal passes the same element object that the hit test found in the
                        ' array read before the dialog.
                        prog(prog.currSequence).rgbwChannels(prog.currSubChannel).removePoint(tmpRGBWPoint(indexPoint))
                    Else
                        'si no se eliminar se modifica
                        prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points(indexPoint).Value = frmAddRGBWPoint.RGBWColor
                        prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points(indexPoint).Notes = frmAddRGBWPoint.Notes
                        prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points(indexPoint).CalRED = frmAddRGBWPoint.RGBWAdjustRojo
                        prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points(indexPoint).CalGREEN = frmAddRGBWPoint.RGBWAdjustVerde
                        prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points(indexPoint).CalBLUE = frmAddRGBWPoint.RGBWAdjustAzul
                        ' The time goes last: Points comes back sorted by time, so a new time could
                        ' put another point at indexPoint before the lines above ran.
                        prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points(indexPoint).Decimas = str2Tenths(frmAddRGBWPoint.Hour)
                        'desplazamos todos los puntos situados a la derecha de la ubicacion que estamos cambiado
                        If frmAddRGBWPoint.SegundosAdesplazar.Value <> 0 Then
                            ' The shift is entered in seconds and multiplied by 10 to get tenths,
                            ' so -2 moves each point 20 tenths earlier. It covers the element at
                            ' indexPoint through the second-to-last one, and the last element
                            ' keeps its time.
                            If frmAddRGBWPoint.SegundosAdesplazar.Value < 0 Then
                                Dim originalDecmas As Double

                                ' For a negative shift, the points are moved from indexPoint
                                ' upward, earliest first. Points is read again on every step and
                                ' comes back sorted by time, so moving them in this order keeps
                                ' the moved points in their relative order.
                                For i = 0 To prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points.Length - 2 - indexPoint
                                    originalDecmas = prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points(indexPoint + i).Decimas
                                    prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points(indexPoint + i).Decimas = originalDecmas + frmAddRGBWPoint.SegundosAdesplazar.Value * 10
                                Next
                            Else
                                Dim originalDecmas As Double

                                ' For a positive shift, the loop runs from the second-to-last
                                ' element down to indexPoint, latest first. A point pushed later
                                ' therefore never passes one of the points still waiting to be
                                ' moved.
                                For i = prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points.Length - 2 To indexPoint Step -1
                                    originalDecmas = prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points(i).Decimas
                                    prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points(i).Decimas = originalDecmas + frmAddRGBWPoint.SegundosAdesplazar.Value * 10
                                Next
                            End If
                        End If
                    End If
                End If
                ' se comprueba si hay que cambiar algun parametro del programa: la duracion
                If str2Tenths(frmAddRGBWPoint.Hour) > str2Tenths(lblSliderEnd.Content) Then
                    ' The end label only grows. It is replaced when the dialog time, in tenths, is
                    ' past it, and is never shortened here.
                    lblSliderEnd.Content = frmAddRGBWPoint.Hour
                End If
                ' The undo save, the list and graph refreshes and the changed flag run only after
                ' a confirmed dialog, and after the edit, so they see the new points.
                SaveChangesInUndoChangesArray()
                refreshChannelList()
                refreshChannel()
                Me.ProgramChanged = True
            End If ' Cancelar
        End If

    End Sub

    ''' <summary>
    ''' Follows the same flow as the RGBW dialog, for an on/off output channel. The click selects an
    ''' existing state or proposes a new one, with ON/OFF in place of a colour and States in place
    ''' of Points.
    ''' </summary>
    Private Sub addOutPoint(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim frmAddOut As New dlgAddOutPoint
        Dim Permit As Boolean = True
        Dim tmpOutState As cOutputState()
        tmpOutState = prog(prog.currSequence).outChannels(prog.currSubChannel).States
        frmAddOut.outChannel = prog(prog.currSequence).outChannels(prog.currSubChannel)
        frmAddOut.SetComms(Comunication)
        frmAddOut.SetChannel(Me.prog(prog.currSequence).outChannels(prog.currSubChannel).Channel)
        frmAddOut.setProgram(prog)
        frmAddOut.Title = lang.rm.GetString("dlgAddOutPoint_Title1")
        frmAddOut.dlgAddOutPoint_Time.Content = lang.rm.GetString("dlgAddOutPoint_Time") & ":"
        frmAddOut.dlgAddOutPoint_Tenth.Content = lang.rm.GetString("dlgAddOutPoint_Tenth") & ":"
        frmAddOut.LabelMostrarSalidas.Content = lang.rm.GetString("dlgAddOutPoint_CheckboxText")
        frmAddOut.dlgAddOutPoint_State.Content = lang.rm.GetString("dlgAddOutPoint_State") & ":"
        frmAddOut.button.Content = lang.rm.GetString("dlgAddOutPoint_BtnCancel")
        frmAddOut.cmdAdd.Content = lang.rm.GetString("dlgAddOutPoint_BtnAdd")
        'se comprueba si el punto ya existe en el grafico
        Dim i As Integer
        ' indexOfPoint keeps the meaning it has for RGBW points: -1 proposes a new state. onEvent
        ' is the reference Y compared with the click, and channelIndex records the last state
        ' inside the time tolerance.
        Dim indexOfPoint As Integer = -1
        Dim pointPosition As Integer
        Dim onEvent As Double
        Dim onState As Boolean = False
        Dim channelIndex As Integer = 0
        For i = 0 To tmpOutState.Length - 2
            ' With deltaT 0 the first operand is False, so no state matches and every click
            ' proposes a new one. Otherwise the tolerance is the same 20 * deltaT / canvas width
            ' used for RGBW points, and the last element is again excluded.
            If prog.deltaT <> 0 And Math.Abs(tmpOutState(i).Decimas - convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)) <= 20 * prog.deltaT / canvasChannelGraph.ActualWidth Then
                ' The reference height and the toggle button's caption depend on the state found:
                ' ON uses half the canvas height, and OFF uses the height minus 10.
                If tmpOutState(i).State Then
                    onState = True
                    channelIndex = i
                    frmAddOut.button1.Content = lang.rm.GetString("dlgAddOutPoint_StateButton2")
                    onEvent = (canvasChannelGraph.ActualHeight) / 2
                Else
                    onState = False
                    channelIndex = i
                    frmAddOut.button1.Content = lang.rm.GetString("dlgAddOutPoint_StateButton1")
                    onEvent = (canvasChannelGraph.ActualHeight) - 10
                End If

                ' Only a click exactly at the reference height, a difference of 0, clears Permit.
                ' Any other height opens the state in edit mode, so a time match alone usually
                ' selects it.
                If Math.Abs(onEvent - e.GetPosition(canvasChannelGraph).Y) <> 0 Then
                    frmAddOut.Title = lang.rm.GetString("dlgAddOutPoint_Title2")
                    frmAddOut.LabelDesplazar.Visibility = System.Windows.Visibility.Visible
                    frmAddOut.SegundosAdesplazar.Visibility = System.Windows.Visibility.Visible
                    frmAddOut.cmdDelete.Content = lang.rm.GetString("dlgAddOutPoint_BtnDelete")
                    frmAddOut.cmdAdd.Content = lang.rm.GetString("dlgAddOutPoint_BtnModify")
                    frmAddOut.LabelDesplazar.Content = lang.rm.GetString("dlgAddOutPoint_Delay") & ":"
                    frmAddOut.setModeUpdate()
                    indexOfPoint = i
                    Exit For
                Else
                    Permit = False
                End If
            End If
        Next
        If indexOfPoint = -1 Then
            pointPosition = str2Tenths(lblSliderBegin.Content) + convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)
            frmAddOut.Hour = tenths2String(str2Tenths(lblSliderBegin.Content) + convertXtoDecimas(e.GetPosition(canvasChannelGraph).X))
            ' WPF Y grows downward, so a click below the middle of the canvas proposes OFF, and a
            ' click on or above the middle proposes ON.
            If e.GetPosition(canvasChannelGraph).Y > canvasChannelGraph.ActualHeight / 2 Then
                frmAddOut.State = False
            Else
                frmAddOut.State = True
            End If
            frmAddOut.Notes = ""
        Else
            pointPosition = tmpOutState(indexOfPoint).Decimas
            frmAddOut.Hour = tmpOutState(indexOfPoint).Time
            frmAddOut.SetPointIndex(indexOfPoint)
            frmAddOut.State = tmpOutState(indexOfPoint).State
            frmAddOut.Notes = tmpOutState(indexOfPoint).Notes
        End If
        ' The preview uses pointPosition in tenths, computed the same way as for RGBW points.
        If Comunication.ConnectionState And Not Reproduciendo Then
            ' The output being edited is previewed with the state the dialog opens with: ON is 255.
            Comunication.SendAllCurrentColors(prog, pointPosition, frmAddOut.outChannel.Channel, If(frmAddOut.State, 255, 0))
        End If


        If Permit Then
            frmAddOut.ShowDialog()
            If frmAddOut.DialogResult Then
                If indexOfPoint = -1 Then
                    'si no existe el punto se añade
                    'si es el primer punto
                    If tmpOutState.Length = 1 Then
                        ' As with RGBW points, a channel with a single element gets the chosen
                        ' state at time 0 plus a closing copy. The copy goes at the later of the
                        ' entered time and sliderTime.Maximum, or at 1 when the maximum is not
                        ' positive and the entered time does not exceed it.
                        Dim cc As New cOutputState(0, frmAddOut.State, frmAddOut.Notes)
                        prog(prog.currSequence).outChannels(prog.currSubChannel).addState(cc)
                        If sliderTime.Maximum > 0 Then
                            If str2Tenths(frmAddOut.Hour) > sliderTime.Maximum Then
                                Dim cc2 As New cOutputState(str2Tenths(frmAddOut.Hour), frmAddOut.State, frmAddOut.Notes)
                                prog(prog.currSequence).outChannels(prog.currSubChannel).addState(cc2)
                            Else
                                Dim cc2 As New cOutputState(sliderTime.Maximum, frmAddOut.State, frmAddOut.Notes)
                                prog(prog.currSequence).outChannels(prog.currSubChannel).addState(cc2)
                            End If
                        Else
                            If str2Tenths(frmAddOut.Hour) > sliderTime.Maximum Then
                                Dim cc2 As New cOutputState(str2Tenths(frmAddOut.Hour), frmAddOut.State, frmAddOut.Notes)
                                prog(prog.currSequence).outChannels(prog.currSubChannel).addState(cc2)
                            Else
                                Dim cc2 As New cOutputState(1, frmAddOut.State, frmAddOut.Notes)
                                prog(prog.currSequence).outChannels(prog.currSubChannel).addState(cc2)
                            End If
                        End If
                    Else
                        ' Later states are stored relative to the slider start, the dialog time
                        ' minus the start in tenths.
                        Dim cc As New cOutputState(str2Tenths(frmAddOut.Hour) - str2Tenths(lblSliderBegin.Content), frmAddOut.State, frmAddOut.Notes)
                        prog(prog.currSequence).outChannels(prog.currSubChannel).addState(cc)
                    End If
                Else
                    'eliminar
                    If frmAddOut.Delete Then
                        ' The state object removed is the one the hit test found in the array read
                        ' before the dialog.
                        prog(prog.currSequence).outChannels(prog.currSubChannel).removeState(tmpOutState(indexOfPoint))
                    Else
                        'si no se eliminar se modifica
                        prog(prog.currSequence).outChannels(prog.currSubChannel).States(indexOfPoint).State = frmAddOut.State
                        prog(prog.currSequence).outChannels(prog.currSubChannel).States(indexOfPoint).Notes = frmAddOut.Notes
                        ' The time goes last: States comes back sorted by time.
                        prog(prog.currSequence).outChannels(prog.currSubChannel).States(indexOfPoint).Decimas = str2Tenths(frmAddOut.Hour)
                        'desplazamos todos los puntos situados a la derecha de la ubicacion que estamos cambiado
                        If frmAddOut.SegundosAdesplazar.Value <> 0 Then
                            ' The shift works as for RGBW points: seconds times 10, a negative
                            ' shift moves earliest first, a positive shift moves latest first, and
                            ' the last element stays where it is.
                            If frmAddOut.SegundosAdesplazar.Value < 0 Then
                                Dim originalDecmas As Double

                                For i = 0 To prog(prog.currSequence).outChannels(prog.currSubChannel).States.Length - 2 - indexOfPoint
                                    originalDecmas = prog(prog.currSequence).outChannels(prog.currSubChannel).States(indexOfPoint + i).Decimas
                                    prog(prog.currSequence).outChannels(prog.currSubChannel).States(indexOfPoint + i).Decimas = originalDecmas + frmAddOut.SegundosAdesplazar.Value * 10
                                Next
                            Else
                                Dim originalDecmas As Double

                                For i = prog(prog.currSequence).outChannels(prog.currSubChannel).States.Length - 2 To indexOfPoint Step -1
                                    originalDecmas = prog(prog.currSequence).outChannels(prog.currSubChannel).States(i).Decimas
                                    prog(prog.currSequence).outChannels(prog.currSubChannel).States(i).Decimas = originalDecmas + frmAddOut.SegundosAdesplazar.Value * 10
                                Next
                            End If
                        End If
                    End If
                End If
                ' se comprueba si hay que cambiar algun parametro del programa: la duracion
                If str2Tenths(frmAddOut.Hour) > str2Tenths(lblSliderEnd.Content) Then
                    ' The end label is extended only when the dialog time passes it.
                    lblSliderEnd.Content = frmAddOut.Hour
                End If
                ' These steps run only for a confirmed dialog, after the States have changed.
                SaveChangesInUndoChangesArray()
                refreshChannelList()
                refreshChannel()
                Me.ProgramChanged = True
            End If
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Writes the hover caption for RGBW channels. It finds the point near (X, Y) with the same
    ''' time tolerance as the click dialog, then shows that point's colour, time and stage length.
    ''' </summary>
    Private Sub ShowColorRGBWPoint(ByVal X As Double, ByVal Y As Double)
        Dim i As Integer
        Dim indexPoint As Integer = -1
        Dim timeStage As String

        'se comprueba si el punto ya existe en el grafico
        Dim tmpRGBWPoint As cRGBWPoint()
        tmpRGBWPoint = Me.prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Points
        ' The caption below reads the loop counter i, not indexPoint. If nothing matches, the loop
        ' leaves i at Length - 1, so the last element is described.
        For i = 0 To tmpRGBWPoint.Length - 2
            Dim pointPosition As Double
            ' pointPosition is the canvas Y of the white level: (height - 10) * (100 - W) / 100 +
            ' 5, which leaves 5 pixels at the top and bottom. For example, a height of 210 with W
            ' 50 gives 105, and W 100 gives 5.
            pointPosition = ((canvasChannelGraph.ActualHeight - 10) * (CDbl(((100 - tmpRGBWPoint(i).Value(3)) / 100))) + 5)
            'iternsidad
            If Math.Abs(tmpRGBWPoint(i).Decimas - convertXtoDecimas(X)) <= 20 * prog.deltaT / canvasChannelGraph.ActualWidth Then
                If Math.Abs(convertRGBWtoY(tmpRGBWPoint(i).Value) - Y) <= 10 Or Math.Abs(pointPosition - Y) <= 10 Then
                    indexPoint = i
                    Exit For
                End If
            End If
        Next
        ' Any exception while building the caption is swallowed, and the label keeps its previous
        ' text.
        Try
            ' With fewer than two elements the loop never ran and no caption is written.
            If tmpRGBWPoint.Length > 1 Then
                ' The stage time is the gap to the previous element, or the point's own time for
                ' the first one. For example, points at 100 and 350 tenths give a stage of 250
                ' tenths, passed to ConvertDecimasAtime.
                If i > 0 Then
                    timeStage = ConvertDecimasAtime(tmpRGBWPoint(i).Decimas - tmpRGBWPoint(i - 1).Decimas)
                Else
                    timeStage = ConvertDecimasAtime(tmpRGBWPoint(i).Decimas)
                End If
                ' R, G and B are rounded for display, while W is shown as stored.
                lblChannelCaption.Content = "Salida activa: " & prog(prog.currSequence).rgbwChannels(prog.currSubChannel).Name.ToString() & " -  Valor punto seleccionado: R : " & Math.Round(tmpRGBWPoint(i).Value(0)).ToString & " G:" & Math.Round(tmpRGBWPoint(i).Value(1)).ToString & " B:" & Math.Round(tmpRGBWPoint(i).Value(2)).ToString & " W:" & tmpRGBWPoint(i).Value(3).ToString & " Tiempo: " & ConvertDecimasAtime(tmpRGBWPoint(i).Decimas) & " Tiempo de etapa: " & timeStage
            End If
        Catch
        End Try


    End Sub

    ''' <summary>
    ''' Writes the hover caption for RGB channels. Only the colour curve is tested, within 10, the
    ''' values are shown unrounded, and the same rule applies that i points at the last element when
    ''' nothing matches.
    ''' </summary>
    Private Sub ShowColorRGBPoint(ByVal X As Double, ByVal Y As Double)
        Dim i As Integer
        Dim indexPoint As Integer = -1
        Dim timeStage As String

        'se comprueba si el punto ya existe en el grafico
        Dim tmpRGBPoint As cRGBPoint()
        tmpRGBPoint = Me.prog(prog.currSequence).rgbChannels(prog.currSubChannel).Points
        For i = 0 To tmpRGBPoint.Length - 2
            If Math.Abs(tmpRGBPoint(i).Decimas - convertXtoDecimas(X)) <= 20 * prog.deltaT / canvasChannelGraph.ActualWidth Then
                If Math.Abs(convertRGBtoY(tmpRGBPoint(i).Value) - Y) <= 10 Then
                    indexPoint = i
                    Exit For
                End If
            End If
        Next
        Try
            If tmpRGBPoint.Length > 1 Then
                If i > 0 Then
                    timeStage = ConvertDecimasAtime(tmpRGBPoint(i).Decimas - tmpRGBPoint(i - 1).Decimas)
                Else
                    timeStage = ConvertDecimasAtime(tmpRGBPoint(i).Decimas)
                End If
                lblChannelCaption.Content = "Salida activa: " & prog(prog.currSequence).rgbChannels(prog.currSubChannel).Name.ToString() & " -  Valor punto seleccionado:   R:" & tmpRGBPoint(i).Value(0).ToString & " G:" & tmpRGBPoint(i).Value(1).ToString & " B:" & tmpRGBPoint(i).Value(2).ToString & " Tiempo: " & ConvertDecimasAtime(tmpRGBPoint(i).Decimas) & " Tiempo de etapa: " & timeStage
            End If
        Catch
            ' A failure is only written to the console, and the caption keeps its previous text.
            Console.WriteLine("Error printing values of RGB point")
        End Try


    End Sub
    ''' <summary>
    ''' Writes the hover caption for PWM channels. The outer Try also covers the search loop, so an
    ''' error there is silently ignored too.
    ''' </summary>
    Private Sub ShowColorPWMPoint(ByVal X As Double, ByVal Y As Double) 'X decimas Y posicion en el grafico.
        Try
            Dim i As Integer
            Dim indexPoint As Integer = -1
            Dim timeStage As String

            'se comprueba si el punto ya existe en el grafico
            Dim tmpPWMPoint As cPWMPoint()
            tmpPWMPoint = Me.prog(prog.currSequence).pwmChannels(prog.currSubChannel).Points
            For i = 0 To tmpPWMPoint.Length - 2
                If Math.Abs(tmpPWMPoint(i).Decimas - convertXtoDecimas(X)) <= 20 * prog.deltaT / canvasChannelGraph.ActualWidth Then
                    ' The limit of 5 is compared in the units that convertYtoPWM returns, against
                    ' the point's stored value.
                    If Math.Abs(tmpPWMPoint(i).Value - convertYtoPWM(Y)) <= 5 Then 'pasa una distancia de 5 pixels
                        indexPoint = i
                        Exit For
                    End If
                End If
            Next
            Try
                If tmpPWMPoint.Length > 1 Then
                    If i > 0 Then
                        timeStage = ConvertDecimasAtime(tmpPWMPoint(i).Decimas - tmpPWMPoint(i - 1).Decimas)
                    Else
                        timeStage = ConvertDecimasAtime(tmpPWMPoint(i).Decimas)
                    End If
                    ' The value is shown with a percent sign, followed by the absolute time and
                    ' the stage length.
                    lblChannelCaption.Content = "Salida activa: " & prog(prog.currSequence).pwmChannels(prog.currSubChannel).Name.ToString() & " -  Valor punto seleccionado: " & tmpPWMPoint(i).Value.ToString & "% Tiempo: " & ConvertDecimasAtime(tmpPWMPoint(i).Decimas) & " Tiempo de etapa: " & timeStage
                End If
            Catch
            End Try
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Writes the hover caption for output channels. Three tests are tried in turn for each state
    ''' inside the time tolerance, and the first that succeeds selects it.
    ''' </summary>
    Private Sub ShowStateOUTPoint(ByVal X As Double, ByVal Y As Double)

        Dim i As Integer
        Dim indexPoint As Integer = -1
        Dim timeStage As String

        'se comprueba si el punto ya existe en el grafico
        Dim tmpOUTPoint As cOutputState()
        tmpOUTPoint = Me.prog(prog.currSequence).outChannels(prog.currSubChannel).States
        'primero comprobamos los que se encuentran dentro del movimiento X
        'segundo si el punto Y se encuentra a menos de 5 pixeles arriba o abajo de la coordenada Y
        For i = 0 To tmpOUTPoint.Length - 2
            If Math.Abs(tmpOUTPoint(i).Decimas - convertXtoDecimas(X)) <= 20 * prog.deltaT / canvasChannelGraph.ActualWidth Then
                ' An ON state matches within 5 pixels of a quarter of the canvas height, and an
                ' OFF state within 5 pixels of three quarters. For example, a height of 200 gives
                ' 50 and 150.
                If tmpOUTPoint(i).State Then
                    If Math.Abs(canvasChannelGraph.ActualHeight / 4 - Y) <= 5 Then
                        indexPoint = i
                        Exit For
                    End If
                Else

                    If Math.Abs((canvasChannelGraph.ActualHeight / 4) + (canvasChannelGraph.ActualHeight / 2) - Y) <= 5 Then
                        indexPoint = i
                        Exit For
                    End If
                End If
                ' Reached only when the state-specific height test failed. Visual Basic converts
                ' State to a number, True to -1 and False to 0, and the test matches when
                ' convertYtoPWM(Y) is within 5 of that number.
                If Math.Abs(tmpOUTPoint(i).State - convertYtoPWM(Y)) <= 5 Then 'pasa una distancia de 5 pixels
                    indexPoint = i
                    Exit For
                End If
            End If
        Next
        Try
            If tmpOUTPoint.Length > 1 Then
                If i > 0 Then
                    timeStage = ConvertDecimasAtime(tmpOUTPoint(i).Decimas - tmpOUTPoint(i - 1).Decimas)
                Else
                    timeStage = ConvertDecimasAtime(tmpOUTPoint(i).Decimas)
                End If
                ' The caption reads ON or OFF from the selected element, which is the last element
                ' when nothing matched.
                If tmpOUTPoint(i).State Then
                    lblChannelCaption.Content = "Salida activa: " & prog(prog.currSequence).outChannels(prog.currSubChannel).Name.ToString() & " -  Valor punto seleccionado: ON Tiempo: " & ConvertDecimasAtime(tmpOUTPoint(i).Decimas) & " Tiempo de etapa: " & timeStage
                Else
                    lblChannelCaption.Content = "Salida activa: " & prog(prog.currSequence).outChannels(prog.currSubChannel).Name.ToString() & " -  Valor punto seleccionado: OFF Tiempo: " & ConvertDecimasAtime(tmpOUTPoint(i).Decimas) & " Tiempo de etapa: " & timeStage
                End If

            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Once this tick runs, clicks counted in ContadorDobleClick before it no longer add up with
    ''' later ones. dt is stopped so the counter is not cleared again until it is restarted.
    ''' </summary>
    Private Sub dispatcherTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        ContadorDobleClick = 0
        dt.Stop()
    End Sub

End Class
