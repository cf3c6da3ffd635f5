''' <summary>
''' Prints the results of a few jobs of the ValleRa library for one instant and one site:
''' time, astrometric reduction, alt-az, rise/set/transit, angle strings, FFT and a polynomial fit.
''' </summary>
Module ValleRaExample
    Sub Main()
        Dim UT As New Date(2026, 12, 15, 1, 2, 3)
        Dim Longitude As Double = -75, Latitude As Double = 40
        Dim JD As Double = TimeLib.JD(UT)
        Dim LST As Date = TimeLib.GSTtoLST(TimeLib.UTtoGST(UT), Longitude)
        Dim LSTRad As Double = TimeLib.LSTtoLSTRad(LST)
        Console.WriteLine("UT {0:yyyy-MM-dd HH:mm:ss}  JD {1:F5}  epoch {2:F5}", UT, JD, TimeLib.JulianEpoch(JD))
        Console.WriteLine("LST at longitude {0}: {1:HH:mm:ss}", Longitude, LST)

        ' A J2000 star (RA 2h44m12s, Dec +49d13m40s) brought to the apparent place of date, then to
        ' altitude and azimuth with refraction, and the times of rise, transit and set.
        Dim RA As Double = StringLib.StrToRARad("2 44 12"), Dec As Double = StringLib.StrToDecRad("49 13 40")
        Dim RAApp, DecApp, Alt, Az, Rise, SetT, Transit As Double, Circumpolar As Boolean
        ACT.FromJ2000ToJD(JD, RA, Dec, RAApp, DecApp)
        Console.WriteLine("J2000 {0} {1}  ->  apparent {2} {3}", StringLib.RARadtoStrHrMinSec(RA, 2),
                          StringLib.DecRadtoStrDegMinSec(Dec, 1), StringLib.RARadtoStrHrMinSec(RAApp, 2),
                          StringLib.DecRadtoStrDegMinSec(DecApp, 1))
        ACT.J2000toAltAz(RA, Dec, LSTRad, JD, Alt, Az, Latitude, True)
        Console.WriteLine("Alt {0:F3}  Az {1:F3} degrees (refracted)", Alt, Az)
        Dim UTRad As Double = MathLib.HrToRad(UT.TimeOfDay.TotalHours)
        ACT.RiseSetTransit(RA, Dec, JD, LSTRad, Latitude, UTRad, Circumpolar, Rise, SetT, Transit)
        If Circumpolar Then
            Console.WriteLine("Circumpolar; transit {0} UT", StringLib.TimeRadtoStr(Transit))
        Else
            Console.WriteLine("Rise {0}  transit {1}  set {2} UT", StringLib.TimeRadtoStr(Rise),
                              StringLib.TimeRadtoStr(Transit), StringLib.TimeRadtoStr(SetT))
        End If

        ' FFT of one cosine cycle over 16 points: the power sits in bins 1 and 15.
        Dim D(15) As MathLib.Vect2
        For n = 0 To 15 : D(n).X = Math.Cos(2 * Math.PI * n / 16) : Next
        ComplexLib.CFFT(True, 4, D)
        Console.Write("FFT magnitudes:")
        For n = 0 To 15 : Console.Write(" {0:F2}", MathLib.Length(D(n))) : Next
        Console.WriteLine()

        ' Least-squares quadratic through noise-free samples of 1 + 2x + 3x^2.
        Dim X() As Double = {0, 1, 2, 3, 4}, Y(4) As Double, C() As Double = Nothing
        For n = 0 To 4 : Y(n) = 1 + 2 * X(n) + 3 * X(n) ^ 2 : Next
        MathLib.PolyLSF(X, Y, 5, C, 2)
        Console.WriteLine("Quadratic fit: {0:F4} + {1:F4} x + {2:F4} x^2", C(0), C(1), C(2))
    End Sub
End Module
