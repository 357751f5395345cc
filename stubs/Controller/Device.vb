' Stands in for the show controller device: reads the frames that src/TcpComunications*.vb writes,
' checks them, prints one line per frame and answers with the ack the program's worker waits for.
' A frame with a bad checksum gets no answer, so the worker times out and resends it. *PING is
' never answered. Uploaded media and databases are written into the folder given to New.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

Public Class Device

    ' Fixed frame lengths in bytes; the frames missing here have a length field or end in "*".
    Private Shared ReadOnly Fixed As New Dictionary(Of String, Integer) From {
        {"*CONNECT", 8}, {"*DISCONNECT", 11}, {"*PAUSE", 6}, {"*STOP", 5}, {"*PING", 5},
        {"*S_E_MM", 7}, {"*S_E_DB", 7},
        {"*SC_DMX", 12}, {"*SC_OUT", 12}, {"*SCNC_DMX", 14}, {"*SCNC_OUT", 14},
        {"*SC_HDLR", 13}, {"*SC_RGB", 13}, {"*S_TENTH", 13}, {"*R_TENTH", 13},
        {"*SCNC_HDLR", 15}, {"*SCNC_RGB", 15}, {"*SC_RGBW", 16}, {"*SCNC_RGBW", 18}}

    ' Every header, longest first, so "*SC_RGBW" is tried before "*SC_RGB".
    Private Shared ReadOnly Headers As String() = Fixed.Keys.Concat(
        {"*C_WIFI", "*SVMM", "*S_N_MM", "*S_P_MM", "*S_N_DB", "*S_P_DB"}).OrderByDescending(Function(h) h.Length).ToArray()

    ' Frames that end in the XOR of all bytes before it and one zero (DMX and OUT: two zeros).
    Private Shared ReadOnly WithChecksum As String() = {
        "*SC_HDLR", "*SCNC_HDLR", "*SC_RGB", "*SCNC_RGB", "*SC_RGBW", "*SCNC_RGBW",
        "*S_TENTH", "*R_TENTH", "*S_N_MM", "*S_P_MM", "*S_N_DB", "*S_P_DB"}

    Private ReadOnly folder As String
    Private buf(131071) As Byte
    Private count As Integer

    ' The upload in progress: its .part file, final name and (for media) announced size.
    Private mediaFile As FileStream, mediaName As String, mediaSize As Long
    Private dbFile As FileStream, dbName As String

    Public Sub New(folder As String)
        Me.folder = folder
    End Sub

    Public Sub Serve(stream As NetworkStream)
        Dim chunk(65535) As Byte
        Do
            Dim n = stream.Read(chunk, 0, chunk.Length)
            If n = 0 Then Return
            If count + n > buf.Length Then ReDim Preserve buf(Math.Max(buf.Length * 2, count + n) - 1)
            Buffer.BlockCopy(chunk, 0, buf, count, n)
            count += n
            Do
                Dim used = TakeFrame(stream)
                If used = 0 Then Exit Do
                Buffer.BlockCopy(buf, used, buf, 0, count - used)
                count -= used
            Loop While count > 0
        Loop
    End Sub

    ' Drops an unfinished upload when the client goes.
    Public Sub Close()
        Drop(mediaFile)
        Drop(dbFile)
    End Sub

    Private Shared Sub Drop(ByRef f As FileStream)
        If f Is Nothing Then Return
        f.Close()
        File.Delete(f.Name)
        f = Nothing
    End Sub

    ' Handles the frame at the front of buf and returns its length, or 0 to wait for more bytes.
    Private Function TakeFrame(stream As NetworkStream) As Integer
        Dim waiting = False
        Dim bad = 0
        Dim badHeader = ""
        For Each h In Headers
            If count < h.Length Then
                If h.StartsWith(Encoding.ASCII.GetString(buf, 0, count), StringComparison.Ordinal) Then waiting = True
                Continue For
            End If
            If Encoding.ASCII.GetString(buf, 0, h.Length) <> h Then Continue For
            Dim n = FrameLength(h)
            If n < 0 Then
                waiting = True
            ElseIf n > 0 AndAlso Valid(h, n) Then
                Answer(h, n, stream)
                Return n
            ElseIf bad = 0 Then
                bad = If(n > 0, n, h.Length)
                badHeader = h
            End If
        Next
        If waiting Then Return 0
        If bad > 0 Then
            Console.WriteLine($"{badHeader.Substring(1),-10} bad checksum or layout, {bad} bytes dropped, no answer")
            Return bad
        End If
        ' Not a frame: drop everything up to the next "*".
        Dim nxt = Array.IndexOf(buf, CByte(42), 1, count - 1)
        If nxt < 0 Then nxt = count
        Console.WriteLine($"?          {nxt} unknown bytes dropped")
        Return nxt
    End Function

    ' Length of the frame with header h at the front of buf, -1 if it has not all arrived, 0 if malformed.
    Private Function FrameLength(h As String) As Integer
        Dim n As Integer
        If Fixed.ContainsKey(h) Then
            n = Fixed(h)
        ElseIf h = "*C_WIFI" Then
            ' len ssid 00 len key 00 cs
            If count < 10 Then Return -1
            n = 10 + buf(7)
            If count < n Then Return -1
            n += buf(9 + buf(7)) + 2
        ElseIf h = "*S_P_MM" OrElse h = "*S_P_DB" Then
            ' hi lo packet cs 00
            If count < 9 Then Return -1
            n = 11 + buf(7) * 256 + buf(8)
        Else
            ' *SVMM<prog>*<file>* 00 00, *S_N_MM<file>*<size>* cs 00, *S_N_DB<name>* cs 00
            Dim p = h.Length - 1
            For k = 1 To If(h = "*S_N_DB", 1, 2)
                p = Array.IndexOf(buf, CByte(42), p + 1, count - p - 1)
                If p < 0 Then Return If(count > 4096, 0, -1)
            Next
            n = p + 3
        End If
        Return If(count < n, -1, n)
    End Function

    Private Function Valid(h As String, n As Integer) As Boolean
        If WithChecksum.Contains(h) Then Return buf(n - 1) = 0 AndAlso buf(n - 2) = XorOf(n - 3)
        If h.EndsWith("_DMX") OrElse h.EndsWith("_OUT") Then Return buf(n - 1) = 0 AndAlso buf(n - 2) = 0 AndAlso buf(n - 3) = XorOf(n - 4)
        If h = "*C_WIFI" Then Return buf(n - 1) = XorOf(n - 2) AndAlso buf(8 + buf(7)) = 0 AndAlso buf(n - 2) = 0
        If h = "*SVMM" Then Return buf(n - 1) = 0 AndAlso buf(n - 2) = 0
        Return True
    End Function

    Private Function XorOf(last As Integer) As Byte
        Dim x As Byte = 0
        For i = 0 To last
            x = x Xor buf(i)
        Next
        Return x
    End Function

    ' Prints the frame and writes its ack, or nothing when the frame cannot be taken.
    Private Sub Answer(h As String, n As Integer, stream As NetworkStream)
        Dim p = h.Length
        Dim ack As String = "#" & h.Substring(1) & "_OK"
        Dim text As String
        Select Case h
            Case "*PING"
                text = "(no answer)"
                ack = Nothing
            Case "*CONNECT", "*DISCONNECT"
                text = ""
            Case "*PAUSE"
                text = "pause"
            Case "*STOP"
                text = "stop"
            Case "*SC_HDLR", "*SCNC_HDLR"
                text = $"channel {buf(p)} value {buf(p + 1) * 256 + buf(p + 2)}"
            Case "*SC_DMX", "*SCNC_DMX", "*SC_OUT", "*SCNC_OUT"
                text = $"channel {buf(p)} value {buf(p + 1)}"
            Case "*SC_RGB", "*SCNC_RGB"
                text = $"channel {buf(p)} R {buf(p + 1)} G {buf(p + 2)} B {buf(p + 3)}"
            Case "*SC_RGBW", "*SCNC_RGBW"
                text = $"channel {buf(p)} R {buf(p + 1)} G {buf(p + 2)} B {buf(p + 3)} W {buf(p + 4) * 256 + buf(p + 5)}"
            Case "*S_TENTH", "*R_TENTH"
                Dim t = buf(p) * 65536 + buf(p + 1) * 256 + buf(p + 2)
                text = If(h = "*S_TENTH", "show", "play from") & $" tenth {t} ({t \ 36000:00}:{t \ 600 Mod 60:00}:{t \ 10 Mod 60:00}.{t Mod 10})"
            Case "*C_WIFI"
                Dim ssid = Encoding.Latin1.GetString(buf, 8, buf(7))
                text = $"WiFi SSID ""{ssid}"", key of {buf(9 + buf(7))} characters"
            Case "*SVMM"
                Dim parts = Encoding.UTF8.GetString(buf, p, n - p - 3).Split("*"c)
                Dim found = parts(1) <> "" AndAlso File.Exists(Path.Combine(folder, Path.GetFileName(parts(1))))
                text = $"program ""{parts(0)}"" media ""{parts(1)}"" " & If(found, "held", "not held")
                ack = If(found, "#SVMM_OK", "#SVMM_KO")
            Case "*S_N_MM"
                Dim parts = Encoding.UTF8.GetString(buf, p, n - p - 3).Split("*"c)
                Drop(mediaFile)
                mediaName = Path.GetFileName(parts(0))
                If mediaName = "" OrElse Not Long.TryParse(parts(1), mediaSize) Then
                    text = $"bad media request ""{parts(0)}"" size ""{parts(1)}"""
                    ack = Nothing
                Else
                    mediaFile = File.Create(Path.Combine(folder, mediaName & ".part"))
                    text = $"media ""{mediaName}"" of {mediaSize} bytes"
                End If
            Case "*S_N_DB"
                Drop(dbFile)
                dbName = Path.GetFileName(Encoding.UTF8.GetString(buf, p, n - p - 3))
                If Not dbName.EndsWith(".db", StringComparison.OrdinalIgnoreCase) Then dbName &= ".db"
                dbFile = File.Create(Path.Combine(folder, dbName & ".part"))
                text = $"database ""{dbName}"""
            Case "*S_P_MM", "*S_P_DB"
                Dim f = If(h = "*S_P_MM", mediaFile, dbFile)
                If f Is Nothing Then
                    text = "packet with no upload open"
                    ack = Nothing
                Else
                    f.Write(buf, p + 2, n - p - 4)
                    text = $"packet of {n - p - 4} bytes, {f.Length} so far"
                End If
            Case Else ' "*S_E_MM", "*S_E_DB"
                Dim f = If(h = "*S_E_MM", mediaFile, dbFile)
                If f Is Nothing Then
                    text = "end with no upload open"
                    ack = Nothing
                ElseIf h = "*S_E_MM" AndAlso f.Length <> mediaSize Then
                    text = $"media ""{mediaName}"" has {f.Length} of {mediaSize} bytes: dropped"
                    ack = Nothing
                    Drop(mediaFile)
                Else
                    Dim saved = Path.Combine(folder, If(h = "*S_E_MM", mediaName, dbName))
                    text = $"saved {saved} ({f.Length} bytes)"
                    f.Close()
                    File.Move(f.Name, saved, True)
                    If h = "*S_E_MM" Then mediaFile = Nothing Else dbFile = Nothing
                End If
        End Select
        Console.WriteLine($"{h.Substring(1),-10} {text}" & If(ack Is Nothing, If(h = "*PING", "", " -> no answer"), " -> " & ack))
        If ack IsNot Nothing Then
            Dim reply = Encoding.ASCII.GetBytes(ack)
            stream.Write(reply, 0, reply.Length)
        End If
    End Sub

End Class
