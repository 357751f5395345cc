Imports System.Media
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Windows.Media.Colors
Imports System.Threading

Imports System.Windows.Media.Imaging
Imports Xceed.Wpf.Toolkit.Primitives

Partial Public Class MainWindow
    Inherits System.Windows.Window

    '' Manejo del menú

    'Añadir canal

    'Añadir vídeo (-audio)
    Private Sub cmdAddMedia_Click(sender As System.Object, e As System.EventArgs) Handles cmdAddMedia.Click
        'Abrimos el dialogo
        Dim nM As New dlgAddMedia
        Dim vV As cVideo
        Dim Vaud As cAudio

        nM.Title = lang.rm.GetString("dlgAddMedia_Title") ' "Añadir contenido multimedia"
        nM.cmdCancel.Content = lang.rm.GetString("dlgAddMedia_BtnCancel") '"Cancelar"
        nM.cmdCancel_Init.Content = lang.rm.GetString("dlgAddMedia_BtnCancel") '"Cancelar"
        nM.cmdAdd.Content = lang.rm.GetString("dlgAddMedia_BtnAdd") '"Añadir"

        nM.LabelAbrir.Content = lang.rm.GetString("dlgAddMedia_LblOpen") '"Abrir:"
        nM.LabelName.Content = lang.rm.GetString("dlgAddMedia_LblName") & ":" ' "Nombre:"
        nM.LabelAlias.Content = lang.rm.GetString("dlgAddMedia_LblAlias") & ":" '"Alias:"

        nM.ShowDialog()

        If (nM.DialogResult = True) Then 'Si se ha seleccionado correctamente un video o audio
            If nM.getIsVideoFile() Then 'Es un video
                vV = nM.getMediaVideo 'Vemos que arhivos de video han sido

                'Añadimos el arhivo de video
                prog(prog.currSequence).addVideo(vV)
                LastVideo = vV 'Este es el único que puede ser editado
            Else ' no es un video sino un audio
                Vaud = nM.getMediaAudio
                prog(prog.currSequence).addAudio(Vaud)
                LastAudio = Vaud
            End If

            'Finalmente refrescamos la lista y la pista
            refreshChannelList()
            refreshChannel()
            ' The undo snapshot is taken after the clip is added, so undoing returns to the state
            ' before the add.
            SaveChangesInUndoChangesArray()
            ProgramChanged = True
        End If

    End Sub

    ' Añadir canal PWM:
    Private Sub cmdAddPWM_Click(sender As System.Object, e As System.EventArgs)
        Dim newPWM As New dlgAddPWMChannel ' Se crea instaancia del dlgAdd y se modifican los controles mediante el recurso de lenguaje.
        Dim Canal As cPWMChannel
        newPWM.setProg(prog)
        newPWM.Title = lang.rm.GetString("dlgAddPWMChannel_Title1") '"Añadir canal PWM"
        newPWM.cmdAdd.Content = lang.rm.GetString("dlgAddPWMChannel_CmdAdd1") '"Añadir"
        newPWM.cmdCancel.Content = lang.rm.GetString("dlgAddPWMChannel_Cancel") '"Cancelar"
        newPWM.dlgAddPWMChannel_Channel.Content = lang.rm.GetString("dlgAddPWMChannel_Channel") & ":" '"Canal"
        newPWM.dlgAddPWMChannel_Switch.Content = lang.rm.GetString("dlgAddPWMChannel_Switch") & ":" '"Interruptor"
        newPWM.dlgAddPWMChannel_Name.Content = lang.rm.GetString("dlgAddPWMChannel_Name") & ":" '"Nombre:'"

        ' The checkbox is read before ShowDialog, so its starting state alone decides whether free
        ' DMX or free PWM channels are offered.
        If newPWM.CheckBoxDMX.IsChecked = True Then 'and its active
            newPWM.setChannels(prog(prog.currSequence).listAvailableDMXChannels) ' Si se activa el check box se muestran los canales DMX libres
        Else
            newPWM.setChannels(prog(prog.currSequence).listAvailablePWMChannels) '' Si no se muestran los canales PWM libres
        End If

        'Abrimos
        newPWM.ShowDialog()

        If (newPWM.DialogResult = True) Then 'Se ha añadido el canal
            If newPWM.IsDMXtype = True Then ' Añadimos el canal y actualizamos la lista y la pista
                If newPWM.Name = "" Then
                    ' Default names count the existing DMX channels plus one, so with two already
                    ' present the new one is "DMX 3".
                    newPWM.Name = "DMX " + (prog(prog.currSequence).GetDMXChannelLenght + 1).ToString()
                End If
                ' With the offset, DMX channel 5 is stored as 261.
                Canal = New cPWMChannel(newPWM.Channel + 256, newPWM.Name, newPWM.IsDMXtype) ' Los canales DMX se definen de momento de forma hardcodeada del 257 en adelante.
                prog(prog.currSequence).addPWMChannel(Canal)
            Else
                If newPWM.Name = "" Then
                    newPWM.Name = "HDLR " + (prog(prog.currSequence).GetHDLRChannelLenght + 1).ToString()
                End If
                Canal = New cPWMChannel(newPWM.Channel, newPWM.Name, newPWM.IsDMXtype)
                prog(prog.currSequence).addPWMChannel(Canal)
            End If

            SaveChangesInUndoChangesArray()
            refreshChannelList()
            ProgramChanged = True
        End If
    End Sub

    'Añadir canal de Salida
    Private Sub cmdAddOut_Click(sender As System.Object, e As System.EventArgs) Handles cmdAddOutput.Click

        Dim dlgAddC As New dlgAddOut
        Dim tC As cOutputChannel 'Aquí almacenaremos el canal temporal

        dlgAddC.Title = lang.rm.GetString("dlgAddOUTChannel_Title1")     '"Añadir canal OUT"

        '' Traducimos la ventana
        dlgAddC.dlgAddOUTChannel_Channel.Content = lang.rm.GetString("dlgAddOUTChannel_Channel") & ":"
        dlgAddC.dlgAddOUTChannel_Switch.Content = lang.rm.GetString("dlgAddOUTChannel_Switch") & ":"
        dlgAddC.dlgAddOUTChannel_Name.Content = lang.rm.GetString("dlgAddOUTChannel_Name") & ":"
        dlgAddC.cmdAdd.Content = lang.rm.GetString("dlgAddOUTChannel_BtnAdd") '"Añadir"
        dlgAddC.cmdCancel.Content = lang.rm.GetString("dlgAddOUTChannel_BtnCancel") '"Cancelar"

        'Asignamos los canales libres de salida
        dlgAddC.setChannels(prog(prog.currSequence).listAvailableOutputChannels)
        dlgAddC.ShowDialog()

        'Si se ha realizado el diálogo correctamente,  añadimos el canal y actualizamos la lista y la pista
        If dlgAddC.DialogResult = True Then
            If dlgAddC.Name = "" Then
                ' The count is taken before the add with no +1, so the first default name is "OUT
                ' 0".
                dlgAddC.Name = "OUT " + prog(prog.currSequence).outChannels.Length.ToString
            End If
            tC = New cOutputChannel(dlgAddC.Channel, dlgAddC.Name)
            prog(prog.currSequence).addOutputChannel(tC)
            refreshChannelList()
            SaveChangesInUndoChangesArray()
            ProgramChanged = True
        End If

    End Sub

    '' Añadir canal RGBW
    Private Sub cmdAddRGBW_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim newRGBW As New dlgAddRGBWChannel 'Creamos una instancia del dlgAdd y modificamos los controles mediante el recurso de 'lenguaje'

        Dim RGBWChannel As cRGBWChannel 'Variable temporal para almacenar el canal RGBW

        newRGBW.Title = lang.rm.GetString("dlgAddRGBWChannel_Title1")    '"Añadir canal RGBW"

        ' Enlazamos los controles de la ventana de diálogo
        newRGBW.dlgAddRGBWChannel_Channel.Content = lang.rm.GetString("dlgAddRGBWChannel_Channel") & ":"
        newRGBW.dlgAddRGBWChannel_Switch_R.Content = lang.rm.GetString("dlgAddRGBWChannel_Switch_R") & ":"
        newRGBW.dlgAddRGBWChannel_Switch_G.Content = lang.rm.GetString("dlgAddRGBWChannel_Switch_G") & ":"
        newRGBW.dlgAddRGBWChannel_Switch_B.Content = lang.rm.GetString("dlgAddRGBWChannel_Switch_B") & ":"
        newRGBW.dlgAddRGBWChannel_Name.Content = lang.rm.GetString("dlgAddRGBWChannel_Name") & ":"
        newRGBW.cmdAdd.Content = lang.rm.GetString("dlgAddRGBWChannel_BtnAdd") '"Añadir"
        newRGBW.cmdCancel.Content = lang.rm.GetString("dlgAddRGBWChannel_BtnCancel") '"Cancelar"

        'Asignamos los canales libres RGBW
        newRGBW.setChannels(prog(prog.currSequence).listAvailableRGBWChannels)
        newRGBW.ShowDialog()

        'Si se ha realizado el diálogo correctamente,  añadimos el canal y actualizamos la lista y la pista
        If newRGBW.DialogResult = True Then
            If newRGBW.Name = "" Then
                newRGBW.Name = "RGBW " + prog(prog.currSequence).rgbwChannels.Length.ToString
            End If
            ' The stored channel is one less than the dialog's value, so choosing 1 stores 0. The
            ' default name uses the count before the add, so the first one is "RGBW 0".
            RGBWChannel = New cRGBWChannel(newRGBW.Channel - 1, newRGBW.Name)
            prog(prog.currSequence).addRGBWChannel(RGBWChannel)
            refreshChannelList()
            SaveChangesInUndoChangesArray()
            ProgramChanged = True
        End If
    End Sub

    ' Añadir canal RGB
    Private Sub cmdAddRGB_Click(sender As System.Object, e As System.EventArgs)
        Dim newRGB As New dlgAddRGBChannel 'Creamos una instancia del dlgAdd y modificamos los controles mediante el recurso de 'lenguaje'

        Dim RGBChannel As cRGBChannel 'Variable temporal para almacenar el canal RGB


        newRGB.Title = lang.rm.GetString("dlgAddRGBChannel_Title1") '"Añadir canal RGB"

        ' Traducimos la ventana
        newRGB.dlgAddRGBChannel_Channel.Content = lang.rm.GetString("dlgAddRGBChannel_Channel") & ":"
        newRGB.dlgAddRGBChannel_Switch_R.Content = lang.rm.GetString("dlgAddRGBChannel_Switch_R") & ":"
        newRGB.dlgAddRGBChannel_Switch_G.Content = lang.rm.GetString("dlgAddRGBChannel_Switch_G") & ":"
        newRGB.dlgAddRGBChannel_Switch_B.Content = lang.rm.GetString("dlgAddRGBChannel_Switch_B") & ":"
        newRGB.dlgAddRGBChannel_Name.Content = lang.rm.GetString("dlgAddRGBChannel_Name") & ":"
        newRGB.cmdAdd.Content = lang.rm.GetString("dlgAddRGBChannel_BtnAdd")    '"Añadir"
        newRGB.cmdCancel.Content = lang.rm.GetString("dlgAddRGBChannel_BtnCancel")    '"Cancelar"

        'Asignamos los canales libres RGB
        newRGB.setChannels(prog(prog.currSequence).listAvailableRGBChannels)
        newRGB.ShowDialog()

        'Si se ha realizado el diálogo correctamente,  añadimos el canal y actualizamos la lista y la pista
        If newRGB.DialogResult = True Then
            If newRGB.Name = "" Then
                newRGB.Name = "RGB " + prog(prog.currSequence).rgbChannels.Length.ToString
            End If
            ' As with RGBW, the stored channel is the dialog's value minus one, and the first
            ' default name is "RGB 0".
            RGBChannel = New cRGBChannel(newRGB.Channel - 1, newRGB.Name)
            prog(prog.currSequence).addRGBChannel(RGBChannel)
            refreshChannelList()
            SaveChangesInUndoChangesArray()
            ProgramChanged = True
        End If
    End Sub

    ''' <summary>
    ''' Channel indices belong to the day that was shown, so the selection goes back to -1, the
    ''' media track. All day buttons are reset to a thin border here. Callers must thicken the
    ''' chosen button after this call, or it would be reset too.
    ''' </summary>
    Private Sub sequenceChanged()
        prog.currChannel = -1
        refreshChannelList()
        refreshChannel()
        SaveChangesInUndoChangesArray()
        cmdMonday.BorderThickness = New Thickness(1)
        cmdTuesday.BorderThickness = New Thickness(1)
        cmdWednesday.BorderThickness = New Thickness(1)
        cmdThursday.BorderThickness = New Thickness(1)
        cmdFriday.BorderThickness = New Thickness(1)
        cmdSaturday.BorderThickness = New Thickness(1)
        cmdSunday.BorderThickness = New Thickness(1)
    End Sub

    ''' <summary>
    ''' Does nothing unless playback is running. Seeking with the slider is switched back on only
    ''' here, once playback has stopped.
    ''' </summary>
    Private Sub CloseMediaPlayer()
        If Reproduciendo = True Then
            mediaFrame.Stop()
            mediaFrame.Close()
            ButtonPLAY.Source = New BitmapImage(New Uri("Icons/play.png", UriKind.Relative))
            Reproduciendo = False
            th.Abort()
            sliderTime.IsEnabled = True
        End If
    End Sub

    'Borrar canal
    Private Sub cmdChannelDelete_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        Dim wDelChann As New dlgVerifyDelete
        'Configuramos texto
        wDelChann.label.Content = lang.rm.GetString("msgBoxText16") '"¿Está segur@ que desea borrar este canal?"
        wDelChann.btnCancel.Content = lang.rm.GetString("msgBoxText16_1")   '"No"
        wDelChann.btnDelete.Content = lang.rm.GetString("msgBoxText16_2")   '"Si"
        wDelChann.ShowDialog()
        Dim tipoCanal As Integer
        If (wDelChann.DialogResult = True) Then
            '' Primero cerramos el reproductor
            CloseMediaPlayer()

            ''Borraremos el canal seleccionado a no ser que este sobre la pista de vídeo
            If prog.currChannel <> -1 Then
                ''si hay caneles
                tipoCanal = prog(prog.currSequence).getChannelType(prog.currChannel)
                ' 0: canales PWM  1: canales RGB   2: canales RGBW   3: canales salida  4: canales de entrada -1: errores
                If tipoCanal = 0 Then ' Canales PWM
                    prog(prog.currSequence).removePWMChannel(prog.currSubChannel)
                ElseIf tipoCanal = 1 Then 'Canales RGB
                    prog(prog.currSequence).removeRGBChannel(prog.currSubChannel)
                ElseIf tipoCanal = 2 Then ' Canales RGBW
                    prog(prog.currSequence).removeRGBWChannel(prog.currSubChannel)
                ElseIf tipoCanal = 3 Then 'Canales de salida
                    prog(prog.currSequence).removeOutputChannel(prog.currSubChannel)
                ElseIf tipoCanal = 4 Then ' Canales de entrada
                    prog(prog.currSequence).removeInputChannel(prog.currSubChannel)
                End If
                ' The selection moves to the previous channel, so deleting channel 0 leaves -1,
                ' the media track, selected.
                prog.currChannel -= 1
            Else ''si esta seleccionada la pista de vídeo o audio
                ' With currChannel at -1 this always removes entry 0. A video is removed only
                ' while more than one exists, and an audio only when there are not several videos
                ' but several audios, so the last item of a list is never removed here.
                If prog(prog.currSequence).videos.Length > 1 Then
                    prog(prog.currSequence).removeVideo(prog.currChannel + 1)
                ElseIf prog(prog.currSequence).audios.Length > 1 Then
                    prog(prog.currSequence).removeAudio(prog.currChannel + 1)
                End If
                ' The position goes back to the start because the media it referred to may be
                ' gone.
                sliderTime.Value = 0
            End If
            SaveChangesInUndoChangesArray()
            refreshChannel()
            refreshChannelList()
            ProgramChanged = True
        End If
    End Sub

    '' Manejo de secuencia

    'Seleccionar lunes
    Private Sub cmdMonday_Click(sender As System.Object, e As System.EventArgs) Handles cmdMonday.Click
        ' Choosing the day already shown does nothing, so it neither stops playback nor pushes an
        ' undo entry. Days run from 0 for Monday to 6 for Sunday.
        If prog.currSequence <> 0 Then
            Call CloseMediaPlayer()
            prog.currSequence = 0
            Call sequenceChanged()
            cmdMonday.BorderThickness = New Thickness(3)
        End If
    End Sub

    'Seleccionar martes
    Private Sub cmdTuesday_Click(sender As System.Object, e As System.EventArgs) Handles cmdTuesday.Click
        If prog.currSequence <> 1 Then
            Call CloseMediaPlayer()
            prog.currSequence = 1
            Call sequenceChanged()
            cmdTuesday.BorderThickness = New Thickness(3)
        End If
    End Sub

    'Seleccionar miercoles
    Private Sub cmdWednesday_Click(sender As System.Object, e As System.EventArgs) Handles cmdWednesday.Click
        If prog.currSequence <> 2 Then
            Call CloseMediaPlayer()
            prog.currSequence = 2
            Call sequenceChanged()
            cmdWednesday.BorderThickness = New Thickness(3)
        End If
    End Sub

    'Seleccionar jueves
    Private Sub cmdThursday_Click(sender As System.Object, e As System.EventArgs) Handles cmdThursday.Click
        If prog.currSequence <> 3 Then
            Call CloseMediaPlayer()
            prog.currSequence = 3
            Call sequenceChanged()
            cmdThursday.BorderThickness = New Thickness(3)
        End If
    End Sub

    'Seleccionar viernes
    Private Sub cmdFriday_Click(sender As System.Object, e As System.EventArgs) Handles cmdFriday.Click
        If prog.currSequence <> 4 Then
            Call CloseMediaPlayer()
            prog.currSequence = 4
            Call sequenceChanged()
            cmdFriday.BorderThickness = New Thickness(3)
        End If
    End Sub

    'Seleccionar sábado
    Private Sub cmdSaturday_Click(sender As System.Object, e As System.EventArgs) Handles cmdSaturday.Click
        If prog.currSequence <> 5 Then
            Call CloseMediaPlayer()
            prog.currSequence = 5
            Call sequenceChanged()
            cmdSaturday.BorderThickness = New Thickness(3)
        End If
    End Sub

    'Seleccionar domingo
    Private Sub cmdSunday_Click(sender As System.Object, e As System.EventArgs) Handles cmdSunday.Click
        If prog.currSequence <> 6 Then
            Call CloseMediaPlayer()
            prog.currSequence = 6
            Call sequenceChanged()
            cmdSunday.BorderThickness = New Thickness(3)
        End If
    End Sub

    '' Manejo del gráfico

    Private Sub showChannelHint()
        ' Draws a help box and text over the graph, inset 40 on every side.
        Dim othRect As New Rectangle
        Dim txtInstr As New TextBlock
        ' Below 80 the inset would give the rectangle a negative Width, which WPF rejects. Before
        ' layout ActualWidth is 0, so the hint is skipped then.
        If canvasChannelGraph.ActualWidth > 80 Then
            othRect.Height = canvasChannelGraph.ActualHeight - 80
            othRect.Width = canvasChannelGraph.ActualWidth - 80
            othRect.Stroke = Brushes.LightGray
            othRect.Fill = Brushes.Black
            othRect.SetValue(Canvas.LeftProperty, 40.0)
            othRect.SetValue(Canvas.TopProperty, 40.0)
            canvasChannelGraph.Children.Add(othRect)

            txtInstr.Text = "El canal seleccionado no incluye aún ningun punto. Para añadir uno, haga click dentro del recuadro en la posición deseada."
            txtInstr.Text += " En la parte inferior del recuadro -junto al texto Cursor- aparece como ayuda los valores de tiempo y valor de la posición actual del cursor."
            txtInstr.Foreground = Brushes.White
            txtInstr.Width = 200
            txtInstr.TextWrapping = TextWrapping.Wrap

            txtInstr.SetValue(Canvas.LeftProperty, 50.0)
            txtInstr.SetValue(Canvas.TopProperty, 50.0)
            canvasChannelGraph.Children.Add(txtInstr)
        End If

    End Sub

    'Pasar de RGB a coordenada Y dentro del canvas
    Private Function convertRGBtoY(color As Byte()) As Double
        ' Maps a colour to one of seven bands of equal height, top to bottom. The bands run red to
        ' yellow, yellow to green, green to cyan, cyan to blue and blue to magenta. Band 5 holds
        ' red-dominant colours with B not below G, and band 6 holds greys. Within each band, yPos
        ' from 0 to 255 gives the position.
        Dim intYcolor As Byte
        Dim yPos As Double

        ' Greys go to band 6 with 255 - value, so white sits at the top of the band and black
        ' (0,0,0) at the bottom edge.
        If color(0) = color(1) And color(0) = color(2) Then
            intYcolor = 6
            yPos = (255 - color(0))
        ElseIf color(0) >= color(1) And color(0) > color(2) Then
            If color(1) > color(2) Then 'G>B
                intYcolor = 0
                yPos = color(1)
            Else 'B>G
                intYcolor = 5
                yPos = (255 - color(2))
            End If

            ' Pure reds with G = B = 0 would otherwise fall into band 5 with an offset of 255.
            ' This override pins every such red to the very top.
            If color(1) = 0 And color(2) = 0 Then
                intYcolor = 0 ' Black
                yPos = 0
            End If

        ElseIf color(1) > color(0) And color(1) > color(2) Then
            If color(0) > color(2) Then 'R>B
                intYcolor = 1
                yPos = (255 - color(0))
            Else 'B>R
                intYcolor = 2
                yPos = color(2)
            End If
        Else
            ' Blue-dominant colours land here, and so do G = B > R (cyan) and R = B > G (magenta).
            ' R = G > B is taken above as band 0, so yellow sits at the end of band 0.
            If color(0) > color(1) Then 'R>G
                intYcolor = 4
                yPos = color(0)
            Else 'G>R
                intYcolor = 3
                yPos = (255 - color(1))
            End If
        End If
        ' With ActualHeight 335 each band is 325 / 7 ≈ 46.4 high. (255,255,0) gives band 0 with
        ' offset 255, so y ≈ 51.4, the yellow stop. Grey (128,128,128) gives band 6 with offset
        ' 127, so y ≈ 306.7.
        yPos = (Me.canvasChannelGraph.ActualHeight - 10) / 7 * (intYcolor + yPos / 255) + 5
        Return yPos
    End Function

    ''' <summary>
    ''' Same banding as convertRGBtoY, in Decimal. Only the first three entries are read, so the
    ''' fourth value never moves the point.
    ''' </summary>
    Private Function convertRGBWtoY(color As Decimal()) As Double
        Dim intYcolor As Decimal
        Dim yPos As Decimal

        If color(0) = color(1) And color(0) = color(2) Then
            intYcolor = 6
            yPos = 255 - color(0)
        ElseIf color(0) >= color(1) And color(0) > color(2) Then
            If color(1) > color(2) Then 'G>B
                intYcolor = 0
                yPos = color(1)
            Else 'B>G
                intYcolor = 5
                yPos = 255 - color(2)
            End If

            If color(1) = 0 And color(2) = 0 Then
                intYcolor = 0 ' Black
                yPos = 0
            End If

        ElseIf color(1) > color(0) And color(1) > color(2) Then
            If color(0) > color(2) Then 'R>B
                intYcolor = 1
                yPos = 255 - color(0)
            Else 'B>R
                intYcolor = 2
                yPos = color(2)
            End If
        Else
            If color(0) > color(1) Then 'R>G
                intYcolor = 4
                yPos = color(0)
            Else 'G>R
                intYcolor = 3
                yPos = 255 - color(1)
            End If
        End If
        Return (Me.canvasChannelGraph.ActualHeight - 10) / 7 * (CDbl(intYcolor) + CDbl(yPos) / 255) + 5
    End Function

    ''' <summary>
    ''' Plots a PWM channel as a polyline of percentage points, with a white-to-black scale strip at
    ''' the left edge.
    ''' </summary>
    Private Sub refreshPWMChannel(ByVal TcurrChannel As Integer, LinesColor As Brush)
        Me.canvasChannelGraph.Margin = New Thickness(0, 0, 0, 0)

        Dim otRectangle As New Rectangle
        Dim othGradientBrush As New LinearGradientBrush

        otRectangle.Height = Me.canvasChannelGraph.ActualHeight - 8 '306
        otRectangle.Width = 10
        otRectangle.Stroke = Brushes.LightGray
        otRectangle.Fill = Brushes.Red
        otRectangle.SetValue(Canvas.LeftProperty, 0.0)
        otRectangle.SetValue(Canvas.TopProperty, 4.0)

        othGradientBrush.StartPoint = New Point(0, 0)
        othGradientBrush.EndPoint = New Point(0, 1)
        ' White at the top and black at the bottom, matching y below: value 100 is drawn at the
        ' top with a white dot.
        othGradientBrush.GradientStops.Add(New GradientStop(Black, 1))
        othGradientBrush.GradientStops.Add(New GradientStop(White, 0))

        ''variables nuevas
        Dim vPoints() As cPWMPoint
        Dim othLines() As Line
        Dim othEllipses() As Ellipse
        Dim i As Integer

        Dim valueB As Byte

        '' La primera línea comienza en la esquina inferior izquierda
        Dim last_X As Double = 10
        ' The first segment starts at the bottom-left corner of the plot area, x 10 and y 4 above
        ' the bottom.
        Dim last_Y As Double = Me.canvasChannelGraph.ActualHeight - 4

        Dim x As Double
        Dim y As Double

        ''Añadir punto
        vPoints = Me.prog(prog.currSequence).pwmChannels(TcurrChannel).Points
        ReDim othEllipses(vPoints.Length - 1)
        ' One more line slot than points, for the closing horizontal segment.
        ReDim othLines(vPoints.Length)
        ' Each Value is a percentage. The dot's grey level is Value * 2.55, so 40 gives 102.
        ' Anything above 100 does not fit a Byte and the conversion throws.
        For i = 0 To vPoints.Length - 2
            '' Valores para calcular las coordenadas desde las decima (x=tiempo) y valor RGB (y=valor del color) .Añadido de except
            '' (_punto_a_dibujar_decimas*  ___(_____XActual____)____)    /     ____________Escala_______________
            valueB = (vPoints(i).Value * 2.55)
            ''Antes surgía la excepción de división por cero resager que habia en las 3 funciones de abajo, porque había cortado la varialbe lblSliderEnd.content por la mitad
            If Not mFuncs.str2Tenths(lblSliderEnd.Content) = mFuncs.str2Tenths(lblSliderBegin.Content) Then
                ' The span between the two labels is stretched over the width minus 15. With width
                ' 537 and a 600-tenth span, Decimas 300 gives x = 10 + 300 * 522 / 600 = 271.
                x = 10 + (vPoints(i).Decimas * (Me.canvasChannelGraph.ActualWidth - 15)) / (mFuncs.str2Tenths(lblSliderEnd.Content) - mFuncs.str2Tenths(lblSliderBegin.Content))
            Else
                ' Equal labels would make the span zero, so every point is placed at the left edge
                ' instead of dividing by zero.
                x = 10
            End If
            ' With ActualHeight 335, value 100 gives y = 5, 50 gives 167.5 and 0 gives 330.
            y = (Me.canvasChannelGraph.ActualHeight - 10) * ((100 - vPoints(i).Value) / 100) + 5
            othLines(i) = New Line
            othLines(i).X1 = last_X
            othLines(i).Y1 = last_Y
            othLines(i).X2 = x
            othLines(i).Y2 = y
            othLines(i).Stroke = LinesColor
            Me.canvasChannelGraph.Children.Add(othLines(i))

            othEllipses(i) = New Ellipse
            othEllipses(i).Fill = New SolidColorBrush(Color.FromRgb(valueB, valueB, valueB))
            othEllipses(i).Width = 10
            othEllipses(i).Height = 10
            othEllipses(i).Stroke = Brushes.LightGray
            othEllipses(i).SetValue(Canvas.LeftProperty, x - 5.0)
            othEllipses(i).SetValue(Canvas.TopProperty, y - 5.0)
            Me.canvasChannelGraph.Children.Add(othEllipses(i))

            last_X = x
            last_Y = y

        Next
        If x < Me.canvasChannelGraph.ActualWidth Then
            ''se añade la última línea
            othLines(vPoints.Length - 1) = New Line
            othLines(vPoints.Length - 1).X1 = x
            othLines(vPoints.Length - 1).Y1 = y
            othLines(vPoints.Length - 1).X2 = Me.canvasChannelGraph.ActualWidth - 4
            othLines(vPoints.Length - 1).Y2 = y
            othLines(vPoints.Length - 1).Stroke = LinesColor
            othLines(vPoints.Length - 1).StrokeThickness = 2
            ' After the loop i equals vPoints.Length - 1, so this adds the line just built.
            Me.canvasChannelGraph.Children.Add(othLines(i))
        End If

        otRectangle.Fill = othGradientBrush
        ' Added after the lines and dots, so the scale strip is drawn over anything that reaches
        ' the left edge.
        Me.canvasChannelGraph.Children.Add(otRectangle)
    End Sub

    ''' <summary>
    ''' Same layout as refreshPWMChannel, but the y position and dot colour come from each point's
    ''' RGB value.
    ''' </summary>
    Private Sub refreshRGBChannel(ByVal TcurrChannel As Integer, LinesColor As Brush)
        Me.canvasChannelGraph.Margin = New Thickness(0, 0, 0, 0)

        ' Background temporal para mostrar los valores
        Dim otRectangle As New Rectangle
        Dim othGradientBrush As New LinearGradientBrush

        otRectangle.Height = Me.canvasChannelGraph.ActualHeight - 8 '306
        otRectangle.Width = 10
        otRectangle.Stroke = Brushes.LightGray
        otRectangle.Fill = Brushes.Red
        otRectangle.SetValue(Canvas.LeftProperty, 0.0)
        otRectangle.SetValue(Canvas.TopProperty, 4.0)

        othGradientBrush.StartPoint = New Point(0, 0)
        othGradientBrush.EndPoint = New Point(0, 1)

        ' Stop k / 7 is where band k of convertRGBtoY begins, so a dot's height lines up with its
        ' colour on the strip.
        othGradientBrush.GradientStops.Add(New GradientStop(Colors.Red, 0))
        Dim custom1 As Color = Color.FromRgb(255, 255, 0)
        othGradientBrush.GradientStops.Add(New GradientStop(custom1, 1 / 7)) ' From 255,255,0
        othGradientBrush.GradientStops.Add(New GradientStop(Colors.Green, 2 / 7))
        Dim custom2 As Color = Color.FromRgb(0, 255, 255)
        othGradientBrush.GradientStops.Add(New GradientStop(custom2, 3 / 7)) ' From 0,255,255
        othGradientBrush.GradientStops.Add(New GradientStop(Colors.Blue, 4 / 7))
        Dim custom3 As Color = Color.FromRgb(255, 0, 255)
        othGradientBrush.GradientStops.Add(New GradientStop(custom3, 5 / 7)) ' From 255,0,255
        othGradientBrush.GradientStops.Add(New GradientStop(Colors.White, 6 / 7))
        othGradientBrush.GradientStops.Add(New GradientStop(Colors.Black, 1))

        ''variables nuevas
        Dim vPoints() As cRGBPoint
        Dim othLines() As Line
        Dim othEllipses() As Ellipse

        Dim i As Integer

        Dim coloresRGB(2) As Byte

        '' La primera línea comienza en la esquina inferior izquierda
        Dim last_X As Double = 10
        Dim last_Y As Double = Me.canvasChannelGraph.ActualHeight - 4

        Dim x As Double
        Dim y As Double

        ''Añadir punto
        vPoints = Me.prog(prog.currSequence).rgbChannels(TcurrChannel).Points
        ReDim othEllipses(vPoints.Length - 1)
        ReDim othLines(vPoints.Length)
        For i = 0 To vPoints.Length - 2
            coloresRGB = vPoints(i).Value
            '' Valores para calcular las coordenadas desde las decima (x=tiempo) y valor RGB (y=valor del color)
            '' (_punto_a_dibujar_decimas*        ___(_____XActual____)____)  /     ____________Escala_______________
            ''Antes surgía la excepción de división por cero resager que habia en las 3 funciones de abajo, porque había cortado la varialbe lblSliderEnd.content por la mitad
            If Not mFuncs.str2Tenths(lblSliderEnd.Content) = mFuncs.str2Tenths(lblSliderBegin.Content) Then
                x = 10 + (vPoints(i).Decimas * (Me.canvasChannelGraph.ActualWidth - 15)) / (mFuncs.str2Tenths(lblSliderEnd.Content) - mFuncs.str2Tenths(lblSliderBegin.Content))
            Else
                x = 10
            End If
            ' Byte values keep convertRGBtoY's offsets within 0 to 255, so y stays inside the plot
            ' area.
            y = convertRGBtoY(coloresRGB)
            othLines(i) = New Line
            othLines(i).X1 = last_X
            othLines(i).Y1 = last_Y
            othLines(i).X2 = x
            othLines(i).Y2 = y
            othLines(i).Stroke = LinesColor
            Me.canvasChannelGraph.Children.Add(othLines(i))

            othEllipses(i) = New Ellipse
            othEllipses(i).Fill = New SolidColorBrush(Color.FromRgb(coloresRGB(0), coloresRGB(1), coloresRGB(2)))
            othEllipses(i).Width = 10
            othEllipses(i).Height = 10
            othEllipses(i).Stroke = Brushes.LightGray
            othEllipses(i).SetValue(Canvas.LeftProperty, x - 5.0)
            othEllipses(i).SetValue(Canvas.TopProperty, y - 5.0)
            Me.canvasChannelGraph.Children.Add(othEllipses(i))

            last_X = x
            last_Y = y

        Next
        If x < Me.canvasChannelGraph.ActualWidth Then
            ''se añade la última línea
            othLines(vPoints.Length - 1) = New Line
            othLines(vPoints.Length - 1).X1 = x
            othLines(vPoints.Length - 1).Y1 = y
            othLines(vPoints.Length - 1).X2 = Me.canvasChannelGraph.ActualWidth - 4
            othLines(vPoints.Length - 1).Y2 = y
            othLines(vPoints.Length - 1).Stroke = LinesColor
            othLines(vPoints.Length - 1).StrokeThickness = 2
            ' As in the PWM plot, i is vPoints.Length - 1 here.
            Me.canvasChannelGraph.Children.Add(othLines(i))
        End If

        otRectangle.Fill = othGradientBrush
        Me.canvasChannelGraph.Children.Add(otRectangle)
    End Sub

End Class
