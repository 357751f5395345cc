' Describes one media file by running the ffprobe tool on it and parsing the text report it writes
' to standard error. The constructor first calls fillMediaInfo, which counts the audio and video
' streams and records their formats, the frame size and the duration. Only after that does it
' grade the file into a result code and message. The properties expose those values, and Name
' falls back to the file path. getAudioStream separately decodes one 100 ms slice of audio through
' the CSCore codec factory, so it reads the file itself rather than the parsed report.
Imports System.IO
Imports System.Windows
Imports CSCore
Imports CSCore.Codecs

Public Class cVideo

    Private mName As String
    Private mFilename As String
    Private mStartTime As Long
    ''' <summary>
    ''' Held in tenths of a second, the same unit as the slice index taken by getAudioStream.
    ''' </summary>
    Private mDuration As Long
    Private mHasAudio As Boolean
    Private mWidth As Integer
    Private mHeight As Integer
    Private mFPS As Decimal
    Private mVideoFormat As String
    Private mAudioFormat As String
    Private mAudioStereo As Boolean
    Private mAudioFreq As Integer
    ''' <summary>
    ''' 0 means the file was accepted. Each negative code, from -1 to -5, names the first check that
    ''' failed, and mVideoResultDesc holds the matching text.
    ''' </summary>
    Private mVideoResult As Integer
    Private mVideoResultDesc As String
    Private mAudioStreams As Integer
    Private mVideoStreams As Integer
    ''' <summary>
    ''' Becomes True when the constructor accepts the file or when getAudioStream finds it on disk,
    ''' and False when getAudioStream cannot find it.
    ''' </summary>
    Private mValidDirectory As Boolean = False

    ''' <summary>
    ''' The checks run in a fixed order and the first failure decides the code. For example, an h264
    ''' file with two video streams and an mp3 track passes the format checks and stops at -3, so
    ''' the audio stream count is never tested.
    ''' </summary>
    Sub New(ByVal name As String, ByVal filename As String, ByVal startTime As Integer)
        mName = name
        mFilename = filename
        mStartTime = startTime
        ' This must run before the checks, because every check reads the counts and formats it
        ' fills in.
        fillMediaInfo()
        If mVideoStreams > 0 Then
            ' mVideoFormat holds the format text of the last video stream parsed. The test is a
            ' substring match, so text such as " h264 (High)" passes.
            If mVideoFormat.Contains("h264") Or mVideoFormat.Contains("mp4") Or mVideoFormat.Contains("mpeg4") Then
                Dim audioSupported As Boolean = True
                ' A file with no audio streams keeps audioSupported True and passes this check.
                If mAudioStreams > 0 Then
                    ' This is also a substring test on the last audio stream's format text, so any
                    ' text containing mp3 or mp4a passes.
                    audioSupported = mAudioFormat.Contains("mp3") Or mAudioFormat.Contains("mp4a")
                End If
                If audioSupported Then
                    If mVideoStreams = 1 Then

                        If (mAudioStreams <= 1) Then
                            mVideoResult = 0
                            mValidDirectory = True
                            mVideoResultDesc = "Video OK"
                        Else
                            mVideoResult = -4
                            mVideoResultDesc = "A maximum of 1 audio stream can be set for a video, " & mAudioStreams & " found"
                        End If
                    Else
                        mVideoResult = -3
                        mVideoResultDesc = "Just 1 video channel can be contained, " & mVideoStreams & " found"
                    End If
                Else
                    mVideoResult = -2
                    mVideoResultDesc = "Audio format " & mAudioFormat & "not supported"
                End If
            Else
                mVideoResult = -1
                mVideoResultDesc = "Video format " & mVideoFormat & "not supported"
            End If
        Else
            mVideoResult = -5
            mVideoResultDesc = "Selected file contains no video streams"
        End If

    End Sub

    Public Property ResultDesc() As String
        Get
            Return mVideoResultDesc
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Property Name() As String
        Get
            ' The constructor is normally given an empty name, so until a name is set this returns
            ' the file path.
            If mName = "" Then
                Return mFilename
            Else
                Return mName
            End If
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property


    Public Property FileName() As String
        Get
            If mFilename = "" Then
                Return mFilename
            Else
                Return mFilename
            End If
        End Get
        Set(ByVal value As String)
            mFilename = value
        End Set
    End Property

    Public Property Duration() As Long
        Get
            Return mDuration
        End Get
        Set(ByVal value As Long)
            mDuration = value
        End Set
    End Property

    Public Property StartTime() As Long
        Get
            Return mStartTime
        End Get
        Set(ByVal value As Long)
            mStartTime = value
        End Set
    End Property


    Public ReadOnly Property AudioStreams() As Integer
        Get
            Return mAudioStreams
        End Get
    End Property

    Public ReadOnly Property VideoStreams() As Integer
        Get
            Return mVideoStreams
        End Get
    End Property

    Public ReadOnly Property ValidDirectory() As Integer
        Get
            Return mValidDirectory
        End Get
    End Property

    ''' <summary>
    ''' Builds a two-line summary, or three lines when an audio stream was seen while parsing.
    ''' </summary>
    Public Property str() As String
        Get
            Dim text As String
            text = "VIDEO: " & mName & "(" & mFilename & "), " _
                & "duration: " & mDuration & ", " _
                & "starttime: " & mStartTime & System.Environment.NewLine
            text = text & "   Video format: " & mVideoFormat & "Size: " & mWidth _
                & "x" & mHeight & ", " _
                & "FPS: " & mFPS
            If mHasAudio Then
                text = text & Environment.NewLine & "   Audio format: " & mAudioFormat
            End If
            Return text
        End Get
        Set(ByVal value As String)

        End Set
    End Property


    ''' <summary>
    ''' Fills the stream counts, formats, frame size, audio details and duration from one ffprobe
    ''' run. The fields keep their previous values when the report contains no matching lines.
    ''' </summary>
    Sub fillMediaInfo()

        ' The tool is started from a path relative to the tools folder, with no shell and no
        ' window.
        Dim aux_startinfo As New ProcessStartInfo("tools\ffprobe")
        aux_startinfo.UseShellExecute = False
        aux_startinfo.CreateNoWindow = True
        aux_startinfo.RedirectStandardOutput = True
        aux_startinfo.RedirectStandardError = True
        ' The file name is wrapped in double quotes so that a path containing spaces stays a
        ' single argument.
        aux_startinfo.Arguments = "-i " & Chr(34) & mFilename & Chr(34)
        Dim aux_proc As New Process()
        aux_proc.StartInfo = aux_startinfo
        aux_proc.Start()
        Dim aux_output As StreamReader = aux_proc.StandardOutput
        Dim aux_error As StreamReader = aux_proc.StandardError
        ' stderr is read at the same time as stdout, so a long report cannot fill its pipe.
        Dim auxErrorTask = aux_error.ReadToEndAsync()
        Dim auxOutput As String = aux_output.ReadToEnd()
        Dim auxError As String = auxErrorTask.Result
        Dim outputAux() As String
        Dim outputAux2() As String
        Dim auxInfo As String = ""
        Dim i As Integer
        Dim posAux As Integer

        ' The counts are reset so the constructor's checks only see the streams found in this run.
        mVideoStreams = 0
        mAudioStreams = 0

        outputAux = auxError.Split(Environment.NewLine)
        For i = 0 To outputAux.Length - 1
            If (outputAux(i).Contains("Stream #")) Then
                If (outputAux(i).Contains("Audio:")) Then
                    mHasAudio = True
                    mAudioStreams += 1
                    posAux = outputAux(i).IndexOf("Audio:")
                    ' For text such as " mp3, 44100 Hz, stereo, fltp", field 0 is the format,
                    ' field 1 the rate and field 2 the channel layout.
                    outputAux2 = outputAux(i).Substring(posAux + 6).Split(",")
                    mAudioFormat = outputAux2(0)
                    If outputAux2(2).Contains("stereo") Then
                        mAudioStereo = True
                    Else
                        mAudioStereo = False
                    End If
                    ' Splitting " 44100 Hz" on spaces gives an empty first item, so index 1 is the
                    ' number 44100.
                    mAudioFreq = CInt(outputAux2(1).Split(" ")(1))
                End If
                If (outputAux(i).Contains("Video:")) Then
                    mVideoStreams += 1
                    posAux = outputAux(i).IndexOf("Video:")
                    outputAux2 = outputAux(i).Substring(posAux + 6).Split(",")
                    mVideoFormat = outputAux2(0)
                    Dim auxString As String
                    Dim ini, fin As Integer
                    ' Groups in parentheses can contain commas, as in "yuv420p(tv, bt709)", which
                    ' would shift the comma-separated fields. So every group is removed before
                    ' splitting.
                    If outputAux(i).Contains("(") Then
                        auxString = outputAux(i)
                        While auxString.Contains("(")
                            ini = auxString.IndexOf("(")
                            fin = auxString.IndexOf(")")
                            ' Each pass cuts the text from the first "(" through the first ")".
                            auxString = auxString.Remove(ini, (fin - ini + 1))
                        End While
                        ' This splits the whole line rather than the text after "Video:". The
                        ' leading "Stream #0:0: Video: h264 " becomes field 0, so the frame size
                        ' is still field 2, as it is in the unstripped case.
                        outputAux2 = auxString.Split(",")
                    End If
                    ' A field of " 1280x720 [SAR 1:1 DAR 16:9]" gives the token "1280x720", so the
                    ' width is 1280 and the height is 720.
                    mWidth = outputAux2(2).Split(" ")(1).Split("x")(0)
                    mHeight = outputAux2(2).Split(" ")(1).Split("x")(1).Replace(",", "")
                End If
            End If
            If outputAux(i).Contains("Duration: ") Then
                ' Takes 11 characters starting at offset 13, in the form hh:mm:ss.ff.
                auxInfo = outputAux(i).Substring(13, 11)
                ' Converts the time to tenths of a second using hours, minutes, seconds and the
                ' first decimal digit. For example, 00:01:30.25 gives 0 + 600 + 300 + 2 = 902.
                mDuration = CDbl(auxInfo.Substring(0, 2)) * 36000
                mDuration += CDbl(auxInfo.Substring(3, 2)) * 600
                mDuration += CDbl(auxInfo.Substring(6, 2)) * 10
                mDuration += CDbl(auxInfo.Substring(9, 1))
            End If
        Next
        aux_output.Close()
        aux_error.Close()
        aux_proc.Close()
    End Sub

    ''' <summary>
    ''' Returns the decoded bytes for one tenth-second slice. For tenth = 902, that is 90200 ms to
    ''' 90300 ms. The codec is reopened, and closed again, on every call.
    ''' </summary>
    Function getAudioStream(ByVal tenth As Long) As Byte()
        ' If the file is missing, the caller gets this one-byte array back.
        Dim aux_buffer(0) As Byte
        If My.Computer.FileSystem.FileExists(mFilename) Then
            Dim aux_wave As IWaveSource = CodecFactory.Instance.GetCodec(mFilename)
            Dim ini, fin As TimeSpan
            ini = New TimeSpan(0, 0, 0, 0, tenth * 100)
            fin = New TimeSpan(0, 0, 0, 0, (tenth + 1) * 100)
            aux_wave.SetPosition(ini)
            ' GetBytes turns the 100 ms span into a byte count for the source's own wave format.
            Dim numBytes As Long = aux_wave.GetBytes(fin - ini)
            ReDim aux_buffer(numBytes - 1)
            Dim bytesRead As Integer = aux_wave.Read(aux_buffer, 0, numBytes)
            aux_wave.Dispose()
            ' Read can return fewer bytes near the end of the audio, so the buffer is trimmed to
            ' what was actually read.
            ReDim Preserve aux_buffer(bytesRead - 1)
            mValidDirectory = True
        Else
            mValidDirectory = False
            ' Shows a warning whose title comes from the language resources. The caller still
            ' receives the one-byte buffer.
            MessageBox.Show("NO SE HA ENCONTRADO EL ARCHIVO MULTIMEDIA" & Chr(13) & Chr(10) & _
                            "COMPRUEBE QUE EL ARCHIVO SE ENCUENTRA EN EL DIRECTORIO CORRECTO", lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
        Return aux_buffer
    End Function

End Class
