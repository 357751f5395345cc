''' <summary>
''' Holds one day's schedule: four start/end windows, video and audio clips, PWM, RGB, RGBW, output
''' and input channels, named groups, and mode flags stored as strings. Every list is an array whose
''' last slot is left empty; the add methods write into that slot and grow the array by one, and the
''' loops stop at Length - 2. Once at least one group exists, the PWM, RGB, RGBW and output getters
''' return a reordered copy that places each group's members together. The flat channel index used
''' by getChannelType, getChannelName, getChannelMap and the remove methods counts in that grouped
''' order. The free-channel checks link the numbering spaces: RGB or RGBW channel n spans PWM 4n to
''' 4n+3, and output n shares its number with DMX PWM channel n + 256.
''' </summary>
Public Class cSequence

    ''' <summary>
    ''' Four schedule windows. Each has a start here and an end in mHorasFin at the same index, and
    ''' str prints both through mFuncs.tenths2String.
    ''' </summary>
    Private mHorasIni(3) As Long
    Private mHorasFin(3) As Long
    ''' <summary>
    ''' Each list starts with one empty slot. As long as this layout is kept, the item count is
    ''' Length - 1 and the last slot waits for the next add.
    ''' </summary>
    Private mVideos(0) As cVideo
    Private mAudios(0) As cAudio
    Private mRGBs(0) As cRGBChannel
    Private mRGBWs(0) As cRGBWChannel
    Private mPWMs(0) As cPWMChannel
    Private mOuts(0) As cOutputChannel
    Private mInputs(0) As cInputChannel
    Private mDay As Byte
    ''' <summary>
    ''' Group names by index. A channel's Group field holds one of these indexes, or -1 when it is
    ''' in no group. The spare last slot applies here too, so Length &gt;= 2 means at least one
    ''' group exists.
    ''' </summary>
    Private mGroups(0) As String
    Private mMode As String
    ''' <summary>
    ''' Flags in this class are kept as the strings "TRUE" and "FALSE" rather than as Boolean
    ''' values.
    ''' </summary>
    Private mCiclic As String = "FALSE"
    Private mIsEmpty As String
    Private mAbsoluteStartTime As String
    Private mAbsoluteEndTime As String
    Private mCiclicDelayTime As Long = 0
    Private mModoALIM As String = "FALSE"
    ''' <summary>
    ''' Set to 1 by addVideo, to 2 by addAudio and to 0 by removeVideo or removeAudio. It records
    ''' the last media change, not a count.
    ''' </summary>
    Private mSecuenceHaveMedia As Short = 0

    ''' <summary>
    ''' Stores the day and applies ClearConfig's defaults. Windows, media, channels and groups start
    ''' as single empty slots.
    ''' </summary>
    Public Sub New(ByVal day As Byte)
        Me.mDay = day
        Me.ClearConfig()
    End Sub

    ''' <summary>
    ''' Returns the stored array itself. Inputs are never reordered by group, unlike the other
    ''' channel getters.
    ''' </summary>
    Public Property inChannels As cInputChannel()
        Get
            Return Me.mInputs
        End Get
        Set(value As cInputChannel())
            Me.mInputs = value
        End Set
    End Property
    Public Property SecuenceHaveMedia As Short
        Get
            Return Me.mSecuenceHaveMedia
        End Get
        Set(value As Short)
            Me.mSecuenceHaveMedia = value
        End Set
    End Property
    Public Property outChannels As cOutputChannel()
        Get
            ' With at least one group, returns a new array in which ungrouped channels keep their
            ' relative order and each group's members follow right after its first member.
            ' Example: A(-1), B(1), C(-1), D(1) becomes A, B, D, C.
            If Me.mGroups.Length >= 2 Then
                Dim allItems(Me.mOuts.Length - 1) As cOutputChannel
                Dim globalcount As Integer
                Dim i As Integer
                Dim j As Integer
                Dim count As Integer = 0
                Dim enab As Boolean
                ' Only real items are scanned. allItems has the same length as mOuts, so its last
                ' slot stays Nothing and callers can keep skipping it.
                For i = 0 To (Me.mOuts.Length - 2)
                    If mOuts(i).Group = -1 Then                                                                                 ' IF GROUP=-1 ADD NORMAL
                        allItems(count) = mOuts(i)
                        count += 1
                    Else
                        enab = True
                        ' Only places already filled are checked. If an earlier member of this
                        ' group is there, the forward sweep below already copied this channel.
                        For j = 0 To (count - 1)
                            If allItems(j).Group = mOuts(i).Group Then
                                enab = False
                            End If
                        Next
                        If enab Then                                                                                            ' IF GROUP!=-1 AND IF NOT ALREADY EXIST A CHANNEL OF GROUP ADD FIRST CHANNEL OF GROUP AND THEN FOR ALL CHANNELS BY ORDER
                            allItems(count) = mOuts(i)
                            count += 1
                            ' Pulls every later member of the same group in directly behind the
                            ' first one, keeping their stored order.
                            For globalcount = i + 1 To mOuts.Length - 2
                                If mOuts(globalcount).Group = mOuts(i).Group Then
                                    allItems(count) = mOuts(globalcount)
                                    count += 1
                                End If
                            Next
                        End If
                    End If
                Next
                Return allItems
            Else
                Return mOuts
            End If
        End Get
        Set(value As cOutputChannel())
            ' The array given here replaces the list as is. It needs the spare last slot, because
            ' every loop in this class skips the final entry.
            Me.mOuts = value
        End Set
    End Property
    Public Property pwmChannels As cPWMChannel()
        Get
            ' Same reordering as outChannels, applied to the PWM list.
            If Me.mGroups.Length >= 2 Then
                Dim allItems(mPWMs.Length - 1) As cPWMChannel
                Dim globalcount As Integer
                Dim i As Integer
                Dim j As Integer
                Dim count As Integer = 0
                Dim enab As Boolean
                For i = 0 To (mPWMs.Length - 2)
                    If mPWMs(i).Group = -1 Then                                                                                 ' IF GROUP=-1 ADD NORMAL
                        allItems(count) = mPWMs(i)
                        count += 1
                    Else
                        enab = True
                        For j = 0 To (count - 1)
                            If allItems(j).Group = mPWMs(i).Group Then
                                enab = False
                            End If
                        Next
                        If enab Then                                                                                            ' IF GROUP!=-1 AND IF NOT ALREADY EXIST A CHANNEL OF GROUP ADD FIRST CHANNEL OF GROUP AND THEN FOR ALL CHANNELS BY ORDER
                            allItems(count) = mPWMs(i)
                            count += 1
                            For globalcount = i + 1 To mPWMs.Length - 2
                                If mPWMs(globalcount).Group = mPWMs(i).Group Then
                                    allItems(count) = mPWMs(globalcount)
                                    count += 1
                                End If
                            Next
                        End If
                    End If
                Next
                Return allItems
            Else
                Return mPWMs
            End If

        End Get
        Set(value As cPWMChannel())
            Me.mPWMs = value
        End Set
    End Property
    Public Property rgbChannels As cRGBChannel()
        Get
            ' Same reordering as outChannels, applied to the RGB list.
            If Me.mGroups.Length >= 2 Then
                Dim allItems(mRGBs.Length - 1) As cRGBChannel
                Dim globalcount As Integer
                Dim i As Integer
                Dim j As Integer
                Dim count As Integer = 0
                Dim enab As Boolean
                For i = 0 To (mRGBs.Length - 2)
                    If mRGBs(i).Group = -1 Then                                                                                 ' IF GROUP=-1 ADD NORMAL
                        allItems(count) = mRGBs(i)
                        count += 1
                    Else
                        enab = True
                        For j = 0 To (count - 1)
                            If allItems(j).Group = mRGBs(i).Group Then
                                enab = False
                            End If
                        Next
                        If enab Then                                                                                            ' IF GROUP!=-1 AND IF NOT ALREADY EXIST A CHANNEL OF GROUP ADD FIRST CHANNEL OF GROUP AND THEN FOR ALL CHANNELS BY ORDER
                            allItems(count) = mRGBs(i)
                            count += 1
                            For globalcount = i + 1 To mRGBs.Length - 2
                                If mRGBs(globalcount).Group = mRGBs(i).Group Then
                                    allItems(count) = mRGBs(globalcount)
                                    count += 1
                                End If
                            Next
                        End If
                    End If
                Next
                Return allItems
            Else
                Return mRGBs
            End If

        End Get
        Set(value As cRGBChannel())
            Me.mRGBs = value
        End Set
    End Property
    Public Property rgbwChannels As cRGBWChannel()
        Get
            ' Same reordering as outChannels, applied to the RGBW list.
            If Me.mGroups.Length >= 2 Then
                Dim allItems(mRGBWs.Length - 1) As cRGBWChannel
                Dim globalcount As Integer
                Dim i As Integer
                Dim j As Integer
                Dim count As Integer = 0
                Dim enab As Boolean
                For i = 0 To (mRGBWs.Length - 2)
                    If mRGBWs(i).Group = -1 Then                                                                                 ' IF GROUP=-1 ADD NORMAL
                        allItems(count) = mRGBWs(i)
                        count += 1
                    Else
                        enab = True
                        For j = 0 To (count - 1)
                            If allItems(j).Group = mRGBWs(i).Group Then
                                enab = False
                            End If
                        Next
                        If enab Then                                                                                            ' IF GROUP!=-1 AND IF NOT ALREADY EXIST A CHANNEL OF GROUP ADD FIRST CHANNEL OF GROUP AND THEN FOR ALL CHANNELS BY ORDER
                            allItems(count) = mRGBWs(i)
                            count += 1
                            For globalcount = i + 1 To mRGBWs.Length - 2
                                If mRGBWs(globalcount).Group = mRGBWs(i).Group Then
                                    allItems(count) = mRGBWs(globalcount)
                                    count += 1
                                End If
                            Next
                        End If
                    End If
                Next
                Return allItems
            Else
                Return mRGBWs
            End If
        End Get
        Set(value As cRGBWChannel())
            Me.mRGBWs = value
        End Set
    End Property
    ''' <summary>
    ''' Replacing this array also decides whether the channel getters regroup, which they do when
    ''' Length is 2 or more.
    ''' </summary>
    Public Property Groups As String()
        Get
            Return Me.mGroups
        End Get
        Set(value As String())
            Me.mGroups = value
        End Set
    End Property
    Public Property Mode As String
        Get
            Return Me.mMode
        End Get
        Set(value As String)
            Me.mMode = value
        End Set
    End Property
    Public Property IsEmpty As String
        Get
            Return Me.mIsEmpty
        End Get
        Set(value As String)
            Me.mIsEmpty = value
        End Set
    End Property
    Public Property Ciclic As String
        Get
            Return Me.mCiclic
        End Get
        Set(value As String)
            Me.mCiclic = value
        End Set
    End Property
    Public Property AbsoluteStartTime As String
        Get
            Return Me.mAbsoluteStartTime
        End Get
        Set(value As String)
            Me.mAbsoluteStartTime = value
        End Set
    End Property
    Public Property AbsoluteEndTime As String
        Get
            Return Me.mAbsoluteEndTime
        End Get
        Set(value As String)
            Me.mAbsoluteEndTime = value
        End Set
    End Property
    Public Property CiclicDelayTime As Long
        Get
            Return Me.mCiclicDelayTime
        End Get
        Set(value As Long)
            Me.mCiclicDelayTime = value
        End Set
    End Property
    Public Property ModoALIM As String
        Get
            Return Me.mModoALIM
        End Get
        Set(value As String)
            Me.mModoALIM = value
        End Set
    End Property
    Public Property videos() As cVideo()
        Get
            Return Me.mVideos
        End Get
        Set(value As cVideo())
            mVideos = value
        End Set
    End Property
    Public Property audios() As cAudio()
        Get
            Return Me.mAudios
        End Get
        Set(value As cAudio())
            mAudios = value
        End Set
    End Property
    ''' <summary>
    ''' As the default property, seq(i) reads window i's start. Indexes above 3 read window 0 on get
    ''' and are ignored on set.
    ''' </summary>
    Default Public Property horasIni(ByVal idx As Integer) As Long
        Get
            If (idx <= 3) Then
                Return Me.mHorasIni(idx)
            Else
                Return Me.mHorasIni(0)
            End If
        End Get

        Set(value As Long)
            ' A new start is silently dropped when it falls inside another window, bounds
            ' included. Example: with window 1 at 100 to 200, horasIni(0) = 150 or 200 is ignored
            ' and 250 is stored. The window being set is skipped, so its own end is not compared.
            If (idx <= 3) Then
                For i As Byte = 0 To 3
                    If i <> idx Then
                        If value >= Me.mHorasIni(i) Then
                            If value <= Me.mHorasFin(i) Then
                                Return
                            End If
                        End If
                    End If
                Next
                Me.mHorasIni(idx) = value
            End If
        End Set
    End Property
    Public Property horasFin(ByVal idx As Integer) As Long
        Get
            If (idx <= 3) Then
                Return Me.mHorasFin(idx)
            Else
                Return Me.mHorasFin(0)
            End If
        End Get
        Set(horaFin As Long)
            ' Same rule for ends: an end inside any other window, bounds included, leaves the old
            ' value. Example: with window 2 at 300 to 400, horasFin(0) = 350 is ignored.
            If (idx <= 3) Then
                For i As Integer = 0 To 3
                    If i <> idx Then
                        If horaFin >= Me.mHorasIni(i) Then
                            If horaFin <= Me.mHorasFin(i) Then
                                Return
                            End If
                        End If
                    End If
                Next
                Me.mHorasFin(idx) = horaFin
            End If
        End Set
    End Property
    ''' <summary>
    ''' mDay is a Byte, so a value set here must lie in 0 to 255.
    ''' </summary>
    Public Property Day As Integer
        Get
            Return Me.mDay
        End Get
        Set(value As Integer)
            Me.mDay = value
        End Set
    End Property
    ''' <summary>
    ''' Lists the windows, videos, audios, PWM, RGB and output channels in stored order. RGBW
    ''' channels and inputs are not listed, and assigning a value has no effect.
    ''' </summary>
    Public Property str As String
        Get
            Dim output As String = "SEQUENCE " & Me.mDay & Environment.NewLine
            output &= "HORAS: "
            ' "N" ELEMENTOS DE SECUENCIA
            For n As Integer = 0 To 3
                ' All four windows are printed as start_end followed by a comma, unused ones
                ' included.
                output &= mFuncs.tenths2String(Me.horasIni(n)) & "_" & mFuncs.tenths2String(Me.horasFin(n)) & ","
            Next
            output &= Environment.NewLine & "--VIDEOS--" & Environment.NewLine
            If (Me.mVideos.Length > 1) Then
                ' Stops at Length - 2 so the empty spare slot is never printed.
                For n As Integer = 0 To Me.mVideos.Length - 2
                    output &= Me.mVideos(n).str & Environment.NewLine
                Next
            End If
            output &= "--AUDIOS--" & Environment.NewLine
            If (Me.mAudios.Length > 1) Then
                For n As Integer = 0 To Me.mAudios.Length - 2
                    output &= Me.mAudios(n).str & Environment.NewLine
                Next
            End If
            output &= "--PWM CHANNELS--" & Environment.NewLine
            If (Me.mPWMs.Length > 1) Then
                For n As Integer = 0 To Me.mPWMs.Length - 2
                    output &= Me.mPWMs(n).str & Environment.NewLine
                Next
            End If
            output &= "--RGB CHANNELS--" & Environment.NewLine
            If (Me.mRGBs.Length > 1) Then
                For n As Integer = 0 To Me.mRGBs.Length - 2
                    output &= Me.mRGBs(n).str & Environment.NewLine
                Next
            End If
            output &= "--OUTPUT CHANNELS--" & Environment.NewLine
            If (Me.mOuts.Length > 1) Then
                For n As Integer = 0 To Me.mOuts.Length - 2
                    output &= Me.mOuts(n).str & Environment.NewLine
                Next
            End If

            Return output
        End Get

        Set(value As String)

        End Set
    End Property
    ''' <summary>
    ''' Returns -1 when the new clip's start or end lies within an existing clip's start to start +
    ''' duration, both bounds included. Example: an existing clip at 100 for 50 covers 100 to 150,
    ''' so a new start of 140 or 150 gives -1. A new clip that wholly encloses an existing one
    ''' passes both tests.
    ''' </summary>
    Public Function addVideo(ByVal video As cVideo) As Integer
        Dim addvid As Integer = 0
        Dim a As Integer
        'CHECK
        If mVideos.Length > 1 Then
            For a = 0 To mVideos.Length - 2
                If video.StartTime >= mVideos(a).StartTime And video.StartTime <= (mVideos(a).StartTime + mVideos(a).Duration) Then
                    addvid = -1
                End If
                If (video.StartTime + video.Duration) >= mVideos(a).StartTime And (video.StartTime + video.Duration) <= (mVideos(a).StartTime + mVideos(a).Duration) Then
                    addvid = -1
                End If
            Next
        End If
        ' The video is stored whether or not a clash was found, so -1 only reports the clash.
        Me.mVideos(Me.mVideos.Length - 1) = video
        ' ReDim Preserve to the old Length adds exactly one empty slot after the new item.
        ReDim Preserve mVideos(mVideos.Length)
        Me.mSecuenceHaveMedia = 1
        Return addvid
    End Function
    ''' <summary>
    ''' Renames only the video at index 0.
    ''' </summary>
    Public Sub changeVideoAlias(ByVal s As String)
        Me.mVideos(0).Name = s
    End Sub
    ''' <summary>
    ''' Same overlap test as addVideo. Here the first clash returns -1 before anything is stored,
    ''' and 0 means the audio was added.
    ''' </summary>
    Public Function addAudio(ByVal audio As cAudio) As Integer
        Dim addaud As Integer = 0
        Dim a As Integer
        'CHECK
        If mAudios.Length > 1 Then
            For a = 0 To mAudios.Length - 2
                If audio.StartTime >= mAudios(a).StartTime And audio.StartTime <= (mAudios(a).StartTime + mAudios(a).Duration) Then
                    addaud = -1
                    Return addaud
                End If
                If (audio.StartTime + audio.Duration) >= mAudios(a).StartTime And (audio.StartTime + audio.Duration) <= (mAudios(a).StartTime + mAudios(a).Duration) Then
                    addaud = -1
                    Return addaud
                End If
            Next
        End If
        Me.mAudios(Me.mAudios.Length - 1) = audio
        ReDim Preserve mAudios(mAudios.Length)
        Me.mSecuenceHaveMedia = 2
        Return 0
    End Function
    ''' <summary>
    ''' Appends without checking the channel number, unlike the RGB, RGBW and output adds.
    ''' </summary>
    Public Sub addPWMChannel(ByVal channel As cPWMChannel)
        Me.mPWMs(Me.mPWMs.Length - 1) = channel
        ReDim Preserve mPWMs(Me.mPWMs.Length)
    End Sub
    ''' <summary>
    ''' Returns 0 when the channel is stored and -1 when its number is taken according to
    ''' isRGBChannelFree. Nothing changes on -1.
    ''' </summary>
    Public Function addRGBChannel(ByVal channel As cRGBChannel) As Integer
        If Me.isRGBChannelFree(channel.Channel) Then
            Me.mRGBs(Me.mRGBs.Length - 1) = channel
            ReDim Preserve mRGBs(Me.mRGBs.Length)
            Return 0
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Checked with isRGBWChannelFree, which applies the same block-of-four rule as RGB.
    ''' </summary>
    Public Function addRGBWChannel(ByVal channel As cRGBWChannel) As Integer
        If Me.isRGBWChannelFree(channel.Channel) Then
            Me.mRGBWs(Me.mRGBWs.Length - 1) = channel
            ReDim Preserve mRGBWs(Me.mRGBWs.Length)
            Return 0
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' The number is checked against other outputs and against DMX PWM channels 256 higher.
    ''' </summary>
    Public Function addOutputChannel(ByVal channel As cOutputChannel) As Integer
        If Me.isOutChannelFree(channel.Channel) Then
            Me.mOuts(Me.mOuts.Length - 1) = channel
            ReDim Preserve mOuts(Me.mOuts.Length)
            Return 0
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Appends without any check. listAvailableInputChannels offers 0 to 7 regardless of use.
    ''' </summary>
    Public Sub addInputChannel(ByVal channel As cInputChannel)
        Me.mInputs(Me.mInputs.Length - 1) = channel
        ReDim Preserve mInputs(Me.mInputs.Length)

    End Sub
    ''' <summary>
    ''' An RGB channel number is taken if any RGB or RGBW channel already uses the same number. It
    ''' is also taken if a PWM channel lies in its block of four. Example: RGB 2 conflicts with PWM
    ''' 8 to 11.
    ''' </summary>
    Public Function isRGBChannelFree(ByVal ch As Byte) As Boolean    'Esto me devuelve si el canal esta usado y es RGB
        For i As Integer = 0 To Me.mRGBs.Length - 2
            If Me.mRGBs(i).Channel = ch Then
                Return False
            End If
        Next
        For i As Integer = 0 To Me.mRGBWs.Length - 2
            If Me.mRGBWs(i).Channel = ch Then
                Return False
            End If
        Next
        For i As Integer = 0 To Me.mPWMs.Length - 2
            If Me.mPWMs(i).Channel >= (ch * 4) And Me.mPWMs(i).Channel < ((ch + 1) * 4) Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Same test as isRGBChannelFree, because RGB and RGBW channels draw from one number range of
    ''' four-PWM blocks.
    ''' </summary>
    Public Function isRGBWChannelFree(ByVal ch As Byte) As Boolean    'Esto me devuelve si el canal esta usado y es RGBW
        For i As Integer = 0 To Me.mRGBs.Length - 2
            If Me.mRGBs(i).Channel = ch Then
                Return False
            End If
        Next
        For i As Integer = 0 To Me.mRGBWs.Length - 2
            If Me.mRGBWs(i).Channel = ch Then
                Return False
            End If
        Next
        For i As Integer = 0 To Me.mPWMs.Length - 2
            If Me.mPWMs(i).Channel >= (ch * 4) And Me.mPWMs(i).Channel < ((ch + 1) * 4) Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' ch is in the DMX range of 256 and up. It is taken when a PWM channel flagged IsDMX has that
    ''' number, or when an output uses ch - 256. Example: ch 261 is taken by output 5.
    ''' </summary>
    Public Function isDMXChannelFree(ByVal ch As Integer) As Boolean    'Esto me devuelve si el canal se usa como DMX
        For i As Integer = 0 To Me.mPWMs.Length - 2
            If Me.mPWMs(i).Channel = ch Then
                If Me.mPWMs(i).IsDMX Then
                    Return False
                End If
            End If
        Next
        For i As Integer = 0 To Me.mOuts.Length - 2
            If Me.mOuts(i).Channel = (ch - 256) Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Taken when another PWM channel has the number or the number falls inside any RGB or RGBW
    ''' block. Example: RGBW 3 covers PWM 12 to 15, so 13 is taken. IsDMX is not considered here.
    ''' </summary>
    Public Function isPWMChannelFree(ByVal ch As Integer) As Boolean    'Esto me devuelve si el canal esta usado
        For i As Integer = 0 To Me.mPWMs.Length - 2
            If Me.mPWMs(i).Channel = ch Then
                Return False
            End If
        Next
        For i As Integer = 0 To Me.mRGBs.Length - 2
            If ch >= (Me.mRGBs(i).Channel * 4) And ch < (4 * (Me.mRGBs(i).Channel + 1)) Then
                Return False
            End If
        Next
        For i As Integer = 0 To Me.mRGBWs.Length - 2
            If ch >= (Me.mRGBWs(i).Channel * 4) And ch < (4 * (Me.mRGBWs(i).Channel + 1)) Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Taken when another output has the number, or a DMX-flagged PWM channel uses ch + 256. A
    ''' non-DMX PWM channel with the same number does not count.
    ''' </summary>
    Public Function isOutChannelFree(ByVal ch As Integer) As Boolean    'Esto me devuelve si el canal esta usado
        For i As Integer = 0 To Me.mOuts.Length - 2
            If Me.mOuts(i).Channel = ch Then
                Return False
            End If
        Next
        For i As Integer = 0 To Me.mPWMs.Length - 2
            If Me.mPWMs(i).Channel = ch + 256 Then
                If Me.mPWMs(i).IsDMX Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Collects free numbers from 0 to 255 in a 257-slot buffer and trims it to the j found. When
    ''' none is free, ReDim to -1 leaves an empty array.
    ''' </summary>
    Public Function listAvailableOutputChannels() As Integer()
        Dim tempArray(256) As Integer
        Dim j As Integer
        Dim i As Integer
        j = 0
        For i = 0 To 255
            If Me.isOutChannelFree(i) Then
                tempArray(j) = i
                j += 1
            End If
        Next
        ReDim Preserve tempArray(j - 1)
        Return tempArray
    End Function
    ''' <summary>
    ''' Always returns 0 to 7; input use is not checked.
    ''' </summary>
    Public Function listAvailableInputChannels() As Byte()
        Dim tempArray(8) As Byte
        Dim j As Byte, i As Byte
        j = 0
        For i = 0 To 7
            tempArray(j) = i
            j += 1
        Next
        ReDim Preserve tempArray(j - 1)
        Return tempArray
    End Function
    Public Function listAvailablePWMChannels() As Integer()
        Dim tempArray(256) As Integer
        Dim j As Integer
        Dim i As Integer
        j = 0
        For i = 0 To 255
            If Me.isPWMChannelFree(i) Then
                tempArray(j) = i
                j += 1
            End If
        Next
        ReDim Preserve tempArray(j - 1)
        Return tempArray
    End Function
    ''' <summary>
    ''' Tests DMX numbers 256 to 511 but lists them as offsets 0 to 255. Example: if 300 is free, 44
    ''' is listed.
    ''' </summary>
    Public Function listAvailableDMXChannels() As Integer()
        Dim tempArray(256) As Integer
        Dim j As Integer
        Dim i As Integer
        j = 0
        For i = 0 To 255
            If Me.isDMXChannelFree(i + 256) Then
                tempArray(j) = i
                j += 1
            End If
        Next
        ReDim Preserve tempArray(j - 1)
        Return tempArray
    End Function
    ''' <summary>
    ''' Tries 0 to 63, because 64 blocks of four cover PWM 0 to 255.
    ''' </summary>
    Public Function listAvailableRGBChannels() As Byte()
        Dim tempArray(64) As Byte
        Dim j As Integer
        Dim i As Integer
        i = 0
        While i < 64
            If Me.isRGBChannelFree(i) Then
                tempArray(j) = i
                j += 1
            End If
            i += 1
        End While
        ReDim Preserve tempArray(j - 1)
        Return tempArray
    End Function
    ''' <summary>
    ''' Same scan as listAvailableRGBChannels, returned as Decimal values.
    ''' </summary>
    Public Function listAvailableRGBWChannels() As Decimal()
        Dim tempArray(64) As Decimal
        Dim j As Integer
        Dim i As Integer
        i = 0
        While i < 64
            If Me.isRGBWChannelFree(i) Then
                tempArray(j) = i
                j += 1
            End If
            i += 1
        End While
        ReDim Preserve tempArray(j - 1)
        Return tempArray
    End Function
    ''' <summary>
    ''' Flat index over PWM, RGB, RGBW, output and input channels in that order. Each list is
    ''' counted without its spare slot, so each bound subtracts one more. Returns 0 to 4 for those
    ''' types, and -1 when the index is negative or past the end. Example: 3 PWM and 2 RGB make 0 to
    ''' 2 PWM (bound 4 - 2) and 3 to 4 RGB (bound 4 + 3 - 3).
    ''' </summary>
    Public Function getChannelType(ByVal channel As Integer) As Integer
        If channel >= 0 Then
            If channel <= (mPWMs.Length - 2) Then
                Return 0
            Else
                If channel <= (mPWMs.Length + mRGBs.Length - 3) Then
                    Return 1
                Else
                    If channel <= (mPWMs.Length + mRGBs.Length + mRGBWs.Length - 4) Then
                        Return 2
                    Else
                        If channel <= (mPWMs.Length + mRGBs.Length + mRGBWs.Length + mOuts.Length - 5) Then
                            Return 3
                        Else
                            If channel <= (mPWMs.Length + mRGBs.Length + mRGBWs.Length + mOuts.Length + mInputs.Length - 6) Then
                                Return 4
                            Else
                                Return -1
                            End If
                        End If
                    End If

                End If
            End If
        End If
        Return -1
    End Function
    ''' <summary>
    ''' Uses the same flat index as getChannelType, in the listed (grouped) order. Negative indexes are not
    ''' filtered here. Example: with 3 PWM channels, index 3 maps to RGB 0, because 3 - 4 + 1 = 0.
    ''' </summary>
    Public Function getChannelName(ByVal channel As Integer) As String
        If channel <= (mPWMs.Length - 2) Then
            Return Me.pwmChannels(channel).Name
        Else
            If channel <= (mPWMs.Length + mRGBs.Length - 3) Then
                Return Me.rgbChannels(channel - mPWMs.Length + 1).Name
            Else
                If channel <= (mPWMs.Length + mRGBs.Length + mRGBWs.Length - 4) Then
                    Return Me.rgbwChannels(channel - mRGBs.Length - mPWMs.Length + 2).Name
                Else
                    If channel <= (mPWMs.Length + mRGBs.Length + mRGBWs.Length + mOuts.Length - 5) Then
                        Return Me.outChannels(channel - mRGBs.Length - mRGBWs.Length - mPWMs.Length + 3).Name
                    Else
                        If channel <= (mPWMs.Length + mRGBs.Length + mRGBWs.Length + mOuts.Length + mInputs.Length - 6) Then
                            ' Inputs are read from mInputs directly, in stored order, because they
                            ' are never grouped.
                            Return Me.mInputs(channel - mRGBs.Length - mRGBWs.Length - mPWMs.Length - mOuts.Length + 4).Name
                        Else
                            Return ""
                        End If
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Each getter's array has one spare slot, so one is subtracted per list. The grouped getters
    ''' keep the same length, so this equals the item count.
    ''' </summary>
    Public Function getTotalChannels() As Integer
        Dim cont As Integer = Me.pwmChannels.Length - 1
        cont += (Me.rgbChannels.Length - 1)
        cont += (Me.rgbwChannels.Length - 1)
        cont += (Me.outChannels.Length - 1)
        cont += (Me.inChannels.Length - 1)

        Return cont
    End Function
    ''' <summary>
    ''' ch is a place in the getter's order, the one the channel list shows, so that order is
    ''' stored first. The later entries then move down one place, and the last slot is dropped so
    ''' the spare slot remains.
    ''' </summary>
    Public Sub removePWMChannel(ByVal ch As Integer)
        Me.mPWMs = Me.pwmChannels
        For i As Integer = ch To Me.mPWMs.Length - 2
            Me.mPWMs(i) = Me.mPWMs(i + 1)
        Next
        ReDim Preserve Me.mPWMs(Me.mPWMs.Length - 2)
    End Sub
    Public Sub removeRGBChannel(ByVal ch As Integer)
        ' As with PWM, ch counts in the grouped order, so that order becomes the stored one before
        ' the shift.
        Me.mRGBs = Me.rgbChannels
        For i As Integer = ch To Me.mRGBs.Length - 2
            Me.mRGBs(i) = Me.mRGBs(i + 1)
        Next
        ReDim Preserve Me.mRGBs(Me.mRGBs.Length - 2)
    End Sub
    Public Sub removeRGBWChannel(ByVal ch As Integer)
        Me.mRGBWs = Me.rgbwChannels
        For i As Integer = ch To Me.mRGBWs.Length - 2
            Me.mRGBWs(i) = Me.mRGBWs(i + 1)
        Next
        ReDim Preserve Me.mRGBWs(Me.mRGBWs.Length - 2)
    End Sub
    Public Sub removeOutputChannel(ByVal ch As Integer)
        Me.mOuts = Me.outChannels
        For i As Integer = ch To Me.mOuts.Length - 2
            Me.mOuts(i) = Me.mOuts(i + 1)
        Next
        ReDim Preserve Me.mOuts(Me.mOuts.Length - 2)
    End Sub
    Public Sub removeInputChannel(ByVal ch As Integer)
        ' Inputs are not grouped, so ch is already a stored position and no reordering comes
        ' first.
        For i As Integer = ch To Me.inChannels.Length - 2
            Me.inChannels(i) = Me.inChannels(i + 1)
        Next
        ReDim Preserve Me.inChannels(Me.inChannels.Length - 2)
    End Sub
    Public Sub removeVideo(ByVal ch As Integer)
        For i As Integer = ch To Me.videos.Length - 2
            Me.videos(i) = Me.videos(i + 1)
        Next
        ReDim Preserve Me.videos(Me.videos.Length - 2)
        ' The media flag drops to 0 even when other videos or audio clips remain.
        Me.mSecuenceHaveMedia = 0
    End Sub
    Public Sub removeAudio(ByVal ch As Integer)
        For i As Integer = ch To Me.audios.Length - 2
            Me.audios(i) = Me.audios(i + 1)
        Next
        ReDim Preserve Me.audios(Me.audios.Length - 2)
        ' Same flag reset as removeVideo, whatever media remains.
        Me.mSecuenceHaveMedia = 0
    End Sub
    ''' <summary>
    ''' Counts PWM channels flagged IsDMX. A nonzero Length - 1 converts to True, so the loop is
    ''' skipped only when the list holds just its spare slot.
    ''' </summary>
    Public Function GetDMXChannelLenght() As Integer
        Dim i As Integer
        Dim cont As Integer = 0
        'COUNT PWM CHANNELS OF DMX
        If (Me.mPWMs.Length - 1) Then
            For i = 0 To Me.mPWMs.Length - 2
                If Me.mPWMs(i).IsDMX Then cont += 1
            Next
        End If

        Return cont
    End Function
    ''' <summary>
    ''' Counts the PWM channels not flagged IsDMX, so with GetDMXChannelLenght it covers every PWM
    ''' channel.
    ''' </summary>
    Public Function GetHDLRChannelLenght() As Integer
        Dim i As Integer
        Dim cont As Integer = 0
        'COUNT PWM CHANNELS OF HDLR
        If (Me.mPWMs.Length - 1) Then
            For i = 0 To Me.mPWMs.Length - 2
                If Me.mPWMs(i).IsDMX = False Then cont += 1
            Next
        End If

        Return cont
    End Function
    ''' <summary>
    ''' Resets only the mode settings. Channels, media, windows and groups are left unchanged.
    ''' </summary>
    Public Sub ClearConfig()
        Me.mMode = "RELATIVO"
        Me.mCiclic = "FALSE"
        Me.mCiclicDelayTime = 0
        Me.mIsEmpty = "TRUE"
        Me.mAbsoluteStartTime = "00:00:00"
        Me.mAbsoluteEndTime = "00:00:00"
        Me.mModoALIM = "FALSE"
    End Sub

    ''' <summary>
    ''' Returns the latest time found from three sources. These are the end (start + duration) of
    ''' the last stored video and of the last stored audio, and the Decimas of the last point or
    ''' state of each PWM, RGB, RGBW and output channel. Only the last entry of each list is read,
    ''' so the result is the overall end only when lists are in time order. Example: a video at 100
    ''' for 50 gives 150, audio ending at 120 leaves 150, and a last PWM point at 300 raises it to
    ''' 300.
    ''' </summary>
    Public Function getEndTenth() As Long
        Dim channel As Integer
        Dim endTenth As Long = 0

        ' Any exception inside is swallowed, and the maximum reached up to that point is returned.
        Try
            If Me.videos.Length > 1 Then
                endTenth = Me.videos(Me.videos.Length - 2).StartTime + Me.videos(Me.videos.Length - 2).Duration
            Else
                endTenth = 0
            End If
            If Me.audios.Length > 1 Then
                If endTenth < (Me.audios(Me.audios.Length - 2).StartTime + Me.audios(Me.audios.Length - 2).Duration) Then
                    endTenth = (Me.audios(Me.audios.Length - 2).StartTime + Me.audios(Me.audios.Length - 2).Duration)
                End If
            End If
            For channel = 0 To Me.pwmChannels.Length - 2
                ' Points keep a spare last slot too, so Length - 2 is the last real point.
                If Me.pwmChannels(channel).Points.Length > 1 Then
                    If Me.pwmChannels(channel).Points(Me.pwmChannels(channel).Points.Length - 2).Decimas > endTenth Then
                        endTenth = Me.pwmChannels(channel).Points(Me.pwmChannels(channel).Points.Length - 2).Decimas
                    End If
                End If
            Next
            For channel = 0 To Me.rgbChannels.Length - 2
                If Me.rgbChannels(channel).Points.Length > 1 Then
                    If Me.rgbChannels(channel).Points(Me.rgbChannels(channel).Points.Length - 2).Decimas > endTenth Then
                        endTenth = Me.rgbChannels(channel).Points(Me.rgbChannels(channel).Points.Length - 2).Decimas
                    End If
                End If
            Next
            For channel = 0 To Me.rgbwChannels.Length - 2
                If Me.rgbwChannels(channel).Points.Length > 1 Then
                    If Me.rgbwChannels(channel).Points(Me.rgbwChannels(channel).Points.Length - 2).Decimas > endTenth Then
                        endTenth = Me.rgbwChannels(channel).Points(Me.rgbwChannels(channel).Points.Length - 2).Decimas
                    End If
                End If
            Next
            For channel = 0 To Me.outChannels.Length - 2
                ' States use the same spare-slot layout as Points.
                If Me.outChannels(channel).States.Length > 1 Then
                    If Me.outChannels(channel).States(Me.outChannels(channel).States.Length - 2).Decimas > endTenth Then
                        endTenth = Me.outChannels(channel).States(Me.outChannels(channel).States.Length - 2).Decimas
                    End If
                End If
            Next
            'end list of channels
        Catch
        End Try

        Return endTenth
    End Function
    ''' <summary>
    ''' The new group's index is its position, which channels then store in Group. The first group
    ''' added makes Length 2 and switches the channel getters to grouped order.
    ''' </summary>
    Public Sub addGroup(ByVal groupName As String)
        Me.mGroups(Me.mGroups.Length - 1) = groupName
        ReDim Preserve mGroups(Me.mGroups.Length)
    End Sub
    ''' <summary>
    ''' Collects the names of PWM channels, then output channels, whose Group equals groupIndex. The
    ''' scan uses the getters' grouped order.
    ''' </summary>
    Public Function getChannelNamesByGroup(ByVal groupIndex As Integer) As String()
        Dim tempArray(0) As String
        Dim tempArrayCounter As Integer = 0
        For ch As Integer = 0 To Me.pwmChannels.Length - 2
            If Me.pwmChannels(ch).Group = groupIndex Then
                tempArray(tempArrayCounter) = Me.pwmChannels(ch).Name
                tempArrayCounter += 1
                ReDim Preserve tempArray(tempArrayCounter)
            End If
        Next
        ' A nonzero count converts to True. PWM matches for a real group return at once without
        ' scanning outputs. For -1, the output names of ungrouped channels are added as well.
        If tempArrayCounter Then
            If Not groupIndex = -1 Then
                Return tempArray
            End If
        End If
        For ch As Integer = 0 To Me.outChannels.Length - 2
            If Me.outChannels(ch).Group = groupIndex Then
                tempArray(tempArrayCounter) = Me.outChannels(ch).Name
                tempArrayCounter += 1
                ReDim Preserve tempArray(tempArrayCounter)
            End If
        Next

        ' The array ends with one Nothing slot after the names, and when nothing matches it holds
        ' only that slot. RGB and RGBW names are not collected.
        Return tempArray
    End Function
    ''' <summary>
    ''' A group holds only one channel type. The scans below find the type already used by the
    ''' group; if several types match, the last scan that matches wins. The result is -1 if the
    ''' named channel is of another type; leaving a group (-1) is never refused. It is 0 if the
    ''' group is set, or if no channel has that name. Only the first channel with the name is
    ''' changed.
    ''' </summary>
    Public Function setChannelGroup(ByVal channelName As String, ByVal channelGroup As Integer) As Integer
        Dim index As Integer
        Dim channelType As Integer = -1
        For index = 0 To Me.pwmChannels.Length - 2
            If Me.pwmChannels(index).Group = channelGroup Then channelType = 0
        Next
        For index = 0 To Me.rgbChannels.Length - 2
            If Me.rgbChannels(index).Group = channelGroup Then channelType = 1
        Next
        For index = 0 To Me.rgbwChannels.Length - 2
            If Me.rgbwChannels(index).Group = channelGroup Then channelType = 2
        Next
        For index = 0 To Me.outChannels.Length - 2
            If Me.outChannels(index).Group = channelGroup Then channelType = 3
        Next
        ' The one-type rule is for joining a group: leaving one (-1) is always allowed.
        If channelGroup = -1 Then channelType = -1
        'Find the channel to change group and do it
        For index = 0 To Me.pwmChannels.Length - 2
            If Me.pwmChannels(index).Name = channelName Then
                If (channelType = 0) Or (channelType = -1) Then
                    Me.pwmChannels(index).Group = channelGroup
                    Return 0
                Else
                    Return -1
                End If
            End If
        Next
        For index = 0 To Me.rgbChannels.Length - 2
            If Me.rgbChannels(index).Name = channelName Then
                If (channelType = 1) Or (channelType = -1) Then
                    Me.rgbChannels(index).Group = channelGroup
                    Return 0
                Else
                    Return -1
                End If
            End If
        Next
        For index = 0 To Me.rgbwChannels.Length - 2
            If Me.rgbwChannels(index).Name = channelName Then
                If (channelType = 2) Or (channelType = -1) Then
                    Me.rgbwChannels(index).Group = channelGroup
                    Return 0
                Else
                    Return -1
                End If
            End If
        Next
        For index = 0 To Me.outChannels.Length - 2
            If Me.outChannels(index).Name = channelName Then
                If (channelType = 3) Or (channelType = -1) Then
                    Me.outChannels(index).Group = channelGroup
                    Return 0
                Else
                    Return -1
                End If
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' For each real group, gives the flat index of its first member and its member count,
    ''' interleaved as index, count, index, count. A group with no members gets -1 and 0. Because
    ''' the getters keep a group's members together within one type, each pair describes a
    ''' contiguous run of indexes.
    ''' </summary>
    Public Function getChannelMap() As Integer()
        Dim index As Integer
        Dim indextable(Me.Groups.Length - 1) As Integer
        Dim countertable(Me.Groups.Length - 1) As Integer
        Dim retorno() As Integer
        ' Only real groups are set to -1. The spare entry at the end stays 0 and is not copied
        ' into the result.
        For index = 0 To Me.Groups.Length - 2
            indextable(index) = -1
            countertable(index) = 0
        Next
        'ASSIGN INDEXES TO ALL GROUPS
        Dim indexcounter As Integer = 0
        ' indexcounter advances for every channel, grouped or not, so it follows the same flat
        ' order as getChannelType.
        For index = 0 To Me.pwmChannels.Length - 2
            If Not Me.pwmChannels(index).Group = -1 Then
                countertable(Me.pwmChannels(index).Group) += 1
                If indextable(Me.pwmChannels(index).Group) = -1 Then indextable(Me.pwmChannels(index).Group) = indexcounter
            End If
            indexcounter += 1
        Next
        For index = 0 To Me.rgbChannels.Length - 2
            If Not Me.rgbChannels(index).Group = -1 Then
                countertable(Me.rgbChannels(index).Group) += 1
                If indextable(Me.rgbChannels(index).Group) = -1 Then indextable(Me.rgbChannels(index).Group) = indexcounter
            End If
            indexcounter += 1
        Next
        For index = 0 To Me.rgbwChannels.Length - 2
            If Not Me.rgbwChannels(index).Group = -1 Then
                countertable(Me.rgbwChannels(index).Group) += 1
                If indextable(Me.rgbwChannels(index).Group) = -1 Then indextable(Me.rgbwChannels(index).Group) = indexcounter
            End If
            indexcounter += 1
        Next
        For index = 0 To Me.outChannels.Length - 2
            If Not Me.outChannels(index).Group = -1 Then
                countertable(Me.outChannels(index).Group) += 1
                If indextable(Me.outChannels(index).Group) = -1 Then indextable(Me.outChannels(index).Group) = indexcounter
            End If
            indexcounter += 1
        Next
        'INTERLACE INDEX & COUNT
        ReDim retorno(Me.Groups.Length * 2 - 3)
        For index = 0 To Me.Groups.Length - 2
            retorno(2 * index) = indextable(index)
            retorno((2 * index) + 1) = countertable(index)
        Next

        Return retorno
    End Function
    ''' <summary>
    ''' Members of the deleted group become ungrouped (-1). Channels in higher groups are renumbered
    ''' so their indexes still match the names after the shift.
    ''' </summary>
    Public Sub deleteGroup(ByVal groupIdx As Integer)
        Dim channel As Integer
        'deleting group of PWM channels
        For channel = 0 To Me.pwmChannels.Length - 2
            If Me.pwmChannels(channel).Group = groupIdx Then
                Me.pwmChannels(channel).Group = -1
            Else
                ' Example: deleting group 1 of three turns group 2 into group 1, matching where
                ' its name lands below.
                If (Me.pwmChannels(channel).Group > groupIdx) Then
                    Me.pwmChannels(channel).Group -= 1
                End If
            End If
        Next
        'deleting group of RGB channels
        For channel = 0 To Me.rgbChannels.Length - 2
            If Me.rgbChannels(channel).Group = groupIdx Then
                Me.rgbChannels(channel).Group = -1
            Else
                If (Me.rgbChannels(channel).Group > groupIdx) Then
                    Me.rgbChannels(channel).Group -= 1
                End If
            End If
        Next
        'deleting group of RGBW channels
        For channel = 0 To Me.rgbwChannels.Length - 2
            If Me.rgbwChannels(channel).Group = groupIdx Then
                Me.rgbwChannels(channel).Group = -1
            Else
                If (Me.rgbwChannels(channel).Group > groupIdx) Then
                    Me.rgbwChannels(channel).Group -= 1
                End If
            End If
        Next
        'deleting group of output channels
        For channel = 0 To Me.outChannels.Length - 2
            If Me.outChannels(channel).Group = groupIdx Then
                Me.outChannels(channel).Group = -1
            Else
                If (Me.outChannels(channel).Group > groupIdx) Then
                    Me.outChannels(channel).Group -= 1
                End If
            End If
        Next
        ' Shifts names down over the deleted slot and trims one entry, which keeps the spare last
        ' slot.
        For channel = groupIdx To Me.Groups.Length - 2
            Me.Groups(channel) = Me.Groups(channel + 1)
        Next
        ReDim Preserve Me.Groups(Me.Groups.Length - 2)
    End Sub
End Class
