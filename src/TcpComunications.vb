' Drives a TCP link to a remote server: Connect stores the address and starts a connect thread,
' and each later command runs on a worker thread of its own. ThreadRunning is the busy flag they
' all share. A command starts only while it is False and sets it to True before its thread starts,
' so two sends or a send and a ping do not write to the stream together. ShowTenth, PlayFromTenth,
' PlayerPause, PlayerStop and SendWIFIconfiguration block the caller until their worker ends,
' while SendAllCurrentColors and SendPing return at once. ComprobarAlvimex only reads a program
' and builds a table of channels whose first and closing points differ.
Imports System.Windows.Media.Animation
Imports System.Net.Sockets
Imports System.Threading
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class TcpComunications
    Private CommsTimeoutMs As Integer = 2000
    Private mIsConnected As Boolean
    Private ComunicationsThread As Thread
    Private mIPserver As String
    Private mPortServer As Integer
    ''' <summary>
    ''' One client instance is created with the object, and KillConnections closes this same
    ''' instance.
    ''' </summary>
    Public tcpClient As New TcpClient()
    Private mMediaExist As Boolean = False
    Private networkStream As NetworkStream
    ''' <summary>
    ''' Read and written from several threads without locking; while it is True, every command
    ''' method starts no thread.
    ''' </summary>
    Private ThreadRunning As Boolean = False
    ''' <summary>
    ''' Holds the result of the last mSendWIFIconfiguration run and is never reset between calls.
    ''' </summary>
    Private ThreadSucces As Boolean = False
    Public connecting As Boolean = False
    Public Uploading As Boolean = False ' No pings while a program is being sent

    Public Property IPserver() As String
        Get
            Return mIPserver
        End Get
        Set(ByVal value As String)
            mIPserver = value
        End Set
    End Property

    Public Property PortServer() As Integer
        Get
            Return mPortServer
        End Get
        Set(ByVal value As Integer)
            mPortServer = value
        End Set
    End Property

    Public Property ConnectionState() As Boolean
        Get
            Return mIsConnected
        End Get
        Set(ByVal value As Boolean)
            mIsConnected = value
        End Set
    End Property

    ''' <summary>
    ''' Closes the client, then the stream, and swallows any exception, such as networkStream still
    ''' being Nothing. If closing the client throws, the stream is not closed.
    ''' </summary>
    Public Sub KillConnections()
        Try
            tcpClient.Close()
            networkStream.Close()
        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Connect does not set ThreadRunning itself, so it only refuses to start while a command holds
    ''' the flag; the address and port are stored even then.
    ''' </summary>
    Public Sub Connect(ByVal mPort As Integer, ByVal mIP As String)


        ' 100000-byte buffers and 4000 ms timeouts are applied first; any failure here is ignored
        ' and the connect thread still starts.
        Try
            tcpClient.ReceiveBufferSize = 100000
            tcpClient.SendBufferSize = 100000
            tcpClient.SendTimeout = 4000
            tcpClient.ReceiveTimeout = 4000
        Catch

        End Try

        IPserver = mIP
        PortServer = mPort
        If (ThreadRunning = False) Then
            ComunicationsThread = New Thread(AddressOf Me.ConnectToserver)
            ComunicationsThread.Start()
        End If


    End Sub

    ''' <summary>
    ''' The caller spins in the While loop until the worker ends, so this call blocks for the whole
    ''' exchange and Join then returns at once. If ThreadRunning is already True, the request is
    ''' dropped without notice.
    ''' </summary>
    Public Sub ShowTenth(ByVal mTenth As Long)
        If (ThreadRunning = False) Then

            ThreadRunning = True
            ComunicationsThread = New Thread(Sub() mShowTenth(mTenth))
            ComunicationsThread.Start()
            While ComunicationsThread.IsAlive
            End While
            ComunicationsThread.Join()
        End If

    End Sub

    ''' <summary>
    ''' Same blocking pattern as ShowTenth, running mPlayFromTenth for the given tenth.
    ''' </summary>
    Public Sub PlayFromTenth(ByVal mTenth As Long)
        If (ThreadRunning = False) Then
            ThreadRunning = True
            ComunicationsThread = New Thread(Sub() mPlayFromTenth(mTenth))
            ComunicationsThread.Start()
            While ComunicationsThread.IsAlive
            End While
            ComunicationsThread.Join()
        End If

    End Sub

    Public Sub PlayerPause()
        If (ThreadRunning = False) Then
            ThreadRunning = True
            ComunicationsThread = New Thread(Sub() mPlayerPause())
            ComunicationsThread.Start()
            While ComunicationsThread.IsAlive
            End While
            ComunicationsThread.Join()
        End If

    End Sub
    Public Sub PlayerStop()
        If (ThreadRunning = False) Then
            ThreadRunning = True
            ComunicationsThread = New Thread(Sub() mPlayerStop())
            ComunicationsThread.Start()
            While ComunicationsThread.IsAlive
            End While
            ComunicationsThread.Join()
        End If

    End Sub

    Public Sub SendPing()
        If (ThreadRunning = False And Not Uploading) Then
            ' Unlike the other commands, this returns at once without waiting for the ping to
            ' finish.
            ' The ping's thread is not stored in ComunicationsThread, which a command waits on.
            ThreadRunning = True
            Dim pingThread As New Thread(Sub() mSendPing())
            pingThread.Start()
        End If

    End Sub

    ''' <summary>
    ''' Blocks like ShowTenth and hands back the worker's result through ThreadSucces. If a command
    ''' is already running, the value left by the previous call is returned, False if there was
    ''' none. Declared without As, so the Boolean comes back as Object.
    ''' </summary>
    Public Function SendWIFIconfiguration(ByVal SSID As String, Password As String)
        If (ThreadRunning = False) Then
            ThreadRunning = True
            ComunicationsThread = New Thread(Sub() ThreadSucces = mSendWIFIconfiguration(SSID, Password))
            ComunicationsThread.Start()
            While ComunicationsThread.IsAlive
            End While
            ComunicationsThread.Join()
        End If

        Return ThreadSucces
    End Function
    ''' <summary>
    ''' Returns without waiting. With out and outVal at their default of -1, every output channel
    ''' keeps its programmed value.
    ''' </summary>
    Public Sub SendAllCurrentColors(ByVal prog As cProgram, ByVal Tenth As Integer, Optional ByVal out As Integer = -1, Optional ByVal outVal As Integer = -1)
        If (ThreadRunning = False) Then
            ' Set before the thread starts, so a second send or a ping right after this call
            ' finds it set and does not write to the stream at the same time.
            ThreadRunning = True
            ComunicationsThread = New Thread(Sub() mSendAllCurrentColors(prog, Tenth, out, outVal))
            ComunicationsThread.Start()
        End If
    End Sub
    ''' <summary>
    ''' Runs on the worker thread and sends each channel of the current sequence at Tenth, then
    ''' clears ThreadRunning so the next command can start.
    ''' </summary>
    Private Sub mSendAllCurrentColors(ByVal prog As cProgram, ByVal Tenth As Integer, ByVal out As Integer, ByVal outVal As Integer)
        ThreadRunning = True

        ' Both initial sends use channel 0 and value 0; a failure in either is ignored and the
        ' per-channel sends still run.
        Try
            mSendColorHDLR(0, 0)
            mSendColorDMX(0, 0)
        Catch

        End Try

        Dim channel As Integer

        ' Each loop stops at Length - 2, so the last element of each channel array is never sent.
        ' Each channel has its own Try, so one failed send skips only that channel.
        For i = 0 To (prog(prog.currSequence).pwmChannels.Length - 2)
            Try


                'Ej 257- 508 - dmx
                If (prog(prog.currSequence).pwmChannels(i).IsDMX) Then
                    ' DMX channels are numbered from 257 here, so channel 257 is sent as DMX
                    ' channel 1.
                    channel = prog(prog.currSequence).pwmChannels(i).Channel - 256
                    ' Times 10 divided by 3.9215 maps 0 to 100 onto 0 to 255: 50 gives about 127.5
                    ' and goes out as 128, and 100 gives 255. Above about 100.19, CByte overflows
                    ' and the Catch skips that channel.
                    mSendColorDMX_NC(channel, CByte(prog(prog.currSequence).pwmChannels(i).getValueAtTenth(Tenth) * 10 / 3.9215))
                Else
                    channel = prog(prog.currSequence).pwmChannels(i).Channel
                    Console.WriteLine("Valor: " & (prog(prog.currSequence).pwmChannels(i).getValueAtTenth(Tenth) * 10).ToString)

                    ' Non-DMX PWM values are only scaled by 10, with no byte conversion, so 50 is
                    ' sent as 500.
                    mSendColorHDLR_NC(channel, (prog(prog.currSequence).pwmChannels(i).getValueAtTenth(Tenth) * 10))
                End If

            Catch

            End Try
        Next

        For i = 0 To (prog(prog.currSequence).rgbChannels.Length - 2)
            Try

                channel = prog(prog.currSequence).rgbChannels(i).Channel
                Console.WriteLine("0 -> " & prog(prog.currSequence).rgbChannels(i).getValueAtTenth(Tenth)(0).ToString)
                Console.WriteLine("1 -> " & prog(prog.currSequence).rgbChannels(i).getValueAtTenth(Tenth)(1).ToString)
                Console.WriteLine("2 -> " & prog(prog.currSequence).rgbChannels(i).getValueAtTenth(Tenth)(2).ToString)
                ' All three components go out unscaled, and getValueAtTenth is evaluated again for
                ' each one.
                mSendColorRGB_NC(channel, (prog(prog.currSequence).rgbChannels(i).getValueAtTenth(Tenth)(0)), (prog(prog.currSequence).rgbChannels(i).getValueAtTenth(Tenth)(1)), (prog(prog.currSequence).rgbChannels(i).getValueAtTenth(Tenth)(2)))
            Catch

            End Try
        Next

        For i = 0 To (prog(prog.currSequence).rgbwChannels.Length - 2)
            Try

                channel = prog(prog.currSequence).rgbwChannels(i).Channel
                ' Only the fourth component is multiplied by 10; the first three are sent as
                ' returned.
                mSendColorRGBW_NC(channel, prog(prog.currSequence).rgbwChannels(i).getValueAtTenth(Tenth)(0), prog(prog.currSequence).rgbwChannels(i).getValueAtTenth(Tenth)(1), prog(prog.currSequence).rgbwChannels(i).getValueAtTenth(Tenth)(2), (prog(prog.currSequence).rgbwChannels(i).getValueAtTenth(Tenth)(3) * 10))
            Catch

            End Try
        Next

        For i = 0 To (prog(prog.currSequence).outChannels.Length - 2)
            Try

                channel = prog(prog.currSequence).outChannels(i).Channel
                ' With the default out of -1 no channel matches. When out is 0 or more, the
                ' matching channel gets outVal and the others get their value at Tenth, with no
                ' scaling.
                If (out >= 0 And channel = out) Then
                    mSendColorDMX_NC(channel, outVal)
                Else
                    mSendColorDMX_NC(channel, (prog(prog.currSequence).outChannels(i).getValueAtTenth(Tenth)))

                End If

            Catch ex As Exception

            End Try
        Next
        ThreadRunning = False

    End Sub

    ''' <summary>
    ''' Row 0 holds PWM, row 1 RGB and row 2 RGBW channels, each coded as 1000 + index, the code
    ''' dlgAlvimexInfo reads. RGB channel 4 is stored as 1004 in row 1. Every code is at least
    ''' 1000, so zero cells are unused.
    ''' </summary>
    Public Function ComprobarAlvimex(ByVal prog As cProgram) As Integer(,)
        ' Starts at three rows by one column. ReDim Preserve can only grow the last dimension, so
        ' the table widens as matches are found and the three rows share its columns.
        Dim canales As Integer(,) = New Integer(2, 0) {}

        Dim puntoactual = 0
        Dim puntomax = 0

        For i = 0 To prog(0).pwmChannels.Length - 2
            Try
                ' A channel counts as changing when its first point differs from the point at
                ' Length - 2. Each hit widens the table by one, so after n hits there are n + 1
                ' columns and the last one stays zero.
                If (prog(0).pwmChannels(i).Points(0).Value <> (prog(0).pwmChannels(i).Points(prog(0).pwmChannels(i).Points.Length - 2).Value)) Then
                    puntoactual += 1
                    ReDim Preserve canales(2, puntoactual)
                    canales(0, puntoactual - 1) = 1000 + i

                End If
            Catch

            End Try
        Next
        ' puntomax keeps the widest count so far, and the counter restarts so RGB codes fill row 1
        ' from column 0.
        If (puntoactual > puntomax) Then puntomax = puntoactual
        puntoactual = 0


        For i = 0 To prog(0).rgbChannels.Length - 2
            Try


                For q = 0 To 2
                    If (prog(0).rgbChannels(i).Points(0).Value(q) <> prog(0).rgbChannels(i).Points(prog(0).rgbChannels(i).Points.Length - 2).Value(q)) Then
                        puntoactual += 1
                        ' Widens only past the current width. Example: 2 PWM hits leave columns 0
                        ' to 2; RGB hits 1 and 2 fit, and hit 3 widens to columns 0 to 3 and is
                        ' stored at column 2.
                        If (puntoactual > puntomax) Then
                            ReDim Preserve canales(2, puntoactual)
                        End If

                        canales(1, puntoactual - 1) = 1000 + i
                        ' Stops at the first differing component, so a channel is listed once even
                        ' if all its components change.
                        Exit For

                    End If
                Next

            Catch

            End Try
        Next
        If (puntoactual > puntomax) Then puntomax = puntoactual
        puntoactual = 0

        For i = 0 To prog(0).rgbwChannels.Length - 2
            Try


                ' RGBW channels are checked on four components by the same rule and fill row 2.
                For q = 0 To 3
                    If (prog(0).rgbwChannels(i).Points(0).Value(q) <> prog(0).rgbwChannels(i).Points(prog(0).rgbwChannels(i).Points.Length - 2).Value(q)) Then
                        puntoactual += 1
                        If (puntoactual > puntomax) Then
                            ReDim Preserve canales(2, puntoactual)

                        End If
                        canales(2, puntoactual - 1) = 1000 + i
                        Exit For

                    End If
                Next
            Catch

            End Try
        Next
        If (puntoactual > puntomax) Then puntomax = puntoactual
        puntoactual = 0
        Return canales

    End Function

End Class
