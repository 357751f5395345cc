''' <summary>
''' Holds one timed colour point: a time in tenths (mDecimas), an RGB colour, free-text notes and
''' three calibration integers, all set by the constructor and then exposed as properties. Value
''' packs and unpacks the colour as a three-byte array in red, green, blue order. Time views the
''' same mDecimas as text through tenths2String and str2Tenths, and str builds a one-line
''' description of the point. getRGBPage classifies the colour by which channel is largest and which
''' comes second.
''' </summary>
Public Class cRGBPoint
    Private mDecimas As Int32
    Private mRed As Byte
    Private mGreen As Byte
    Private mBlue As Byte
    Private mNotes As String
    Private mCalRED As Int32
    Private mCalGREEN As Int32
    Private mCalBLUE As Int32


    Public Sub New(ByVal decimas As Int32, ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte, ByVal notes As String,
                   CalRED As Int32, CalGREEN As Int32, CalBLUE As Int32)
        mDecimas = decimas
        mRed = red
        mGreen = green
        mBlue = blue
        mNotes = notes
        mCalRED = CalRED
        mCalGREEN = CalGREEN
        mCalBLUE = CalBLUE
    End Sub

    Public Property Notes() As String
        Get
            Return mNotes
        End Get
        Set(ByVal value As String)
            mNotes = value
        End Set
    End Property

    Public Property CalRED() As Integer
        Get
            Return mCalRED

        End Get
        Set(ByVal value As Integer)
            mCalRED = value
        End Set
    End Property

    Public Property CalGREEN() As Integer
        Get
            Return mCalGREEN

        End Get
        Set(ByVal value As Integer)
            mCalGREEN = value
        End Set
    End Property

    Public Property CalBLUE() As Integer
        Get
            Return mCalBLUE

        End Get
        Set(ByVal value As Integer)
            mCalBLUE = value
        End Set
    End Property

    Public Property Decimas() As Int32
        Get
            Return mDecimas
        End Get
        Set(ByVal value As Int32)
            mDecimas = value
        End Set
    End Property

    Public Property Value() As Byte()
        Get
            ' A new array is built on each read, so changing the returned bytes does not alter the
            ' stored colour.
            Dim rgb(2) As Byte
            rgb(0) = mRed
            rgb(1) = mGreen
            rgb(2) = mBlue
            Return rgb
        End Get
        Set(ByVal value As Byte())
            ' Only elements 0 to 2 are read; an array with fewer than three elements throws before
            ' all channels are set.
            mRed = value(0)
            mGreen = value(1)
            mBlue = value(2)
        End Set
    End Property

    ''' <summary>
    ''' Returns a code from 0 to 5 naming the largest and second-largest channels, plus the middle
    ''' channel's value. Ties favour red, then blue, so equal channels give code 5. For example,
    ''' (200, 50, 100) has red largest and green not above blue, giving {5, 100}.
    ''' </summary>
    Public Function getRGBPage() As Byte()
        Dim temp(1) As Byte
        If mRed >= mGreen And mRed >= mBlue Then
            If mGreen > mBlue Then
                temp(0) = 0
                temp(1) = mGreen
            Else
                temp(0) = 5
                temp(1) = mBlue
            End If
        ElseIf mBlue >= mGreen And mBlue >= mRed Then
            If mGreen > mRed Then
                temp(0) = 3
                temp(1) = mGreen
            Else
                temp(0) = 4
                temp(1) = mRed
            End If
        ElseIf mGreen >= mRed And mGreen >= mBlue Then
            If mBlue > mRed Then
                temp(0) = 2
                temp(1) = mBlue
            Else
                temp(0) = 1
                temp(1) = mRed
            End If
        End If
        Return temp
    End Function

    Public Property Time() As String
        Get
            Return tenths2String(mDecimas)
        End Get
        Set(ByVal value As String)
            ' Setting Time overwrites Decimas, since both properties share mDecimas.
            mDecimas = CInt(str2Tenths(value))
        End Set
    End Property

    Public Function str() As String
        ' The raw tenths count comes first, then its text form in parentheses. The colour follows
        ' with no space, as in "255-0-10".
        Dim temp As String = "  RGB point, " & mDecimas.ToString & "(" & tenths2String(mDecimas) & "),"
        temp = temp & mRed.ToString & "-" & mGreen.ToString & "-" & mBlue.ToString
        temp = temp & " (" & mNotes & ")"
        Return temp
    End Function

End Class
