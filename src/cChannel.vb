''' <summary>
''' A dimmer channel whose value at any tenth is interpolated linearly between its points.
''' </summary>
Public Class cPWMChannel
    Private mChannel As Integer
    Private mName As String
    Private mIsDMX As Boolean
    ''' <summary>
    ''' Starts with one slot that holds no point. The last slot is always kept empty, so the point
    ''' count is Length - 1.
    ''' </summary>
    Private mPoints(0) As cPWMPoint
    Private mGroup As Integer
    Private mPrintEnabled As Boolean


    Public Sub New(ByVal channel As Integer, ByVal name As String, ByVal IsDMX As Boolean)
        mChannel = channel
        mName = name
        mIsDMX = IsDMX
        ' Group -1 means the channel belongs to no group.
        mGroup = -1
    End Sub

    Public Property Name() As String
        Get
            If mName <> "" Then
                Return mName
            Else
                ' Example: an unnamed DMX channel 256 shows as "DMX 1", and an unnamed non-DMX
                ' channel 0 shows as "HDLR 1".
                If mIsDMX Then
                    'SI ESTA ASIGNADO A UN CHANNEL DMX, EL NUMERO DMX ES EL VALOR - 256 + 1
                    Return "DMX " & (mChannel - 256 + 1).ToString
                Else
                    Return "HDLR " & (mChannel + 1).ToString
                End If
            End If
        End Get
        Set(value As String)
            mName = value
        End Set
    End Property

    Public Property PrintEnable() As Boolean
        Get
            Return mPrintEnabled
        End Get

        Set(value As Boolean)
            mPrintEnabled = value
        End Set
    End Property

    Public Property Channel() As Integer
        Get
            Return mChannel
        End Get
        Set(ByVal value As Integer)
            mChannel = value
        End Set
    End Property

    Public Property Group() As Integer
        Get
            Return mGroup
        End Get
        Set(ByVal value As Integer)
            mGroup = value
        End Set
    End Property

    Public Property IsDMX() As Boolean
        Get
            Return mIsDMX
        End Get
        Set(ByVal value As Boolean)
            mIsDMX = value
        End Set
    End Property

    Public Property Points() As cPWMPoint()
        Get
            ' Returns a new array ordered by Decimas, with the same empty last slot; the stored
            ' array is not reordered. When two points share a Decimas, both sorted slots get the
            ' first of them, so the other point does not appear.
            Dim fItems As New List(Of Long)
            For i = 0 To mPoints.Length - 2
                fItems.Add(mPoints(i).Decimas)
            Next
            fItems.Sort()
            Dim puntos_ord(mPoints.Length - 1) As cPWMPoint
            For i = 0 To mPoints.Length - 2
                puntos_ord(i) = New cPWMPoint(0, 0, "")
                For k = 0 To mPoints.Length - 2
                    ' Each sorted time is matched to the first stored point that has that time.
                    If mPoints(k).Decimas = fItems(i) Then
                        puntos_ord(i) = mPoints(k)
                        Exit For
                    End If
                Next
            Next
            Return puntos_ord
        End Get
        Set(ByVal value As cPWMPoint())
            ' The array is stored as given. It must end with the empty slot that addPoint and
            ' every loop here rely on.
            mPoints = value
        End Set
    End Property

    Public Sub addPoint(ByVal pt As cPWMPoint)

        If mPoints.Length > 1 Then
            Dim iIndex As Integer
            For iIndex = 0 To mPoints.Length - 2
                ' A point is skipped only when both time and value match an existing one. The same
                ' time with a different value is added.
                If mPoints(iIndex).Decimas = pt.Decimas And mPoints(iIndex).Value = pt.Value Then
                    Exit Sub 'SI EXISTE EL PUNTO, SALIR
                End If
            Next
        End If
        'SI NO EXISTE, AL FINAL
        mPoints(mPoints.Length - 1) = pt
        ' pt goes into the empty last slot, and growing by one restores the empty slot.
        ReDim Preserve mPoints(mPoints.Length)
    End Sub

    Public Sub removePoint(ByVal pt As cPWMPoint)
        Dim idx As Integer
        Dim remove_idx As Integer = -1
        For idx = 0 To mPoints.Length - 2
            ' Matches on time and value, and removes only the first match.
            If mPoints(idx).Decimas = pt.Decimas And mPoints(idx).Value = pt.Value Then
                remove_idx = idx
                Exit For
            End If
        Next
        If remove_idx <> -1 Then
            For i = remove_idx To mPoints.Length - 2 ' -1 -1 porque es un array y empieza en 0, para llegar al elemto de la ultima posicion hay que restar 1 
                mPoints(i) = mPoints(i + 1)
            Next
            ' Shrinks by one, dropping the slot that the shift left behind.
            ReDim Preserve mPoints(mPoints.Length - 2)
        End If
    End Sub

    Public Sub updatePoint(ByVal pt_index As Integer, ByVal new_value As cPWMPoint)
        ' pt_index is a position in the stored, unsorted array, not in the order returned by
        ' Points.
        mPoints(pt_index) = new_value
    End Sub

    Public Function getValueAtTenth(ByVal tenth As Long) As [Decimal]
        Dim ant_pt As cPWMPoint = mPoints(0)

        ' With no points, the value is 0 at every tenth.
        If mPoints.Length < 2 Then
            Return 0
        End If
        For i = 0 To mPoints.Length - 2
            If mPoints(i).Decimas > ant_pt.Decimas Then
                ant_pt = mPoints(i)
            End If
        Next

        ' At or after the latest point, that point's value is held.
        If tenth >= ant_pt.Decimas Then
            Return ant_pt.Value
        End If

        ' Here tenth lies before the latest point, so at least one point is later and idx_d_max is
        ' found, as long as point times are below 864001.
        Dim d_min As Integer = 0
        Dim d_max As Integer = 864001
        Dim idx_d_min As Integer = -1
        Dim idx_d_max As Integer = -1
        For i = 0 To mPoints.Length - 2
            If mPoints(i).Decimas <= tenth And mPoints(i).Decimas >= d_min Then
                d_min = mPoints(i).Decimas
                idx_d_min = i
            End If
            If mPoints(i).Decimas > tenth And mPoints(i).Decimas < d_max Then
                d_max = mPoints(i).Decimas
                idx_d_max = i
            End If
        Next

        Dim ValorAnterior As [Decimal]
        ' Before the first point, the ramp starts from value 0 at tenth 0, because d_min stays 0.
        If idx_d_min = -1 Then
            ValorAnterior = 0.0
        Else
            ValorAnterior = mPoints(idx_d_min).Value
        End If

        Dim ValorSiguiente As [Decimal] = mPoints(idx_d_max).Value
        Dim m As [Decimal]
        ' Linear interpolation. Example: points (100, 20) and (300, 60) at tenth 200 give 100 * 40
        ' / 200 + 20 = 40. With only (100, 20), tenth 50 gives 50 * 20 / 100 = 10.
        m = (tenth - d_min) * (ValorSiguiente - ValorAnterior) / (d_max - d_min)
        m += ValorAnterior

        getValueAtTenth = m

    End Function

    Public Function getValueAtTime(ByVal time As String) As [Decimal]
        Return getValueAtTenth(mFuncs.str2Tenths(time))
    End Function

    Public Function str() As String
        str = "PWM channel " & CStr(mChannel) & ", " & Name & Environment.NewLine

        If Points.Length < 2 Then
            Exit Function
        End If
        ' Points builds a new sorted array on every access, including each pass of this loop.
        For i = 0 To Points.Length - 2
            str &= "  " & Points(i).str & Environment.NewLine
        Next
    End Function
End Class

Public Class cPWMPoint
    Private mDecimas As Long
    Private mValue As [Decimal]
    Private mNotes As String


    ''' <summary>
    ''' Times are in tenths, but the constructor takes an Integer.
    ''' </summary>
    Public Sub New(ByVal decimas As Integer, ByVal value As [Decimal], ByVal notes As String)
        mDecimas = decimas
        mValue = value
        mNotes = notes
    End Sub

    Public Property Notes() As String
        Get
            Return mNotes
        End Get
        Set(ByVal value As String)
            mNotes = value
        End Set
    End Property

    Public Property Decimas() As Integer
        Get
            ' CInt throws OverflowException if the stored Long exceeds the Integer range.
            Return CInt(mDecimas)
        End Get
        Set(ByVal value As Integer)
            mDecimas = (value)
        End Set
    End Property

    Public Property Value() As [Decimal]
        Get
            Return mValue
        End Get
        Set(ByVal value As [Decimal])
            mValue = value
        End Set
    End Property

    Public Property Time() As String
        Get
            Return mFuncs.tenths2String(mDecimas)
        End Get
        Set(ByVal value As String)
            mDecimas = mFuncs.str2Tenths(value)
        End Set
    End Property

    Public Function str() As String
        Return "PWM point, " & mDecimas.ToString() & "(" & mFuncs.tenths2String(mDecimas) & ")," & Value.ToString()
    End Function
