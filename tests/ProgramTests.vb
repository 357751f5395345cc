''' <summary>
''' Exercises cProgram's day sequences: mapping a flat channel index to a channel type and place,
''' cloning a day into another day or into a standalone undo sequence, replacing and copying day
''' slots, and resetting one day. Each test builds channels on one day and calls a single cProgram
''' operation. It then checks that copies hold equal values in separate objects and that other days
''' are left as they were.
''' </summary>
Public Class ProgramTests
    <Fact>
    Public Sub FlatChannelIndexGivesTypeAndSubChannel()
        Dim prog As New cProgram("P", "")
        Dim seq = prog(0)
        For n = 0 To 2
            seq.addPWMChannel(New cPWMChannel(n, "", False))
        Next
        seq.addRGBChannel(New cRGBChannel(10, ""))
        seq.addRGBChannel(New cRGBChannel(11, ""))
        seq.addRGBWChannel(New cRGBWChannel(20, ""))
        seq.addOutputChannel(New cOutputChannel(0, "O1"))
        seq.addOutputChannel(New cOutputChannel(1, "O2"))
        Dim found As New List(Of Integer)
        ' Flat indices run through PWM (0 to 2), RGB (3 to 4), RGBW (5) and output (6 to 7)
        ' channels in that order, so 3 gives type 1, place 0, and 7 gives type 3, place 1.
        For Each flat In {2, 3, 5, 7}
            prog.currChannel = flat
            found.AddRange({seq.getChannelType(flat), prog.currSubChannel})
        Next
        Assert.Equal({0, 2, 1, 0, 2, 0, 3, 1}, found)
        Assert.Equal("O2", prog.getCurrentChannelName())
        ' Index 8 is one past the last channel, so no type is found.
        Assert.Equal(-1, seq.getChannelType(8))
    End Sub

    <Fact>
    Public Sub BothClonesBuildSeparateChannelsAndPoints()
        Dim prog As New cProgram("P", "")
        Dim pwm As New cPWMChannel(0, "H", False), rgb As New cRGBChannel(1, "R"), rgbw As New cRGBWChannel(2, "W"), out As New cOutputChannel(0, "O")
        pwm.addPoint(New cPWMPoint(100, 20, ""))
        rgb.addPoint(New cRGBPoint(100, 1, 2, 3, "", 0, 0, 0))
        rgbw.addPoint(New cRGBWPoint(100, 1, 2, 3, 4, "", 0, 0, 0))
        out.addState(New cOutputState(100, True, ""))
        prog(0).addPWMChannel(pwm)
        prog(0).addRGBChannel(rgb)
        prog(0).addRGBWChannel(rgbw)
        prog(0).addOutputChannel(out)
        ' CloneSeq(1) fills day 1 from day 0 before the input channel exists, so only the undo
        ' copy below is checked for inputs.
        prog.CloneSeq(1)
        prog(0).addInputChannel(New cInputChannel(0, "I", {1, 2, 0}, {0, 300, 0}))
        Dim fresh As New cSequence(0)
        prog.CloneSeqToNewSeq(fresh, False)
        ' Undo snapshots keep the inputs, with action arrays of their own.
        Assert.Equal({1, 2, 0}, fresh.inChannels(0).Actions)
        Assert.NotSame(prog(0).inChannels(0).Actions, fresh.inChannels(0).Actions)
        ' Each copy must own new point and state objects, yet read back the same value at tenth
        ' 100 as the originals.
        For Each copy In {prog(1), fresh}
            Assert.NotSame(pwm.Points(0), copy.pwmChannels(0).Points(0))
            Assert.NotSame(rgb.Points(0), copy.rgbChannels(0).Points(0))
            Assert.NotSame(rgbw.Points(0), copy.rgbwChannels(0).Points(0))
            Assert.NotSame(out.States(0), copy.outChannels(0).States(0))
            Assert.Equal(20D, copy.pwmChannels(0).getValueAtTenth(100))
            Assert.Equal(New Byte() {1, 2, 3}, copy.rgbChannels(0).getValueAtTenth(100))
            Assert.Equal(New Decimal() {1, 2, 3, 4}, copy.rgbwChannels(0).getValueAtTenth(100))
            Assert.True(copy.outChannels(0).getValueAtTenth(100))
        Next
    End Sub

    <Fact>
    Public Sub ClonesKeepCopiedGroupIndicesPointingAtTheirGroup()
        Dim prog As New cProgram("P", "")
        prog(0).addGroup("G")
        prog(0).addPWMChannel(New cPWMChannel(0, "H", False))
        prog(0).setChannelGroup("H", 0)
        Dim undo As New cSequence(0)
        undo.addGroup("OLD")
        prog.CloneSeqToNewSeq(undo, False)
        ' The clone replaces the target's groups, so "OLD" is gone and only G remains, followed by
        ' the trailing empty slot.
        Assert.Equal({"G", Nothing}, undo.Groups)
        Assert.Equal("G", undo.Groups(undo.pwmChannels(0).Group))
        prog(1).addGroup("OTHER")
        ' Day 1's own group OTHER must not shift the copied channel's group index away from G.
        prog.CloneSeq(1)
        Assert.Equal("G", prog(1).Groups(prog(1).pwmChannels(0).Group))
    End Sub

    <Fact>
    Public Sub EveryDaySlotCanBeReplacedAndACopiedDayIsADayOfItsOwn()
        Dim prog As New cProgram("P", "")
        For n = 0 To 6
            Dim seq As New cSequence(n)
            prog(n) = seq
            Assert.Same(seq, prog(n))
        Next
        prog(1).addPWMChannel(New cPWMChannel(0, "H", False))
        prog.copySequence(1, 3)
        Assert.NotSame(prog(1), prog(3))
        Assert.Equal({1, 3}, {prog(1).Day, prog(3).Day})
        Assert.Equal("H", prog(3).pwmChannels(0).Name)
        prog(3).addPWMChannel(New cPWMChannel(1, "J", False))
        ' Length 2 is day 1's single channel plus the trailing empty slot, so adding to day 3 left
        ' day 1's array alone.
        Assert.Equal(2, prog(1).pwmChannels.Length)
    End Sub

    <Fact>
    Public Sub ResetSequenceEmptiesAndClearsOnlyThatDay()
        Dim prog As New cProgram("P", "")
        prog(0).Ciclic = "TRUE"
        Dim seq = prog(2)
        seq.Ciclic = "TRUE"
        For n = 0 To 1
            seq.addPWMChannel(New cPWMChannel(n, "", False))
            seq.addRGBChannel(New cRGBChannel(10 + n, ""))
            seq.addRGBWChannel(New cRGBWChannel(20 + n, ""))
            seq.addOutputChannel(New cOutputChannel(n, ""))
            seq.addInputChannel(New cInputChannel(n, "", Nothing, Nothing))
            seq.addVideo(SequenceTests.Clip(Of cVideo)(100 * n, 10))
            seq.addAudio(SequenceTests.Clip(Of cAudio)(100 * n, 10))
        Next
        prog.resetSequence(2)
        ' Day 0 keeps its "TRUE" while the reset day goes back to "FALSE".
        Assert.Equal({"TRUE", "FALSE"}, {prog(0).Ciclic, seq.Ciclic})
        ' Every list of the reset day, inputs and media included, shrinks to the lone empty slot.
        For Each items As Object() In {seq.pwmChannels, seq.rgbChannels, seq.rgbwChannels, seq.outChannels, seq.inChannels, seq.videos, seq.audios}
            Assert.Equal(New Object() {Nothing}, items)
        Next
    End Sub
End Class
