''' <summary>
''' Holds a program of seven sequences, indexes 0 to 6, which the constructor creates empty, passing
''' each its own index as the day. A current-sequence index selects the sequence that the clone
''' routines read from, and copySequence switches that index for a moment to copy one day onto
''' another. A flat current-channel index runs across the PWM, RGB, RGBW and output channels of the
''' current sequence, and setting it also works out the position inside that channel's own array.
''' CloneSeq appends a copy to an existing sequence and shifts group numbers, CloneSeqToNewSeq fills
''' a fresh one keeping group numbers, and resetSequence empties a sequence in place.
''' </summary>
Public Class cProgram

    Private mName As String
    Private mFileName As String
    ''' <summary>
    ''' Seven slots, indexes 0 to 6; each holds a sequence from the constructor on, and the
    ''' Sequences setter or copySequence can replace one.
    ''' </summary>
    Private mSequences(6) As cSequence
    ''' <summary>
    ''' Index of the sequence that currChannel, getCurrentChannelName, CloneSeq and CloneSeqToNewSeq
    ''' read from.
    ''' </summary>
    Private mCurrSequence As Integer
    ''' <summary>
    ''' Flat index over all channel kinds of the current sequence; -1 after construction.
    ''' </summary>
    Private mCurrChannel As Integer
    ''' <summary>
    ''' Position inside one channel array, worked out by the currChannel setter or set directly
    ''' through currSubChannel.
    ''' </summary>
    Private mSubChannel As Integer
    Private mDT As Long

    Public Sub New(ByVal name As String, ByVal filename As String)
        mName = name
        mFileName = filename
        For dia As Byte = 0 To 6
            ' Each sequence is built with its own index as its day number.
            mSequences(dia) = New cSequence(dia)
        Next
        mCurrSequence = 0
        mCurrChannel = -1
    End Sub

    Public Sub copySequence(ByVal origen As Integer, ByVal destino As Integer)
        ' destino gets a new sequence filled by CloneSeqToNewSeq from origen, so the two days share
        ' no sequence, channel or point objects.
        Dim sel As Integer = mCurrSequence
        ' CloneSeqToNewSeq always reads Sequences(currSequence), so the source is chosen by
        ' switching the current index here and restoring it afterwards.
        mCurrSequence = origen
        ' Whatever sequence was at destino is dropped, not merged into.
        mSequences(destino) = New cSequence(destino)
        ' True means the videos and audios are copied too.
        CloneSeqToNewSeq(mSequences(destino), True)
        mCurrSequence = sel
        mSequences(destino).Day = destino
    End Sub

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return mFileName
        End Get
        Set(ByVal value As String)
            mFileName = value
        End Set
    End Property

    Default Public Property Sequences(ByVal idx As Integer) As cSequence
        Get
            ' Indexes above 6 fall back to sequence 0; a negative index is not caught here and
            ' fails on the array access.
            If idx > 6 Then
                Return mSequences(0)
            Else
                Return mSequences(idx)
            End If

        End Get
        Set(ByVal value As cSequence)
            ' Writes to an index above 6 are ignored without an error.
            If idx <= 6 Then
                mSequences(idx) = value
            End If
        End Set
    End Property

    Public Property currSequence() As Integer
        Get
            Return mCurrSequence
        End Get
        Set(ByVal value As Integer)
            mCurrSequence = value
        End Set
    End Property

    Public Property deltaT() As Long
        Get
            Return mDT
        End Get
        Set(ByVal value As Long)
            mDT = value
        End Set
    End Property

    Public Property currChannel() As Integer
        Get
            Return mCurrChannel
        End Get
        Set(ByVal value As Integer)
            mCurrChannel = value
            ' value is a flat index over the current sequence's PWM, RGB, RGBW and output channels
            ' in that order. Each array keeps a spare last slot, so its count is Length - 1 and
            ' each threshold subtracts one more. Example with 3 PWM, 2 RGB, 1 RGBW and 2 output
            ' channels: 0-2 give PWM 0-2, 3-4 give RGB 0-1, 5 gives RGBW 0, and 6-7 give output
            ' 0-1.
            If value < Sequences(currSequence).pwmChannels.Length - 1 Then
                mSubChannel = value
            ElseIf value < Sequences(currSequence).pwmChannels.Length + Sequences(currSequence).rgbChannels.Length - 2 Then
                mSubChannel = value - (Sequences(currSequence).pwmChannels.Length - 1)
            ElseIf value < Sequences(currSequence).pwmChannels.Length + Sequences(currSequence).rgbChannels.Length + Sequences(currSequence).rgbwChannels.Length - 3 Then
                mSubChannel = value - (Sequences(currSequence).pwmChannels.Length + Sequences(currSequence).rgbChannels.Length - 2)
            ElseIf value < Sequences(currSequence).pwmChannels.Length + Sequences(currSequence).rgbChannels.Length + Sequences(currSequence).rgbwChannels.Length + Sequences(currSequence).outChannels.Length - 4 Then
                mSubChannel = value - (Sequences(currSequence).pwmChannels.Length + Sequences(currSequence).rgbChannels.Length + Sequences(currSequence).rgbwChannels.Length - 3)
            End If
        End Set
    End Property

    Public Property currSubChannel() As Integer
        Get
            Return mSubChannel
        End Get
        Set(ByVal value As Integer)
            mSubChannel = value
        End Set
    End Property

    Public Property str() As String
        Get
            ' The header is followed by each of the seven sequences' own text. The setter discards
            ' whatever is assigned.
            Dim t As String = "PROGRAM " & mName & "(" & mFileName & ")" & Environment.NewLine
            For i = 0 To 6
                t &= mSequences(i).str
            Next
            Return t
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Function getCurrentChannelName() As String
        ' The flat currChannel is passed on unchanged, not the sub-channel position.
        Return Sequences(currSequence).getChannelName(currChannel)
    End Function

    ''' <summary>
    ''' Appends copies of the current sequence's videos, audios, channels, points and groups to sequence
    ''' dest. What dest already holds is kept. Every channel and point is rebuilt with New, so the
    ''' two sequences share no channel or point objects.
    ''' </summary>
    Public Sub CloneSeq(dest As Integer)
        ' A sequence is never appended to itself.
        If dest = currSequence Then
            Exit Sub
        End If
        Dim origenPWM() As cPWMChannel
        Dim pwmC As cPWMChannel
        Dim pwmP() As cPWMPoint
        Dim origenRGB() As cRGBChannel
        Dim rgbC As cRGBChannel
        Dim origenRGBW() As cRGBWChannel
        Dim rgbwC As cRGBWChannel
        Dim rgbP() As cRGBPoint
        Dim rgbwP() As cRGBWPoint
        Dim origenOutput() As cOutputChannel
        Dim outC As cOutputChannel
        Dim origenGrupos() As String
        Dim G As String
        Dim outP() As cOutputState
        ' Count of groups dest already has. Example: dest with 2 groups (Length 3) and a source
        ' channel in group 1 gives the copy group 3, the slot where that group's name lands when
        ' appended. A channel with no group (-1) stays -1.
        Dim gOffset As Integer = Sequences(dest).Groups.Length - 1

        'PRIMERO LOS VOD
        Dim vods(Sequences(currSequence).videos.Length - 2) As cVideo
        For i = 0 To Sequences(currSequence).videos.Length - 2
            ' Each video is rebuilt from Name, FileName and StartTime only and appended after
            ' dest's own.
            vods(i) = New cVideo(Sequences(currSequence).videos(i).Name, Sequences(currSequence).videos(i).FileName, Sequences(currSequence).videos(i).StartTime)
            Sequences(dest).addVideo(vods(i))
        Next
        For i = 0 To Sequences(currSequence).audios.Length - 2
            Sequences(dest).addAudio(New cAudio(Sequences(currSequence).audios(i).Name, Sequences(currSequence).audios(i).FileName, Sequences(currSequence).audios(i).StartTime))
        Next
        '        cPWMChannel copia de cPWMChannel o cPWMChannel copia de objeto pwmC porque esta dimensionado como cPWMChannel
        'PWM
        ReDim origenPWM(Sequences(currSequence).pwmChannels.Length - 2)
        For i = 0 To Sequences(currSequence).pwmChannels.Length - 2
            pwmC = Sequences(currSequence).pwmChannels(i)
            ' The copied groups are appended after dest's own, so group numbers move up by gOffset.
            origenPWM(i) = New cPWMChannel(pwmC.Channel, pwmC.Name, pwmC.IsDMX)
            origenPWM(i).Group = If(pwmC.Group < 0, -1, pwmC.Group + gOffset)
            ' Points is the sorting getter, so every read builds a new time-ordered array and the
            ' copy receives its points in time order.
            ReDim pwmP(pwmC.Points.Length - 2)
            For j = 0 To pwmC.Points.Length - 2
                pwmP(j) = New cPWMPoint(pwmC.Points(j).Decimas, pwmC.Points(j).Value, pwmC.Points(j).Notes)
                origenPWM(i).addPoint(pwmP(j))
            Next
            ' PrintEnable is not copied here, so the new channel keeps the False it starts with.
            Sequences(dest).addPWMChannel(origenPWM(i))
        Next

        'RGB
        ReDim origenRGB(Sequences(currSequence).rgbChannels.Length - 2)
        For i = 0 To Sequences(currSequence).rgbChannels.Length - 2
            rgbC = Sequences(currSequence).rgbChannels(i)
            origenRGB(i) = New cRGBChannel(rgbC.Channel, rgbC.Name)
            origenRGB(i).Group = If(rgbC.Group < 0, -1, rgbC.Group + gOffset)
            ReDim rgbP(rgbC.Points.Length - 2)
            For j = 0 To rgbC.Points.Length - 2
                ' The calibration percentages travel with the colour so the copy interpolates the
                ' same way.
                rgbP(j) = New cRGBPoint(rgbC.Points(j).Decimas, rgbC.Points(j).Value(0), rgbC.Points(j).Value(1), rgbC.Points(j).Value(2), rgbC.Points(j).Notes, rgbC.Points(j).CalRED, rgbC.Points(j).CalGREEN, rgbC.Points(j).CalBLUE)
                origenRGB(i).addPoint(rgbP(j))
            Next
            Sequences(dest).addRGBChannel(origenRGB(i))
        Next

        'RGBW
        ReDim origenRGBW(Sequences(currSequence).rgbwChannels.Length - 2)
        For i = 0 To Sequences(currSequence).rgbwChannels.Length - 2
            rgbwC = Sequences(currSequence).rgbwChannels(i)
            origenRGBW(i) = New cRGBWChannel(rgbwC.Channel, rgbwC.Name)
            origenRGBW(i).Group = If(rgbwC.Group < 0, -1, rgbwC.Group + gOffset)
            ReDim rgbwP(rgbwC.Points.Length - 2)
            For j = 0 To rgbwC.Points.Length - 2
                rgbwP(j) = New cRGBWPoint(rgbwC.Points(j).Decimas, rgbwC.Points(j).Value(0), rgbwC.Points(j).Value(1), rgbwC.Points(j).Value(2), rgbwC.Points(j).Value(3), rgbwC.Points(j).Notes, rgbwC.Points(j).CalRED, rgbwC.Points(j).CalGREEN, rgbwC.Points(j).CalBLUE)
                origenRGBW(i).addPoint(rgbwP(j))
            Next
            Sequences(dest).addRGBWChannel(origenRGBW(i))
        Next

        'RELES
        ReDim origenOutput(Sequences(currSequence).outChannels.Length - 2)
        For i = 0 To Sequences(currSequence).outChannels.Length - 2
            outC = Sequences(currSequence).outChannels(i)
            origenOutput(i) = New cOutputChannel(outC.Channel, outC.Name)
            origenOutput(i).Group = If(outC.Group < 0, -1, outC.Group + gOffset)
            ReDim outP(outC.States.Length - 2)
            For j = 0 To outC.States.Length - 2
                outP(j) = New cOutputState(outC.States(j).Decimas, outC.States(j).State, outC.States(j).Notes)
                ' addState skips a state whose time and on/off value both equal one already added.
                origenOutput(i).addState(outP(j))
            Next
            Sequences(dest).addOutputChannel(origenOutput(i))
        Next

        'GRUPOS
        ReDim origenGrupos(Sequences(currSequence).Groups.Length - 2)
        For i = 0 To Sequences(currSequence).Groups.Length - 2
            G = Sequences(currSequence).Groups(i)
            origenGrupos(i) = G
            ' Names are appended after dest's own, in source order, which is what the gOffset
            ' shift on the channels assumes.
            Sequences(dest).addGroup(origenGrupos(i))
        Next
    End Sub

    ''' <summary>
    ''' Copies the current sequence into dest. It copies media only when SaveMedia is True, every
    ''' channel with its points or states, group number and PrintEnable, the input channels, the
    ''' group names and four settings. Channels already in dest are kept and the copies are appended
    ''' after them.
    ''' </summary>
    Public Sub CloneSeqToNewSeq(dest As cSequence, SaveMedia As Boolean)
        ' dest's groups are reset to the spare slot alone, so the copied names keep their indexes.
        dest.Groups = New String(0) {}
        Dim origenPWM() As cPWMChannel
        Dim pwmC As cPWMChannel
        Dim pwmP() As cPWMPoint
        Dim origenRGB() As cRGBChannel
        Dim rgbC As cRGBChannel
        Dim origenRGBW() As cRGBWChannel
        Dim rgbwC As cRGBWChannel
        Dim rgbP() As cRGBPoint
        Dim rgbwP() As cRGBWPoint
        Dim origenOutput() As cOutputChannel
        Dim outC As cOutputChannel
        Dim origenGrupos() As String
        Dim G As String
        Dim outP() As cOutputState

        'PRIMERO LOS VOD
        If SaveMedia Then
            ' The media copies are rebuilt from Name, FileName and StartTime, as in CloneSeq.
            Dim vods(Sequences(currSequence).videos.Length - 2) As cVideo
            Dim aods(Sequences(currSequence).audios.Length - 2) As cAudio
            For i = 0 To Sequences(currSequence).videos.Length - 2
                vods(i) = New cVideo(Sequences(currSequence).videos(i).Name, Sequences(currSequence).videos(i).FileName, Sequences(currSequence).videos(i).StartTime)
                dest.addVideo(vods(i))
            Next

            'LUEGO LOS AOD
            ReDim vods(Sequences(currSequence).audios.Length - 2)
            For i = 0 To Sequences(currSequence).audios.Length - 2
                aods(i) = New cAudio(Sequences(currSequence).audios(i).Name, Sequences(currSequence).audios(i).FileName, Sequences(currSequence).audios(i).StartTime)
                dest.addAudio(aods(i))
            Next
        End If


        '        cPWMChannel copia de cPWMChannel o cPWMChannel copia de objeto pwmC porque esta dimensionado como cPWMChannel
        'PWM
        ReDim origenPWM(Sequences(currSequence).pwmChannels.Length - 2)
        For i = 0 To Sequences(currSequence).pwmChannels.Length - 2
            pwmC = Sequences(currSequence).pwmChannels(i)
            origenPWM(i) = New cPWMChannel(pwmC.Channel, pwmC.Name, pwmC.IsDMX)
            ' The group number is kept unchanged. This lines up because dest's group list was
            ' reset and is refilled below in the source's order.
            origenPWM(i).Group = pwmC.Group
            ReDim pwmP(pwmC.Points.Length - 2)
            For j = 0 To pwmC.Points.Length - 2
                pwmP(j) = New cPWMPoint(pwmC.Points(j).Decimas, pwmC.Points(j).Value, pwmC.Points(j).Notes)
                origenPWM(i).addPoint(pwmP(j))
            Next
            ' PrintEnable is copied here, unlike in CloneSeq.
            origenPWM(i).PrintEnable = pwmC.PrintEnable
            dest.addPWMChannel(origenPWM(i))
        Next

        'RGB
        ReDim origenRGB(Sequences(currSequence).rgbChannels.Length - 2)
        For i = 0 To Sequences(currSequence).rgbChannels.Length - 2
            rgbC = Sequences(currSequence).rgbChannels(i)
            origenRGB(i) = New cRGBChannel(rgbC.Channel, rgbC.Name)
            origenRGB(i).Group = rgbC.Group
            ReDim rgbP(rgbC.Points.Length - 2)
            For j = 0 To rgbC.Points.Length - 2
                rgbP(j) = New cRGBPoint(rgbC.Points(j).Decimas, rgbC.Points(j).Value(0), rgbC.Points(j).Value(1), rgbC.Points(j).Value(2), rgbC.Points(j).Notes, rgbC.Points(j).CalRED, rgbC.Points(j).CalGREEN, rgbC.Points(j).CalBLUE)
                origenRGB(i).addPoint(rgbP(j))
            Next
            origenRGB(i).PrintEnable = rgbC.PrintEnable
            dest.addRGBChannel(origenRGB(i))
        Next

        'RGBW
        ReDim origenRGBW(Sequences(currSequence).rgbwChannels.Length - 2)
        For i = 0 To Sequences(currSequence).rgbwChannels.Length - 2
            rgbwC = Sequences(currSequence).rgbwChannels(i)
            origenRGBW(i) = New cRGBWChannel(rgbwC.Channel, rgbwC.Name)
            origenRGBW(i).Group = rgbwC.Group
            ReDim rgbwP(rgbwC.Points.Length - 2)
            For j = 0 To rgbwC.Points.Length - 2
                rgbwP(j) = New cRGBWPoint(rgbwC.Points(j).Decimas, rgbwC.Points(j).Value(0), rgbwC.Points(j).Value(1), rgbwC.Points(j).Value(2), rgbwC.Points(j).Value(3), rgbwC.Points(j).Notes, rgbwC.Points(j).CalRED, rgbwC.Points(j).CalGREEN, rgbwC.Points(j).CalBLUE)
                origenRGBW(i).addPoint(rgbwP(j))
            Next
            origenRGBW(i).PrintEnable = rgbwC.PrintEnable
            dest.addRGBWChannel(origenRGBW(i))
        Next

        'RELES
        ReDim origenOutput(Sequences(currSequence).outChannels.Length - 2)
        For i = 0 To Sequences(currSequence).outChannels.Length - 2
            outC = Sequences(currSequence).outChannels(i)
            origenOutput(i) = New cOutputChannel(outC.Channel, outC.Name)
            origenOutput(i).Group = outC.Group
            ReDim outP(outC.States.Length - 2)
            For j = 0 To outC.States.Length - 2
                outP(j) = New cOutputState(outC.States(j).Decimas, outC.States(j).State, outC.States(j).Notes)
                origenOutput(i).addState(outP(j))
            Next
            origenOutput(i).PrintEnable = outC.PrintEnable
            dest.addOutputChannel(origenOutput(i))
        Next

        'ENTRADAS: the dialogs write into the action arrays, so the copy gets its own
        For i = 0 To Sequences(currSequence).inChannels.Length - 2
            Dim inC As cInputChannel = Sequences(currSequence).inChannels(i)
            dest.addInputChannel(New cInputChannel(inC.Channel, inC.Name, inC.Actions.Clone(), inC.ActivateAtTenth.Clone()))
        Next

        'GRUPOS
        ReDim origenGrupos(Sequences(currSequence).Groups.Length - 2)
        For i = 0 To Sequences(currSequence).Groups.Length - 2
            G = Sequences(currSequence).Groups(i)
            ' Each name lands at the same index it has in the source, since dest.Groups held only
            ' the spare slot before this loop.
            dest.addGroup(G)
        Next

        ' These four settings are copied whether or not SaveMedia is True.
        dest.Ciclic = Sequences(currSequence).Ciclic
        dest.CiclicDelayTime = Sequences(currSequence).CiclicDelayTime
        dest.ModoALIM = Sequences(currSequence).ModoALIM
        dest.SecuenceHaveMedia = Sequences(currSequence).SecuenceHaveMedia
    End Sub

    ''' <summary>
    ''' Clears the settings of sequence n (ClearConfig), then removes its channels and media.
    ''' </summary>
    Public Sub resetSequence(n As Integer)
        ' Settings are cleared first, then the loops below empty each list.
        Sequences(n).ClearConfig()

        ' The For bound is evaluated once, before any removal, so index 0 is removed once per
        ' channel present at the start.
        For i = 0 To Sequences(n).pwmChannels.Length - 2
            Sequences(n).removePWMChannel(0)
        Next
        For i = 0 To Sequences(n).rgbChannels.Length - 2
            Sequences(n).removeRGBChannel(0)
        Next
        For i = 0 To Sequences(n).rgbwChannels.Length - 2
            Sequences(n).removeRGBWChannel(0)
        Next
        For i = 0 To Sequences(n).outChannels.Length - 2
            Sequences(n).removeOutputChannel(0)
        Next
        For i = 0 To Sequences(n).inChannels.Length - 2
            Sequences(n).removeInputChannel(0)
        Next
        For i = 0 To Sequences(n).audios.Length - 2
            Sequences(n).removeAudio(0)
            ' This runs inside the audio loop, so SecuenceHaveMedia is set to 0 only when the
            ' sequence had at least one audio.
            Sequences(n).SecuenceHaveMedia = 0
        Next
        For i = 0 To Sequences(n).videos.Length - 2
            Sequences(n).removeVideo(0)
        Next
    End Sub

End Class
