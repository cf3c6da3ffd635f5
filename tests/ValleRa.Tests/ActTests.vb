Public Class ActTests
    ' Published example: theta Persei, J2000 place (proper motion applied) precessed to JD 2462088.69
    ' gives the mean place 2h46m11.331s +49d20m54.54s; its apparent place is 2h46m14.390s +49d21m07.45s.
    ' Within four degrees of the pole nutation goes through ecliptic longitude, and removing it
    ' gives the mean place back.
    Const JD As Double = 2462088.69

    <Fact>
    Public Sub PrecessionAndApparentPlaceOfAPublishedExample()
        Dim RA, Dec, RAApp, DecApp, RA0, Dec0 As Double
        ACT.Precess(2451545.0, JD, Hms(2, 44, 12.975), Dms(49, 13, 39.9), RA, Dec)
        Near(Hms(2, 46, 11.331), RA, 0.05)
        Near(Dms(49, 20, 54.54), Dec, 0.05)
        ACT.MeanToApparent(JD, RA, Dec, RAApp, DecApp)
        Near(Hms(2, 46, 14.39), RAApp, 1.5)
        Near(Dms(49, 21, 7.45), DecApp, 1.5)
        ACT.FromJDToJ2000(JD, RAApp, DecApp, RA0, Dec0)
        Near(Hms(2, 44, 12.975), RA0, 0.05)
        Near(Dms(49, 13, 39.9), Dec0, 0.05)
        ACT.Nutate(True, JD, Hms(3, 0, 0), Dms(89, 21, 0), RAApp, DecApp)
        ACT.Nutate(False, JD, RAApp, DecApp, RA0, Dec0)
        Near(Hms(3, 0, 0) * Cos(Dec0), RA0 * Cos(Dec0), 0.01)
        Near(Dms(89, 21, 0), Dec0, 0.01)
    End Sub

    ' On the meridian (LST = apparent RA) at latitude 45 a star stands at 45 + Dec degrees due south;
    ' refraction at 45 degrees (10 C, 1010 mB) lifts it by about one arcminute.
    <Fact>
    Public Sub J2000ToAltAzWithRefractionAndBack()
        Dim RAApp, DecApp, Alt, Az, AltR, AzR, RA, Dec As Double
        ACT.FromJ2000ToJD(JD, 1.0, 0.0, RAApp, DecApp)
        ACT.J2000toAltAz(1.0, 0.0, RAApp, JD, Alt, Az, 45)
        Assert.Equal(45 + MathLib.RadToDeg(DecApp), Alt, 6)
        Assert.Equal(180.0, Az, 6)
        ACT.J2000toAltAz(1.0, 0.0, RAApp, JD, AltR, AzR, 45, True, 10, 1010)
        Assert.InRange((AltR - Alt) * 60, 0.95, 1.05)
        ACT.AltAztoJ2000(AltR, AzR, RAApp, JD, RA, Dec, 45, True, 10, 1010)
        Near(1.0, RA, 0.1)
        Near(0.0, Dec, 0.1)
    End Sub

    ' At the rise and set times the star is on the horizon, at the transit time on the meridian, and
    ' each is the coming one: with LTRad 0 it lies from 0 to 2 PI. At LST 3.05, just after the
    ' transit, the rise and transit come one sidereal turn later. RA 0.5 at LST 6.0 rises more than a
    ' turn behind; RA 6.0 at LST 0.2 sets more than a turn ahead.
    <Fact>
    Public Sub RiseSetTransitMeetTheHorizonAndMeridian()
        Dim Circumpolar As Boolean
        Dim Rise, SetT, Transit, Alt, Az As Double
        For Each Star As Double() In {({3.0, 0.3, 0.5}), ({3.0, 0.3, 3.05}), ({0.5, 0.0, 6.0}), ({6.0, 0.0, 0.2})}
            Dim RA As Double = Star(0), Dec As Double = Star(1), LST As Double = Star(2)
            ACT.RiseSetTransit(RA, Dec, JD, LST, 45, 0, Circumpolar, Rise, SetT, Transit)
            Assert.False(Circumpolar)
            For Each T As Double In {Rise, SetT, Transit}
                Assert.InRange(T, 0.0, 2 * PI)
            Next
            ACT.J2000toAltAz(RA, Dec, LST + Rise * 1.00273790935, JD, Alt, Az, 45)
            Assert.InRange(Alt, -0.01, 0.01)
            ACT.J2000toAltAz(RA, Dec, LST + SetT * 1.00273790935, JD, Alt, Az, 45)
            Assert.InRange(Alt, -0.01, 0.01)
            ACT.J2000toAltAz(RA, Dec, LST + Transit * 1.00273790935, JD, Alt, Az, 45)
            Assert.InRange(Az, 179.99, 180.01)
        Next
    End Sub
End Class
