' Sends one command frame over the open TCP stream and waits for its acknowledgement, either for
' an RGB or RGBW colour on a channel or for a 24-bit tenth value. Each method builds an ASCII
' command prefix, appends payload bytes and an XOR checksum, writes the frame, then reads one
' reply and checks it against the command's "_OK" echo. All five share tcpClient, networkStream,
' mIsConnected, ThreadRunning and lang with the rest of the class. A live connection is assumed on
' entry. On a lost connection, repeated write errors or too many bad replies, the method closes
' the stream, clears mIsConnected and shows a localized warning.
Imports System.Net.Sockets
Imports System.Text
Imports System.Windows

Partial Public Class TcpComunications

#Region "Send Color"

    ''' <summary>
    ''' Sends the command "*SCNC_RGB" with a channel and three colour bytes, then waits for
    ''' "#SCNC_RGB_OK". States: 0 sends, 1 reads and checks the reply, 2 is success, 3 is the
    ''' failure cleanup, and 4 ends the loop.
    ''' </summary>
    Private Sub mSendColorRGB_NC(ByVal mChannel As Byte, ByVal colorR As Byte, ByVal colorG As Byte, ByVal colorB As Byte)
        ThreadRunning = True
        ' Static locals keep their values between calls to this method, so both of these must be
        ' reset on every exit (see the end of the method).
        Static RetryCounter As Short = 0
        Static stateConnection = 0
        ' Counts write exceptions over the whole call. It is not reset when a bad reply sends the
        ' loop back to state 0.
        Dim retryCount As Integer = 0

        While (stateConnection < 4)
            Select Case stateConnection
                Case 0
                    ' If the socket is already down, nothing is sent and the method goes straight
                    ' to the failure path, including the message box.
                    If (tcpClient.Connected) Then
                        ' Send Data
                        Dim myByteArray As Byte() = Encoding.ASCII.GetBytes("*SCNC_RGB")
                        ' The 9-byte prefix fills indexes 0..8, and ReDim Preserve extends it to
                        ' 15 bytes (0..14): channel at 9, R/G/B at 10..12, checksum at 13. Index
                        ' 14 stays zero as a trailing byte.
                        ReDim Preserve myByteArray(14)
                        myByteArray(9) = mChannel
                        myByteArray(10) = colorR
                        myByteArray(11) = colorG
                        myByteArray(12) = colorB

                        ' XOR all bytes for checksum
                        Dim bytXOR As Byte
                        Dim XOR_intermediate As Byte = myByteArray(0)
                        ' Length - 3 = 12, so the XOR covers bytes 0..12, which is the prefix plus
                        ' the payload. The checksum slot and the trailing zero are left out.
                        For c As Integer = 1 To myByteArray.Length - 3
                            bytXOR = XOR_intermediate Xor myByteArray(c)
                            XOR_intermediate = bytXOR
                        Next
                        ' The checksum slot is just before the last byte, so a receiver can XOR
                        ' everything ahead of it and compare.
                        myByteArray(13) = bytXOR

                        Try
                            ' Transmit
                            networkStream.Write(myByteArray, 0, myByteArray.Length)
                            stateConnection = 1
                        Catch ex As Exception
                            ' On a write exception the state stays 0, so the While loop retries
                            ' the write at once. The tenth consecutive failure within this call
                            ' takes the failure path.
                            retryCount += 1
                            If retryCount = 10 Then
                                Console.WriteLine(ex)
                                stateConnection = 3
                            End If
                        End Try
                    Else
                        stateConnection = 3
                    End If

                Case 1
                    ' VB array bounds are inclusive, so this buffer is ReceiveBufferSize + 1
                    ' bytes, and the Read below leaves at least the last byte zero.
                    Dim tmpBytes As Byte() = New Byte(tcpClient.ReceiveBufferSize) {}

                    Try
                        ' Only one Read is made, so only what arrives in that read is checked. If
                        ' the peer has closed and nothing is read, the buffer stays all zeros, the
                        ' prefix check fails, and that counts as a bad reply.
                        networkStream.Read(tmpBytes, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        stateConnection = 3
                        Exit Select
                    End Try

                    ' The whole buffer is decoded, unused bytes included, so the string is as long
                    ' as the buffer. Substring(0, n) therefore does not depend on how many bytes
                    ' actually arrived.
                    Dim ReceivedString As String = Encoding.ASCII.GetString(tmpBytes)

                    ' Only the first 12 characters are compared. Anything after the
                    ' acknowledgement text is ignored.
                    If ReceivedString.Substring(0, 12).Equals("#SCNC_RGB_OK") Then
                        stateConnection = 2
                    Else
                        ' Worked trace: the first send gets a bad reply and RetryCounter goes 0→1,
                        ' then 1→2, then 2→3, each time resending. The fourth bad reply finds 3
                        ' and takes the failure path. That makes four sends in all.
                        If RetryCounter < 3 Then
                            RetryCounter += 1S
                            stateConnection = 0
                        Else
                            RetryCounter = 0S
                            stateConnection = 3
                        End If
                    End If

                ' Success does no extra work here. It only leads to loop exit and the static reset
                ' below.
                Case 2
                    stateConnection = 4 ' Exit

                Case 3
                    ' Marks the connection lost for the rest of the class. State 4 is set before
                    ' the close, so the loop ends after this pass even if closing throws.
                    mIsConnected = False
                    stateConnection = 4
                    ' close stream
                    Try
                        networkStream.Close()
                    Catch ex As Exception
                        Console.WriteLine("networkstream already closed")
                    End Try

                    ' This is a blocking modal box, so the method does not return, and
                    ' ThreadRunning stays True, until the user dismisses it.
                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") & vbCrLf & lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)

                ' The While condition exits as soon as the state reaches 4, so this branch is
                ' never reached inside the loop.
                Case 4

            End Select

        End While

        ' Without this reset the static state would still hold 4 on the next call, the While loop
        ' would be skipped, and nothing would be sent.
        stateConnection = 0
        RetryCounter = 0S
        ' Cleared only here, after every path through the loop has finished, so other code reading
        ' the flag sees the whole send/acknowledge cycle as busy.
        ThreadRunning = False
    End Sub

    ''' <summary>
    ''' Same send/acknowledge state machine as above, for "*SC_RGBW": a channel, three colour bytes
    ''' and a 16-bit white value, acknowledged by "#SC_RGBW_OK". The retry rules are the same: ten
    ''' write errors, or four sends without a valid reply, lead to the failure path.
    ''' </summary>
    Private Sub mSendColorRGBW(ByVal mChannel As Byte, ByVal colorR As Byte, ByVal colorG As Byte, ByVal colorB As Byte, ByVal colorW As Decimal)
        ThreadRunning = True
        Static RetryCounter As Short = 0
        Static stateConnection = 0

        Dim hexvals(2) As Byte '3 bytes for color
        Dim counter As Integer = 0

        While (stateConnection < 4)
            Select Case stateConnection
                Case 0
                    If (tcpClient.Connected) Then
                        'send data
                        Dim myByteArray As Byte() = Encoding.ASCII.GetBytes("*SC_RGBW")
                        ' The 8-byte prefix fills 0..7, and the frame is 16 bytes: channel at 8,
                        ' R/G/B at 9..11, white at 12..13 (high byte first), checksum at 14, and a
                        ' zero at 15.
                        ReDim Preserve myByteArray(15)
                        myByteArray(8) = mChannel
                        myByteArray(9) = colorR
                        myByteArray(10) = colorG
                        myByteArray(11) = colorB
                        ' Convert decimal value to hex value
                        hexvals(0) = CByte((colorW And &HFF00&) >> 8)
                        hexvals(1) = colorW And &HFF

                        ' color for white led
                        myByteArray(12) = hexvals(0)
                        myByteArray(13) = hexvals(1)

                        ' XOR all bytes for checksum
                        Dim bytXOR As Byte
                        Dim XOR_intermediate As Byte = myByteArray(0)
                        ' Length - 3 = 13, so the XOR runs over bytes 0..13, covering both white
                        ' bytes but not the checksum slot or the trailing zero.
                        For c As Integer = 1 To myByteArray.Length - 3
                            bytXOR = XOR_intermediate Xor myByteArray(c)
                            XOR_intermediate = bytXOR
                        Next
                        myByteArray(14) = bytXOR

                        Try
                            'transmit
                            networkStream.Write(myByteArray, 0, myByteArray.Length)
                            stateConnection = 1
                        Catch ex As Exception
                            counter += 1
                            If counter = 10 Then
                                Console.WriteLine(ex)
                                stateConnection = 3
                            End If
                        End Try
                    Else
                        stateConnection = 3
                    End If

                Case 1
                    Dim tmpBytes As Byte() = New Byte(tcpClient.ReceiveBufferSize) {}

                    Try
                        networkStream.Read(tmpBytes, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        stateConnection = 3
                        Exit Select
                    End Try

                    Dim ReceivedString As String = Encoding.ASCII.GetString(tmpBytes)


                    ' The acknowledgement is 11 characters, so only that many are compared. The
                    ' retry count and the failure path follow the same trace as the RGB method.
                    If ReceivedString.Substring(0, 11).Equals("#SC_RGBW_OK") Then
                        stateConnection = 2
                    Else
                        If RetryCounter < 3 Then
                            RetryCounter += 1S
                            stateConnection = 0
                        Else
                            RetryCounter = 0S
                            stateConnection = 3
                        End If
                    End If

                Case 2
                    stateConnection = 4 ' Exit

                Case 3
                    mIsConnected = False
                    stateConnection = 4
                    ' close stream
                    Try
                        networkStream.Close()
                    Catch ex As Exception
                        Console.WriteLine("networkstream already closed")
                    End Try
                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") & vbCrLf & lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)

                Case 4


            End Select

        End While

        ' Same reset as in the other methods. Each method has its own Static copies, so a failed
        ' call to one does not leave another stuck.
        stateConnection = 0
        RetryCounter = 0S
        ThreadRunning = False
    End Sub

    ''' <summary>
    ''' Variant of the RGBW command using the "*SCNC_RGBW" prefix and the "#SCNC_RGBW_OK" reply.
    ''' Payload, checksum and retries work exactly as in mSendColorRGBW, shifted two bytes later by
    ''' the longer prefix.
    ''' </summary>
    Private Sub mSendColorRGBW_NC(ByVal mChannel As Byte, ByVal colorR As Byte, ByVal colorG As Byte, ByVal colorB As Byte, ByVal colorW As Decimal)
        ThreadRunning = True
        Static RetryCounter As Short = 0
        Static stateConnection = 0

        Dim hexvals(2) As Byte '3 bytes for color
        Dim counter As Integer = 0

        While (stateConnection < 4)
            Select Case stateConnection
                Case 0
                    If (tcpClient.Connected) Then
                        'send data
                        Dim myByteArray As Byte() = Encoding.ASCII.GetBytes("*SCNC_RGBW")
                        ' The 10-byte prefix fills 0..9, and the frame is 18 bytes: channel at 10,
                        ' R/G/B at 11..13, white at 14..15, checksum at 16, and a zero at 17.
                        ReDim Preserve myByteArray(17)
                        myByteArray(10) = mChannel
                        myByteArray(11) = colorR
                        myByteArray(12) = colorG
                        myByteArray(13) = colorB
                        ' Convert decimal value to hex value
                        hexvals(0) = CByte((colorW And &HFF00&) >> 8)
                        hexvals(1) = colorW And &HFF

                        ' color for white led
                        myByteArray(14) = hexvals(0)
                        myByteArray(15) = hexvals(1)

                        ' XOR all bytes for checksum
                        Dim bytXOR As Byte
                        Dim XOR_intermediate As Byte = myByteArray(0)
                        ' Length - 3 = 15, so the XOR covers bytes 0..15.
                        For c As Integer = 1 To myByteArray.Length - 3
                            bytXOR = XOR_intermediate Xor myByteArray(c)
                            XOR_intermediate = bytXOR
                        Next
                        myByteArray(16) = bytXOR

                        Try
                            'transmit
                            networkStream.Write(myByteArray, 0, myByteArray.Length)
                            stateConnection = 1
                        Catch ex As Exception
                            counter += 1
                            If counter = 10 Then
                                Console.WriteLine(ex)
                                stateConnection = 3
                            End If
                        End Try
                    Else
                        stateConnection = 3
                    End If

                Case 1
                    Dim tmpBytes As Byte() = New Byte(tcpClient.ReceiveBufferSize) {}

                    Try
                        networkStream.Read(tmpBytes, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        stateConnection = 3
                        Exit Select
                    End Try

                    Dim ReceivedString As String = Encoding.ASCII.GetString(tmpBytes)


                    ' The 13-character acknowledgement is checked. Any other reply counts toward
                    ' the three resends.
                    If ReceivedString.Substring(0, 13).Equals("#SCNC_RGBW_OK") Then
                        stateConnection = 2
                    Else
                        If RetryCounter < 3 Then
                            RetryCounter += 1S
                            stateConnection = 0
                        Else
                            RetryCounter = 0S
                            stateConnection = 3
                        End If
                    End If

                Case 2
                    stateConnection = 4 ' Exit

                Case 3
                    mIsConnected = False
                    stateConnection = 4
                    ' close stream
                    Try
                        networkStream.Close()
                    Catch ex As Exception
                        Console.WriteLine("networkstream already closed")
                    End Try
                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") & vbCrLf & lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)

                Case 4

            End Select
        End While

        ' Reset so that the next call starts again in state 0 with no retries used.
        stateConnection = 0
        RetryCounter = 0S
        ThreadRunning = False
    End Sub

#End Region

#Region "Fractioncounter"

    ''' <summary>
    ''' Sends a tenth value with "*S_TENTH" and waits for "#S_TENTH_OK", using the same send, read,
    ''' retry and failure states as the colour methods.
    ''' </summary>
    Private Sub mShowTenth(ByVal Tenth As Long)
        ThreadRunning = True
        Static RetryCounter As Byte = 0
        Static stateConnection = 0

        Dim counter As Integer = 0

        While (stateConnection < 4)
            Select Case stateConnection
                Case 0
                    If (tcpClient.Connected) Then
                        'send data
                        Dim myByteArray As Byte() = Encoding.ASCII.GetBytes("*S_TENTH")
                        ' The 8-byte prefix is followed by a 13-byte frame: the value big-endian
                        ' at 8..10, checksum at 11, and a zero at 12.
                        ReDim Preserve myByteArray(12)
                        ' Only the low 24 bits of Tenth are sent, high byte first. For example,
                        ' 70000 = &H011170 gives bytes 1, &H11 (17) and &H70 (112). Values of
                        ' 16777216 or more lose their upper bits.
                        myByteArray(8) = CByte((Tenth And &HFF0000&) >> 16)
                        myByteArray(9) = CByte((Tenth And &HFF00&) >> 8)
                        myByteArray(10) = Tenth And &HFF

                        ' XOR all bytes for checksum
                        Dim bytXOR As Byte
                        Dim XOR_intermediate As Byte = myByteArray(0)
                        ' Length - 3 = 10, so the XOR covers bytes 0..10, which is the prefix and
                        ' all three value bytes.
                        For c As Integer = 1 To myByteArray.Length - 3
                            bytXOR = XOR_intermediate Xor myByteArray(c)
                            XOR_intermediate = bytXOR
                        Next
                        myByteArray(11) = bytXOR

                        Try
                            'transmit
                            networkStream.Write(myByteArray, 0, myByteArray.Length)
                            stateConnection = 1
                        Catch ex As Exception
                            counter += 1
                            If counter = 10 Then
                                Console.WriteLine(ex)
                                stateConnection = 3
                            End If
                        End Try
                    Else
                        stateConnection = 3
                    End If

                Case 1
                    Dim tmpBytes As Byte() = New Byte(tcpClient.ReceiveBufferSize) {}

                    Try
                        networkStream.Read(tmpBytes, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        stateConnection = 3
                        Exit Select
                    End Try

                    Dim ReceivedString As String = Encoding.ASCII.GetString(tmpBytes)


                    ' An 11-character prefix check. Anything else sends the frame again, up to
                    ' three more times.
                    If ReceivedString.Substring(0, 11).Equals("#S_TENTH_OK") Then
                        stateConnection = 2
                    Else
                        ' RetryCounter is a Byte here. It never passes 3, so it cannot overflow.
                        If RetryCounter < 3 Then
                            RetryCounter += 1
                            stateConnection = 0
                        Else
                            RetryCounter = 0
                            stateConnection = 3
                        End If
                    End If

                Case 2
                    stateConnection = 4 ' Exit

                Case 3
                    ' Same failure cleanup as the colour methods: the connection is marked lost,
                    ' the stream is closed, and the user is warned.
                    mIsConnected = False
                    stateConnection = 4
                    ' close stream
                    Try
                        networkStream.Close()
                    Catch ex As Exception
                        Console.WriteLine("networkstream already closed")
                    End Try
                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") & vbCrLf & lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)

                Case 4

            End Select
        End While

        ' Resets the statics for the next call. RetryCounter is a Byte here, so it takes a plain 0
        ' rather than the Short literal used above.
        stateConnection = 0
        RetryCounter = 0
        ThreadRunning = False
    End Sub

    ''' <summary>
    ''' Same frame and flow as mShowTenth, with the "*R_TENTH" prefix and the "#R_TENTH_OK"
    ''' acknowledgement. Its statics are separate from those of mShowTenth.
    ''' </summary>
    Private Sub mPlayFromTenth(ByVal Tenth As Long)
        ThreadRunning = True
        Static RetryCounter As Byte = 0
        Static stateConnection = 0

        Dim counter As Integer = 0

        While (stateConnection < 4)
            Select Case stateConnection
                Case 0
                    If (tcpClient.Connected) Then
                        'send data
                        Dim myByteArray As Byte() = Encoding.ASCII.GetBytes("*R_TENTH")
                        ' A 13-byte frame: the 24-bit value at 8..10 (high byte first), the XOR of
                        ' bytes 0..10 at 11, and a trailing zero at 12.
                        ReDim Preserve myByteArray(12)
                        myByteArray(8) = CByte((Tenth And &HFF0000&) >> 16)
                        myByteArray(9) = CByte((Tenth And &HFF00&) >> 8)
                        myByteArray(10) = Tenth And &HFF

                        ' XOR all bytes for checksum
                        Dim bytXOR As Byte
                        Dim XOR_intermediate As Byte = myByteArray(0)
                        For c As Integer = 1 To myByteArray.Length - 3
                            bytXOR = XOR_intermediate Xor myByteArray(c)
                            XOR_intermediate = bytXOR
                        Next
                        myByteArray(11) = bytXOR

                        Try
                            'transmit
                            networkStream.Write(myByteArray, 0, myByteArray.Length)
                            stateConnection = 1
                        Catch ex As Exception
                            counter += 1
                            If counter = 10 Then
                                Console.WriteLine(ex)
                                stateConnection = 3
                            End If
                        End Try
                    Else
                        stateConnection = 3
                    End If

                Case 1
                    Dim tmpBytes As Byte() = New Byte(tcpClient.ReceiveBufferSize) {}

                    Try
                        networkStream.Read(tmpBytes, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        stateConnection = 3
                        Exit Select
                    End Try

                    Dim ReceivedString As String = Encoding.ASCII.GetString(tmpBytes)


                    ' A mismatch resends the same frame. After three resends the failure path
                    ' closes the stream and shows the message box.
                    If ReceivedString.Substring(0, 11).Equals("#R_TENTH_OK") Then
                        stateConnection = 2
                    Else
                        If RetryCounter < 3 Then
                            RetryCounter += 1
                            stateConnection = 0
                        Else
                            RetryCounter = 0
                            stateConnection = 3
                        End If
                    End If

                Case 2
                    stateConnection = 4 ' Exit

                Case 3
                    mIsConnected = False
                    stateConnection = 4
                    ' close stream
                    Try
                        networkStream.Close()
                    Catch ex As Exception
                        Console.WriteLine("networkstream already closed")
                    End Try
                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") & vbCrLf & lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)

                Case 4

            End Select
        End While

        ' Without this reset the next call would start in state 4 and return without sending
        ' anything.
        stateConnection = 0
        RetryCounter = 0
        ThreadRunning = False
    End Sub

#End Region

End Class
