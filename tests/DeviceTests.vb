''' <summary>
''' Checks that ComprobarAlvimex returns a row for each channel whose first and last point differ,
''' and no row for a channel whose two points match.
''' </summary>
Public Class DeviceTests
    <Fact>
    Public Sub StartEndCheckListsChannelsWhoseFirstAndLastPointDifferAsRowsOfTheirType()
        Dim prog As New cProgram("P", "")
        Dim same As New cPWMChannel(0, "H1", False), differs As New cPWMChannel(1, "H2", False)
        same.addPoint(New cPWMPoint(0, 50, "")) : same.addPoint(New cPWMPoint(100, 50, ""))
        differs.addPoint(New cPWMPoint(0, 0, "")) : differs.addPoint(New cPWMPoint(100, 50, ""))
        prog(0).addPWMChannel(same) : prog(0).addPWMChannel(differs)
        Dim rgb As New cRGBChannel(10, "R")
        rgb.addPoint(New cRGBPoint(0, 0, 0, 0, "", 0, 0, 0)) : rgb.addPoint(New cRGBPoint(100, 0, 9, 0, "", 0, 0, 0))
        prog(0).addRGBChannel(rgb)
        Dim rgbw As New cRGBWChannel(20, "W")
        rgbw.addPoint(New cRGBWPoint(0, 0, 0, 0, 0, "", 0, 0, 0)) : rgbw.addPoint(New cRGBWPoint(100, 0, 0, 0, 5, "", 0, 0, 0))
        prog(0).addRGBWChannel(rgbw)
        ' dlgAlvimexInfo reads each cell as 1000 + the channel's place in its own type's list.
        Dim rows = New TcpComunications().ComprobarAlvimex(prog)
        ' Row 0 is the second PWM channel (1000 + 1); the first PWM channel stays at 50 and gives
        ' no row, while the RGB and RGBW channels are each first in their own list and so give
        ' 1000.
        Assert.Equal({1001, 1000, 1000}, {rows(0, 0), rows(1, 0), rows(2, 0)})
        Assert.Equal(0, rows(0, 1))
    End Sub
End Class
