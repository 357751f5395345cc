' Stands in for CSCore.Codecs.CodecFactory: opens a media file as an IWaveSource. Decoding is handed
' on to NAudio: WaveFileReader for .wav, and Media Foundation (MediaFoundationReader, Windows only)
' for mp3, mp4 and everything else.

Namespace CSCore.Codecs

    Public NotInheritable Class CodecFactory

        Private Shared ReadOnly mInstance As New CodecFactory()

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Instance As CodecFactory
            Get
                Return mInstance
            End Get
        End Property

        ''' <summary>Opens fileName with a decoder picked by its extension.</summary>
        Public Function GetCodec(fileName As String) As IWaveSource
            Dim reader As WaveStream
            Select Case Path.GetExtension(fileName).ToLowerInvariant()
                Case ".wav", ".wave"
                    reader = New WaveFileReader(fileName)
                Case Else
                    reader = New MediaFoundationReader(fileName)
            End Select
            Return New NAudioWaveSource(reader)
        End Function

    End Class

    ''' <summary>IWaveSource over an NAudio WaveStream.</summary>
    Friend NotInheritable Class NAudioWaveSource
        Implements IWaveSource

        Private ReadOnly mReader As WaveStream

        Friend Sub New(reader As WaveStream)
            mReader = reader
        End Sub

        Public Sub SetPosition(position As TimeSpan) Implements IWaveSource.SetPosition
            Dim target As Long = GetBytes(position)
            Dim length As Long = mReader.Length
            If length > 0 AndAlso target > length Then target = length - length Mod BlockAlign()
            mReader.Position = target
        End Sub

        Public Function GetBytes(duration As TimeSpan) As Long Implements IWaveSource.GetBytes
            ' Integer tick arithmetic: 100 ms at 176400 B/s is exactly 17640 bytes.
            Dim bytes As Long = duration.Ticks * mReader.WaveFormat.AverageBytesPerSecond \ TimeSpan.TicksPerSecond
            Return bytes - bytes Mod BlockAlign()
        End Function

        Public Function Read(buffer As Byte(), offset As Integer, count As Integer) As Integer Implements IWaveSource.Read
            ' Keep reading until count is met or the stream ends: decoders may hand back less per call.
            Dim total As Integer = 0
            While total < count
                Dim n As Integer = mReader.Read(buffer, offset + total, count - total)
                If n <= 0 Then Exit While
                total += n
            End While
            Return total
        End Function

        ''' <summary>Closes the decoder and the file it reads.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            mReader.Dispose()
        End Sub

        Private Function BlockAlign() As Integer
            Return Math.Max(1, mReader.WaveFormat.BlockAlign)
        End Function

    End Class

End Namespace
