''' <summary>
''' Checks the Julian date and epoch at J2000, sidereal time, and exact whole-minute local sidereal
''' times. The Sky module supplies the angle helpers these tests share.
''' </summary>
Public Class TimeTests
    <Fact>
    Public Sub JulianDateOfJ2000Epoch()
        Assert.Equal(2451545.0, TimeLib.JD(New Date(2000, 1, 1, 12, 0, 0)), 6)
        Assert.Equal(2001.0, TimeLib.JulianEpoch(2451545.0 + 365.25), 9)
    End Sub

    ' Published example: 1987-04-10 19:21:00 UT has a mean sidereal time of 8h34m57.09s.
    <Fact>
    Public Sub SiderealTimeOfAPublishedExample()
        Dim GST As Date = TimeLib.UTtoGST(New Date(1987, 4, 10, 19, 21, 0))
        ' 8h34m57.09s is 30897.09 seconds; the range allows half a second either side.
        Assert.InRange(GST.TimeOfDay.TotalSeconds, 30897.09 - 0.5, 30897.09 + 0.5)
        Dim LST As Date = TimeLib.GSTtoLST(GST, -75.0)
        ' Longitude -75 is 5 hours west, so the expected LST is 3h34m57.09s within half a second.
        Assert.InRange(TimeLib.LSTtoLSTRad(LST), Sky.Hms(3, 34, 56.6), Sky.Hms(3, 34, 57.6))
    End Sub

    ' Whole-minute times whose fractional hour rounds just below the minute.
    <Fact>
    Public Sub LocalSiderealTimeOfWholeMinutes()
        Assert.Equal(New Date(2026, 12, 16, 1, 23, 0), TimeLib.GSTtoLST(New Date(2026, 12, 16, 1, 23, 0), 0.0))
        ' 7.5 degrees east adds 30 minutes: 0:16 becomes exactly 0:46.
        Assert.Equal(New Date(2026, 12, 16, 0, 46, 0), TimeLib.GSTtoLST(New Date(2026, 12, 16, 0, 16, 0), 7.5))
    End Sub
End Class

Friend Module Sky
    Function Hms(H As Double, M As Double, S As Double) As Double
        Return (H + M / 60 + S / 3600) * PI / 12
    End Function
    Function Dms(D As Double, M As Double, S As Double) As Double
        Return (D + M / 60 + S / 3600) * PI / 180
    End Function
    Const RadPerAS As Double = PI / 648000
    ' Angles in radians are equal to within Tol arcseconds.
    Sub Near(Expected As Double, Actual As Double, Tol As Double)
        ' The tolerance is in arcseconds of angle even for RA, where one second of time is 15
        ' arcseconds.
        Assert.InRange((Actual - Expected) / RadPerAS, -Tol, Tol)
    End Sub
End Module
