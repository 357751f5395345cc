' Sends player commands (pause, stop, ping), Wi-Fi credentials, and media and database uploads
' over the class's open TCP stream, each as a request followed by an acknowledgement. Each worker
' runs a small state machine kept in Static locals. State 0 writes a frame, 1 reads one reply and
' compares its prefix with the expected acknowledgement, 2 records success, 3 marks the link lost,
' closes the stream and shows a localized warning, and 4 ends the loop. A wrong reply causes a
' resend, at most three times after the first send. Workers hold ThreadRunning while they run, and
' mSendClear waits on that flag before it starts.
Imports System
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports CSCore
Imports System.Windows

Partial Public Class TcpComunications

    ''' <summary>
    ''' Sends "*PAUSE" and waits for a reply beginning "#PAUSE_OK". sw is an Object, so comparisons
    ''' on it are late-bound. sw and i are Static, so they persist between calls on this instance
    ''' and go back to 0 only after the loop; two runs of this method must not overlap.
    ''' </summary>
    Private Sub mPlayerPause()
        ThreadRunning = True
        Static i As Byte = 0
        Static sw As Object = 0
        Dim DTReceive As String

        ' count caps failed writes. A throwing Write leaves sw at 0, so the write is retried at
        ' once, and the tenth failure goes to state 3. count is not reset when a wrong reply
        ' causes a resend, so the ten failures are shared by all attempts in one call.
        Dim count As Integer = 0
        While sw < 4
            Select Case sw
                Case 0
                    If tcpClient.Connected Then
                        Dim sendBytes As Byte() = Encoding.ASCII.GetBytes("*PAUSE")
                        Try
                            networkStream.Write(sendBytes, 0, sendBytes.Length)
                            sw = 1
                        Catch ex As Exception
                            count += 1
                            If count = 10 Then
                                Console.WriteLine(ex)
                                sw = 3
                            End If
                        End Try
                    Else
                        sw = 3
                    End If

                Case 1
                    ' VB array bounds are upper indices, so the buffer holds ReceiveBufferSize + 1
                    ' bytes. Bytes that Read does not fill stay zero and become NUL characters
                    ' that the prefix test ignores. The string is long enough for Substring(0, 9)
                    ' whenever ReceiveBufferSize is at least 8.
                    Dim bytes(tcpClient.ReceiveBufferSize) As Byte
                    Try
                        networkStream.Read(bytes, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        sw = 3
                        Exit Select
                    End Try
                    DTReceive = ASCIIEncoding.ASCII.GetString(bytes)
                    If DTReceive.Substring(0, 9).Equals("#PAUSE_OK") Then
                        sw = 2
                    Else
                        ' i counts resends: after values 0, 1 and 2 it reaches 3, so the command
                        ' is written at most four times before state 3. It is put back to 0 on
                        ' this path so the next call starts fresh.
                        If i < 3 Then
                            i += 1
                            sw = 0
                        Else
                            i = 0
                            sw = 3
                        End If
                    End If

                Case 2
                    sw = 4


                ' Failure path. It marks the connection lost and sets sw to 4 first, so the loop
                ' ends after this pass. It closes the stream, tolerating one already closed, then
                ' shows the localized warning. MessageBox.Show blocks this thread until the user
                ' closes it, so ThreadRunning stays True until then.
                Case 3
                    mIsConnected = False
                    sw = 4
                    Try
                        networkStream.Close()
                    Catch ex As Exception
                        Console.WriteLine("networkstream already closed")
                    End Try
                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") & vbCrLf & lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)



                Case 4
            End Select

        End While
        ' Without this reset sw would stay 4, the While test would be false at once, and the next
        ' call would send nothing.
        sw = 0
        i = 0
        ThreadRunning = False

    End Sub

    ''' <summary>
    ''' Same exchange as mPlayerPause, but with "*STOP" and the eight-character prefix "#STOP_OK".
    ''' Its Static sw and i are separate from those of the other methods.
    ''' </summary>
    Private Sub mPlayerStop()
        ThreadRunning = True
        Static i As Byte = 0
        Static sw As Object = 0
        Dim DTReceive As String

        Dim count As Integer = 0
        While sw < 4
            Select Case sw
                Case 0
                    If tcpClient.Connected Then
                        Dim sendBytes As Byte() = Encoding.ASCII.GetBytes("*STOP")
                        Try
                            networkStream.Write(sendBytes, 0, sendBytes.Length)
                            sw = 1
                        Catch ex As Exception
                            count += 1
                            If count = 10 Then
                                Console.WriteLine(ex)
                                sw = 3
                            End If
                        End Try
                    Else
                        sw = 3
                    End If

                Case 1
                    Dim bytes(tcpClient.ReceiveBufferSize) As Byte
                    Try
                        networkStream.Read(bytes, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        sw = 3
                        Exit Select
                    End Try
                    DTReceive = ASCIIEncoding.ASCII.GetString(bytes)
                    ' The prefix length matches "#STOP_OK"; any extra text after it in the reply
                    ' is ignored.
                    If DTReceive.Substring(0, 8).Equals("#STOP_OK") Then
                        sw = 2
                    Else
                        If i < 3 Then
                            i += 1
                            sw = 0
                        Else
                            i = 0
                            sw = 3
                        End If
                    End If

                Case 2
                    sw = 4


                Case 3
                    mIsConnected = False
                    sw = 4
                    Try
                        networkStream.Close()
                    Catch ex As Exception
                        Console.WriteLine("networkstream already closed")
                    End Try
                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") & vbCrLf & lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)


                Case 4
            End Select

        End While
        sw = 0
        i = 0
        ThreadRunning = False

    End Sub

    ''' <summary>
    ''' Writes "*PING" and returns without reading a reply: state 1 ends the loop directly. Here
    ''' state 2, not 3, is the failure path, reached after ten failed writes or when the client is
    ''' not connected.
    ''' </summary>
    Private Sub mSendPing()
        ThreadRunning = True
        Static i As Byte = 0
        Static sw As Object = 0

        Dim count As Integer = 0
        While sw < 4
            Select Case sw
                Case 0
                    If tcpClient.Connected Then
                        Dim sendBytes As Byte() = Encoding.ASCII.GetBytes("*PING")
                        Try
                            networkStream.Write(sendBytes, 0, sendBytes.Length)
                            sw = 1
                        Catch ex As Exception
                            count += 1
                            If count = 10 Then
                                Console.WriteLine(ex)
                                sw = 2
                            End If
                        End Try
                    Else
                        sw = 2
                    End If

                Case 1
                    sw = 4


                Case 2
                    mIsConnected = False
                    sw = 4
                    Try
                        networkStream.Close()
                    Catch ex As Exception
                        Console.WriteLine("networkstream already closed")
                    End Try
                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") & vbCrLf & lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)


                Case 4
            End Select

        End While
        sw = 0
        i = 0
        ThreadRunning = False

    End Sub

    ''' <summary>
    ''' Polls every 50 ms until ThreadRunning is False, then holds the flag while sending zero
    ''' values through mSendColorHDLR and mSendColorDMX.
    ''' </summary>
    Private Sub mSendClear()
        While ThreadRunning
            Thread.Sleep(50)
        End While

        ThreadRunning = True

        mSendColorHDLR(0, 0)
        mSendColorDMX(0, 0)

        ' Keeps the flag set for a further 500 ms after the two sends, so code waiting on
        ' ThreadRunning is held back that long.
        Thread.Sleep(500)
        ThreadRunning = False

    End Sub

    ''' <summary>
    ''' Sends the SSID and password in one "*C_WIFI" frame and returns True only when the reply
    ''' begins "#C_WIFI_OK"; every other path keeps the False set at the start. Unlike the player
    ''' commands, a throwing Write goes straight to state 3.
    ''' </summary>
    Private Function mSendWIFIconfiguration(SSID As String, Password As String) As Boolean
        ThreadRunning = True
        mSendWIFIconfiguration = False
        Static i As Byte = 0
        Static sw As Object = 0
        Dim CRC As Byte
        Dim XOR_Result As Byte

        While sw < 4
            Select Case sw
                Case 0
                    If tcpClient.Connected Then
                        Dim data As Byte() = Encoding.ASCII.GetBytes("*C_WIFI")
                        Dim longitud As Integer
                        Dim iss As Integer
                        Dim chr As Char

                        longitud = data.Length
                        ' Adds SSID.Length + 2 bytes: a length byte, the SSID, and one byte left
                        ' zero. For SSID "ab" the array grows from 7 to 11 bytes: 0-6 header, 7 =
                        ' 2, 8-9 "ab", 10 = 0.
                        ReDim Preserve data(data.Length + SSID.Length + 1)

                        ' The length must fit in a byte (at most 255), and Convert.ToByte below
                        ' needs each character code to be at most 255; otherwise an
                        ' OverflowException is thrown. The same holds for the password.
                        data(longitud) = SSID.Length

                        For iss = 0 To SSID.Length - 1
                            chr = Convert.ToChar(SSID.Substring(iss, 1))
                            data(longitud + iss + 1) = Convert.ToByte(chr)
                        Next

                        longitud = data.Length
                        ' Adds Password.Length + 3 bytes: a length byte, the password, one zero
                        ' byte and the checksum slot. Continuing with password "xyz", the frame is
                        ' 17 bytes: 11 = 3, 12-14 "xyz", 15 = 0, 16 = checksum.
                        ReDim Preserve data(data.Length + Password.Length + 2)
                        data(longitud) = Password.Length

                        For iss = 0 To Password.Length - 1
                            chr = Convert.ToChar(Password.Substring(iss, 1))
                            data(longitud + iss + 1) = Convert.ToByte(chr)
                        Next

                        ' Echoes the frame to the console as characters; this does not change what
                        ' is sent.
                        Console.WriteLine("datos enviados: ")
                        For iss = 0 To data.Length - 1
                            Try
                                Console.Write(Convert.ToChar(data(iss)))
                            Catch ex As Exception
                                Console.WriteLine(ex)
                            End Try
                        Next
                        Console.WriteLine(" fin datos")

                        ' XOR of every byte except the last, stored in the last slot; the zero
                        ' byte before it leaves the result unchanged. The frame is at least 12
                        ' bytes even with an empty SSID and password, so the loop always runs and
                        ' CRC is always assigned.
                        XOR_Result = data(0)
                        For iss = 1 To data.Length - 2
                            CRC = XOR_Result Xor data(iss)
                            XOR_Result = CRC
                        Next
                        data(data.Length - 1) = CRC
                        Try
                            networkStream.Write(data, 0, data.Length)
                            sw = 1
                        Catch ex As Exception
                            Console.WriteLine(ex)
                            sw = 3
                        End Try
                    Else
                        sw = 3
                    End If

                Case 1
                    Dim bytes(tcpClient.ReceiveBufferSize) As Byte
                    Dim DTReceive As String
                    Try
                        networkStream.Read(bytes, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        sw = 3
                        Exit Select
                    End Try
                    DTReceive = ASCIIEncoding.ASCII.GetString(bytes)
                    If DTReceive.Substring(0, 10).Equals("#C_WIFI_OK") Then
                        sw = 2
                    Else
                        If i < 3 Then
                            i += 1
                            sw = 0
                        Else
                            i = 0
                            sw = 3
                        End If
                    End If

                Case 2
                    ' The only place the result becomes True; the reset after the loop does not
                    ' touch it.
                    mSendWIFIconfiguration = True
                    sw = 4


                Case 3
                    mIsConnected = False
                    sw = 4
                    Try
                        networkStream.Close()
                    Catch ex As Exception
                        Console.WriteLine("networkstream already closed")
                    End Try
                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") & vbCrLf & lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)

                Case 4
            End Select

        End While
        sw = 0
        i = 0
        ThreadRunning = False

    End Function

    ''' <summary>
    ''' Announces a media upload. The frame is the UTF-8 text "*S_N_MM", the file name, "*", the
    ''' size text and "*", followed by a checksum byte and a zero byte. ThreadSucces is only ever
    ''' set here, never cleared, so it reflects this call only if it was False beforehand.
    ''' </summary>
    Private Sub mRequestSendMultimedia(FileName As String, size As String)
        ThreadRunning = True
        Static i As Byte = 0
        Static sw As Object = 0
        Dim CRC As Byte
        Dim XOR_Result As Byte

        While sw < 4
            Select Case sw
                Case 0
                    If tcpClient.Connected Then
                        Dim sendBytes As Byte() = Encoding.UTF8.GetBytes("*S_N_MM" + FileName + "*" + size + "*")
                        ' Adds two bytes. For name "a.mp4" and size "1200" the text is 18 bytes
                        ' and the array 20: the XOR of bytes 0-17 goes to index 18 and index 19
                        ' stays zero. With UTF-8, a non-ASCII name takes more bytes than
                        ' characters.
                        ReDim Preserve sendBytes(sendBytes.Length + 1)

                        XOR_Result = sendBytes(0)
                        For iss = 1 To sendBytes.Length - 3
                            CRC = XOR_Result Xor sendBytes(iss)
                            XOR_Result = CRC
                        Next
                        sendBytes(sendBytes.Length - 2) = CRC
                        Try
                            networkStream.Write(sendBytes, 0, sendBytes.Length)
                            sw = 1
                        Catch ex As Exception
                            Console.WriteLine(ex)
                            sw = 3
                        End Try
                    Else
                        sw = 3
                    End If

                Case 1
                    Dim bytes(tcpClient.ReceiveBufferSize) As Byte
                    Dim DTReceive As String
                    Try
                        networkStream.Read(bytes, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        sw = 3
                        Exit Select
                    End Try
                    DTReceive = ASCIIEncoding.ASCII.GetString(bytes)
                    If DTReceive.Substring(0, 10).Equals("#S_N_MM_OK") Then
                        sw = 2
                    Else
                        If i < 3 Then
                            i += 1
                            sw = 0
                        Else
                            i = 0
                            sw = 3
                        End If
                    End If

                Case 2
                    ThreadSucces = True
                    sw = 4


                Case 3
                    mIsConnected = False
                    sw = 4
                    Try
                        networkStream.Close()
                    Catch ex As Exception
                        Console.WriteLine("networkstream already closed")
                    End Try
                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") & vbCrLf & lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)


                Case 4
            End Select

        End While
        sw = 0
        i = 0
        ThreadRunning = False

    End Sub

    ''' <summary>
    ''' Frame: "*S_P_MM", packet length high and low, the packet (60000 bytes, the last one the
    ''' remainder), XOR of all bytes before it, one zero byte. Reply "#S_P_MM_OK".
    ''' </summary>
    Private Sub mSendMultimediaPacket(Packet() As Byte)
        ' mSendUploadFrame returns only after an acknowledgement or the failure path, so packets
        ' go out strictly one at a time.
        mSendUploadFrame(PacketFrame("*S_P_MM", Packet), "#S_P_MM_OK")
    End Sub

    ''' <summary>
    ''' Frame: "*S_E_MM" alone, after the last packet of a media file. Reply "#S_E_MM_OK".
    ''' </summary>
    Private Sub mSendMultimediaEnd()
        mSendUploadFrame(Encoding.ASCII.GetBytes("*S_E_MM"), "#S_E_MM_OK")
    End Sub

    ''' <summary>
    ''' Frame: "*S_N_DB", the name typed in dlgExport (UTF-8), "*", checksum, one zero byte, as in
    ''' mRequestSendMultimedia. Reply "#S_N_DB_OK".
    ''' </summary>
    Private Sub mRequestSendDataBase(FileName As String)
        Dim sendBytes As Byte() = Encoding.UTF8.GetBytes("*S_N_DB" + FileName + "*")
        ReDim Preserve sendBytes(sendBytes.Length + 1)
        ' The checksum covers the text bytes, indices 0 to Length - 3, and lands at Length - 2,
        ' leaving the final byte zero.
        sendBytes(sendBytes.Length - 2) = XorOf(sendBytes, sendBytes.Length - 3)
        mSendUploadFrame(sendBytes, "#S_N_DB_OK")
    End Sub

    ''' <summary>
    ''' Frame: "*S_P_DB", laid out like the media packet. Reply "#S_P_DB_OK".
    ''' </summary>
    Private Sub mSendDataBasePacket(Packet() As Byte)
        mSendUploadFrame(PacketFrame("*S_P_DB", Packet), "#S_P_DB_OK")
    End Sub

    ''' <summary>
    ''' Frame: "*S_E_DB" alone, after the last database packet. Reply "#S_E_DB_OK".
    ''' </summary>
    Private Sub mSendDataBaseEnd()
        mSendUploadFrame(Encoding.ASCII.GetBytes("*S_E_DB"), "#S_E_DB_OK")
    End Sub

    ' Header, packet length (high, low), the packet, checksum, one zero byte.
    Private Function PacketFrame(header As String, Packet() As Byte) As Byte()
        ' The header must be exactly 7 ASCII bytes, because the length bytes go to fixed indices 7
        ' and 8 and the packet starts at index 9.
        Dim sendBytes As Byte() = Encoding.ASCII.GetBytes(header)
        ' Upper bound Packet.Length + 10 gives Packet.Length + 11 bytes: 9 header and length
        ' bytes, the packet, the checksum and a trailing zero.
        ReDim Preserve sendBytes(Packet.Length + 10)
        ' The length field keeps only 16 bits, so a packet must be at most 65535 bytes. A
        ' 60000-byte packet (&HEA60) gives 234 then 96; a 100-byte packet gives 0 then 100.
        sendBytes(7) = CByte((Packet.Length And &HFF00) >> 8)
        sendBytes(8) = CByte(Packet.Length And &HFF)
        Packet.CopyTo(sendBytes, 9)
        ' Index Packet.Length + 9 receives the XOR of bytes 0 to Packet.Length + 8, which covers
        ' the header, the length and the packet.
        sendBytes(sendBytes.Length - 2) = XorOf(sendBytes, sendBytes.Length - 3)
        Return sendBytes
    End Function

    ' XOR of bytes 0 to last.
    Private Function XorOf(sendBytes As Byte(), last As Integer) As Byte
        ' Needs a non-empty array with last below its length. When last is 0 the loop does not run
        ' and byte 0 itself is returned.
        Dim XOR_Result As Byte = sendBytes(0)
        For iss = 1 To last
            XOR_Result = XOR_Result Xor sendBytes(iss)
        Next
        Return XOR_Result
    End Function

    ''' <summary>
    ''' The exchange the upload workers share, as in mRequestSendMultimedia: write the frame, accept
    ''' a reply that starts with ack, send at most 4 times, then close the stream and tell the user.
    ''' </summary>
    Private Sub mSendUploadFrame(sendBytes As Byte(), ack As String)
        ' sw and i are Static per instance, so the five upload wrappers above share one copy. The
        ' reset after the loop keeps consecutive calls independent, but calls must not overlap.
        ThreadRunning = True
        Static i As Byte = 0
        Static sw As Object = 0

        While sw < 4
            Select Case sw
                Case 0
                    If tcpClient.Connected Then
                        Try
                            ' A failed write goes straight to state 3. A resend after a wrong
                            ' reply writes the same array again, unchanged.
                            networkStream.Write(sendBytes, 0, sendBytes.Length)
                            sw = 1
                        Catch ex As Exception
                            Console.WriteLine(ex)
                            sw = 3
                        End Try
                    Else
                        sw = 3
                    End If

                Case 1
                    Dim bytes(tcpClient.ReceiveBufferSize) As Byte
                    Dim DTReceive As String
                    Try
                        networkStream.Read(bytes, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        sw = 3
                        Exit Select
                    End Try
                    DTReceive = ASCIIEncoding.ASCII.GetString(bytes)
                    ' Compares ack.Length characters. The string has ReceiveBufferSize + 1
                    ' characters, so Substring needs ReceiveBufferSize of at least ack.Length - 1.
                    If DTReceive.Substring(0, ack.Length).Equals(ack) Then
                        sw = 2
                    Else
                        If i < 3 Then
                            i += 1
                            sw = 0
                        Else
                            i = 0
                            sw = 3
                        End If
                    End If

                Case 2
                    ' Sets the shared success flag; the failure path leaves it as it was.
                    ThreadSucces = True
                    sw = 4

                Case 3
                    mIsConnected = False
                    sw = 4
                    Try
                        networkStream.Close()
                    Catch ex As Exception
                        Console.WriteLine("networkstream already closed")
                    End Try
                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") & vbCrLf & lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)

                Case 4
            End Select

        End While
        ' Returns the shared state to 0 so the next upload frame starts by writing; otherwise the
        ' loop would be skipped.
        sw = 0
        i = 0
        ThreadRunning = False

    End Sub

End Class
