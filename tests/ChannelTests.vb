''' <summary>
''' Checks, through xUnit facts, how the PWM, RGB, RGBW and output channels turn their stored points
''' or states into a value at a given tenth, and how they keep those points sorted as they are added
''' and removed. Each value test builds a channel and checks the value before any point exists. It
''' then adds points and samples tenths before, between and after them. The expected arrays also
''' show that Points and States end with a slot that holds Nothing.
''' </summary>
Public Class ChannelTests
    <Fact>
    Public Sub PwmValueRampsBetweenPointsAndHoldsTheLast()
        Dim ch As New cPWMChannel(0, "H", False)
        Assert.Equal(0D, ch.getValueAtTenth(50))
        ch.addPoint(New cPWMPoint(100, 20, ""))
        ch.addPoint(New cPWMPoint(300, 60, ""))
        ' Before the first point the ramp starts from 0 at tenth 0, so at 50 the value is
        ' 20×50/100 = 10. At 200, halfway from 100 to 300, it is (20+60)/2 = 40, and past the last
        ' point 60 is held.
        Assert.Equal({10D, 40D, 60D}, {ch.getValueAtTenth(50), ch.getValueAtTenth(200), ch.getValueAtTenth(400)})
        ' A lone point at tenth 0 is held from the start.
        Dim flat As New cPWMChannel(1, "F", False)
        flat.addPoint(New cPWMPoint(0, 50, ""))
        Assert.Equal(50D, flat.getValueAtTenth(100))
    End Sub

    <Fact>
    Public Sub RgbValueIsShapedByTheStartPointsCalibration()
        Dim ch As New cRGBChannel(0, "R")
        Assert.Equal(New Byte() {0, 0, 0}, ch.getValueAtTenth(50))
        ch.addPoint(New cRGBPoint(0, 0, 0, 0, "", 25, -25, 0))
        ch.addPoint(New cRGBPoint(200, 150, 150, 150, "", 0, 0, 0))
        ' Blue, with calibration 0, rises straight from 0 to 150 over 200 tenths: 150×50/200 =
        ' 37.5 gives 38 here, and 112.5 gives 112 at tenth 150, so halves round to the even
        ' number. Red, with 25, lags by 50 tenths (0, 50, 100), and green, with -25, leads by 50
        ' (50, 100, 150); both reach 150 at tenth 200.
        Assert.Equal(New Byte() {0, 50, 38}, ch.getValueAtTenth(50))
        Assert.Equal(New Byte() {50, 100, 75}, ch.getValueAtTenth(100))
        Assert.Equal(New Byte() {100, 150, 112}, ch.getValueAtTenth(150))
        Assert.Equal(New Byte() {150, 150, 150}, ch.getValueAtTenth(200))
        Dim flat As New cRGBChannel(1, "F")
        flat.addPoint(New cRGBPoint(0, 10, 20, 30, "", 0, 0, 0))
        Assert.Equal(New Byte() {10, 20, 30}, flat.getValueAtTenth(100))
    End Sub

    <Fact>
    Public Sub RgbwValueShapesColoursLikeRgbAndRampsWhiteStraight()
        Dim ch As New cRGBWChannel(0, "W")
        Assert.Equal(New Decimal() {0, 0, 0, 0}, ch.getValueAtTenth(50))
        ch.addPoint(New cRGBWPoint(0, 0, 0, 0, 0, "", 25, -25, 0))
        ch.addPoint(New cRGBWPoint(200, 150, 150, 150, 100, "", 0, 0, 0))
        ' The colours follow the same calibration and the same half-to-even results as the RGB
        ' test, while white ramps straight from 0 to 100: 25 at tenth 50, 75 at 150, and 100 held
        ' at 250.
        Assert.Equal(New Decimal() {0, 50, 38, 25}, ch.getValueAtTenth(50))
        Assert.Equal(New Decimal() {100, 150, 112, 75}, ch.getValueAtTenth(150))
        Assert.Equal(New Decimal() {150, 150, 150, 100}, ch.getValueAtTenth(250))
    End Sub

    <Fact>
    Public Sub OutputValueIsTheLatestStateSoFar()
        Dim ch As New cOutputChannel(0, "O")
        Assert.False(ch.getValueAtTenth(50))
        ch.addState(New cOutputState(300, False, ""))
        ch.addState(New cOutputState(100, True, ""))
        ' States are added out of order, and each one holds from its own tenth inclusive. So True
        ' from 100 lasts through 299, and False takes over at 300; before any state the value is
        ' False.
        Assert.Equal({False, True, True, False}, {ch.getValueAtTenth(50), ch.getValueAtTenth(100), ch.getValueAtTenth(299), ch.getValueAtTenth(300)})
    End Sub

    <Fact>
    Public Sub PwmPointsComeSortedAndSkipAnExactDuplicate()
        Dim ch As New cPWMChannel(0, "H", False)
        ch.addPoint(New cPWMPoint(300, 60, ""))
        ch.addPoint(New cPWMPoint(100, 20, ""))
        ch.addPoint(New cPWMPoint(300, 60, ""))
        ' The second (300, 60) matches a stored point in both time and value and is not added, so
        ' two points are kept, sorted by tenth.
        Assert.Equal({100, 300}, {ch.Points(0).Decimas, ch.Points(1).Decimas})
        ' The array keeps a slot past the last point that holds Nothing.
        Assert.Null(ch.Points(2))
        ch.removePoint(New cPWMPoint(100, 20, ""))
        Assert.Equal(2, ch.Points.Length)
        Assert.Equal(300, ch.Points(0).Decimas)
        ' A point that is not stored, or any point on an empty channel, removes nothing.
        ch.removePoint(New cPWMPoint(300, 61, ""))
        ' Same tenth but a different value (61 against 60) is no match here, so both slots remain.
        Assert.Equal(2, ch.Points.Length)
        Dim empty As New cPWMChannel(1, "E", False)
        empty.removePoint(New cPWMPoint(300, 60, ""))
        ' An empty channel already has its one Nothing slot, so Length stays 1.
        Assert.Equal(1, empty.Points.Length)
    End Sub

    <Fact>
    Public Sub RgbPointsComeSortedAndRemoveMatchesOnTime()
        Dim ch As New cRGBChannel(0, "R")
        Dim late As New cRGBPoint(200, 9, 9, 9, "", 0, 0, 0), early As New cRGBPoint(0, 1, 1, 1, "", 0, 0, 0)
        ch.addPoint(late)
        ch.addPoint(early)
        Assert.Equal(New cRGBPoint() {early, late, Nothing}, ch.Points)
        ' Unlike the PWM channel, a point with the same tenth is removed whatever its colour
        ' values.
        ch.removePoint(New cRGBPoint(200, 0, 0, 0, "", 0, 0, 0))
        Assert.Equal(New cRGBPoint() {early, Nothing}, ch.Points)
        ' No stored point has tenth 100, so the array is unchanged.
        ch.removePoint(New cRGBPoint(100, 0, 0, 0, "", 0, 0, 0))
        Assert.Equal(New cRGBPoint() {early, Nothing}, ch.Points)
        Dim empty As New cRGBChannel(1, "E")
        empty.removePoint(early)
        Assert.Equal(New cRGBPoint() {Nothing}, empty.Points)
    End Sub

    <Fact>
    Public Sub RgbwPointsComeSortedKeepingSameTimePointsAndRemoveMatchesOnTime()
        Dim ch As New cRGBWChannel(0, "W")
        Dim a As New cRGBWPoint(200, 1, 1, 1, 1, "", 0, 0, 0), b As New cRGBWPoint(0, 2, 2, 2, 2, "", 0, 0, 0), c As New cRGBWPoint(200, 3, 3, 3, 3, "", 0, 0, 0)
        ch.addPoint(a)
        ch.addPoint(b)
        ch.addPoint(c)
        ' a and c share tenth 200, and both stay after the earlier b in the order they were added.
        Assert.Equal(New cRGBWPoint() {b, a, c, Nothing}, ch.Points)
        ch.removePoint(New cRGBWPoint(200, 0, 0, 0, 0, "", 0, 0, 0))
        ' Removing by tenth 200 takes only the first matching point, a, and leaves c.
        Assert.Equal(New cRGBWPoint() {b, c, Nothing}, ch.Points)
    End Sub

    <Fact>
    Public Sub OutputStatesComeSortedAndSkipAnExactDuplicate()
        Dim ch As New cOutputChannel(0, "O")
        Dim late As New cOutputState(300, False, ""), early As New cOutputState(100, True, "")
        ch.addState(late)
        ch.addState(early)
        ch.addState(New cOutputState(300, False, ""))
        ' The repeated (300, False) state is skipped like a duplicate PWM point, and early, though
        ' added second, is sorted first.
        Assert.Equal(New cOutputState() {early, late, Nothing}, ch.States)
        ch.removeState(early)
        Assert.Equal(New cOutputState() {late, Nothing}, ch.States)
    End Sub
End Class
