''' <summary>
''' Tests cSequence's channel bookkeeping: address clashes between PWM, RGB, RGBW and output
''' channels, the sequence end time, audio slicing by tenth, and how groups reorder and renumber
''' channels. Clip builds media objects without their constructors, so only the start and length
''' need setting. Channel and group arrays end in a Nothing slot, so a length is one more than the
''' item count and Groups.Length - 2 is the newest group.
''' </summary>
Public Class SequenceTests
    ' Media clips without running ffprobe: only StartTime and Duration matter to the sequence.
    Friend Shared Function Clip(Of T)(start As Long, duration As Long) As T
        ' GetUninitializedObject runs no constructor, so every field starts at its default; the
        ' two properties are then set through late binding on Object, and the result converts back
        ' to T.
        Dim c As Object = System.Runtime.CompilerServices.RuntimeHelpers.GetUninitializedObject(GetType(T))
        c.StartTime = start
        c.Duration = duration
        Return c
    End Function

    <Fact>
    Public Sub RgbAndRgbwChannelsTakeBlocksOfFourPwmAddresses()
        Dim seq As New cSequence(0)
        seq.addPWMChannel(New cPWMChannel(7, "H", False))
        ' PWM address 7 lies in the block 4 to 7 that RGB or RGBW channel 1 would use, leaving
        ' channel 2 (8 to 11) free.
        Assert.Equal({False, True}, {seq.isRGBChannelFree(1), seq.isRGBChannelFree(2)})
        Assert.Equal({False, True}, {seq.isRGBWChannelFree(1), seq.isRGBWChannelFree(2)})
    End Sub

    <Fact>
    Public Sub AddRefusesATakenChannelNumberAndStoresNothing()
        Dim seq As New cSequence(0)
        For ch = 0 To 2
            seq.addPWMChannel(New cPWMChannel(ch, "", False))
        Next
        ' RGB 0 would cover PWM 0 to 3, which are partly taken; RGB 1 fits and returns its place,
        ' 0.
        Assert.Equal(-1, seq.addRGBChannel(New cRGBChannel(0, "")))
        Assert.Equal(0, seq.addRGBChannel(New cRGBChannel(1, "")))
        ' RGBW 1 overlaps RGB 1; the lengths of 2 and 1 (one channel plus the empty slot, or the
        ' slot alone) show that nothing refused was stored.
        Assert.Equal(-1, seq.addRGBWChannel(New cRGBWChannel(1, "")))
        Assert.Equal(2, seq.rgbChannels.Length)
        Assert.Equal(1, seq.rgbwChannels.Length)
        Assert.False(seq.isPWMChannelFree(7))
        Assert.Equal(0, seq.addOutputChannel(New cOutputChannel(3, "")))
        Assert.Equal(-1, seq.addOutputChannel(New cOutputChannel(3, "")))
        ' A DMX dimmer at 260 holds output 4.
        seq.addPWMChannel(New cPWMChannel(260, "", True))
        Assert.Equal(-1, seq.addOutputChannel(New cOutputChannel(4, "")))
    End Sub

    <Fact>
    Public Sub EndTenthIsTheLatestMediaEndOrPoint()
        Dim seq As New cSequence(0)
        seq.addVideo(Clip(Of cVideo)(0, 500))
        seq.addAudio(Clip(Of cAudio)(0, 300))
        ' The end is start plus duration of the latest clip, 0 + 500, until a point at 800 lies
        ' later.
        Assert.Equal(500L, seq.getEndTenth())
        Dim ch As New cPWMChannel(0, "H", False)
        ch.addPoint(New cPWMPoint(800, 50, ""))
        seq.addPWMChannel(ch)
        Assert.Equal(800L, seq.getEndTenth())
    End Sub

    <Fact>
    Public Sub AudioSliceHoldsTheBytesOfItsTenthAndReleasesTheFile()
        ' 8000 Hz, 8-bit mono: 800 bytes a tenth; the file holds 1000 bytes of 7s.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "slice" & Guid.NewGuid().ToString("N") & ".wav")
        Using w As New IO.BinaryWriter(IO.File.Create(path))
            ' Header of a PCM wave file: a 16-byte format chunk, format 1, one channel, 8000
            ' samples and 8000 bytes a second, 1-byte blocks of 8 bits, then the 1000 data bytes.
            w.Write("RIFF".ToCharArray()) : w.Write(36 + 1000) : w.Write("WAVEfmt ".ToCharArray())
            w.Write(16) : w.Write(CShort(1)) : w.Write(CShort(1)) : w.Write(8000) : w.Write(8000) : w.Write(CShort(1)) : w.Write(CShort(8))
            w.Write("data".ToCharArray()) : w.Write(1000) : w.Write(Enumerable.Repeat(CByte(7), 1000).ToArray())
        End Using
        Try
            Dim aud = Clip(Of cAudio)(0, 2)
            aud.FileName = path
            ' Tenth 0 takes 800 bytes; tenth 1 gets only the 200 left in the file.
            Assert.Equal(Enumerable.Repeat(CByte(7), 800), aud.getAudioStream(0))
            Assert.Equal(Enumerable.Repeat(CByte(7), 200), aud.getAudioStream(1))
            ' No decoder is left holding the file.
            Using IO.File.Open(path, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)
            End Using
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub GroupMembersAreListedBehindTheFirstAndAGroupHoldsOneTypeThatAnyMemberCanLeave()
        Dim seq As New cSequence(0)
        For Each name In {"A", "B", "C", "D"}
            seq.addPWMChannel(New cPWMChannel(Asc(name), name, False))
        Next
        seq.addOutputChannel(New cOutputChannel(0, "O"))
        seq.addGroup("G")
        Assert.Equal(0, seq.setChannelGroup("B", 0))
        Assert.Equal(0, seq.setChannelGroup("D", 0))
        ' G already holds PWM channels, so the output channel is refused.
        Assert.Equal(-1, seq.setChannelGroup("O", 0))
        ' D moves from place 3 to just behind B, the group's first member, pushing C back; A is
        ' ungrouped and stays first.
        Assert.Equal({"A", "B", "D", "C", Nothing}, Array.ConvertAll(seq.pwmChannels, Function(c) c?.Name))
        Assert.Equal("D", seq.getChannelName(2))
        Assert.Equal(-1, seq.outChannels(0).Group)
        ' Leaving a group is allowed while ungrouped channels of another type exist.
        Assert.Equal(0, seq.setChannelGroup("D", -1))
        Assert.Equal({-1, 0, -1, -1}, Array.ConvertAll(seq.pwmChannels, Function(c) If(c Is Nothing, -2, c.Group)).Take(4))
    End Sub

    <Fact>
    Public Sub DeleteGroupUngroupsItsMembersAndShiftsLaterGroupsDown()
        Dim seq As New cSequence(0)
        For Each name In {"A", "B", "C"}
            seq.addGroup(name)
            seq.addPWMChannel(New cPWMChannel(Asc(name), name, False))
            ' Groups.Length - 2 is the group just added, so each channel gets a group of its own.
            seq.setChannelGroup(name, seq.Groups.Length - 2)
        Next
        seq.deleteGroup(1)
        Assert.Equal({"A", "C", Nothing}, seq.Groups)
        ' B's group is gone, so B becomes ungrouped, and C's group index drops from 2 to 1.
        Assert.Equal({0, -1, 1}, {seq.pwmChannels(0).Group, seq.pwmChannels(1).Group, seq.pwmChannels(2).Group})
    End Sub

    <Fact>
    Public Sub RemoveChannelRemovesTheOneListedAtThatPlace()
        ' Each type gets a group holding its first and fourth channel, so each lists as 1, 4, 2, 3.
        Dim seq As New cSequence(0)
        For n = 0 To 3
            ' Indexing the string gives its nth character, so the names end in 1 to 4.
            Dim id As String = "1234"(n)
            seq.addPWMChannel(New cPWMChannel(n, "H" & id, False))
            seq.addRGBChannel(New cRGBChannel(10 + n, "R" & id))
            seq.addRGBWChannel(New cRGBWChannel(20 + n, "W" & id))
            seq.addOutputChannel(New cOutputChannel(n, "O" & id))
        Next
        For Each type In {"H", "R", "W", "O"}
            seq.addGroup(type)
            seq.setChannelGroup(type & "1", seq.Groups.Length - 2)
            seq.setChannelGroup(type & "4", seq.Groups.Length - 2)
        Next
        ' Place 1 in each list, ordered 1, 4, 2, 3, is channel 4, so 1, 2 and 3 remain in order.
        seq.removePWMChannel(1)
        seq.removeRGBChannel(1)
        seq.removeRGBWChannel(1)
        seq.removeOutputChannel(1)
        Assert.Equal({"H1", "H2", "H3", Nothing}, Array.ConvertAll(seq.pwmChannels, Function(c) c?.Name))
        Assert.Equal({"R1", "R2", "R3", Nothing}, Array.ConvertAll(seq.rgbChannels, Function(c) c?.Name))
        Assert.Equal({"W1", "W2", "W3", Nothing}, Array.ConvertAll(seq.rgbwChannels, Function(c) c?.Name))
        Assert.Equal({"O1", "O2", "O3", Nothing}, Array.ConvertAll(seq.outChannels, Function(c) c?.Name))
    End Sub
End Class
