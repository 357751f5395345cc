' Asks the connected peer over TCP whether a media file exists for a given program, using a small
' state machine: send the query, read the reply, then finish on success or on failure. A reply
' beginning #SVMM_OK sets mMediaExist to True and #SVMM_KO sets it to False, while any other reply
' resends the query. Success sets ThreadSucces. A send or read error, a lost connection or running
' out of retries closes the stream, clears mIsConnected and shows a localized warning.
' ThreadRunning stays True while the loop runs.
Imports System.Text
Imports System.Windows

Partial Public Class TcpComunications

    Private Sub mAskIfMediaExist(ByVal ProgName As String, ByVal FileName As String)
        ThreadRunning = True
        ' retries and state are Static, so they keep their values between calls. Resetting both to
        ' zero after the loop makes the next call start by sending again.
        Static retries As Byte = 0
        Static state As Object = 0

        Do While state < 4
            Select Case state
                Case 0
                    If tcpClient.Connected Then
                        Dim sendBytes As Byte() = Encoding.ASCII.GetBytes("*SVMM" + ProgName + "*" + FileName + "*")
                        ' The new upper bound is Length + 1, so two zero bytes are added to the
                        ' end. For ProgName "A" and FileName "B", the 9-byte text is sent as 11
                        ' bytes.
                        ReDim Preserve sendBytes(sendBytes.Length + 1)
                        Try
                            networkStream.Write(sendBytes, 0, sendBytes.Length)
                            state = 1
                        Catch ex As Exception
                            Console.WriteLine(ex)
                            state = 3
                        End Try
                    Else
                        state = 3
                    End If
                Case 1
                    Dim bytes(tcpClient.ReceiveBufferSize) As Byte
                    Dim returndata As String
                    Try
                        networkStream.Read(bytes, 0, tcpClient.ReceiveBufferSize)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                        state = 3
                        Exit Select
                    End Try
                    returndata = Encoding.ASCII.GetString(bytes)
                    ' Only the first eight characters decide the outcome, and the rest of the
                    ' buffer is ignored.
                    If returndata.Substring(0, 8).Equals("#SVMM_OK") Then
                        mMediaExist = True
                        state = 2
                    ElseIf returndata.Substring(0, 8).Equals("#SVMM_KO") Then
                        mMediaExist = False
                        state = 2
                    Else
                        mMediaExist = False
                        ' An unrecognized reply causes at most three resends, so four sends in
                        ' all, before the failure path runs. retries is cleared on that path.
                        If retries < 3 Then
                            retries = retries + 1
                            state = 0
                        Else
                            retries = 0
                            state = 3
                        End If
                    End If
                Case 2
                    ThreadSucces = True
                    state = 4
                Case 3
                    mIsConnected = False
                    ' state is set to 4 before the cleanup, so the loop still ends even when Close
                    ' throws.
                    state = 4
                    Try
                        networkStream.Close()
                    Catch ex As Exception
                        Console.WriteLine("networkstream already closed")
                    End Try
                    MessageBox.Show(lang.rm.GetString("msgBoxText12_1") & vbCrLf & lang.rm.GetString("msgBoxText12_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Case 4
            End Select
        Loop

        state = 0
        retries = 0
        ThreadRunning = False
    End Sub

End Class
