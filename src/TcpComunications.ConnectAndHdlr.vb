' Runs every exchange with the server as a blocking command-and-acknowledge dialogue on the shared
' tcpClient and networkStream. Public wrappers start a private routine on ComunicationsThread and
' keep the caller waiting until it ends, using ThreadRunning so that a call made while another
' exchange is marked running is dropped. The private routines are loops over a Static state
' number: write an ASCII command, read one reply, compare its start with the expected
' acknowledgement, and resend up to three times on a mismatch. On failure they clear mIsConnected,
' close the stream and show a localized warning. ConnectToserver builds a fresh client and
' handshakes; the color routines frame a channel and a 16-bit color with an XOR checksum.
Imports System.IO.Ports
Imports System.Text
Imports System.Net.Sockets
Imports System.Windows
Partial Public Class TcpComunications


    ''' <summary>
    ''' The request is not queued: if ThreadRunning is already True the call returns at once. The
    ''' worker routine is expected to clear the flag on exit, as the routines below do; if it stays
    ''' True, every later wrapper call is ignored.
    ''' </summary>
    Public Sub RequestSendMultimedia(ByVal Filename As String, ByVal size As String)
        If Not ThreadRunning Then
            ThreadRunning = True
            ComunicationsThread = New System.Threading.Thread(Sub() mRequestSendMultimedia(Filename, size))
            ComunicationsThread.Start()
            ' This empty loop spins the calling thread at full CPU until the worker ends, so the
            ' caller is held as in a synchronous call. The Join that follows returns straight
            ' away.
            While ComunicationsThread.IsAlive
            End While
            ComunicationsThread.Join()
        End If
    End Sub

    ''' <summary>
    ''' Same start-and-wait pattern as RequestSendMultimedia, except that a Join that throws is
    ''' tried once more after 25 ms. An exception from the second attempt is swallowed, so the
    ''' caller never sees it.
    ''' </summary>
    Public Sub SendMultimediaPacket(ByVal Packet() As Byte)
        If Not ThreadRunning Then
            ThreadRunning = True
            ComunicationsThread = New System.Threading.Thread(Sub() mSendMultimediaPacket(Packet))
            ComunicationsThread.Start()
            While ComunicationsThread.IsAlive
            End While
            Try
                ComunicationsThread.Join()
            Catch
                Try
                    System.Threading.Thread.Sleep(25)
                    ComunicationsThread.Join()
                Catch

                End Try
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same start, spin and guarded-Join sequence as SendMultimediaPacket, here for
    ''' mSendMultimediaEnd.
    ''' </summary>
    Public Sub SendMultimediaEnd()
        If Not ThreadRunning Then
            ThreadRunning = True
            ComunicationsThread = New System.Threading.Thread(Sub() mSendMultimediaEnd())
            ComunicationsThread.Start()
            While ComunicationsThread.IsAlive
            End While
            Try
                ComunicationsThread.Join()
            Catch
                Try
                    System.Threading.Thread.Sleep(25)
                    ComunicationsThread.Join()
                Catch

                End Try
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Same start, spin and guarded-Join sequence, for mRequestSendDataBase with the file name
    ''' captured by the lambda.
    ''' </summary>
    Public Sub RequestSendDataBase(ByVal Filename As String)
        If Not ThreadRunning Then
            ThreadRunning = True
            ComunicationsThread = New System.Threading.Thread(Sub() mRequestSendDataBase(Filename))
            ComunicationsThread.Start()
            While ComunicationsThread.IsAlive
            End While
            Try
                ComunicationsThread.Join()
            Catch
                Try
                    System.Threading.Thread.Sleep(25)
                    ComunicationsThread.Join()
                Catch

                End Try
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same sequence for mSendDataBasePacket; the lambda captures the Packet array reference, not a
    ''' copy.
    ''' </summary>
    Public Sub SendDataBasePacket(ByVal Packet() As Byte)
        If Not ThreadRunning Then
            ThreadRunning = True
            ComunicationsThread = New System.Threading.Thread(Sub() mSendDataBasePacket(Packet))
            ComunicationsThread.Start()
            While ComunicationsThread.IsAlive
            End While
            Try
                ComunicationsThread.Join()
            Catch
                Try
                    System.Threading.Thread.Sleep(25)
                    ComunicationsThread.Join()
                Catch

                End Try
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same sequence for mSendDataBaseEnd.
    ''' </summary>
    Public Sub SendDataBaseEnd()
        If Not ThreadRunning Then
            ThreadRunning = True
            ComunicationsThread = New System.Threading.Thread(Sub() mSendDataBaseEnd())
            ComunicationsThread.Start()
            While ComunicationsThread.IsAlive
            End While
            Try
                ComunicationsThread.Join()
            Catch
                Try
                    System.Threading.Thread.Sleep(25)
                    ComunicationsThread.Join()
                Catch

                End Try
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same sequence for mAskIfMediaExist with both names captured by the lambda.
    ''' </summary>
    Public Sub AskIfMediaExist(ByVal ProgName As String, ByVal FileName As String)
        If Not ThreadRunning Then
            ThreadRunning = True
            ComunicationsThread = New System.Threading.Thread(Sub() mAskIfMediaExist(ProgName, FileName))
            ComunicationsThread.Start()
            While ComunicationsThread.IsAlive
            End While
            Try
                ComunicationsThread.Join()
            Catch
                Try
                    System.Threading.Thread.Sleep(25)
                    ComunicationsThread.Join()
                Catch

                End Try
            End Try

        End If
    End Sub

    ''' <summary>
    ''' States: 0 opens the socket, 1 sends *CONNECT, 2 checks the reply, 3 marks success, 4 handles
    ''' failure. Both 3 and 4 set the state to 5, which ends the loop.
    ''' </summary>
    Private Sub ConnectToserver()
        ThreadRunning = True
        ' Static locals keep their values between calls. They are reset after the loop, so each
        ' call starts at state 0 with no retries used.
        Static RetryCounter As Short = 0
        Static COMMstate = 0
        While COMMstate < 5
            Select Case COMMstate
                Case 0
                    ' Or evaluates both sides. A new client is built whenever either the socket or
                    ' mIsConnected reports "not connected". Only when both say connected does it
                    ' skip straight to state 3, with no handshake.
                    If tcpClient.Connected = False Or mIsConnected = False Then
                        Try
                            ' The previous client, connected or failed, is closed before it is replaced.
                            tcpClient.Close()
                            tcpClient = New TcpClient()
                            ' These timeouts make a silent server raise an exception in Read or
                            ' Write, which leads to state 4 instead of a thread that never ends.
                            tcpClient.ReceiveTimeout = CommsTimeoutMs
                            tcpClient.SendTimeout = CommsTimeoutMs
                            ' connecting stays True for the whole attempt and is cleared only
                            ' after the loop ends.
                            connecting = True
                            tcpClient.Connect(mIPserver, mPortServer)
                            networkStream = tcpClient.GetStream()
                            If networkStream.CanWrite = True And networkStream.CanRead = True Then
                                COMMstate = 1
                            Else
                                COMMstate = 4
                            End If
                        Catch ex As Exception
                            Console.WriteLine(ex)
                            COMMstate = 4
                        End Try
                    Else
                        COMMstate = 3
                    End If

                Case 1
                    ' The command is sent as bare ASCII bytes, with no terminator, length or
                    ' checksum.
                    Dim sendBytes As [Byte]() = Encoding.ASCII.GetBytes("*CONNECT")
                    Try
                        networkStream.Write(sendBytes, 0, sendBytes.Length)
                        COMMstate = 2
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        COMMstate = 4
                    End Try

                Case 2
                    ' A VB array bound is the upper index, so this buffer has ReceiveBufferSize +
                    ' 1 bytes. Read fills at most ReceiveBufferSize of them, and the unused tail
                    ' stays zero.
                    Dim receiveBuffer As Byte() = New Byte(tcpClient.ReceiveBufferSize) {}
                    Try
                        ' A failed read goes to the failure path; only a wrong reply is resent.
                        networkStream.Read(receiveBuffer, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        COMMstate = 4
                        Exit Select
                    End Try

                    Dim receivedMessage As String = Encoding.ASCII.GetString(receiveBuffer)
                    ' Only the first 11 characters are compared, exactly the length of
                    ' "#CONNECT_OK", so any trailing bytes in the reply are ignored.
                    If receivedMessage.Substring(0, 11).Equals("#CONNECT_OK") Then
                        COMMstate = 3
                    Else
                        ' A wrong reply goes back to state 1 and resends. RetryCounter goes
                        ' 0→1→2→3, giving four sends in all; the fourth mismatch resets the
                        ' counter and goes to failure.
                        If RetryCounter < 3 Then
                            RetryCounter = RetryCounter + 1
                            COMMstate = 1
                        Else
                            RetryCounter = 0
                            COMMstate = 4
                        End If
                    End If

                Case 3
                    ' With mIsConnected True and the socket connected, the next call takes the
                    ' state-3 shortcut in state 0.
                    mIsConnected = True
                    COMMstate = 5

                Case 4
                    ' The state is set to 5 first so that the loop ends after this case. The
                    ' stream close is guarded because the stream may already be closed. The client
                    ' is not closed here; state 0 closes it on the next attempt.
                    mIsConnected = False
                    COMMstate = 5
                    Try
                        networkStream.Close()
                    Catch ex As Exception
                        Console.WriteLine("networkstream already closed")
                    End Try

                    ' The warning is shown from the worker thread and blocks it until the user
                    ' dismisses the box.
                    MessageBox.Show(lang.rm.GetString("msgBoxText8_1") + vbCrLf + lang.rm.GetString("msgBoxText8_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Warning)

                Case 5

                    COMMstate = 0
                    RetryCounter = 0
            End Select
        End While
        ' ThreadRunning is cleared last, which lets the wrappers accept the next request.
        COMMstate = 0
        RetryCounter = 0
        ThreadRunning = False
        connecting = False
    End Sub

    ''' <summary>
    ''' States: 0 sends *DISCONNECT, 1 checks the reply, 2 closes after an acknowledgement, 3 closes
    ''' after any failure. Both close paths set the state to 4, which ends the loop. Unlike the
    ''' other routines, no message box is shown.
    ''' </summary>
    Private Sub DisconnectToserver()
        ThreadRunning = True
        Static RetryCounter As Short = 0
        Static COMMstate = 0
        While COMMstate < 4
            Select Case COMMstate
                Case 0
                    ' A socket that is already down skips the exchange, but state 3 still closes
                    ' the client and stream and clears mIsConnected.
                    If tcpClient.Connected = True Then
                        Dim sendBytes As [Byte]() = Encoding.ASCII.GetBytes("*DISCONNECT")
                        Try
                            networkStream.Write(sendBytes, 0, sendBytes.Length)
                            COMMstate = 1
                        Catch ex As Exception
                            Console.WriteLine(ex)
                            COMMstate = 3
                        End Try
                    Else
                        COMMstate = 3
                    End If

                Case 1
                    Dim receiveBuffer As Byte() = New Byte(tcpClient.ReceiveBufferSize) {}
                    Try
                        networkStream.Read(receiveBuffer, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        COMMstate = 3
                        Exit Select
                    End Try
                    Dim receivedMessage As String = Encoding.ASCII.GetString(receiveBuffer)
                    ' 14 characters is exactly the length of "#DISCONNECT_OK". A mismatch returns
                    ' to state 0 and resends, with the same limit of three resends as
                    ' ConnectToserver.
                    If receivedMessage.Substring(0, 14).Equals("#DISCONNECT_OK") Then
                        COMMstate = 2
                    Else
                        If RetryCounter < 3 Then
                            RetryCounter = RetryCounter + 1
                            COMMstate = 0
                        Else
                            RetryCounter = 0
                            COMMstate = 3
                        End If
                    End If

                Case 2
                    mIsConnected = False
                    tcpClient.Close()
                    networkStream.Close()
                    COMMstate = 4

                Case 3
                    tcpClient.Close()
                    networkStream.Close()
                    mIsConnected = False
                    COMMstate = 4

                Case 4


            End Select
        End While
        COMMstate = 0
        RetryCounter = 0
        ThreadRunning = False
    End Sub

    ''' <summary>
    ''' Sends a 13-byte frame: the ASCII header "*SC_HDLR" in bytes 0–7, the channel in byte 8, the
    ''' color high byte in 9 and low byte in 10, the XOR checksum in 11, and byte 12 left zero. It
    ''' then waits for "#SC_HDLR_OK".
    ''' </summary>
    Private Sub mSendColorHDLR(ByVal mChannel As Byte, ByVal color As Integer)
        ThreadRunning = True
        Static RetryCounter As Short = 0
        Static sendColorHDLRstate = 0
        ' ColorBuffer has three elements (indices 0–2), and only the first two are filled.
        Dim ColorBuffer(2) As Byte
        Dim ErrorCounter As Integer = 0
        While sendColorHDLRstate < 4
            Select Case sendColorHDLRstate
                Case 0
                    If tcpClient.Connected = True Then
                        ' Only the low 16 bits of color are sent. For example, color &H12AB gives
                        ' ColorBuffer(0) = &H12 and ColorBuffer(1) = &HAB.
                        ColorBuffer(0) = CType((color And &HFF00) >> 8, Byte)
                        ColorBuffer(1) = CType(color And &HFF, Byte)
                        Dim sendBytes As [Byte]() = New Byte(12) {}
                        ' GetBytes replaces the array created just above. ReDim Preserve then
                        ' stretches the 8-byte header to indices 0–12, keeping the text and
                        ' zero-filling bytes 8–12.
                        sendBytes = Encoding.ASCII.GetBytes("*SC_HDLR")
                        ReDim Preserve sendBytes(12)
                        sendBytes(8) = mChannel
                        sendBytes(9) = ColorBuffer(0)
                        sendBytes(10) = ColorBuffer(1)
                        Dim checksum1 As [Byte] = sendBytes(0)
                        Dim k As Integer
                        ' With Length 13, k runs from 1 to 10, so the checksum is the XOR of bytes
                        ' 0–10 (header, channel and color). It leaves out byte 11, which holds the
                        ' checksum, and the trailing zero byte 12.
                        For k = 1 To sendBytes.Length - 3

                            checksum1 = checksum1 Xor sendBytes(k)
                        Next
                        sendBytes(11) = checksum1
                        Try
                            networkStream.Write(sendBytes, 0, sendBytes.Length)
                            sendColorHDLRstate = 1
                        Catch ex As Exception
                            ' A failed write leaves the state at 0, so the frame is rebuilt and
                            ' written again. ErrorCounter is a plain local and is reset on each
                            ' call; on the tenth failure the routine goes to state 3.
                            ErrorCounter = ErrorCounter + 1
                            If ErrorCounter = 10 Then
                                Console.WriteLine(ex)
                                sendColorHDLRstate = 3
                            End If

                        End Try
                    Else
                        sendColorHDLRstate = 3
                    End If

                Case 1
                    Dim receiveBuffer As Byte() = New Byte(tcpClient.ReceiveBufferSize) {}
                    Try
                        networkStream.Read(receiveBuffer, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        sendColorHDLRstate = 3
                        Exit Select
                    End Try
                    Dim receivedMessage As String = Encoding.ASCII.GetString(receiveBuffer)
                    ' 11 characters is the length of "#SC_HDLR_OK".
                    If receivedMessage.Substring(0, 11).Equals("#SC_HDLR_OK") Then
                        sendColorHDLRstate = 2
                    Else
                        ' A mismatch goes back to state 0, rebuilding and resending the whole
                        ' frame, up to three times.
                        If RetryCounter < 3 Then
                            RetryCounter = RetryCounter + 1
                            sendColorHDLRstate = 0
                        Else
                            RetryCounter = 0
                            sendColorHDLRstate = 3
                        End If
                    End If

                Case 2
                    sendColorHDLRstate = 4

                Case 3
                    ' Only the stream is closed here. Because mIsConnected is now False, the next
                    ' ConnectToserver replaces tcpClient and handshakes again.
                    mIsConnected = False
                    sendColorHDLRstate = 4
                    Try
                        networkStream.Close()
                    Catch ex As Exception
                        Console.WriteLine("networkstream already closed")
                    End Try

                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") + vbCrLf + lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Warning)
                Case 4


            End Select
        End While
        sendColorHDLRstate = 0
        RetryCounter = 0
        ThreadRunning = False
    End Sub

    ''' <summary>
    ''' Same exchange as mSendColorHDLR with a 10-byte header "*SCNC_HDLR". The channel goes in byte
    ''' 10, the color in bytes 11–12 and the checksum in byte 13, with byte 14 left zero, giving a
    ''' 15-byte frame answered by "#SCNC_HDLR_OK".
    ''' </summary>
    Private Sub mSendColorHDLR_NC(ByVal mChannel As Byte, ByVal color As Integer)
        ThreadRunning = True
        Static RetryCounter As Short = 0
        Static sendColorHDLR_NCstate = 0
        Dim ColorBuffer(2) As Byte
        Dim ErrorCounter As Integer = 0
        While sendColorHDLR_NCstate < 4
            Select Case sendColorHDLR_NCstate
                Case 0
                    If tcpClient.Connected = True Then
                        ColorBuffer(0) = CType((color And &HFF00) >> 8, Byte)
                        ColorBuffer(1) = CType(color And &HFF, Byte)
                        Dim sendBytes As [Byte]() = New Byte(14) {}
                        sendBytes = Encoding.ASCII.GetBytes("*SCNC_HDLR")
                        ' The 10-byte ASCII header is extended to indices 0–14, and the added
                        ' bytes start as zero.
                        ReDim Preserve sendBytes(14)
                        sendBytes(10) = mChannel
                        sendBytes(11) = ColorBuffer(0)
                        sendBytes(12) = ColorBuffer(1)
                        Dim checksum1 As [Byte] = sendBytes(0)
                        Dim k As Integer
                        ' With Length 15, k runs from 1 to 12, so the checksum covers bytes 0–12
                        ' and is stored in byte 13.
                        For k = 1 To sendBytes.Length - 3

                            checksum1 = checksum1 Xor sendBytes(k)
                        Next
                        sendBytes(13) = checksum1
                        Try
                            networkStream.Write(sendBytes, 0, sendBytes.Length)
                            sendColorHDLR_NCstate = 1
                        Catch ex As Exception
                            ErrorCounter = ErrorCounter + 1
                            If ErrorCounter = 10 Then
                                Console.WriteLine(ex)
                                sendColorHDLR_NCstate = 3
                            End If

                        End Try
                    Else
                        sendColorHDLR_NCstate = 3
                    End If

                Case 1
                    Dim receiveBuffer As Byte() = New Byte(tcpClient.ReceiveBufferSize) {}
                    Try
                        networkStream.Read(receiveBuffer, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        sendColorHDLR_NCstate = 3
                        Exit Select
                    End Try

                    Dim receivedMessage As String = Encoding.ASCII.GetString(receiveBuffer)
                    ' 13 characters is the length of "#SCNC_HDLR_OK".
                    If receivedMessage.Substring(0, 13).Equals("#SCNC_HDLR_OK") Then
                        sendColorHDLR_NCstate = 2
                    Else
                        If RetryCounter < 3 Then
                            RetryCounter = RetryCounter + 1
                            sendColorHDLR_NCstate = 0
                        Else
                            RetryCounter = 0
                            sendColorHDLR_NCstate = 3
                        End If
                    End If

                Case 2
                    sendColorHDLR_NCstate = 4

                Case 3
                    ' On failure this shows the same warning text resources as mSendColorHDLR.
                    mIsConnected = False
                    sendColorHDLR_NCstate = 4
                    Try
                        networkStream.Close()
                    Catch ex As Exception
                        Console.WriteLine("networkstream already closed")
                    End Try

                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") + vbCrLf + lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Warning)

                Case 4

            End Select

        End While
        ' The resets after the loop let the next call start at state 0 with a fresh retry count.
        sendColorHDLR_NCstate = 0
        RetryCounter = 0
        ThreadRunning = False
    End Sub


End Class
