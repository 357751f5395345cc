' Stands in for CSCore's IWaveSource: the decoded-audio source that CodecFactory.GetCodec returns.
' Only the members that src/cAudio.vb and src/cVideo.vb call; like CSCore's, it is IDisposable.
Namespace CSCore

    ''' <summary>A decoded audio stream read as raw sample bytes.</summary>
    Public Interface IWaveSource
        Inherits IDisposable
        ''' <summary>Moves the read position to the given time from the start (block-aligned).</summary>
        Sub SetPosition(position As TimeSpan)
        ''' <summary>Byte count that the given duration takes in this source's format, block-aligned.</summary>
        Function GetBytes(duration As TimeSpan) As Long
        ''' <summary>Reads up to count bytes into buffer at offset; returns how many were read (0 at the end).</summary>
        Function Read(buffer As Byte(), offset As Integer, count As Integer) As Integer
    End Interface

End Namespace
