''' <summary>
''' Checks formatting and parsing of RA, Dec and degrees: 12.975 s rounds to 12.98 at two places,
''' and letter, quote and colon separators all parse. A minus on the minutes counts only when the
''' degrees are 0, while "1 -30" yields -1E+100.
''' </summary>
Public Class StringTests
    <Fact>
    Public Sub AnglesAndTimesToStringsAndBack()
        Assert.Equal("02 44 12.98", StringLib.RARadtoStrHrMinSec(Hms(2, 44, 12.975), 2))
        Near(Hms(2, 44, 12.98), StringLib.StrToRARad("02 44 12.98"), 0.001)
        Assert.Equal(PI / 2, StringLib.StrToRARad("6h00m00s"), 12)
        Assert.Equal("-49 13 39.9", StringLib.DecRadtoStrDegMinSec(-Dms(49, 13, 39.9), 1))
        Near(-Dms(49, 13, 39.9), StringLib.StrToDecRad("-49:13:39.9"), 0.001)
        Assert.Equal(-0.5, StringLib.StrToDegrees("0 -30"), 12)
        Assert.Equal(12.51, StringLib.StrToDegrees("12d30'36"""), 12)
        Assert.Equal("12 30 36", StringLib.DegToStrDegMinSec(12.51))
        Assert.Equal(-1.0E+100, StringLib.StrToDegrees("1 -30"))
    End Sub
End Class