End Class

''' <summary>
''' A three-colour channel. Each colour is interpolated separately, shaped by the start point's
''' CalRED, CalGREEN and CalBLUE percentages.
''' </summary>
Public Class cRGBChannel
    Private mChannel As Integer
    Private mName As String
    Private mPoints(0) As cRGBPoint
    Private mGroup As Integer
    Private mPrintEnabled As Boolean = False

    Public Sub New(ByVal channel As Integer, ByVal name As String)
        mChannel = channel
        mName = name
        mGroup = -1
    End Sub

    Public Property PrintEnable() As Boolean
        Get
            Return mPrintEnabled
        End Get

        Set(value As Boolean)
            mPrintEnabled = value
        End Set
    End Property

    Public Property Name() As String
        Get
            If mName <> "" Then
                Return mName
            Else
                ' Example: an unnamed channel 0 shows as "RGB 1".
                Return "RGB " & (mChannel + 1).ToString
            End If
        End Get
        Set(value As String)
            mName = value
        End Set
    End Property

    Public Property Group() As Integer
        Get
            Return mGroup
        End Get
        Set(ByVal value As Integer)
            mGroup = value
        End Set
    End Property

    Public Property Channel() As Integer
        Get
            Return mChannel
        End Get
        Set(ByVal value As Integer)
            mChannel = value
        End Set
    End Property

    Public Property Points() As cRGBPoint()
        Get
            Dim fItems As New List(Of Long)
            For i = 0 To mPoints.Length - 2
                fItems.Add(mPoints(i).Decimas)
            Next
            fItems.Sort()
            Dim puntos_ord(mPoints.Length - 1) As cRGBPoint
            For i = 0 To mPoints.Length - 2
                puntos_ord(i) = New cRGBPoint(0, 0, 0, 0, "", 0, 0, 0)
                For k = 0 To mPoints.Length - 2
                    If mPoints(k).Decimas = fItems(i) Then
                        puntos_ord(i) = mPoints(k)
                        Exit For
                    End If
                Next
            Next
            Return puntos_ord
        End Get
        Set(ByVal value As cRGBPoint())
            mPoints = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike cPWMChannel.addPoint, this does not check for duplicates; every point is appended.
    ''' </summary>
    Public Sub addPoint(ByVal pt As cRGBPoint)
        'SI NO EXISTE, AL FINAL
        mPoints(mPoints.Length - 1) = pt
        ReDim Preserve mPoints(mPoints.Length)
    End Sub

    Public Sub removePoint(ByVal pt As cRGBPoint)
        Dim idx As Integer
        Dim remove_idx As Integer = -1
        For idx = 0 To mPoints.Length - 2
            ' Matches on time only, and removes the first point at that time.
            If mPoints(idx).Decimas = pt.Decimas Then
                remove_idx = idx
                Exit For
            End If
        Next
        If remove_idx <> -1 Then
            For i = remove_idx To mPoints.Length - 2 ' -1 -1 porque es un array y empieza en 0, para llegar al elemto de la ultima posicion hay que restar 1 
                mPoints(i) = mPoints(i + 1)
            Next
            ReDim Preserve mPoints(mPoints.Length - 2)
        End If
    End Sub

    Public Sub updatePoint(ByVal pt_index As Integer, ByVal new_value As cRGBPoint)
        mPoints(pt_index) = new_value
    End Sub

    ''' <summary>
    ''' Returns black when there are no points, and also before the first point.
    ''' </summary>
    Public Function getValueAtTenth(ByVal tenth As Integer) As Byte()
        Dim ant_pt As cRGBPoint = mPoints(0)
        Dim v(2) As Byte

        If mPoints.Length < 2 Then
            v(0) = 0
            v(1) = 0
            v(2) = 0
            Return v
        End If

        For i = 0 To mPoints.Length - 2
            If mPoints(i).Decimas > ant_pt.Decimas Then
                ant_pt = mPoints(i)
            End If
        Next

        ' At or after the latest point, that point's colour array is returned.
        If tenth >= ant_pt.Decimas Then
            Return ant_pt.Value
        Else
            Dim d_min As Integer = 0
            Dim d_max As Integer = 864001
            Dim idx_d_min As Integer = -1
            Dim idx_d_max As Integer = -1
            For i = 0 To mPoints.Length - 2
                If mPoints(i).Decimas <= tenth And mPoints(i).Decimas >= d_min Then
                    d_min = mPoints(i).Decimas
                    idx_d_min = i
                End If
                If mPoints(i).Decimas > tenth And mPoints(i).Decimas < d_max Then
                    d_max = mPoints(i).Decimas
                    idx_d_max = i
                End If
            Next

            Dim color(2) As Byte
            Dim vI(2) As Byte
            Dim vR(2) As Byte

            Dim JmpLenght_R As Integer = 0
            Dim TimeLenght_R As Integer = 0

            Dim JmpLenght_G As Integer = 0
            Dim TimeLenght_G As Integer = 0

            Dim JmpLenght_B As Integer = 0
            Dim TimeLenght_B As Integer = 0

            Dim IncrementoRed, IncrementoGreen, IncrementoBlue As Double

            If idx_d_min = -1 Then
                color = {0, 0, 0}
            Else
                vI = mPoints(idx_d_min).Value
                vR = mPoints(idx_d_max).Value

                ' Calibration comes from the point that starts the segment, not the one that ends
                ' it.
                Dim CalRED As Integer = mPoints(idx_d_min).CalRED
                Dim CalGREEN As Integer = mPoints(idx_d_min).CalGREEN
                Dim CalBLUE As Integer = mPoints(idx_d_min).CalBLUE

                If CalRED >= 0 Then

                    ' A positive percentage holds the start value for that share of the segment,
                    ' then ramps over the rest. Example: segment 0 to 200, CalRED 25, red 0 to
                    ' 150. The jump is 50 and the time is 150, so the increment is 1 per tenth.
                    ' Tenth 50 gives 0 and tenth 110 gives 60.
                    JmpLenght_R = ((d_max - d_min) * CalRED) / 100

                    TimeLenght_R = (d_max - d_min) - JmpLenght_R

                    IncrementoRed = vR(0)
                    IncrementoRed -= vI(0)

                    ' At 100 percent TimeLenght_R is 0, and the Double division gives Infinity or
                    ' NaN. Every tenth before d_max then takes the hold branch, so the result is
                    ' not used.
                    IncrementoRed = IncrementoRed / TimeLenght_R

                    If (tenth - d_min) <= JmpLenght_R Then
                        color(0) = vI(0)
                    Else
                        ' Assigning the Double to a Byte rounds it. The result stays between the
                        ' two endpoint values, so it fits 0 to 255.
                        color(0) = vI(0) + ((tenth - JmpLenght_R - d_min) * IncrementoRed)
                    End If

                Else

                    ' A negative percentage ramps at the rate for the shortened span and holds the
                    ' end value for the last share of the segment. Example: CalRED -25 on 0 to
                    ' 200, red 0 to 150. Tenth 100 gives 100, and tenth 150 onward gives 150.
                    JmpLenght_R = ((d_max - d_min) * (CalRED * -1)) / 100

                    TimeLenght_R = (d_max - d_min) - JmpLenght_R

                    IncrementoRed = vR(0)
                    IncrementoRed -= vI(0)

                    IncrementoRed = IncrementoRed / TimeLenght_R

                    If tenth >= (d_max - JmpLenght_R) Then
                        color(0) = vR(0)
                    Else
                        color(0) = vI(0) + ((tenth - d_min) * IncrementoRed)
                    End If

                End If

                ' Green and blue follow the same two rules as red, each with its own percentage.
                If CalGREEN >= 0 Then
                    JmpLenght_G = ((d_max - d_min) * CalGREEN) / 100
                    TimeLenght_G = (d_max - d_min) - JmpLenght_G
                    IncrementoGreen = vR(1)
                    IncrementoGreen -= vI(1)
                    IncrementoGreen = IncrementoGreen / TimeLenght_G

                    If (tenth - d_min) <= JmpLenght_G Then
                        color(1) = vI(1)
                    Else
                        color(1) = vI(1) + ((tenth - JmpLenght_G - d_min) * IncrementoGreen)
                    End If

                Else
                    JmpLenght_G = ((d_max - d_min) * (CalGREEN * -1)) / 100

                    TimeLenght_G = (d_max - d_min) - JmpLenght_G

                    IncrementoGreen = vR(1)
                    IncrementoGreen -= vI(1)

                    IncrementoGreen = IncrementoGreen / TimeLenght_G

                    If tenth >= (d_max - JmpLenght_G) Then
                        color(1) = vR(1)
                    Else
                        color(1) = vI(1) + ((tenth - d_min) * IncrementoGreen)
                    End If

                End If

                If CalBLUE >= 0 Then
                    JmpLenght_B = ((d_max - d_min) * CalBLUE) / 100
                    TimeLenght_B = (d_max - d_min) - JmpLenght_B
                    IncrementoBlue = vR(2)
                    IncrementoBlue -= vI(2)
                    IncrementoBlue = IncrementoBlue / TimeLenght_B

                    If (tenth - d_min) <= JmpLenght_B Then
                        color(2) = vI(2)
                    Else
                        color(2) = vI(2) + ((tenth - JmpLenght_B - d_min) * IncrementoBlue)
                    End If

                Else
                    JmpLenght_B = ((d_max - d_min) * (CalBLUE * -1)) / 100

                    TimeLenght_B = (d_max - d_min) - JmpLenght_B

                    IncrementoBlue = vR(2)
                    IncrementoBlue -= vI(2)

                    IncrementoBlue = IncrementoBlue / TimeLenght_B

                    If tenth >= (d_max - JmpLenght_B) Then
                        color(2) = vR(2)
                    Else
                        color(2) = vI(2) + ((tenth - d_min) * IncrementoBlue)
                    End If

                End If
            End If
            Return color
        End If

    End Function

    Public Function getValueAtTime(ByVal time As String) As Byte()
        Return getValueAtTenth(CInt(mFuncs.str2Tenths(time)))
    End Function

    Public Function str() As String
        str = "RGB channel " & CStr(mChannel) & ", " & Name & Environment.NewLine
        ' Lists the points in stored order; Points is not used here, so they are not sorted by
        ' time.
        If mPoints.Length < 2 Then
            Exit Function
        End If
        For i = 0 To mPoints.Length - 2
            str &= mPoints(i).str & Environment.NewLine
        Next
    End Function


