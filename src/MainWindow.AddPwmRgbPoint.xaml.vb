' Opens the point dialog for a click on the channel graph of the current sequence and sub-channel,
' for either a PWM channel or an RGB channel, and applies the result. Each method first localizes
' the dialog's texts, then looks for an existing point near the click. A hit puts the dialog in
' update mode with delete and shift controls; a miss fills in a new point from the click position.
' While connected and not playing, the colors at the chosen time are sent out before the dialog
' shows. On OK the point is added, removed or edited, later points may be shifted in time, the end
' label may be extended, and the undo buffer, the views and ProgramChanged are updated.
Imports System
Imports System.IO.Ports
Imports System.Text
Imports System.Timers
Imports System.Net.Sockets

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Handles a click on canvasChannelGraph. Every read and write goes to
    ''' pwmChannels(currSubChannel) of prog.Sequences(currSequence), so both indices must be valid
    ''' when this is called.
    ''' </summary>
    Private Sub addPWMPoint(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim frm As New dlgAddPWMPoint       'Creamos el cuadro de dialogo.

        'cargamos los textos traducidos.
        frm.Title = lang.rm.GetString("dlgAddPWMPoint_Title1")
        frm.LabelMostrarSalidas.Content = lang.rm.GetString("dlgAddPWMPoint_CheckboxText")
        frm.cmdAdd.Content = lang.rm.GetString("dlgAddPWMPoint_BtnAdd")
        frm.button.Content = lang.rm.GetString("dlgAddPWMPoint_BtnCancel")
        frm.dlgAddPWMPoint_Time.Content = lang.rm.GetString("dlgAddPWMPoint_Time") & ":"
        frm.dlgAddPWMPoint_Tenth.Content = lang.rm.GetString("dlgAddPWMPoint_Tenth") & ":"
        frm.labelValorPWM.Content = lang.rm.GetString("dlgAddPWMPoint_Value") & ":"
        frm.label.Content = lang.rm.GetString("dlgAddPWMPoint_Notes") & ":"


        'iniciamos el cuadro de dialogo con el contenido actual.
        Dim isValidPoint As Boolean = True
        ' The dialog receives the connection, the whole program and the channel object before its
        ' fields are filled in below.
        frm.SetComms(Comunication)
        frm.setProgram(prog)
        frm.pwmChannel = prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel)

        ' Channel numbers up to 255 switch the dialog to the HDLR channel type; 256 and above
        ' switch it off.
        If prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).Channel < 256 Then
            frm.SetIsHDLRChannelType(True)
        Else
            frm.SetIsHDLRChannelType(False)
        End If

        frm.SetChannel(prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).Channel)

        ' points holds the array as read before the dialog opens; the delete branch later passes
        ' one of its elements to removePoint.
        Dim points() As cPWMPoint = prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).Points
        Dim i As Integer
        Dim posOfPoint As Integer = -1
        Dim timer As Integer

        ' Hit test: the loop stops at Length-2, so the last point is never matched and a click on
        ' it is handled as a new point. The first point that is close in both time and value wins.
        For i = 0 To points.Length - 2
            ' The time window is 20 * deltaT / canvas width tenths on each side. For example, a
            ' deltaT of 3000 over 600 pixels gives 100 tenths.
            If Math.Abs(points(i).Decimas - convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)) <= 20 * prog.deltaT / canvasChannelGraph.ActualWidth Then
                ' The value must also be within 5 PWM units of the value that the click height
                ' maps to.
                If Math.Abs(points(i).Value - convertYtoPWM(e.GetPosition(canvasChannelGraph).Y)) <= 5 Then
                    ' Update mode labels the delete button and shows the shift control, whose
                    ' value is read only on the edit path below.
                    frm.cmdDelete.Content = lang.rm.GetString("dlgAddPWMPoint_BtnDelete")
                    frm.LabelDesplazar.Content = lang.rm.GetString("dlgAddPWMPoint_Delay") & ":"
                    frm.LabelDesplazar.Visibility = Windows.Visibility.Visible
                    frm.SegundosAdesplazar.Visibility = Windows.Visibility.Visible
                    frm.setModeUpdate()
                    posOfPoint = i
                    Exit For
                End If
            End If
        Next

        ' New point: the time is the slider start plus the click offset. For example, a start of
        ' 1200 and an offset of 300 tenths give 1500, shown as text in Hour. The value comes from
        ' the click height, and the notes start empty.
        If posOfPoint = -1 Then
            timer = str2Tenths(CStr(lblSliderBegin.Content)) + convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)
            frm.Hour = tenths2String(str2Tenths(CStr(lblSliderBegin.Content)) + convertXtoDecimas(e.GetPosition(canvasChannelGraph).X))
            frm.value = convertYtoPWM(e.GetPosition(canvasChannelGraph).Y)
            frm.Notes = ""
        Else
            ' Existing point: the dialog starts from its stored time, value and notes, and
            ' SetPointIndex tells it which point is being edited.
            timer = points(posOfPoint).Decimas
            frm.Hour = points(posOfPoint).Time
            frm.SetPointIndex(posOfPoint)
            frm.value = points(posOfPoint).Value
            frm.Notes = points(posOfPoint).Notes
        End If

        ' SendAllCurrentColors is called only when connected and not playing, with the timer from
        ' the branch above; the two -1 arguments are passed as they are. During playback nothing
        ' is sent before the dialog.
        If Comunication.ConnectionState = True And Reproduciendo = False Then
            Comunication.SendAllCurrentColors(prog, timer, -1, -1)
        End If


        ' isValidPoint is never set to False in this method, so here the dialog always opens.
        If isValidPoint Then
            frm.ShowDialog()    'mostramos el dialogo.

            ' Cancelling or closing the dialog leaves the channel, the labels and the undo buffer
            ' untouched.
            If frm.DialogResult = True Then     'esperamos el resultado.

                If posOfPoint = -1 Then
                    ' When the channel holds a single point, the new value is stored at time 0 and
                    ' a second point with the same value and notes closes the range. The clicked
                    ' time is not used for the first of these.
                    If points.Length = 1 Then
                        Dim newpoint As New cPWMPoint(0, frm.value, frm.Notes)
                        prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).addPoint(newpoint)
                        ' With a positive slider maximum, the closing point goes to the later of
                        ' Hour and that maximum. For example, a maximum of 600 with Hour at 900
                        ' gives 900, and Hour at 300 gives 600.
                        If Not sliderTime.Maximum <= 0 Then
                            If str2Tenths(frm.Hour) > sliderTime.Maximum Then
                                Dim newpoint2 As New cPWMPoint(str2Tenths(frm.Hour), frm.value, frm.Notes)
                                prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).addPoint(newpoint2)
                            Else
                                Dim newpoint2 As New cPWMPoint(sliderTime.Maximum, frm.value, frm.Notes)
                                prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).addPoint(newpoint2)
                            End If
                        Else
                            ' Without a slider range, the closing point uses Hour if it is after 0
                            ' and time 1 otherwise, so it never lands on the point at 0.
                            If str2Tenths(frm.Hour) > 0 Then
                                Dim newpoint2 As New cPWMPoint(str2Tenths(frm.Hour), frm.value, frm.Notes)
                                prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).addPoint(newpoint2)
                            Else
                                Dim newpoint2 As New cPWMPoint(1, frm.value, frm.Notes)
                                prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).addPoint(newpoint2)
                            End If
                        End If
                    Else
                        ' With more points, the stored time is relative to the slider start: Hour
                        ' 1500 with a start of 1200 stores 300.
                        Dim newpoint As New cPWMPoint(str2Tenths(frm.Hour) - str2Tenths(CStr(lblSliderBegin.Content)), frm.value, frm.Notes)
                        prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).addPoint(newpoint)
                    End If
                Else
                    'procesamos el resultado.
                    If frm.Delete = True Then
                        ' Removal uses the element from the array read before the dialog opened.
                        prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).removePoint(points(posOfPoint))
                    Else
                        prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).Points(posOfPoint).Value = frm.value
                        prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).Points(posOfPoint).Notes = frm.Notes
                        ' The time is written last: Points comes back sorted by time, so a new time
                        ' could put another point at posOfPoint. The shift below is added on top of
                        ' this new time, because the shifted range starts at posOfPoint itself.
                        prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).Points(posOfPoint).Decimas = str2Tenths(frm.Hour)
                        ' The shift is given in seconds and converted to tenths, so 2.5 becomes
                        ' 25. It applies from the edited point up to the second-to-last point; the
                        ' final point never moves.
                        If Not (frm.SegundosAdesplazar.Value = 0) Then
                            ' Earlier shifts run forward and later shifts run backward. Either
                            ' way, no moved point passes one still to be moved, so each index
                            ' keeps reaching the intended point while Points stays in time order.
                            If (frm.SegundosAdesplazar.Value < 0) Then
                                For i = 0 To prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).Points.Length - 2 - posOfPoint
                                    With prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).Points(posOfPoint + i)
                                        .Decimas = prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).Points(posOfPoint + i).Decimas + (frm.SegundosAdesplazar.Value * 10)
                                    End With
                                Next
                            Else
                                For i = prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).Points.Length - 2 To posOfPoint Step -1
                                    With prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).Points(i)
                                        .Decimas = prog.Sequences(prog.currSequence).pwmChannels(prog.currSubChannel).Points(i).Decimas + (frm.SegundosAdesplazar.Value * 10)
                                    End With
                                Next
                            End If

                        End If
                    End If

                End If


                ' The end label grows to Hour when the point lies past it; it is never shortened
                ' here.
                If str2Tenths(frm.Hour) > str2Tenths(CStr(lblSliderEnd.Content)) Then
                    lblSliderEnd.Content = CStr(frm.Hour)
                End If
                ' These refresh and undo steps run after every accepted add, delete or edit, and
                ' ProgramChanged is set last.
                refreshTimeSlider()                 ' refrescamos la barra de tiempos
                SaveChangesInUndoChangesArray()     'guardamos los cambios
                refreshChannel()                    'refrescamos el canal
                refreshChannelList()

                ProgramChanged = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow as addPWMPoint, but for rgbChannels(currSubChannel). Each point carries a color
    ''' and three calibration values instead of one value, and the hit test can keep the dialog from
    ''' opening.
    ''' </summary>
    Private Sub addRGBPoint(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim frm As dlgAddRGBPoint
        frm = New dlgAddRGBPoint

        Dim isValidPoint As Boolean = True

        frm.Title = lang.rm.GetString("dlgAddRGBPoint_Title1")
        frm.LabelMostrarSalidas.Content = lang.rm.GetString("dlgAddRGBPoint_CheckboxText")
        frm.cmdAdd.Content = lang.rm.GetString("dlgAddRGBPoint_BtnAdd")
        frm.button.Content = lang.rm.GetString("dlgAddRGBPoint_BtnCancel")
        frm.dlgAddRGBPoint_Time.Content = lang.rm.GetString("dlgAddRGBPoint_Time") & ":"
        frm.dlgAddRGBPoint_Tenth.Content = lang.rm.GetString("dlgAddRGBPoint_Tenth") & ":"
        frm.dlgAddRGBPoint_Color.Content = lang.rm.GetString("dlgAddRGBPoint_Color") & ":"
        frm.label.Content = lang.rm.GetString("dlgAddRGBPoint_Notes") & ":"
        ' The three calibration labels receive their red, green and blue texts.
        frm.lblRed_Copy.Content = lang.rm.GetString("dlgAddRGBPoint_CalibRed") & ":"
        frm.lblRed_Copy1.Content = lang.rm.GetString("dlgAddRGBPoint_CalibGreen") & ":"
        frm.lblRed_Copy2.Content = lang.rm.GetString("dlgAddRGBPoint_CalibBlue") & ":"

        frm.SetComms(Comunication)
        frm.setProgram(prog)
        ' SetChannel is called here and again after rgbChannel is assigned, so the dialog gets the
        ' channel number both before and after it holds the channel object.
        frm.SetChannel(prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).Channel)

        Dim points() As cRGBPoint = prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).Points

        frm.rgbChannel = prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel)
        frm.SetChannel(prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).Channel)

        Dim i As Integer
        Dim posOfPoint As Integer = -1
        Dim timer As Integer

        ' Uses the same time window as the PWM hit test and the same skipped last point. Height,
        ' however, is compared in canvas pixels: the point's color is mapped to Y and must be
        ' within 10 of the click.
        For i = 0 To points.Length - 2
            If Math.Abs(points(i).Decimas - convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)) <= 20 * prog.deltaT / canvasChannelGraph.ActualWidth Then
                If Math.Abs(convertRGBtoY(points(i).Value) - e.GetPosition(canvasChannelGraph).Y) <= 10 Then
                    frm.setModeUpdate()
                    frm.cmdDelete.Content = lang.rm.GetString("dlgAddRGBPoint_BtnDelete")
                    frm.LabelDesplazar.Content = lang.rm.GetString("dlgAddRGBPoint_Delay") & ":"
                    frm.LabelDesplazar.Visibility = Windows.Visibility.Visible
                    frm.SegundosAdesplazar.Visibility = Windows.Visibility.Visible
                    posOfPoint = i
                    ' A match resets isValidPoint, so an earlier near miss does not block editing
                    ' this point.
                    isValidPoint = True
                    Exit For
                Else
                    ' A point close in time but not in height marks the click invalid, and no
                    ' dialog opens, unless a later point in the loop matches.
                    isValidPoint = False
                End If
            End If
        Next

        If posOfPoint = -1 Then     'es un punto nuevo.
            timer = str2Tenths(CStr(lblSliderBegin.Content)) + convertXtoDecimas(e.GetPosition(canvasChannelGraph).X)
            frm.Hour = tenths2String(str2Tenths(CStr(lblSliderBegin.Content)) + convertXtoDecimas(e.GetPosition(canvasChannelGraph).X))
            ' The color comes from the click height, and all three calibration values start at 0.
            frm.RGBColor = convertYtoRGB(e.GetPosition(canvasChannelGraph).Y)
            frm.Notes = ""
            frm.RGBAdjustRojo = 0
            frm.RGBAdjustVerde = 0
            frm.RGBAdjustAzul = 0
        Else
            ' Editing starts from the stored color, the notes and the point's CalRED, CalGREEN and
            ' CalBLUE.
            timer = points(posOfPoint).Decimas
            frm.Hour = points(posOfPoint).Time
            frm.RGBColor = points(posOfPoint).Value
            frm.Notes = points(posOfPoint).Notes
            frm.SetPointIndex(posOfPoint)
            frm.RGBAdjustRojo = points(posOfPoint).CalRED
            frm.RGBAdjustVerde = points(posOfPoint).CalGREEN
            frm.RGBAdjustAzul = points(posOfPoint).CalBLUE
        End If

        ' The colors are sent here even when the hit test failed, because the isValidPoint check
        ' comes after.
        If Comunication.ConnectionState = True And Reproduciendo = False Then
            Comunication.SendAllCurrentColors(prog, timer, -1, -1)
        End If


        ' False only after a point that was near in time but far in height, with no later match;
        ' in that case the click opens no dialog and changes nothing.
        If isValidPoint = True Then
            frm.ShowDialog()

            If frm.DialogResult = True Then     'procesamos el ingreso de datos que nos entrega el formulario dlgAddPoint 
                If posOfPoint = -1 Then     'punto nuevo.
                    ' With a single existing point, a point at 0 is added, plus a closing point
                    ' with the same color, notes and calibration, placed by the same rules as in
                    ' addPWMPoint.
                    If points.Length = 1 Then
                        ' rgb takes the array returned by RGBColor, whose first three entries go
                        ' to the constructor.
                        Dim rgb(2) As Byte
                        rgb = frm.RGBColor
                        Dim newpoint As New cRGBPoint(0, rgb(0), rgb(1), rgb(2), frm.Notes, frm.RGBAdjustRojo, frm.RGBAdjustVerde, frm.RGBAdjustAzul)
                        prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).addPoint(newpoint)
                        ' The closing point uses the later of Hour and a positive slider maximum,
                        ' otherwise Hour if after 0, otherwise time 1.
                        If Not sliderTime.Maximum <= 0 Then
                            Dim rgbEnd(2) As Byte
                            rgbEnd = frm.RGBColor
                            If str2Tenths(frm.Hour) > sliderTime.Maximum Then
                                Dim newpoint2 As New cRGBPoint(str2Tenths(frm.Hour), rgbEnd(0), rgbEnd(1), rgbEnd(2), frm.Notes, frm.RGBAdjustRojo, frm.RGBAdjustVerde, frm.RGBAdjustAzul)
                                prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).addPoint(newpoint2) 'la nota se agrego al ultimo punto.
                            Else
                                Dim newpoint2 As New cRGBPoint(sliderTime.Maximum, rgbEnd(0), rgbEnd(1), rgbEnd(2), frm.Notes, frm.RGBAdjustRojo, frm.RGBAdjustVerde, frm.RGBAdjustAzul)
                                prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).addPoint(newpoint2) 'la nota se agrego al ultimo punto.
                            End If
                        Else
                            Dim rgbEnd(2) As Byte
                            rgbEnd = frm.RGBColor
                            If str2Tenths(frm.Hour) > 0 Then
                                Dim newpoint2 As New cRGBPoint(str2Tenths(frm.Hour), rgbEnd(0), rgbEnd(1), rgbEnd(2), frm.Notes, frm.RGBAdjustRojo, frm.RGBAdjustVerde, frm.RGBAdjustAzul)
                                prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).addPoint(newpoint2)
                            Else
                                Dim newpoint2 As New cRGBPoint(1, rgbEnd(0), rgbEnd(1), rgbEnd(2), frm.Notes, frm.RGBAdjustRojo, frm.RGBAdjustVerde, frm.RGBAdjustAzul)
                                prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).addPoint(newpoint2)
                            End If
                        End If
                    Else
                        Dim rgb(2) As Byte
                        rgb = frm.RGBColor
                        ' Stored relative to the slider start, as in the PWM branch.
                        Dim newpoint As New cRGBPoint(str2Tenths(frm.Hour) - str2Tenths(CStr(lblSliderBegin.Content)), rgb(0), rgb(1), rgb(2), frm.Notes, frm.RGBAdjustRojo, frm.RGBAdjustVerde, frm.RGBAdjustAzul)
                        prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).addPoint(newpoint)
                    End If
                Else
                    If frm.Delete = True Then
                        ' Removal again uses the element from the array read before the dialog
                        ' opened.
                        prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).removePoint(points(posOfPoint))
                    Else
                        'Se procesa el color
                        prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).Points(posOfPoint).Value = frm.RGBColor
                        prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).Points(posOfPoint).Notes = frm.Notes

                        'calibracion de color
                        prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).Points(posOfPoint).CalRED = frm.RGBAdjustRojo
                        prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).Points(posOfPoint).CalGREEN = frm.RGBAdjustVerde
                        prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).Points(posOfPoint).CalBLUE = frm.RGBAdjustAzul
                        ' As for PWM, the time goes last so the lines above reach the edited point.
                        prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).Points(posOfPoint).Decimas = str2Tenths(frm.Hour)

                        ' Shift as in the PWM branch: seconds times 10, forward for negative
                        ' values, backward for positive ones, and the last point is left in place.
                        If Not (frm.SegundosAdesplazar.Value = 0) Then
                            If (frm.SegundosAdesplazar.Value < 0) Then
                                For i = 0 To prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).Points.Length - 2 - posOfPoint
                                    With prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).Points(posOfPoint + i)
                                        .Decimas = prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).Points(posOfPoint + i).Decimas + (frm.SegundosAdesplazar.Value * 10)
                                    End With
                                Next
                            Else
                                For i = prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).Points.Length - 2 To posOfPoint Step -1
                                    With prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).Points(i)
                                        .Decimas = prog.Sequences(prog.currSequence).rgbChannels(prog.currSubChannel).Points(i).Decimas + (frm.SegundosAdesplazar.Value * 10)
                                    End With
                                Next
                            End If
                        End If

                    End If
                End If

                ' As with PWM, the end label is only ever extended to Hour.
                If str2Tenths(frm.Hour) > str2Tenths(CStr(lblSliderEnd.Content)) Then
                    lblSliderEnd.Content = CStr(frm.Hour)
                End If
                ' This path refreshes the list and the channel, then saves to the undo buffer and
                ' marks the program changed.
                refreshChannelList()
                refreshChannel()
                SaveChangesInUndoChangesArray()
                ProgramChanged = True
            End If
        End If
    End Sub


End Class
