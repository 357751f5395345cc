' Edits the names and per-edge actions of eight input channels in a WPF dialog. Each row has a
' name box, a rising-edge and a falling-edge combo box, and a time picker for each edge.
' SetChannels fills the rows from a cInputChannel array, turning stored tenths of a second into
' hours, minutes and seconds for pickers whose combo is on index 4. The sixteen SelectionChanged
' handlers keep each row consistent: choosing index 4 or 5 on one edge resets the other edge's
' combo to 0 and locks it, and every picker that gets disabled is first reset to 00:00:00. The OK
' button copies every row back into mProg(mProg.currSequence).inChannels through saveChannel, then
' sets DialogResult to True.
Imports System.Windows.Controls
Imports Xceed.Wpf.Toolkit.MessageBox

Public Class dlgInputs

    ''' <summary>
    ''' cmdOk_Click writes into mProg(mProg.currSequence), so SetProgram has to be called
    ''' before OK is clicked.
    ''' </summary>
    Dim mProg As cProgram

    ''' <summary>
    ''' Holds a duration split into whole hours, minutes and seconds; TenthsToTime fills it with any
    ''' leftover tenths dropped, and setChannel turns it into a time of day for a picker.
    ''' </summary>
    Structure TiempoEnHMS
        Dim Horas As Integer
        Dim minutos As Integer
        Dim segundos As Integer
    End Structure

    Private TiempoMAX As TiempoEnHMS

    Private MaxTimeSecuence As Long

    Public Sub setMaxTenth(ByVal Maximum As Long)
        MaxTimeSecuence = Maximum
    End Sub

    ''' <summary>
    ''' Splits a count of tenths of a second by integer division and subtraction, using 36000 tenths
    ''' per hour, 600 per minute and 10 per second. For 37255 tenths, Horas = 37255 \ 36000 = 1,
    ''' leaving 1255; minutos = 1255 \ 600 = 2, leaving 55; segundos = 55 \ 10 = 5. The result is
    ''' 1:02:05 and the last 5 tenths are lost.
    ''' </summary>
    Private Function TenthsToTime(ByVal Tenths As Long)
        Dim Temp As TiempoEnHMS
        ' Tenths is passed ByVal, so subtracting from it here leaves the caller's value unchanged.
        Temp.Horas = Tenths \ (10 * 3600)
        Tenths -= (Temp.Horas * (10 * 3600))
        Temp.minutos = Tenths \ (10 * 60)
        Tenths -= (Temp.minutos * (10 * 60))
        ' Integer division truncates, so any remainder under 10 tenths is discarded; an input of 0
        ' gives 0:00:00.
        Temp.segundos = Tenths \ 10
        Return Temp
    End Function

    ''' <summary>
    ''' Index 0 of Actions and ActivateAtTenth goes to whatever controls arrive as comboRE and tpRE.
    ''' SetChannels passes the rising-edge controls in that slot, so index 0 is the rising edge
    ''' here. That matches the order cmdOk_Click saves in.
    ''' </summary>
    Private Sub setChannel(ByRef tb As TextBox, ByRef comboRE As ComboBox, ByRef comboFE As ComboBox, ByRef tpRE As Xceed.Wpf.Toolkit.TimePicker, ByRef tpFE As Xceed.Wpf.Toolkit.TimePicker, inputData As cInputChannel)

        ' One struct serves both edges; each branch overwrites all three fields before reading
        ' them.
        Dim tempTime As New TiempoEnHMS


        tb.Text = inputData.Name
        ' Assigning SelectedIndex in code raises SelectionChanged whenever the index actually
        ' changes. The row's handlers therefore run here and may reset the other combo and both
        ' pickers.
        comboRE.SelectedIndex = inputData.Actions(0)
        ' The falling edge is set after the rising edge, so a conflicting stored pair ends with
        ' the falling edge kept. With Actions = (4, 4), the first assignment forces comboFE to 0.
        ' This one then sets comboFE to 4, and its handler forces comboRE back to 0.
        comboFE.SelectedIndex = inputData.Actions(1)

        ' Tests the combo rather than Actions(0) because the handlers may have changed it. In the
        ' (4, 4) case comboRE now reads 0, so the stored rising-edge time is not loaded.
        If comboRE.SelectedIndex = 4 Then

            ' Pickers are filled only after both combos are set, because the handlers write
            ' 00:00:00 into pickers as they run and would overwrite an earlier value.
            tempTime = TenthsToTime(inputData.ActivateAtTenth(0))

            ' The date is constant; only hour, minute and second come from the data. A stored time
            ' of 864000 tenths (24 hours) or more, or a negative one, gives fields out of range,
            ' and the DateTime constructor throws ArgumentOutOfRangeException.
            tpRE.Value = New DateTime(2016, 11, 22, tempTime.Horas, tempTime.minutos, tempTime.segundos)

        End If

        ' An edge on index 5 loads no time, because its handler leaves both pickers of the row
        ' cleared and disabled.
        If comboFE.SelectedIndex = 4 Then

            tempTime = TenthsToTime(inputData.ActivateAtTenth(1))

            tpFE.Value = New DateTime(2016, 11, 22, tempTime.Horas, tempTime.minutos, tempTime.segundos)

        End If

    End Sub


    ''' <summary>
    ''' lista needs at least eight channels, and lista(i) fills row i+1. The rising-edge controls go
    ''' into setChannel's comboRE and tpRE parameters.
    ''' </summary>
    Public Sub SetChannels(ByVal lista As cInputChannel())

        ' Each call touches only its own row's controls and handlers, so filling one row does not
        ' disturb another. lista is read here while cmdOk_Click writes to
        ' mProg(mProg.currSequence).inChannels, so edits reach the channels shown only when lista
        ' holds those same channels.
        setChannel(txtBxInput1, comboREInput1, comboFEInput1, tpREInput1, tpFEInput1, lista(0))

        setChannel(txtBxInput2, comboREInput2, comboFEInput2, tpREInput2, tpFEInput2, lista(1))

        setChannel(txtBxInput3, comboREInput3, comboFEInput3, tpREInput3, tpFEInput3, lista(2))

        setChannel(txtBxInput4, comboREInput4, comboFEInput4, tpREInput4, tpFEInput4, lista(3))

        setChannel(txtBxInput5, comboREInput5, comboFEInput5, tpREInput5, tpFEInput5, lista(4))

        setChannel(txtBxInput6, comboREInput6, comboFEInput6, tpREInput6, tpFEInput6, lista(5))

        setChannel(txtBxInput7, comboREInput7, comboFEInput7, tpREInput7, tpFEInput7, lista(6))

        setChannel(txtBxInput8, comboREInput8, comboFEInput8, tpREInput8, tpFEInput8, lista(7))

    End Sub

    ''' <summary>
    ''' Only keeps the reference; nothing is read from Prog until cmdOk_Click runs.
    ''' </summary>
    Public Sub SetProgram(ByVal Prog As cProgram)
        mProg = Prog
    End Sub

    ''' <summary>
    ''' Returns the object stored by SetProgram. The dialog writes into it only in cmdOk_Click, so
    ''' it carries this dialog's edits only after OK.
    ''' </summary>
    Public Function GetProg()
        Return mProg
    End Function

    ''' <summary>
    ''' Rising-edge rules for row 1, mirrored by the falling-edge handlers. Index 4 enables this
    ''' edge's picker and locks the falling edge at 0. Index 5 locks the falling edge at 0 and
    ''' leaves both pickers cleared and disabled. Any other index frees the falling-edge combo
    ''' again.
    ''' </summary>
    Private Sub comboREInput1_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles comboREInput1.SelectionChanged
        If (comboREInput1.SelectedIndex = 4) Then
            tpREInput1.IsEnabled = True
            ' Setting comboFE to 0 runs the falling-edge handler's last branch, which re-enables
            ' comboREInput1 and clears tpFEInput1; the next line then locks comboFE.
            comboFEInput1.SelectedIndex = 0
            comboFEInput1.IsEnabled = False
            ' OK saves this picker's text through str2Tenths even though the edge is unused, so it
            ' is reset to 00:00:00 rather than keeping an older time.
            tpFEInput1.Text = "00:00:00"
            tpFEInput1.IsEnabled = False

        ElseIf (comboREInput1.SelectedIndex = 5) Then
            ' Enabled here and then disabled again below, so index 5 ends with the rising-edge
            ' picker cleared and unusable as well.
            tpREInput1.IsEnabled = True
            comboFEInput1.SelectedIndex = 0
            comboFEInput1.IsEnabled = False
            tpFEInput1.Text = "00:00:00"
            tpFEInput1.IsEnabled = False
            tpREInput1.Text = "00:00:00"
            tpREInput1.IsEnabled = False

        Else
            ' Reached for every index other than 4 or 5, including -1 when nothing is selected.
            tpREInput1.Text = "00:00:00"
            tpREInput1.IsEnabled = False
            comboFEInput1.IsEnabled = True

            ' Re-enables the falling-edge picker only when that edge is itself on index 4;
            ' otherwise the picker stays as it was.
            If comboFEInput1.SelectedIndex = 4 Then
                tpFEInput1.IsEnabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Same rules as row 1, applied to row 2's controls. Every row has its own copy of these
    ''' handlers, so any change to the rules must be repeated in all eight rising-edge and all eight
    ''' falling-edge handlers.
    ''' </summary>
    Private Sub comboREInput2_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles comboREInput2.SelectionChanged

        If (comboREInput2.SelectedIndex = 4) Then
            tpREInput2.IsEnabled = True
            comboFEInput2.SelectedIndex = 0
            comboFEInput2.IsEnabled = False
            tpFEInput2.Text = "00:00:00"
            tpFEInput2.IsEnabled = False

        ElseIf (comboREInput2.SelectedIndex = 5) Then
            tpREInput2.IsEnabled = True
            comboFEInput2.SelectedIndex = 0
            comboFEInput2.IsEnabled = False
            tpFEInput2.Text = "00:00:00"
            tpFEInput2.IsEnabled = False
            tpREInput2.Text = "00:00:00"
            tpREInput2.IsEnabled = False

        Else
            tpREInput2.Text = "00:00:00"
            tpREInput2.IsEnabled = False
            comboFEInput2.IsEnabled = True

            If comboFEInput2.SelectedIndex = 4 Then
                tpFEInput2.IsEnabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Row 3, tied to lista(2) in SetChannels and to inChannels(2) on OK.
    ''' </summary>
    Private Sub comboREInput3_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles comboREInput3.SelectionChanged

        If (comboREInput3.SelectedIndex = 4) Then
            tpREInput3.IsEnabled = True
            comboFEInput3.SelectedIndex = 0
            comboFEInput3.IsEnabled = False
            tpFEInput3.Text = "00:00:00"
            tpFEInput3.IsEnabled = False

        ElseIf (comboREInput3.SelectedIndex = 5) Then
            tpREInput3.IsEnabled = True
            comboFEInput3.SelectedIndex = 0
            comboFEInput3.IsEnabled = False
            tpFEInput3.Text = "00:00:00"
            tpFEInput3.IsEnabled = False
            tpREInput3.Text = "00:00:00"
            tpREInput3.IsEnabled = False

        Else
            tpREInput3.Text = "00:00:00"
            tpREInput3.IsEnabled = False
            comboFEInput3.IsEnabled = True

            If comboFEInput3.SelectedIndex = 4 Then
                tpFEInput3.IsEnabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Row 4, tied to lista(3) and inChannels(3).
    ''' </summary>
    Private Sub comboREInput4_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles comboREInput4.SelectionChanged

        If (comboREInput4.SelectedIndex = 4) Then
            tpREInput4.IsEnabled = True
            comboFEInput4.SelectedIndex = 0
            comboFEInput4.IsEnabled = False
            tpFEInput4.Text = "00:00:00"
            tpFEInput4.IsEnabled = False

        ElseIf (comboREInput4.SelectedIndex = 5) Then
            tpREInput4.IsEnabled = True
            comboFEInput4.SelectedIndex = 0
            comboFEInput4.IsEnabled = False
            tpFEInput4.Text = "00:00:00"
            tpFEInput4.IsEnabled = False
            tpREInput4.Text = "00:00:00"
            tpREInput4.IsEnabled = False

        Else
            tpREInput4.Text = "00:00:00"
            tpREInput4.IsEnabled = False
            comboFEInput4.IsEnabled = True

            If comboFEInput4.SelectedIndex = 4 Then
                tpFEInput4.IsEnabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Row 5, tied to lista(4) and inChannels(4).
    ''' </summary>
    Private Sub comboREInput5_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles comboREInput5.SelectionChanged

        If (comboREInput5.SelectedIndex = 4) Then
            tpREInput5.IsEnabled = True
            comboFEInput5.SelectedIndex = 0
            comboFEInput5.IsEnabled = False
            tpFEInput5.Text = "00:00:00"
            tpFEInput5.IsEnabled = False

        ElseIf (comboREInput5.SelectedIndex = 5) Then
            tpREInput5.IsEnabled = True
            comboFEInput5.SelectedIndex = 0
            comboFEInput5.IsEnabled = False
            tpFEInput5.Text = "00:00:00"
            tpFEInput5.IsEnabled = False
            tpREInput5.Text = "00:00:00"
            tpREInput5.IsEnabled = False

        Else
            tpREInput5.Text = "00:00:00"
            tpREInput5.IsEnabled = False
            comboFEInput5.IsEnabled = True

            If comboFEInput5.SelectedIndex = 4 Then
                tpFEInput5.IsEnabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Row 6, tied to lista(5) and inChannels(5).
    ''' </summary>
    Private Sub comboREInput6_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles comboREInput6.SelectionChanged

        If (comboREInput6.SelectedIndex = 4) Then
            tpREInput6.IsEnabled = True
            comboFEInput6.SelectedIndex = 0
            comboFEInput6.IsEnabled = False
            tpFEInput6.Text = "00:00:00"
            tpFEInput6.IsEnabled = False

        ElseIf (comboREInput6.SelectedIndex = 5) Then
            tpREInput6.IsEnabled = True
            comboFEInput6.SelectedIndex = 0
            comboFEInput6.IsEnabled = False
            tpFEInput6.Text = "00:00:00"
            tpFEInput6.IsEnabled = False
            tpREInput6.Text = "00:00:00"
            tpREInput6.IsEnabled = False

        Else
            tpREInput6.Text = "00:00:00"
            tpREInput6.IsEnabled = False
            comboFEInput6.IsEnabled = True

            If comboFEInput6.SelectedIndex = 4 Then
                tpFEInput6.IsEnabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Row 7, tied to lista(6) and inChannels(6).
    ''' </summary>
    Private Sub comboREInput7_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles comboREInput7.SelectionChanged

        If (comboREInput7.SelectedIndex = 4) Then
            tpREInput7.IsEnabled = True
            comboFEInput7.SelectedIndex = 0
            comboFEInput7.IsEnabled = False
            tpFEInput7.Text = "00:00:00"
            tpFEInput7.IsEnabled = False

        ElseIf (comboREInput7.SelectedIndex = 5) Then
            tpREInput7.IsEnabled = True
            comboFEInput7.SelectedIndex = 0
            comboFEInput7.IsEnabled = False
            tpFEInput7.Text = "00:00:00"
            tpFEInput7.IsEnabled = False
            tpREInput7.Text = "00:00:00"
            tpREInput7.IsEnabled = False

        Else
            tpREInput7.Text = "00:00:00"
            tpREInput7.IsEnabled = False
            comboFEInput7.IsEnabled = True

            If comboFEInput7.SelectedIndex = 4 Then
                tpFEInput7.IsEnabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Row 8, the last row, tied to lista(7) in SetChannels and inChannels(7) on OK.
    ''' </summary>
    Private Sub comboREInput8_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles comboREInput8.SelectionChanged

        If (comboREInput8.SelectedIndex = 4) Then
            tpREInput8.IsEnabled = True
            comboFEInput8.SelectedIndex = 0
            comboFEInput8.IsEnabled = False
            tpFEInput8.Text = "00:00:00"
            tpFEInput8.IsEnabled = False

        ElseIf (comboREInput8.SelectedIndex = 5) Then
            tpREInput8.IsEnabled = True
            comboFEInput8.SelectedIndex = 0
            comboFEInput8.IsEnabled = False
            tpFEInput8.Text = "00:00:00"
            tpFEInput8.IsEnabled = False
            tpREInput8.Text = "00:00:00"
            tpREInput8.IsEnabled = False

        Else
            tpREInput8.Text = "00:00:00"
            tpREInput8.IsEnabled = False
            comboFEInput8.IsEnabled = True

            If comboFEInput8.SelectedIndex = 4 Then
                tpFEInput8.IsEnabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Falling-edge mirror of the row 1 rising-edge handler with the two combos and pickers
    ''' swapped. Whichever edge is set to 4 or 5 last decides which edge stays active.
    ''' </summary>
    Private Sub comboFEdgeInput1_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles comboFEInput1.SelectionChanged

        If (comboFEInput1.SelectedIndex = 4) Then
            tpFEInput1.IsEnabled = True
            ' This reset runs the rising-edge handler's last branch, which clears tpREInput1 and
            ' re-enables comboFEInput1. Control then returns here, and comboREInput1 is locked.
            comboREInput1.SelectedIndex = 0
            comboREInput1.IsEnabled = False
            tpREInput1.Text = "00:00:00"
            tpREInput1.IsEnabled = False

        ElseIf (comboFEInput1.SelectedIndex = 5) Then
            tpFEInput1.IsEnabled = True
            comboREInput1.SelectedIndex = 0
            comboREInput1.IsEnabled = False
            ' For index 5 the falling-edge picker is enabled and then cleared and disabled, so no
            ' picker in the row stays usable.
            tpFEInput1.Text = "00:00:00"
            tpFEInput1.IsEnabled = False
            tpREInput1.Text = "00:00:00"
            tpREInput1.IsEnabled = False

        Else
            ' Also covers switching away from index 4, so OK saves the cleared text rather than a
            ' time entered earlier.
            tpFEInput1.Text = "00:00:00"
            tpFEInput1.IsEnabled = False
            comboREInput1.IsEnabled = True

            ' Brings back the rising-edge picker only when that edge is still on index 4.
            If comboREInput1.SelectedIndex = 4 Then
                tpREInput1.IsEnabled = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Row 2 falling edge, same rules as row 1.
    ''' </summary>
    Private Sub comboFEInput2_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles comboFEInput2.SelectionChanged

        If (comboFEInput2.SelectedIndex = 4) Then
            tpFEInput2.IsEnabled = True
            comboREInput2.SelectedIndex = 0
            comboREInput2.IsEnabled = False
            tpREInput2.Text = "00:00:00"
            tpREInput2.IsEnabled = False

        ElseIf (comboFEInput2.SelectedIndex = 5) Then
            tpFEInput2.IsEnabled = True
            comboREInput2.SelectedIndex = 0
            comboREInput2.IsEnabled = False
            tpFEInput2.Text = "00:00:00"
            tpFEInput2.IsEnabled = False
            tpREInput2.Text = "00:00:00"
            tpREInput2.IsEnabled = False

        Else
            tpFEInput2.Text = "00:00:00"
            tpFEInput2.IsEnabled = False
            comboREInput2.IsEnabled = True

            If comboREInput2.SelectedIndex = 4 Then
                tpREInput2.IsEnabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Row 3 falling edge.
    ''' </summary>
    Private Sub comboFEInput3_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles comboFEInput3.SelectionChanged

        If (comboFEInput3.SelectedIndex = 4) Then
            tpFEInput3.IsEnabled = True
            comboREInput3.SelectedIndex = 0
            comboREInput3.IsEnabled = False
            tpREInput3.Text = "00:00:00"
            tpREInput3.IsEnabled = False

        ElseIf (comboFEInput3.SelectedIndex = 5) Then
            tpFEInput3.IsEnabled = True
            comboREInput3.SelectedIndex = 0
            comboREInput3.IsEnabled = False
            tpFEInput3.Text = "00:00:00"
            tpFEInput3.IsEnabled = False
            tpREInput3.Text = "00:00:00"
            tpREInput3.IsEnabled = False

        Else
            tpFEInput3.Text = "00:00:00"
            tpFEInput3.IsEnabled = False
            comboREInput3.IsEnabled = True

            If comboREInput3.SelectedIndex = 4 Then
                tpREInput3.IsEnabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Row 4 falling edge.
    ''' </summary>
    Private Sub comboFEInput4_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles comboFEInput4.SelectionChanged

        If (comboFEInput4.SelectedIndex = 4) Then
            tpFEInput4.IsEnabled = True
            comboREInput4.SelectedIndex = 0
            comboREInput4.IsEnabled = False
            tpREInput4.Text = "00:00:00"
            tpREInput4.IsEnabled = False

        ElseIf (comboFEInput4.SelectedIndex = 5) Then
            tpFEInput4.IsEnabled = True
            comboREInput4.SelectedIndex = 0
            comboREInput4.IsEnabled = False
            tpFEInput4.Text = "00:00:00"
            tpFEInput4.IsEnabled = False
            tpREInput4.Text = "00:00:00"
            tpREInput4.IsEnabled = False

        Else
            tpFEInput4.Text = "00:00:00"
            tpFEInput4.IsEnabled = False
            comboREInput4.IsEnabled = True

            If comboREInput4.SelectedIndex = 4 Then
                tpREInput4.IsEnabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Row 5 falling edge.
    ''' </summary>
    Private Sub comboFEInput5_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles comboFEInput5.SelectionChanged

        If (comboFEInput5.SelectedIndex = 4) Then
            tpFEInput5.IsEnabled = True
            comboREInput5.SelectedIndex = 0
            comboREInput5.IsEnabled = False
            tpREInput5.Text = "00:00:00"
            tpREInput5.IsEnabled = False

        ElseIf (comboFEInput5.SelectedIndex = 5) Then
            tpFEInput5.IsEnabled = True
            comboREInput5.SelectedIndex = 0
            comboREInput5.IsEnabled = False
            tpFEInput5.Text = "00:00:00"
            tpFEInput5.IsEnabled = False
            tpREInput5.Text = "00:00:00"
            tpREInput5.IsEnabled = False

        Else
            tpFEInput5.Text = "00:00:00"
            tpFEInput5.IsEnabled = False
            comboREInput5.IsEnabled = True

            If comboREInput5.SelectedIndex = 4 Then
                tpREInput5.IsEnabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Row 6 falling edge.
    ''' </summary>
    Private Sub comboFEInput6_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles comboFEInput6.SelectionChanged

        If (comboFEInput6.SelectedIndex = 4) Then
            tpFEInput6.IsEnabled = True
            comboREInput6.SelectedIndex = 0
            comboREInput6.IsEnabled = False
            tpREInput6.Text = "00:00:00"
            tpREInput6.IsEnabled = False

        ElseIf (comboFEInput6.SelectedIndex = 5) Then
            tpFEInput6.IsEnabled = True
            comboREInput6.SelectedIndex = 0
            comboREInput6.IsEnabled = False
            tpFEInput6.Text = "00:00:00"
            tpFEInput6.IsEnabled = False
            tpREInput6.Text = "00:00:00"
            tpREInput6.IsEnabled = False

        Else
            tpFEInput6.Text = "00:00:00"
            tpFEInput6.IsEnabled = False
            comboREInput6.IsEnabled = True

            If comboREInput6.SelectedIndex = 4 Then
                tpREInput6.IsEnabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Row 7 falling edge.
    ''' </summary>
    Private Sub comboFEInput7_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles comboFEInput7.SelectionChanged

        If (comboFEInput7.SelectedIndex = 4) Then
            tpFEInput7.IsEnabled = True
            comboREInput7.SelectedIndex = 0
            comboREInput7.IsEnabled = False
            tpREInput7.Text = "00:00:00"
            tpREInput7.IsEnabled = False

        ElseIf (comboFEInput7.SelectedIndex = 5) Then
            tpFEInput7.IsEnabled = True
            comboREInput7.SelectedIndex = 0
            comboREInput7.IsEnabled = False
            tpFEInput7.Text = "00:00:00"
            tpFEInput7.IsEnabled = False
            tpREInput7.Text = "00:00:00"
            tpREInput7.IsEnabled = False

        Else
            tpFEInput7.Text = "00:00:00"
            tpFEInput7.IsEnabled = False
            comboREInput7.IsEnabled = True

            If comboREInput7.SelectedIndex = 4 Then
                tpREInput7.IsEnabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Row 8 falling edge, the last of the sixteen handlers.
    ''' </summary>
    Private Sub comboFEInput8_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles comboFEInput8.SelectionChanged

        If (comboFEInput8.SelectedIndex = 4) Then
            tpFEInput8.IsEnabled = True
            comboREInput8.SelectedIndex = 0
            comboREInput8.IsEnabled = False
            tpREInput8.Text = "00:00:00"
            tpREInput8.IsEnabled = False

        ElseIf (comboFEInput8.SelectedIndex = 5) Then
            tpFEInput8.IsEnabled = True
            comboREInput8.SelectedIndex = 0
            comboREInput8.IsEnabled = False
            tpFEInput8.Text = "00:00:00"
            tpFEInput8.IsEnabled = False
            tpREInput8.Text = "00:00:00"
            tpREInput8.IsEnabled = False

        Else
            tpFEInput8.Text = "00:00:00"
            tpFEInput8.IsEnabled = False
            comboREInput8.IsEnabled = True

            If comboREInput8.SelectedIndex = 4 Then
                tpREInput8.IsEnabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Writes one row into one channel. cmdOk_Click passes Name, Actions and ActivateAtTenth of
    ''' mProg(mProg.currSequence).inChannels(i) ByRef, for i from 0 to 7, followed by the row's
    ''' text, both combo indices and both picker texts converted by str2Tenths. If Name is a
    ''' property, Visual Basic copies the assigned value back through its setter when the call
    ''' returns. After the eighth row, cmdOk_Click sets DialogResult to True, which closes a window
    ''' shown with ShowDialog.
    ''' </summary>
    Private Sub saveChannel(ByRef channelName As String, ByRef channelActions As Integer(), ByRef channelAtTenth As Long(), nameToStore As String, actionsToStore1 As Integer, actionsToStore2 As Integer, atTenthToStore1 As Long, atTenthToStore2 As Long)
        'Save Data
        channelName = (nameToStore)
        ' Elements are written into the arrays already held by the channel, so each array must
        ' have at least two elements. Actions receives the raw SelectedIndex, which is -1 when a
        ' combo has no selection.
        channelActions(0) = actionsToStore1
        channelActions(1) = actionsToStore2
        ' Both times are stored for every row, including edges not on index 4. For those, the
        ' value comes from whatever text the picker holds, and the handlers reset that text to
        ' 00:00:00 whenever they disable it.
        channelAtTenth(0) = atTenthToStore1
        channelAtTenth(1) = atTenthToStore2

    End Sub

    ' Boton de guardar cambios
    Private Sub cmdOk_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cmdOk.Click
        'Guardando cambios de Entrada 1


        saveChannel(mProg(mProg.currSequence).inChannels(0).Name, mProg(mProg.currSequence).inChannels(0).Actions,
                    mProg(mProg.currSequence).inChannels(0).ActivateAtTenth,
                    txtBxInput1.Text,
                    comboREInput1.SelectedIndex,
                    comboFEInput1.SelectedIndex,
                    str2Tenths(tpREInput1.Text),
                    str2Tenths(tpFEInput1.Text))
        'Guardando cambios de Entrada 2

        saveChannel(mProg(mProg.currSequence).inChannels(1).Name, mProg(mProg.currSequence).inChannels(1).Actions,
                    mProg(mProg.currSequence).inChannels(1).ActivateAtTenth,
                    txtBxInput2.Text,
                    comboREInput2.SelectedIndex,
                    comboFEInput2.SelectedIndex,
                    str2Tenths(tpREInput2.Text),
                    str2Tenths(tpFEInput2.Text))

        'Guardando cambios de Entrada 3
        saveChannel(mProg(mProg.currSequence).inChannels(2).Name, mProg(mProg.currSequence).inChannels(2).Actions,
                    mProg(mProg.currSequence).inChannels(2).ActivateAtTenth,
                    txtBxInput3.Text,
                    comboREInput3.SelectedIndex,
                    comboFEInput3.SelectedIndex,
                    str2Tenths(tpREInput3.Text),
                    str2Tenths(tpFEInput3.Text))

        'Guardando cambios de Entrada 4
        saveChannel(mProg(mProg.currSequence).inChannels(3).Name, mProg(mProg.currSequence).inChannels(3).Actions,
                    mProg(mProg.currSequence).inChannels(3).ActivateAtTenth,
                    txtBxInput4.Text,
                    comboREInput4.SelectedIndex,
                    comboFEInput4.SelectedIndex,
                    str2Tenths(tpREInput4.Text),
                    str2Tenths(tpFEInput4.Text))

        'Guardando cambios de Entrada 5
        saveChannel(mProg(mProg.currSequence).inChannels(4).Name, mProg(mProg.currSequence).inChannels(4).Actions,
                    mProg(mProg.currSequence).inChannels(4).ActivateAtTenth,
                    txtBxInput5.Text,
                    comboREInput5.SelectedIndex,
                    comboFEInput5.SelectedIndex,
                    str2Tenths(tpREInput5.Text),
                    str2Tenths(tpFEInput5.Text))

        'Guardando cambios de Entrada 6
        saveChannel(mProg(mProg.currSequence).inChannels(5).Name, mProg(mProg.currSequence).inChannels(5).Actions,
                    mProg(mProg.currSequence).inChannels(5).ActivateAtTenth,
                    txtBxInput6.Text,
                    comboREInput6.SelectedIndex,
                    comboFEInput6.SelectedIndex,
                    str2Tenths(tpREInput6.Text),
                    str2Tenths(tpFEInput6.Text))

        'Guardando cambios de Entrada 7
        saveChannel(mProg(mProg.currSequence).inChannels(6).Name, mProg(mProg.currSequence).inChannels(6).Actions,
                    mProg(mProg.currSequence).inChannels(6).ActivateAtTenth,
                    txtBxInput7.Text,
                    comboREInput7.SelectedIndex,
                    comboFEInput7.SelectedIndex,
                    str2Tenths(tpREInput7.Text),
                    str2Tenths(tpFEInput7.Text))

        'Guardando cambios de Entrada 8

        saveChannel(mProg(mProg.currSequence).inChannels(7).Name, mProg(mProg.currSequence).inChannels(7).Actions,
            mProg(mProg.currSequence).inChannels(7).ActivateAtTenth,
            txtBxInput8.Text,
            comboREInput8.SelectedIndex,
            comboFEInput8.SelectedIndex,
            str2Tenths(tpREInput8.Text),
            str2Tenths(tpFEInput8.Text))


        'Cierra el formulario de dialogo

        Me.DialogResult = True

    End Sub

End Class
