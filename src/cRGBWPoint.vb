''' <summary>
''' Holds one timed RGBW colour point: a time in tenths, four Decimal channel levels, three integer
''' calibration values and a free-text note. Value exposes the channels as a four-element array in
''' red, green, blue, white order. Time converts the tenths to and from text through tenths2String
''' and str2Tenths. getRGBWPage reduces the red, green and blue mix to a page number and a level,
''' returned as two bytes. str formats every field into one readable line.
''' </summary>
Public Class cRGBWPoint

    Public Sub New(ByVal decimas As Integer, ByVal red As Decimal, ByVal green As Decimal, ByVal blue As Decimal, ByVal white As Decimal, ByVal notes As String, ByVal CalRED As Integer, ByVal CalGREEN As Integer, ByVal CalBLUE As Integer)
        mDecimas = decimas
        mRed = red
        mGreen = green
        mBlue = blue
        mWhite = white
        mNotes = notes
        mCalRED = CalRED
        mCalGREEN = CalGREEN
        mCalBLUE = CalBLUE
    End Sub

    Public Property Notes As String
        Get
            Return mNotes
        End Get
        Set(value As String)
            mNotes = value
        End Set
    End Property


    Dim mCalRED As Integer
    Public Property CalRED As Integer
        Get
            Return mCalRED
        End Get
        Set(value As Integer)
            mCalRED = value
        End Set
    End Property

    Dim mCalGREEN As Integer
    Public Property CalGREEN As Integer
        Get
            Return mCalGREEN
        End Get
        Set(value As Integer)
            mCalGREEN = value
        End Set
    End Property

    Dim mCalBLUE As Integer
    Public Property CalBLUE As Integer
        Get
            Return mCalBLUE
        End Get
        Set(value As Integer)
            mCalBLUE = value
        End Set
    End Property

    Dim mDecimas As Integer
    Public Property Decimas() As Integer
        Get
            Return mDecimas
        End Get
        Set(ByVal value As Integer)
            mDecimas = value
        End Set
    End Property

    Public Property Value() As Decimal()
        Get
            ' Builds a new array on each read, so changing the returned array leaves the point
            ' unchanged. To update the levels, assign a full array back through Value.
            Dim output(0 To 3) As Decimal
            output(0) = mRed
            output(1) = mGreen
            output(2) = mBlue
            output(3) = mWhite
            Return output
        End Get
        Set(ByVal value As Decimal())
            ' The setter reads indexes 0 to 3, so the array needs at least four elements, with
            ' white at index 3.
            mRed = value(0)
            mGreen = value(1)
            mBlue = value(2)
            mWhite = value(3)
        End Set
    End Property

    ''' <summary>
    ''' Finds the largest of red, green and blue, then takes the larger of the other two as the
    ''' level, giving a page from 0 to 5. For example, red 200, green 50, blue 10 gives page 0 with
    ''' level 50, and red 200, green 10, blue 50 gives page 5 with level 50. Ties go to the earlier
    ''' branch. White is ignored. The level is converted to Byte, so it must lie between 0 and 255.
    ''' </summary>
    Function getRGBWPage() As Byte()

        Dim pageLevel(1) As Byte

        If mRed >= mGreen And mRed >= mBlue Then
            If mGreen > mBlue Then
                pageLevel(0) = 0
                pageLevel(1) = mGreen
            Else
                pageLevel(0) = 5
                pageLevel(1) = mBlue
            End If
        ElseIf mBlue >= mGreen And mBlue >= mRed Then
            If mGreen > mRed Then
                pageLevel(0) = 3
                pageLevel(1) = mGreen
            Else
                pageLevel(0) = 4
                pageLevel(1) = mRed
            End If
        ElseIf mGreen >= mRed And mGreen >= mBlue Then
            If mBlue > mRed Then
                pageLevel(0) = 2
                pageLevel(1) = mBlue
            Else
                pageLevel(0) = 1
                pageLevel(1) = mRed
            End If
        End If

        Return pageLevel
    End Function

    Public Property Time() As String
        Get
            Return tenths2String(mDecimas)
        End Get
        Set(ByVal value As String)
            mDecimas = CInt(str2Tenths(value))
        End Set
    End Property

    Dim mRed As Decimal
    Dim mGreen As Decimal
    Dim mBlue As Decimal
    Dim mWhite As Decimal
    Dim mNotes As String

    Public Function str() As String
        Dim outS As String

        ' The result is the raw tenths, the formatted time in parentheses, the four levels joined
        ' by hyphens, and the note in parentheses.
        outS = "  RGBW point, " + mDecimas.ToString + "(" + tenths2String(mDecimas) + "),"
        outS = outS + mRed.ToString + "-" + mGreen.ToString + "-" + mBlue.ToString + "-" + mWhite.ToString

        outS = outS & " (" + mNotes + ")"

        Return outS
    End Function

End Class
