' Handles pointer and keyboard input for the main window's channel list and channel graph. Stylus
' positions on the list canvas become channel row indexes, with rows starting 35 units down and
' each mChannelHeight tall. These indexes select a channel in prog, toggle a channel's PrintEnable
' flag when released near the time slider, or open media editing from the top strip. Mouse wheel
' zoom moves sliderZoom, left Ctrl with Z or Y runs undo or redo, and window initialization
' applies the language before the UI text is refreshed.
#Region "Imports"

Imports System.Runtime.InteropServices

#If CONFIG = "Debug_X86" Then
#ElseIf CONFIG = "Debug_X64" Then
#ElseIf CONFIG = "Release_X86" Then
Imports System.Windows.Forms
Imports uPDI
#ElseIf CONFIG = "Release_X64" Then
Imports System.Windows.Forms
#End If

#End Region ' Imports

Partial Public Class MainWindow

#Region "Channel List"
    ''' <summary>
    ''' Stylus released on the Channel List
    ''' </summary>
    Private Sub canvasChannelList_StylusUp(sender As Object, e As System.Windows.Input.StylusEventArgs) Handles canvasChannelList.StylusUp

        Dim newChValue As Integer
        Dim pwmVal As Integer = 0
        Dim rgbVal As Integer = 0
        Dim rgbwVal As Integer = 0
        Dim ch As Integer = 0
        ' Row index from the vertical position: with mChannelHeight 20, Y = 95 gives Floor(60 /
        ' 20) = 3, and any Y above 35 gives a negative index.
        newChValue = Math.Floor((e.GetPosition(canvasChannelList).Y - 35) / mChannelHeight)

        If (newChValue < 0) Then
            ' -1 marks a miss and is copied into prog.currChannel at the end, so a release outside
            ' the rows clears the selection.
            newChValue = -1
        Else
            If newChValue > prog(prog.currSequence).getTotalChannels() - 1 Then
                newChValue = -1
            Else
                ' The strip above Y 28 exists when the sequence has two video or two audio
                ' entries; it is not selected here, because StylusButtonUp opens media editing for
                ' it.
                If Math.Floor(e.GetPosition(canvasChannelList).Y) < 28 And (prog(prog.currSequence).videos.Length = 2 Or prog(prog.currSequence).audios.Length = 2) Then
                Else
                    newChValue = Math.Floor((e.GetPosition(canvasChannelList).Y - 35) / mChannelHeight)

                    If (newChValue < 0) Then
                        newChValue = 0
                    Else
                        If (newChValue > prog(prog.currSequence).getTotalChannels() - 1) Then
                            newChValue = 0
                        Else
                            prog.currChannel = newChValue
                        End If
                    End If
                End If
            End If
        End If
        ' In the -1 case prog.currChannel still holds the earlier selection at this point, so the
        ' toggle below tests that channel.
        If prog.currChannel >= 0 Then
            ' determine the channel type
            Dim type As Integer = prog(prog.currSequence).getChannelType(prog.currChannel)

            pwmVal = prog.currChannel
            ' The global index is turned into a per-type index by subtracting each preceding
            ' array's Length minus one. With pwmChannels.Length 4 and rgbChannels.Length 3, global
            ' 5 gives rgbVal 5 - 3 = 2 and rgbwVal 2 - 2 = 0. Only the value matching the channel
            ' type is used.
            rgbVal = prog.currChannel - (prog(prog.currSequence).pwmChannels.Length - 1)
            rgbwVal = rgbVal - (prog(prog.currSequence).rgbChannels.Length - 1)
            ch = rgbwVal - (prog(prog.currSequence).rgbwChannels.Length - 1)
            ' Types 0 to 3 select the pwm, rgb, rgbw and out channel arrays in that order.
            If type = 0 Then
                ' The toggle fires only when the floored X lies strictly between 11 units left and
                ' 9 units right of the time slider's left margin.
                If Math.Floor(e.GetPosition(canvasChannelList).X) > sliderTime.Margin.Left - 11 And Math.Floor(e.GetPosition(canvasChannelList).X) < sliderTime.Margin.Left + 9 Then
                    ' PrintEnable is flipped, then the new state is recorded for undo.
                    If prog(prog.currSequence).pwmChannels(pwmVal).PrintEnable = False Then
                        prog(prog.currSequence).pwmChannels(pwmVal).PrintEnable = True
                    Else
                        prog(prog.currSequence).pwmChannels(pwmVal).PrintEnable = False
                    End If
                    SaveChangesInUndoChangesArray()
                End If
            ElseIf type = 1 Then
                If Math.Floor(e.GetPosition(canvasChannelList).X) > sliderTime.Margin.Left - 11 And Math.Floor(e.GetPosition(canvasChannelList).X) < sliderTime.Margin.Left + 9 Then
                    If prog(prog.currSequence).rgbChannels(rgbVal).PrintEnable = False Then
                        prog(prog.currSequence).rgbChannels(rgbVal).PrintEnable = True
                    Else
                        prog(prog.currSequence).rgbChannels(rgbVal).PrintEnable = False
                    End If
                    SaveChangesInUndoChangesArray()
                End If
            ElseIf type = 2 Then
                If Math.Floor(e.GetPosition(canvasChannelList).X) > sliderTime.Margin.Left - 11 And Math.Floor(e.GetPosition(canvasChannelList).X) < sliderTime.Margin.Left + 9 Then
                    If prog(prog.currSequence).rgbwChannels(rgbwVal).PrintEnable = False Then
                        prog(prog.currSequence).rgbwChannels(rgbwVal).PrintEnable = True
                    Else
                        prog(prog.currSequence).rgbwChannels(rgbwVal).PrintEnable = False
                    End If
                    SaveChangesInUndoChangesArray()
                End If
            ElseIf type = 3 Then
                If Math.Floor(e.GetPosition(canvasChannelList).X) > sliderTime.Margin.Left - 11 And Math.Floor(e.GetPosition(canvasChannelList).X) < sliderTime.Margin.Left + 9 Then
                    If prog(prog.currSequence).outChannels(ch).PrintEnable = False Then
                        prog(prog.currSequence).outChannels(ch).PrintEnable = True
                    Else
                        prog(prog.currSequence).outChannels(ch).PrintEnable = False
                    End If
                    SaveChangesInUndoChangesArray()
                End If
            End If

        End If
        ' The selection is applied only after the toggle, then the channel view and list are
        ' redrawn from it.
        prog.currChannel = newChValue
        refreshChannel()
        refreshChannelList()
    End Sub

    ''' <summary>
    ''' StylusButtonUp, One click on User Window
    ''' </summary>
    Private Sub canvasChannelList_StylusButtonUp(sender As Object, e As System.Windows.Input.StylusButtonEventArgs) Handles canvasChannelList.StylusButtonUp
        Dim newChValue As Integer
        ' The media strip is checked first and exits before any row arithmetic.
        If e.GetPosition(canvasChannelList).Y < 28 And (prog(prog.currSequence).videos.Length = 2 Or prog(prog.currSequence).audios.Length = 2) Then
            cmdModifyMEIDA()
            Exit Sub
        End If

        ' Same row formula as the stylus release on the list.
        newChValue = Math.Floor((e.GetPosition(canvasChannelList).Y - 35) / mChannelHeight)

        If (newChValue < 0) Then
            newChValue = 0
        Else
            If (newChValue > prog(prog.currSequence).getTotalChannels() - 1) Then
                newChValue = 0
            Else
                ' Only an in-range row changes the selection; the caption shows the raw position
                ' and index, then ChannelList_Modify acts on the new channel.
                prog.currChannel = newChValue
                lblChannelCaption.Content = e.GetPosition(canvasChannelList).ToString + "::" + prog.currChannel.ToString()
                ChannelList_Modify()
            End If
        End If
    End Sub

    ''' <summary>Mouse wheel
    ''' Zoom In / Zoom Out
    ''' </summary>
    Private Sub canvasChannelGraph_MouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs) Handles canvasChannelGraph.MouseWheel
        ' Each wheel event moves the zoom by one step whatever the delta size. It goes through
        ' sliderZoom and stays within 0 to MAX_ZOOM as read from ZoomValue.
        If e.Delta > 0 Then
            If ZoomValue < MAX_ZOOM Then
                sliderZoom.Value += 1
            End If
        Else
            If ZoomValue > 0 Then
                sliderZoom.Value -= 1
            End If
        End If
    End Sub
#End Region

#Region ""
    Private Sub valChangedSliderZoom(sender As Object, e As EventArgs) Handles sliderZoom.ValueChanged

    End Sub
#End Region

#Region "Shortcuts"
    Private Sub mainWindow_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Only left Ctrl is tracked, so right Ctrl does not enable the shortcuts.
        If System.Windows.Input.Key.LeftCtrl = e.Key Then    'Control Left
            ctrlKeyIsDown = True
        ElseIf System.Windows.Input.Key.Z = e.Key And ctrlKeyIsDown Then
            undoCmd()
        ElseIf System.Windows.Input.Key.Y = e.Key And ctrlKeyIsDown Then
            redoCmd()
        End If
    End Sub

    Private Sub mainWindow_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        If System.Windows.Input.Key.LeftCtrl = e.Key Then    'Control Left
            ' Releasing left Ctrl clears the flag so plain Z or Y no longer trigger undo or redo.
            ctrlKeyIsDown = False
        End If
    End Sub
#End Region

#Region "Language"
    Private Sub mainWindow_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        ' The language is switched before updateLangUI so the refreshed UI text comes from the new
        ' language.
        lang.changeLanguage()
        updateLangUI()
    End Sub
#End Region

End Class