End Class

''' <summary>
''' A four-colour channel. Red, green and blue are interpolated exactly as in cRGBChannel, shaped by
''' the start point's CalRED, CalGREEN and CalBLUE percentages. White is a percentage from 0 to 100
''' and is interpolated linearly, like a cPWMChannel value.
''' </summary>
Public Class cRGBWChannel
    Private mChannel As Integer
    Private mName As String
    ''' <summary>
    ''' Same spare-slot rule as the other channels: the last slot is always empty, so the point
    ''' count is Length - 1.
    ''' </summary>
    Private mPoints(0) As cRGBWPoint
    Private mGroup As Integer
    Private mPrintEnabled As Boolean = False

    Public Sub New(ByVal channel As Integer, ByVal name As String)
        mChannel = channel
        mName = name
        ' Group -1 means the channel belongs to no group.
        mGroup = -1
    End Sub

    Public Property PrintEnable() As Boolean
        Get
            Return mPrintEnabled
        End Get

        Set(value As Boolean)
            mPrintEnabled = value
        End Set
    End Property

    Public Property Name() As String
        Get
            If mName <> "" Then
                Return mName
            Else
                ' Example: an unnamed channel 0 shows as "RGBW 1".
                Return "RGBW " & (mChannel + 1).ToString
            End If
        End Get
        Set(value As String)
            mName = value
        End Set
    End Property

    Public Property Group() As Integer
        Get
            Return mGroup
        End Get
        Set(ByVal value As Integer)
            mGroup = value
        End Set
    End Property

    Public Property Channel() As Integer
        Get
            Return mChannel
        End Get
        Set(ByVal value As Integer)
            mChannel = value
        End Set
    End Property

    Public Property Points() As cRGBWPoint()
        Get
            ' Returns a new array ordered by Decimas that holds the same point objects, with the
            ' same empty last slot; the stored array is not reordered. Unlike the PWM and RGB
            ' getters, each stored point is used once, so points that share a Decimas all appear,
            ' in the order they were stored.
            Dim fItems As New List(Of Long)
            For i = 0 To mPoints.Length - 2
                fItems.Add(mPoints(i).Decimas)
            Next
            fItems.Sort()
            Dim puntos_ord(mPoints.Length - 1) As cRGBWPoint
            Dim taken(mPoints.Length - 1) As Boolean
            For i = 0 To mPoints.Length - 2
                For k = 0 To mPoints.Length - 2
                    If Not taken(k) And mPoints(k).Decimas = fItems(i) Then
                        puntos_ord(i) = mPoints(k)
                        taken(k) = True
                        Exit For
                    End If
                Next
            Next
            Return puntos_ord
        End Get
        Set(ByVal value As cRGBWPoint())
            ' The array is stored as given. It must end with the empty slot that addPoint and
            ' every loop here rely on, e.g. New cRGBWPoint(0) {} to clear the channel.
            mPoints = value
        End Set
    End Property

    ''' <summary>
    ''' Like cRGBChannel.addPoint, this does not check for duplicates; every point is appended.
    ''' </summary>
    Public Sub addPoint(ByVal pt As cRGBWPoint)
        mPoints(mPoints.Length - 1) = pt
        ' pt goes into the empty last slot, and growing by one restores the empty slot.
        ReDim Preserve mPoints(mPoints.Length)
    End Sub

    Public Sub removePoint(ByVal pt As cRGBWPoint)
        Dim idx As Integer
        Dim remove_idx As Integer = -1
        ' The empty last slot is not read, so a point that is not stored is simply ignored.
        For idx = 0 To mPoints.Length - 2
            ' Matches on time only, like cRGBChannel, and removes the first point at that time.
            If mPoints(idx).Decimas = pt.Decimas Then
                remove_idx = idx
                Exit For
            End If
        Next
        If remove_idx <> -1 Then
            For i = remove_idx To mPoints.Length - 2
                mPoints(i) = mPoints(i + 1)
            Next
            ' Shrinks by one, dropping the slot that the shift left behind.
            ReDim Preserve mPoints(mPoints.Length - 2)
        End If
    End Sub

    ''' <summary>
    ''' Returns {R, G, B, W}. All four are 0 with no points and before the first point. At or after
    ''' the latest point its values are held. In between, R, G and B follow cRGBChannel (whole
    ''' numbers, same calibration and rounding) and W is linear and not rounded. Example: points
    ''' (0: 0-0-0-0, CalRED 25, CalGREEN -25, CalBLUE 0) and (200: 150-150-150-100) give
    ''' 0-50-38-25 at tenth 50 and 100-150-112-75 at tenth 150.
    ''' </summary>
    Public Function getValueAtTenth(ByVal tenth As Integer) As Decimal()
        Dim color(3) As Decimal

        If mPoints.Length < 2 Then
            Return color
        End If

        ' The latest point; of several at that time, the last stored one, which is also the one
        ' the segment search below would start from.
        Dim ant_pt As cRGBWPoint = mPoints(0)
        For i = 1 To mPoints.Length - 2
            If mPoints(i).Decimas >= ant_pt.Decimas Then
                ant_pt = mPoints(i)
            End If
        Next

        ' At or after the latest point, that point's values are returned (a new array).
        If tenth >= ant_pt.Decimas Then
            Return ant_pt.Value
        End If

        ' Here tenth lies before the latest point, so idx_d_max is always found.
        Dim d_min As Integer = 0
        Dim d_max As Integer = Integer.MaxValue
        Dim idx_d_min As Integer = -1
        Dim idx_d_max As Integer = -1
        For i = 0 To mPoints.Length - 2
            If mPoints(i).Decimas <= tenth And mPoints(i).Decimas >= d_min Then
                d_min = mPoints(i).Decimas
                idx_d_min = i
            End If
            If mPoints(i).Decimas > tenth And mPoints(i).Decimas < d_max Then
                d_max = mPoints(i).Decimas
                idx_d_max = i
            End If
        Next

        ' Before the first point the channel is off, as in cRGBChannel.
        If idx_d_min = -1 Then
            Return color
        End If

        Dim vI() As Decimal = mPoints(idx_d_min).Value
        Dim vR() As Decimal = mPoints(idx_d_max).Value

        ' Calibration comes from the point that starts the segment, not the one that ends it.
        color(0) = calibratedLevel(vI(0), vR(0), mPoints(idx_d_min).CalRED, tenth, d_min, d_max)
        color(1) = calibratedLevel(vI(1), vR(1), mPoints(idx_d_min).CalGREEN, tenth, d_min, d_max)
        color(2) = calibratedLevel(vI(2), vR(2), mPoints(idx_d_min).CalBLUE, tenth, d_min, d_max)

        ' White ramps straight from the start value to the end value. Example: 0 to 100 over 0 to
        ' 300 gives 33.33... at tenth 100.
        color(3) = vI(3) + (tenth - d_min) * (vR(3) - vI(3)) / (d_max - d_min)

        Return color
    End Function

    ''' <summary>
    ''' One colour level between a start value vI at d_min and an end value vR at d_max, with the
    ''' same two rules as cRGBChannel.getValueAtTenth. A positive percentage holds vI for that
    ''' share of the segment, then ramps over the rest; a negative one ramps at the rate for the
    ''' shortened span and holds vR for the last share. The result is rounded to a whole number
    ''' half to even, as cRGBChannel's Byte assignment does.
    ''' </summary>
    Private Shared Function calibratedLevel(ByVal vI As Decimal, ByVal vR As Decimal, ByVal Cal As Integer,
                                            ByVal tenth As Integer, ByVal d_min As Integer, ByVal d_max As Integer) As Decimal
        Dim JmpLenght As Integer
        Dim TimeLenght As Integer
        Dim Incremento As Double
        Dim level As Double

        If Cal >= 0 Then
            ' Example: segment 0 to 200, Cal 25, 0 to 150. The jump is 50 and the time is 150, so
            ' the increment is 1 per tenth: tenth 50 gives 0 and tenth 110 gives 60.
            JmpLenght = ((d_max - d_min) * Cal) / 100
            TimeLenght = (d_max - d_min) - JmpLenght
            ' The hold is tested first, so at 100 percent or more nothing is divided by zero.
            If (tenth - d_min) <= JmpLenght Then
                Return vI
            End If
            Incremento = vR - vI
            Incremento = Incremento / TimeLenght
            level = vI + ((tenth - JmpLenght - d_min) * Incremento)
        Else
            ' Example: Cal -25 on 0 to 200, 0 to 150. Tenth 100 gives 100, and tenth 150 onward
            ' gives 150.
            JmpLenght = ((d_max - d_min) * (Cal * -1)) / 100
            TimeLenght = (d_max - d_min) - JmpLenght
            If tenth >= (d_max - JmpLenght) Then
                Return vR
            End If
            Incremento = vR - vI
            Incremento = Incremento / TimeLenght
            level = vI + ((tenth - d_min) * Incremento)
        End If

        Return CDec(Math.Round(level))
    End Function
