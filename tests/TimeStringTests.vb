''' <summary>
''' Checks mFuncs' conversions between tenths of a second and hh:mm:ss,t text under a comma-decimal
''' culture, restoring the caller's cultures afterwards.
''' </summary>
Public Class TimeStringTests
    ' Runs the check under es-ES, whose decimal separator is a comma, as the program's users have.
    Private Shared Sub InSpanish(check As Action)
        Dim saved = CultureInfo.CurrentCulture, savedUI = CultureInfo.CurrentUICulture
        CultureInfo.CurrentCulture = New CultureInfo("es-ES")
        CultureInfo.CurrentUICulture = CultureInfo.CurrentCulture
        Try
            check()
        Finally
            CultureInfo.CurrentCulture = saved
            CultureInfo.CurrentUICulture = savedUI
        End Try
    End Sub

    <Fact>
    Public Sub Tenths2StringWritesHoursMinutesSecondsAndTenth()
        InSpanish(Sub()
                      Assert.Equal("00:01:00,0", mFuncs.tenths2String(600))
                      ' 45296 tenths is 1 h (36000) + 15 min (9000) + 29 s (290) + 6; 864000
                      ' prints as 24 hours rather than wrapping to 0.
                      Assert.Equal("01:15:29,6", mFuncs.tenths2String(45296))
                      Assert.Equal("24:00:00,0", mFuncs.tenths2String(864000))
                  End Sub)
    End Sub

    <Fact>
    Public Sub Str2TenthsReadsWhatTenths2StringWrites()
        InSpanish(Sub() Assert.Equal(45296L, mFuncs.str2Tenths(mFuncs.tenths2String(45296))))
    End Sub

    <Fact>
    Public Sub Str2TenthsReadsColonFieldsAndCountsMissingOnesAsZero()
        InSpanish(Sub()
                      Assert.Equal(0L, mFuncs.str2Tenths(""))
                      ' A lone field counts as hours, two fields as hours and minutes, an empty
                      ' field as zero, and a fourth field as tenths.
                      Assert.Equal(36000L, mFuncs.str2Tenths("1"))
                      Assert.Equal(600L, mFuncs.str2Tenths("0:1"))
                      Assert.Equal(600L, mFuncs.str2Tenths(":1"))
                      Assert.Equal(45296L, mFuncs.str2Tenths("1:15:29:6"))
                  End Sub)
    End Sub
End Class
