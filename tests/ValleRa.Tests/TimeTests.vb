Public Class TimeTests
    <Fact>
    Public Sub JulianDateOfJ2000Epoch()
        Assert.Equal(2451545.0, TimeLib.JD(New Date(2000, 1, 1, 12, 0, 0)), 6)
    End Sub
End Class