End Class

''' <summary>
''' An on/off relay output. Its value at any tenth is the state most recently switched to.
''' </summary>
Public Class cOutputChannel
    ''' <summary>
    ''' Zero-based output number. As a DMX address it is Channel + 256.
    ''' </summary>
    Private mChannel As Integer
    Private mName As String
    ''' <summary>
    ''' Same spare-slot rule as the points of the other channels: the last slot is always empty,
    ''' so the state count is Length - 1.
    ''' </summary>
    Private mStates(0) As cOutputState
    Private mGroup As Integer
    Private mPrintEnabled As Boolean = False

    Public Sub New(ByVal channel As Integer, ByVal name As String)
        mChannel = channel
        mName = name
        ' Group -1 means the channel belongs to no group.
        mGroup = -1
    End Sub

    Public Property PrintEnable() As Boolean
        Get
            Return mPrintEnabled
        End Get

        Set(value As Boolean)
            mPrintEnabled = value
        End Set
    End Property

    Public Property Name() As String
        Get
            If mName <> "" Then
                Return mName
            Else
                ' Example: an unnamed channel 0 shows as "OUT 1".
                Return "OUT " & (mChannel + 1).ToString
            End If
        End Get
        Set(value As String)
            mName = value
        End Set
    End Property

    Public Property Group() As Integer
        Get
            Return mGroup
        End Get
        Set(ByVal value As Integer)
            mGroup = value
        End Set
    End Property

    Public Property Channel() As Integer
        Get
            Return mChannel
        End Get
        Set(ByVal value As Integer)
            mChannel = value
        End Set
    End Property

    Public Property States() As cOutputState()
        Get
            ' Returns a new array ordered by Decimas that holds the same state objects, with the
            ' same empty last slot; the stored array is not reordered. States that share a Decimas
            ' all appear, in the order they were stored.
            Dim fItems As New List(Of Long)
            For i = 0 To mStates.Length - 2
                fItems.Add(mStates(i).Decimas)
            Next
            fItems.Sort()
            Dim estados_ord(mStates.Length - 1) As cOutputState
            Dim taken(mStates.Length - 1) As Boolean
            For i = 0 To mStates.Length - 2
                For k = 0 To mStates.Length - 2
                    If Not taken(k) And mStates(k).Decimas = fItems(i) Then
                        estados_ord(i) = mStates(k)
                        taken(k) = True
                        Exit For
                    End If
                Next
            Next
            Return estados_ord
        End Get
        Set(ByVal value As cOutputState())
            ' The array is stored as given. It must end with the empty slot that addState and
            ' every loop here rely on, e.g. New cOutputState(0) {} to clear the channel.
            mStates = value
        End Set
    End Property

    Public Sub addState(ByVal st As cOutputState)
        For iIndex = 0 To mStates.Length - 2
            ' As in cPWMChannel.addPoint, a state is skipped only when both time and state match
            ' an existing one.
            If mStates(iIndex).Decimas = st.Decimas And mStates(iIndex).State = st.State Then
                Exit Sub
            End If
        Next
        mStates(mStates.Length - 1) = st
        ' st goes into the empty last slot, and growing by one restores the empty slot.
        ReDim Preserve mStates(mStates.Length)
    End Sub

    Public Sub removeState(ByVal st As cOutputState)
        Dim idx As Integer
        Dim remove_idx As Integer = -1
        ' The empty last slot is not read, so a state that is not stored is simply ignored.
        For idx = 0 To mStates.Length - 2
            ' Matches on time and state, and removes only the first match.
            If mStates(idx).Decimas = st.Decimas And mStates(idx).State = st.State Then
                remove_idx = idx
                Exit For
            End If
        Next
        If remove_idx <> -1 Then
            For i = remove_idx To mStates.Length - 2
                mStates(i) = mStates(i + 1)
            Next
            ' Shrinks by one, dropping the slot that the shift left behind.
            ReDim Preserve mStates(mStates.Length - 2)
        End If
    End Sub

    Public Sub updateState(ByVal st_index As Integer, ByVal new_value As cOutputState)
        ' st_index is a position in the stored, unsorted array, not in the order returned by
        ' States.
        mStates(st_index) = new_value
    End Sub

    ''' <summary>
    ''' The State of the latest state at or before tenth; when several share that time, the one
    ''' that comes last in States. False with no states and before the first state.
    ''' </summary>
    Public Function getValueAtTenth(ByVal tenth As Integer) As Boolean
        Dim value As Boolean = False
        Dim d_min As Integer = Integer.MinValue
        For i = 0 To mStates.Length - 2
            If mStates(i).Decimas <= tenth And mStates(i).Decimas >= d_min Then
                d_min = mStates(i).Decimas
                value = mStates(i).State
            End If
        Next
        Return value
    End Function

    ''' <summary>
    ''' The tenths, in order, where the output changes. The output starts off, so a first state
    ''' that is off is not an edge. The array holds exactly the edges, with no empty slot. Example:
    ''' states 10 off, 100 on, 200 on, 300 off give {100, 300}.
    ''' </summary>
    Public Function getEdges() As Long()
        Dim sorted() As cOutputState = States
        Dim edges As New List(Of Long)
        Dim previous As Boolean = False
        For i = 0 To sorted.Length - 2
            If sorted(i).State <> previous Then
                edges.Add(sorted(i).Decimas)
                previous = sorted(i).State
            End If
        Next
        Return edges.ToArray()
    End Function

    ''' <summary>
    ''' Returns {start, end} of the stretch with one output value that holds tenth: start is the
    ''' latest edge at or before tenth (0 if none), end the first edge after it (-1 if the value
    ''' holds to the end). With the getEdges example, tenth 150 gives {100, 300}, tenth 50 gives
    ''' {0, 100} and tenth 400 gives {300, -1}.
    ''' </summary>
    Public Function getStFlanks(ByVal tenth As Long) As Long()
        Dim flanks(1) As Long
        flanks(0) = 0
        flanks(1) = -1
        For Each edge As Long In getEdges()
            If edge <= tenth Then
                flanks(0) = edge
            Else
                flanks(1) = edge
                Exit For
            End If
        Next
        Return flanks
    End Function

    Public Function str() As String
        str = "OUT channel " & CStr(mChannel) & ", " & Name & Environment.NewLine

        If mStates.Length < 2 Then
            Exit Function
        End If
        ' Lists the states in time order, one indented line each.
        Dim sorted() As cOutputState = States
        For i = 0 To sorted.Length - 2
            str &= sorted(i).str & Environment.NewLine
        Next
    End Function
End Class

''' <summary>
''' One timed on/off state of a cOutputChannel.
''' </summary>
Public Class cOutputState
    ''' <summary>
    ''' Time in tenths of a second, so 15 means 1.5 s.
    ''' </summary>
    Private mDecimas As Integer
    Private mState As Boolean
    Private mNotes As String

    Public Sub New(ByVal decimas As Integer, ByVal state As Boolean, ByVal notes As String)
        mDecimas = decimas
        mState = state
        mNotes = notes
    End Sub

    Public Property Notes() As String
        Get
            Return mNotes
        End Get
        Set(ByVal value As String)
            mNotes = value
        End Set
    End Property

    Public Property Decimas() As Integer
        Get
            Return mDecimas
        End Get
        Set(ByVal value As Integer)
            mDecimas = value
        End Set
    End Property

    ''' <summary>
    ''' The same time as Decimas, under the name cVirtualChannel reads.
    ''' </summary>
    Public ReadOnly Property ETime() As Integer
        Get
            Return mDecimas
        End Get
    End Property

    ''' <summary>
    ''' True means on.
    ''' </summary>
    Public Property State() As Boolean
        Get
            Return mState
        End Get
        Set(ByVal value As Boolean)
            mState = value
        End Set
    End Property

    Public Property Time() As String
        Get
            Return tenths2String(mDecimas)
        End Get
        Set(ByVal value As String)
            mDecimas = CInt(str2Tenths(value))
        End Set
    End Property

    ''' <summary>
    ''' Notes set to Nothing print as empty parentheses.
    ''' </summary>
    Public Function str() As String
        Dim temp As String = "  OUT state, " & mDecimas.ToString & "(" & tenths2String(mDecimas) & "),"
        If mState Then
            temp = temp & "ON"
        Else
            temp = temp & "OFF"
        End If
        temp = temp & " (" & mNotes & ")"
        Return temp
    End Function
End Class

''' <summary>
''' Base class of cVirtualChannel. It adds no members of its own.
''' </summary>
Public Class cBaseChannel
End Class
