' Stands in for the show controller device (see Device.vb): listens on 127.0.0.1 and serves one
' client at a time until Ctrl+C or SIGTERM.
' Usage: Controller [port] [folder]   (port 14400, folder ./controller-data by default)
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices

Module Program
    Private listener As TcpListener
    Private client As TcpClient
    Private stopping As Boolean

    Function Main(args As String()) As Integer
        Dim port As Integer = 14400
        Dim folder As String = Path.Combine(Directory.GetCurrentDirectory(), "controller-data")
        If args.Length > 0 AndAlso Not Integer.TryParse(args(0), port) Then
            Console.Error.WriteLine("usage: Controller [port] [folder]")
            Return 2
        End If
        If args.Length > 1 Then folder = Path.GetFullPath(args(1))
        Directory.CreateDirectory(folder)

        Using sigInt = PosixSignalRegistration.Create(PosixSignal.SIGINT, AddressOf OnSignal),
              sigTerm = PosixSignalRegistration.Create(PosixSignal.SIGTERM, AddressOf OnSignal)
            listener = New TcpListener(IPAddress.Loopback, port)
            listener.Start()
            Console.WriteLine($"listening on 127.0.0.1:{port}, files in {folder}")
            While Not stopping
                Try
                    client = listener.AcceptTcpClient()
                Catch ex As Exception When stopping
                    Exit While
                End Try
                Console.WriteLine($"client {client.Client.RemoteEndPoint} connected")
                Dim dev As New Device(folder)
                Try
                    dev.Serve(client.GetStream())
                Catch ex As Exception
                    If Not stopping Then Console.WriteLine($"connection lost: {ex.Message}")
                Finally
                    dev.Close()
                    client.Close()
                End Try
                Console.WriteLine("client gone")
            End While
        End Using
        Console.WriteLine("stopped")
        Return 0
    End Function

    ' Ctrl+C or SIGTERM: stop accepting, drop the client, and let Main return.
    Private Sub OnSignal(ctx As PosixSignalContext)
        ctx.Cancel = True
        stopping = True
        listener?.Stop()
        client?.Close()
    End Sub
End Module
