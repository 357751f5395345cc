' Runs the external ffprobe tool on a media file, reads its stream and duration report into
' fields, and rates the file's audio as usable or not; it then decodes short slices of that audio
' through CSCore when asked. The constructor stores the name, file and start time, calls
' fillMediaInfo, and then sets mAudioResult and mAudioResultDesc from the audio stream count and
' format it found. Durations are kept in tenths of a second, the same unit getAudioStream takes as
' its position.
Imports CSCore
Imports CSCore.Codecs
Imports CSCore.SoundOut
Imports CSCore.Streams

Public Class cAudio
    Dim mName As String
    Dim mFilename As String
    Dim mStartTime As Long
    ''' <summary>
    ''' Length in tenths of a second, as built from ffprobe's Duration line in fillMediaInfo.
    ''' </summary>
    Dim mDuration As Long
    Dim mAudioFormat As String
    Dim mAudioStereo As Boolean
    Dim mAudioFreq As Integer
    ''' <summary>
    ''' 0 when the audio is accepted, -2 when its codec is not accepted, -1 in every other case.
    ''' </summary>
    Dim mAudioResult As Integer
    Dim mAudioResultDesc As String
    Dim mVideoStreams As Integer
    Dim mAudioStreams As Integer

    Const fSample = 4000


    Public Sub New(name As String, filename As String, starttime As Long)
        mName = name
        mFilename = filename
        mStartTime = starttime
        fillMediaInfo()
        ' Only exactly one audio stream whose codec text contains mp3 or mp4a gets 0. A single
        ' stream of another codec gets -2. Any other count, including more than one stream, gets
        ' -1.
        If mAudioStreams > 0 Then
            If mAudioStreams = 1 Then
                If mAudioFormat.Contains("mp3") Or mAudioFormat.Contains("mp4a") Then
                    mAudioResult = 0
                    mAudioResultDesc = "Audio OK"
                Else
                    mAudioResult = -2
                    mAudioResultDesc = "Audio format " + mAudioFormat + " not supprted"
                End If
            Else
                mAudioResult = -1
                mAudioResultDesc = "Selected file contains no audio streams"
            End If
        Else
            mAudioResult = -1
            mAudioResultDesc = "Selected file contains no audio streams"
        End If
    End Sub

    Public Sub fillMediaInfo()
        Dim s As String
        Dim ss() As String
        Dim i As Integer
        Dim durationText As String
        durationText = ""
        Dim ii As Integer
        Dim params() As String

        ' The file name is wrapped in quotes so that a path with spaces reaches ffprobe as one
        ' argument.
        Dim startInfo As New System.Diagnostics.ProcessStartInfo("tools\ffprobe")
        startInfo.UseShellExecute = False
        startInfo.CreateNoWindow = True
        startInfo.RedirectStandardOutput = True
        startInfo.RedirectStandardError = True
        startInfo.Arguments = "-i " + """" + mFilename + """"
        Dim prcs As New System.Diagnostics.Process
        prcs.StartInfo = startInfo

        prcs.Start()
        Dim sr As System.IO.StreamReader = prcs.StandardOutput
        Dim se As System.IO.StreamReader = prcs.StandardError
        ' stderr is read at the same time as stdout, so a long report cannot fill its pipe.
        Dim se1Task = se.ReadToEndAsync()
        ' The stream and duration lines are parsed from stderr only; stdout is read here just to
        ' drain it.
        s = sr.ReadToEnd
        Dim se1 As String
        se1 = se1Task.Result

        ' The counters start from zero on each call, but format, frequency and duration keep their
        ' old values when no matching line appears.
        mVideoStreams = 0
        mAudioStreams = 0

        ss = se1.Split(Environment.NewLine)
        For i = 0 To ss.Length - 1
            If ss(i).Contains("Stream #") Then
                If ss(i).Contains("Audio:") Then
                    mAudioStreams += 1
                    ii = ss(i).IndexOf("Audio:")
                    ' For a tail such as " mp3, 44100 Hz, stereo, s16p", params(0) is " mp3",
                    ' params(1) is " 44100 Hz" and params(2) is " stereo".
                    params = ss(i).Substring(ii + 6).Split(",")
                    ' With several audio streams, the values of the last one win.
                    mAudioFormat = params(0)
                    If params(2).Contains("stereo") Then
                        mAudioStereo = True
                    Else
                        mAudioStereo = False
                    End If
                    ' Splitting " 44100 Hz" on spaces gives an empty first element, so index 1 is
                    ' "44100".
                    mAudioFreq = params(1).Split(" ")(1)
                End If
            End If
            If ss(i).Contains("Duration: ") Then

                ' The 11 characters at offset 13 are read as hh:mm:ss.t and converted to tenths.
                ' For example, 00:01:23.4 gives 0 + 600 + 230 + 4 = 834.
                durationText = ss(i).Substring(13, 11)
                mDuration = CDbl(durationText.Substring(0, 2)) * 36000
                mDuration += CDbl(durationText.Substring(3, 2)) * 600
                mDuration += CDbl(durationText.Substring(6, 2)) * 10
                mDuration += CDbl(durationText.Substring(9, 1))


            End If
        Next
        ' The readers and process are closed only after both outputs have been read to the end.
        sr.Close()
        se.Close()
        prcs.Close()
    End Sub

    ''' <summary>
    ''' Same parsing as fillMediaInfo, except that it also counts stream lines containing Video:
    ''' into mVideoStreams.
    ''' </summary>
    Public Sub fillMediaInfo_old()
        Dim s As String
        Dim ss() As String
        Dim i As Integer
        Dim durationText As String
        durationText = ""
        Dim ii As Integer
        Dim params() As String

        Dim startInfo As New System.Diagnostics.ProcessStartInfo("tools\ffprobe")
        startInfo.UseShellExecute = False
        startInfo.CreateNoWindow = True
        startInfo.RedirectStandardOutput = True
        startInfo.RedirectStandardError = True
        startInfo.Arguments = "-i " + """" + mFilename + """"
        Dim prcs As New System.Diagnostics.Process
        prcs.StartInfo = startInfo

        prcs.Start()
        Dim sr As System.IO.StreamReader = prcs.StandardOutput
        Dim se As System.IO.StreamReader = prcs.StandardError
        ' stderr is read at the same time as stdout, so a long report cannot fill its pipe.
        Dim se1Task = se.ReadToEndAsync()
        s = sr.ReadToEnd
        Dim se1 As String
        se1 = se1Task.Result

        mAudioStreams = 0
        mVideoStreams = 0

        ss = se1.Split(Environment.NewLine)
        For i = 0 To ss.Length - 1
            If ss(i).Contains("Stream #") Then
                If ss(i).Contains("Audio:") Then
                    ii = ss(i).IndexOf("Audio:")
                    mAudioStreams += 1
                    params = ss(i).Substring(ii + 6).Split(",")
                    mAudioFormat = params(0)
                    If params(2).Contains("stereo") Then
                        mAudioStereo = True
                    Else
                        mAudioStereo = False
                    End If
                    mAudioFreq = params(1).Split(" ")(1)
                End If
                If ss(i).Contains("Video:") Then
                    mVideoStreams += 1
                End If
            End If
            If ss(i).Contains("Duration: ") Then

                durationText = ss(i).Substring(13, 11)
                mDuration = CDbl(durationText.Substring(0, 2)) * 36000
                mDuration += CDbl(durationText.Substring(3, 2)) * 600
                mDuration += CDbl(durationText.Substring(6, 2)) * 10
                mDuration += CDbl(durationText.Substring(9, 1))


            End If
        Next
        sr.Close()
        se.Close()
        prcs.Close()
    End Sub


    ReadOnly Property AudioStreams As Integer
        Get
            Return mAudioStreams
        End Get
    End Property

    Public Property Name As String
        Get
            ' An empty name falls back to the file name.
            If mName <> "" Then
                Name = mName
            Else
                Name = mFilename
            End If
        End Get
        Set(value As String)
            mName = value
        End Set
    End Property

    Public Property FileName As String
        Get
            If mFilename <> "" Then
                FileName = mFilename
            Else
                FileName = mFilename
            End If

        End Get
        Set(value As String)
            mFilename = value
        End Set
    End Property

    Public Property Duration As Long
        Get
            Return mDuration
        End Get
        Set(value As Long)
            mDuration = value
        End Set
    End Property

    Public Property StartTime As Long
        Get
            Return mStartTime
        End Get
        Set(value As Long)
            mStartTime = value
        End Set
    End Property


    Public Property str As String
        Get
            ' The duration appears here as a count of tenths. Assigning to str has no effect.
            str = "Audio " + mName + "(" + mFilename + "), duration: " + CStr(mDuration)
        End Get
        Set(value As String)

        End Set
    End Property


    ''' <summary>
    ''' Decodes one tenth of a second starting at tenth*100 ms, opening and closing a decoder on
    ''' every call. For tenth 25 that is 2500 to 2600 ms. At 44100 Hz 16-bit stereo, 100 ms is
    ''' 17640 bytes.
    ''' </summary>
    Public Function getAudioStream(tenth As Long) As Byte()
        Dim audsource As IWaveSource
        ' A fresh decoder is chosen from the file on every call and disposed before returning.
        audsource = CodecFactory.Instance.GetCodec(mFilename)
        Dim starttime As TimeSpan
        Dim endtime As TimeSpan
        starttime = New TimeSpan(0, 0, 0, 0, tenth * 100)
        endtime = New TimeSpan(0, 0, 0, 0, (tenth + 1) * 100)
        audsource.SetPosition(starttime)
        ' GetBytes turns the 100 ms span into a byte count for the decoder's own wave format.
        Dim bytes_pedidos = audsource.GetBytes(endtime - starttime)
        ' A VB array bound is the last index, so the buffer holds exactly the bytes requested, and
        ' it is cut to the bytes Read reports.
        Dim buffer(bytes_pedidos - 1) As Byte
        Dim bytes_leidos = audsource.Read(buffer, 0, bytes_pedidos)
        audsource.Dispose()
        ' If Read returns 0, the bound becomes -1 and an empty array is returned.
        ReDim Preserve buffer(bytes_leidos - 1)
        Return buffer
    End Function


End Class
