' Sends single command frames over the class's open TCP connection and waits for a text
' acknowledgement from the device. There are five near-identical methods: DMX color, output state
' and RGB color, plus "NC" variants of the first two that use a longer command text. Each method
' runs a small state machine: 0 builds and writes the frame, 1 reads and checks the reply, 2
' finishes, 3 handles errors, and 4 ends the loop. Frames are the ASCII command text, then the
' payload bytes, then an XOR checksum, padded with trailing zero bytes. All of them share
' tcpClient, networkStream, mIsConnected, ThreadRunning and lang with the rest of the class, and
' each call blocks until its exchange ends.
Imports System.Net.Sockets
Imports System.Text
Imports System.Windows


Partial Public Class TcpComunications

#Region "TCP threads"
    ''' <summary>
    ''' Sends the channel and color as a "*SC_DMX" frame and blocks until "#SC_DMX_OK" arrives or
    ''' the error path runs. state and RetryCounter are Static, so they persist across calls on the
    ''' same instance.
    ''' </summary>
    Private Sub mSendColorDMX(ByVal mChannel As Byte, ByVal color As Byte)
        ' ThreadRunning stays True for the whole exchange, including while the error message box
        ' is open. It is cleared only after the statics are reset.
        ThreadRunning = True
        Static RetryCounter As Int16 = 0

        Dim CheckSum, tmpByte As Byte
        Dim i, n As Integer


        ' state is declared As Object, so the While test and the Select compare it with numbers
        ' through late binding.
        Static state As Object = 0
        ' n counts failed writes within this call. A resend does not reset it, so write failures
        ' from different resend rounds add up toward the limit of 10.
        n = 0
        While state < 4
            Select Case state
                Case 0 'send..
                    ' If the client is not connected, no write is tried and the exchange goes
                    ' straight to the error state.
                    If tcpClient.Connected Then
                        Dim data As Byte() = New Byte(10) {}
                        ' GetBytes returns the 7 bytes of the command text and replaces the array
                        ' made on the line above. ReDim Preserve then grows it to 12 bytes
                        ' (indexes 0 to 11) and zero-fills the new ones.
                        data = System.Text.Encoding.ASCII.GetBytes("*SC_DMX")
                        ReDim Preserve data(11)
                        ' Frame layout: 0-6 command text, 7 channel, 8 color, 9 checksum, 10-11
                        ' zero padding. All 12 bytes are sent.
                        data(7) = mChannel
                        data(8) = color
                        ' The loop XORs bytes 0 through 9. Byte 9 is still zero at that point, so
                        ' the checksum covers the text, channel and color. Example: if the text
                        ' bytes XOR to K, channel 5 with color 3 gives K Xor 5 Xor 3 = K Xor 6.
                        tmpByte = data(0)
                        For i = 1 To data.Length - 3
                            CheckSum = tmpByte Xor data(i)
                            tmpByte = CheckSum
                        Next i
                        data(9) = CheckSum
                        Try
                            ' state moves to 1 only after Write returns without an exception.
                            networkStream.Write(data, 0, data.Length)
                            state = 1
                        Catch ex As Exception
                            ' A failed write leaves state at 0, so the write is tried again at once.
                            ' The tenth failure goes to the error state.
                            n = n + 1
                            If n = 10 Then
                                Console.WriteLine(ex)
                                state = 3
                            End If
                        End Try
                    Else
                        state = 3
                    End If
                Case 1 'receive...
                    ' VB sizes arrays by their upper bound, so this buffer holds ReceiveBufferSize
                    ' + 1 bytes. The single Read below fills at most ReceiveBufferSize of them,
                    ' and the rest stay zero.
                    Dim data2 As Byte() = New Byte(tcpClient.ReceiveBufferSize) {}
                    Try
                        networkStream.Read(data2, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        ' Exit Select leaves this case with state set to 3, so the next loop pass
                        ' runs the error case. A failed read is not retried.
                        state = 3
                        Exit Select
                    End Try
                    Dim str As [String] = Encoding.ASCII.GetString(data2)
                    ' Only the first 10 characters of the buffer are compared, so anything the
                    ' device sends after the acknowledgement text is ignored.
                    If str.Substring(0, 10).Equals("#SC_DMX_OK") Then
                        state = 2
                    Else
                        ' A wrong reply resends the whole frame. RetryCounter values 0, 1 and 2
                        ' each allow one resend, so at most four frames go out. The fourth wrong
                        ' reply leads to the error state.
                        If RetryCounter < 3 Then
                            RetryCounter = RetryCounter + 1
                            state = 0
                        Else
                            RetryCounter = 0
                            state = 3
                        End If
                    End If
                Case 2 'sent succesfully / finish
                    state = 4
                Case 3 'error
                    ' The error path clears mIsConnected, closes networkStream and shows a
                    ' localized warning. MessageBox.Show blocks this call until the user dismisses
                    ' it, so ThreadRunning stays True meanwhile.
                    mIsConnected = False
                    state = 4
                    ' Close can throw here; the exception is only logged, so the warning is still
                    ' shown.
                    Try
                        networkStream.Close()
                    Catch
                        Console.WriteLine("networkstream already closed")
                    End Try
                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") & vbCrLf & lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Case 4 'stop
            End Select
        End While
        ' Resets both statics. Without this state would stay 4 and every later call would skip the
        ' loop.
        state = 0
        RetryCounter = 0
        ThreadRunning = False
    End Sub

    ''' <summary>
    ''' Same exchange as mSendColorDMX, but with the 9-byte text "*SCNC_DMX" and the reply
    ''' "#SCNC_DMX_OK". Every payload offset moves up by two.
    ''' </summary>
    Private Sub mSendColorDMX_NC(ByVal mChannel As Byte, ByVal color As Byte)
        ThreadRunning = True
        Static RetryCounter As Int16 = 0

        Dim CheckSum, tmpByte As Byte
        Dim i, n As Integer


        Static state As Object = 0
        n = 0
        While state < 4
            Select Case state
                Case 0 'send..
                    If tcpClient.Connected Then
                        Dim data As Byte() = New Byte(12) {}
                        ' After ReDim the frame is 14 bytes: 0-8 text, 9 channel, 10 color, 11
                        ' checksum, 12-13 zero padding.
                        data = System.Text.Encoding.ASCII.GetBytes("*SCNC_DMX")
                        ReDim Preserve data(13)
                        data(9) = mChannel
                        data(10) = color
                        tmpByte = data(0)
                        ' i runs from 1 to 11. Byte 11 is still zero when it is XORed in, so the
                        ' checksum covers bytes 0 to 10.
                        For i = 1 To data.Length - 3
                            CheckSum = tmpByte Xor data(i)
                            tmpByte = CheckSum
                        Next i
                        data(11) = CheckSum
                        Try
                            networkStream.Write(data, 0, data.Length)
                            state = 1
                        Catch ex As Exception
                            ' Write failures are counted per call as in mSendColorDMX; the tenth
                            ' one ends in the error state.
                            n = n + 1
                            If n = 10 Then
                                Console.WriteLine(ex)
                                state = 3
                            End If
                        End Try
                    Else
                        state = 3
                    End If
                Case 1 'receive...
                    Dim data2 As Byte() = New Byte(tcpClient.ReceiveBufferSize) {}
                    Try
                        networkStream.Read(data2, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        state = 3
                        Exit Select
                    End Try
                    Dim str As [String] = Encoding.ASCII.GetString(data2)
                    ' The acknowledgement here is 12 characters, so the compared prefix is 12
                    ' instead of 10.
                    If str.Substring(0, 12).Equals("#SCNC_DMX_OK") Then
                        state = 2
                    Else
                        ' Same limit as the other methods: up to three resends after a wrong
                        ' reply, then the error state.
                        If RetryCounter < 3 Then
                            RetryCounter = RetryCounter + 1
                            state = 0
                        Else
                            RetryCounter = 0
                            state = 3
                        End If
                    End If
                Case 2 'sent succesfully / finish
                    state = 4
                Case 3 'error
                    ' On error the connection flag is cleared, the stream is closed and the same
                    ' localized warning is shown as in the DMX method.
                    mIsConnected = False

                    state = 4
                    Try
                        networkStream.Close()
                    Catch
                        Console.WriteLine("networkstream already closed")
                    End Try
                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") & vbCrLf & lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Case 4 'stop
            End Select
        End While
        ' Both statics are reset so the next call starts at state 0 with no retries counted.
        state = 0
        RetryCounter = 0
        ThreadRunning = False
    End Sub
    ''' <summary>
    ''' Same 12-byte frame layout and reply handling as mSendColorDMX, using the text "*SC_OUT". The
    ''' second argument goes in the position after the channel.
    ''' </summary>
    Private Sub mSendStateOUT(ByVal mChannel As Byte, ByVal color As Byte)
        ThreadRunning = True
        Static RetryCounter As Int16 = 0

        Dim CheckSum, tmpByte As Byte
        ' n gets no explicit reset here, but as a non-static local it starts at 0 on each call.
        Dim i As Integer, n As Integer


        Static state As Object = 0
        While state < 4
            Select Case state
                Case 0 'send..
                    If tcpClient.Connected Then
                        Dim data As Byte() = New Byte(10) {}
                        data = System.Text.Encoding.ASCII.GetBytes("*SC_OUT")
                        ReDim Preserve data(11)
                        ' Layout: 0-6 "*SC_OUT", 7 channel, 8 second argument, 9 checksum over
                        ' bytes 0-8, 10-11 zero.
                        data(7) = mChannel
                        data(8) = color
                        tmpByte = data(0)
                        For i = 1 To data.Length - 3
                            CheckSum = tmpByte Xor data(i)
                            tmpByte = CheckSum
                        Next i
                        data(9) = CheckSum
                        Try
                            networkStream.Write(data, 0, data.Length)
                            state = 1
                        Catch ex As Exception
                            n = n + 1
                            If n = 10 Then
                                Console.WriteLine(ex)
                                state = 3
                            End If
                        End Try
                    Else
                        state = 3
                    End If
                Case 1 'receive...
                    Dim data2 As Byte() = New Byte(tcpClient.ReceiveBufferSize) {}
                    Try
                        ' A read exception goes straight to the error state; only a wrong reply
                        ' text leads to a resend.
                        networkStream.Read(data2, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        state = 3
                        Exit Select
                    End Try
                    Dim str As [String] = Encoding.ASCII.GetString(data2)
                    ' "#SC_OUT_OK" is exactly 10 characters long, matching the compared prefix
                    ' length.
                    If str.Substring(0, 10).Equals("#SC_OUT_OK") Then
                        state = 2
                    Else
                        If RetryCounter < 3 Then
                            RetryCounter = RetryCounter + 1
                            state = 0
                        Else
                            RetryCounter = 0
                            state = 3
                        End If
                    End If
                Case 2 'sent succesfully / finish
                    state = 4
                Case 3 'error
                    ' The error handling is identical to the other methods: the flag is cleared,
                    ' the stream is closed and the warning box blocks.
                    mIsConnected = False
                    state = 4
                    Try
                        networkStream.Close()
                    Catch
                        Console.WriteLine("networkstream already closed")
                    End Try
                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") & vbCrLf & lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Case 4 'stop
            End Select
        End While
        ' Resetting here keeps the static state from staying at 4; otherwise later calls would
        ' skip the loop entirely.
        state = 0
        RetryCounter = 0
        ThreadRunning = False
    End Sub
    ''' <summary>
    ''' NC variant of mSendStateOUT: a 14-byte "*SCNC_OUT" frame with the channel at 9, the second
    ''' argument at 10 and the checksum at 11, acknowledged by "#SCNC_OUT_OK".
    ''' </summary>
    Private Sub mSendStateOUT_NC(ByVal mChannel As Byte, ByVal color As Byte)
        ThreadRunning = True
        Static RetryCounter As Int16 = 0

        Dim CheckSum, tmpByte As Byte
        Dim i, n As Integer


        Static state As Object = 0
        n = 0
        While state < 4
            Select Case state
                Case 0 'send..
                    If tcpClient.Connected Then
                        Dim data As Byte() = New Byte(12) {}
                        data = System.Text.Encoding.ASCII.GetBytes("*SCNC_OUT")
                        ReDim Preserve data(13)
                        data(9) = mChannel
                        data(10) = color
                        tmpByte = data(0)
                        ' i runs from 1 to 11. The zero at byte 11 leaves the XOR unchanged, so
                        ' the checksum covers the text and both payload bytes.
                        For i = 1 To data.Length - 3
                            CheckSum = tmpByte Xor data(i)
                            tmpByte = CheckSum
                        Next i
                        data(11) = CheckSum
                        Try
                            networkStream.Write(data, 0, data.Length)
                            state = 1
                        Catch ex As Exception
                            n = n + 1
                            If n = 10 Then
                                Console.WriteLine(ex)
                                state = 3
                            End If
                        End Try
                    Else
                        state = 3
                    End If
                Case 1 'receive...
                    Dim data2 As Byte() = New Byte(tcpClient.ReceiveBufferSize) {}
                    Try
                        networkStream.Read(data2, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        state = 3
                        Exit Select
                    End Try
                    Dim str As [String] = Encoding.ASCII.GetString(data2)
                    ' A 12-character prefix is compared, matching the length of "#SCNC_OUT_OK".
                    If str.Substring(0, 12).Equals("#SCNC_OUT_OK") Then
                        state = 2
                    Else
                        If RetryCounter < 3 Then
                            RetryCounter = RetryCounter + 1
                            state = 0
                        Else
                            RetryCounter = 0
                            state = 3
                        End If
                    End If
                Case 2 'sent succesfully / finish
                    state = 4
                Case 3 'error
                    mIsConnected = False
                    state = 4
                    Try
                        networkStream.Close()
                    Catch
                        Console.WriteLine("networkstream already closed")
                    End Try
                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") & vbCrLf & lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Case 4 'stop
            End Select
        End While
        ' Both statics are reset before ThreadRunning is cleared, so a caller that sees False can
        ' start a fresh exchange.
        state = 0
        RetryCounter = 0
        ThreadRunning = False
    End Sub
    ''' <summary>
    ''' Sends the channel plus red, green and blue bytes as one "*SC_RGB" frame. It uses the same
    ''' state machine, write limit and resend limit as mSendColorDMX.
    ''' </summary>
    Private Sub mSendColorRGB(ByVal mChannel As Byte, ByVal colorR As Byte, ByVal colorG As Byte, ByVal colorB As Byte)
        ThreadRunning = True
        Static RetryCounter As Int16 = 0

        Dim CheckSum, tmpByte As Byte
        Dim i As Integer, n As Integer


        Static state As Object = 0
        n = 0
        While state < 4
            Select Case state
                Case 0 'send..
                    If tcpClient.Connected Then
                        ' The 7-byte text is grown to 13 bytes: 0-6 text, 7 channel, 8-10 red,
                        ' green and blue, 11 checksum, 12 zero padding.
                        Dim data As Byte() = System.Text.Encoding.ASCII.GetBytes("*SC_RGB")
                        ReDim Preserve data(12)
                        data(7) = mChannel
                        data(8) = colorR
                        data(9) = colorG
                        data(10) = colorB
                        tmpByte = data(0)
                        ' i runs from 1 to 10, so all three color bytes enter the XOR. For
                        ' example, channel 2 with R=1, G=1 and B=0 adds 2 Xor 1 Xor 1 Xor 0 = 2 to
                        ' the XOR of the text bytes.
                        For i = 1 To data.Length - 3
                            CheckSum = tmpByte Xor data(i)
                            tmpByte = CheckSum
                        Next i
                        data(11) = CheckSum
                        Try
                            networkStream.Write(data, 0, data.Length)
                            state = 1
                        Catch ex As Exception
                            ' A failed write leaves state at 0 and retries at once. The tenth
                            ' failure in this call is logged and goes to the error state.
                            n = n + 1
                            If n = 10 Then
                                Console.WriteLine(ex)
                                state = 3
                            End If
                        End Try
                    Else
                        state = 3
                    End If
                Case 1 'receive...
                    Dim data2 As Byte() = New Byte(tcpClient.ReceiveBufferSize) {}
                    Try
                        networkStream.Read(data2, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        state = 3
                        Exit Select
                    End Try
                    Dim str As [String] = Encoding.ASCII.GetString(data2)
                    ' The acknowledgement "#SC_RGB_OK" is 10 characters long, so the first 10
                    ' characters of the buffer are compared.
                    If str.Substring(0, 10).Equals("#SC_RGB_OK") Then
                        state = 2
                    Else
                        If RetryCounter < 3 Then
                            RetryCounter = RetryCounter + 1
                            state = 0
                        Else
                            RetryCounter = 0
                            state = 3
                        End If
                    End If
                Case 2 'sent succesfully / finish
                    state = 4
                Case 3 'error
                    ' On error mIsConnected is cleared, the stream is closed with any exception
                    ' ignored, and the localized warning blocks until it is dismissed.
                    mIsConnected = False
                    state = 4
                    Try
                        networkStream.Close()
                    Catch
                        Console.WriteLine("networkstream already closed")
                    End Try
                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") & vbCrLf & lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Case 4 'stop
            End Select
        End While
        ' state and RetryCounter are reset after every exchange, whether it succeeded or failed.
        state = 0
        RetryCounter = 0
        ThreadRunning = False
    End Sub
#End Region
End Class
