' Advances a playback time slider in tenth-of-second steps on each new tenth, either copying the
' media position or adding one; at the slider's maximum it invokes the pause handler.
Imports CSCore
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Threading
Imports System.Data.SQLite

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Tenth-of-a-second digit of the clock, from 0 to 9; the previous digit is kept to detect a
    ''' change.
    ''' </summary>
    Dim DecimaActual As Integer
    Dim DecimaAnterior As Integer

#Region "UI EVENTS"

    Private Sub ActualizarSlider()
        DecimaActual = DateTime.Now.Millisecond \ 100

        If ValorSlider < sliderTime.Maximum Then
            ' Acting only when the digit changes limits updates to one per tenth, however often
            ' this runs.
            If DecimaAnterior <> DecimaActual Then
                If prog(prog.currSequence).videos.Length > 1 Then
                    If sliderTime.Value < prog(prog.currSequence).videos(0).Duration Then
                        ' Integer division turns milliseconds into tenths: 12,345 ms gives 123.
                        mainWindow.sliderTime.Value = (mediaFrame.Position.TotalMilliseconds \ (100))
                    Else
                        ' Past the first video's duration, the slider advances by counting.
                        mainWindow.sliderTime.Value += 1
                    End If
                ElseIf prog(prog.currSequence).audios.Length > 1 Then
                    If sliderTime.Value < prog(prog.currSequence).audios(0).Duration Then
                        mainWindow.sliderTime.Value = (mediaFrame.Position.TotalMilliseconds \ (100))
                    Else
                        mainWindow.sliderTime.Value += 1
                    End If
                Else
                    mainWindow.sliderTime.Value += 1
                End If
                DecimaAnterior = DecimaActual
            End If
        Else
            ' At the end, the pause-button handler runs as if clicked, stopping playback.
            cmdMediaPause_Click(cmdMediaPause, New RoutedEventArgs)
        End If

    End Sub
#End Region

End Class
