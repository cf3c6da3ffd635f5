Option Strict Off
Option Explicit On
Imports System.Math

''' <summary>
''' Static routines for reducing star positions between J2000, mean-of-date, apparent-of-date and
''' the observer's horizon frame. RA, Dec and LST are in radians. Latitude is in degrees. Epochs are
''' Julian Dates.
''' </summary>
Public Class ACT

    'Stores the current number of leap seconds between TAI and UTC
    Public Shared LeapSeconds As Double = 33

    'APPARENT POSITIONS, MEAN POSITIONS, J2000 POSITIONS
    '
    'The term "apparent coordinates" refers to right ascension and declination measured
    'at a given epoch relative to the true equator and equinox of that epoch, i.e. including
    'the effects of nutation and aberration.
    '
    'The term "mean coordinates" refers to right ascension and declination measured at a
    'given epoch from the mean equator and mean equinox of that epoch, i.e. with the effects
    'of nutation and aberration removed.
    '
    'The term "J2000 coordinates" indicates that right ascension and declination are measured
    'relative to the mean equator and equinox of the year 2000, baseline epoch 2000 January 1, 12 Hr.

    'Converts apparent coordinates at epoch FromJD to J2000 coordinates:
    'first the apparent place is reduced to the mean place of FromJD (ApparentToMean),
    'then the mean place is precessed to J2000 (Precess).
    Public Shared Sub FromJDToJ2000(ByVal FromJD As Double, ByVal RARadApp As Double, ByVal DecRadApp As Double, ByRef RARadJ2000 As Double, ByRef DecRadJ2000 As Double)

        'Convert apparent coordinates to mean coordinates for FromJD epoch
        Dim RARadMean As Double
        Dim DecRadMean As Double
        ' The order matters. Nutation and aberration are defined relative to the equator of
        ' FromJD, so they must be removed before precessing. FromJ2000ToJD applies the same steps
        ' in the reverse order.
        ApparentToMean(FromJD, RARadApp, DecRadApp, RARadMean, DecRadMean)

        'From the mean place for FromJD, convert to mean place for epoch J2000
        Precess(FromJD, JulianDay(2000), RARadMean, DecRadMean, RARadJ2000, DecRadJ2000)

        'Check for declinations that have gone over the top of the pole
        If DecRadJ2000 > PI / 2 Then
            ' Folds a declination past the north pole back into range and turns RA by half a
            ' circle. For example, Dec 1.6 rad becomes PI - 1.6 = 1.5416 rad.
            DecRadJ2000 = PI - DecRadJ2000
            RARadJ2000 = RARadJ2000 + PI
            If RARadJ2000 > 2 * PI Then RARadJ2000 = RARadJ2000 - 2 * PI
        End If
        ' The southern counterpart: Dec -1.6 rad becomes -(PI - 1.6) = -1.5416 rad, with RA turned
        ' by PI.
        If -DecRadJ2000 > PI / 2 Then
            DecRadJ2000 = -(PI + DecRadJ2000)
            RARadJ2000 = RARadJ2000 + PI
            If RARadJ2000 > 2 * PI Then RARadJ2000 = RARadJ2000 - 2 * PI
        End If

        'Make sure that the right ascension is not negative
        If RARadJ2000 < 0 Then RARadJ2000 = RARadJ2000 + 2 * PI

    End Sub

    ''' <summary>
    ''' The inverse of FromJDToJ2000. Its steps run in the opposite order, so a round trip returns
    ''' the input to within the accuracy of the corrections.
    ''' </summary>
    Public Shared Sub FromJ2000ToJD(ByVal ToJD As Double, ByVal RARadJ2000 As Double, ByVal DecRadJ2000 As Double, ByRef RARadApp As Double, ByRef DecRadApp As Double)

        'Converts J2000 coordinates to apparent coordinates at epoch ToJD:
        'first Precess converts the J2000 mean place to the mean place of ToJD,
        'then MeanToApparent applies nutation and aberration.
        Dim RARadMean As Double
        Dim DecRadMean As Double
        ' JulianDay(2000) is 2451545.0, the J2000 reference date.
        Precess(JulianDay(2000), ToJD, RARadJ2000, DecRadJ2000, RARadMean, DecRadMean)
        MeanToApparent(ToJD, RARadMean, DecRadMean, RARadApp, DecRadApp)

        'Check for declinations that have gone over the top of the pole
        If DecRadApp > PI / 2 Then
            DecRadApp = PI - DecRadApp
            RARadApp = RARadApp + PI
            If RARadApp > 2 * PI Then RARadApp = RARadApp - 2 * PI
        End If
        If -DecRadApp > PI / 2 Then
            DecRadApp = -(PI + DecRadApp)
            RARadApp = RARadApp + PI
            If RARadApp > 2 * PI Then RARadApp = RARadApp - 2 * PI
        End If

        'Make sure that the right ascension is not negative
        If RARadApp < 0 Then RARadApp = RARadApp + 2 * PI

    End Sub

    '
    'Short series for nutation and aberration, adapted from the SUN.FOR and stars.for routines
    Public Shared Sub MeanToApparentOld(ByVal JD As Double, ByVal RARadMean As Double, ByVal DecRadMean As Double, ByRef RARadApp As Double, ByRef DecRadApp As Double)
        ' Angles in and out are radians. Each correction is built in arcseconds from series in t,
        ' in Julian centuries from JD 2415020.0. The declination shift stays within a few tens of
        ' arcseconds.
        Dim longTerm, shortTerm, deltaRAAberration, deltaDec, deltaDecNutation, deltaDecAberration, DecRadians, deltaEpsilon, deltaPsi, deltaRA, Epsilon, Lsun, Msun, Lmoon, RARadians As Double

        't is time in Julian centuries since 1900
        Dim t As Double = (JD - 2415020.0) / 36525.0

        'Compute mean solar longitude in degrees
        Lsun = 279.6967 + 36000.7689 * t
        'Convert to radians
        Lsun = Lsun * (PI / 180)

        '==Compute mean solar anomaly in degrees
        Msun = 358.47583 + 35999.04975 * t
        'Convert it to radians
        Msun = Msun * (PI / 180)

        'Compute the equation of centre of the Sun (degrees)
        longTerm = (1.91946 - (0.004789 * t)) * Sin(Msun) + 0.0201 * Sin(2 * Msun)
        'Convert it to radians
        longTerm = longTerm * (PI / 180)

        'True solar longitude
        Dim LambdaSun As Double = Lsun + longTerm

        '==Compute the longitude of the ascending node of the moon's mean orbit (degrees)
        Lmoon = 259.1833 - 1934.142 * t
        'Convert it to radians
        Lmoon = Lmoon * (PI / 180)

        'Compute nutation in longitude and in obliquity (arcsec)
        deltaPsi = -17.2327 * Sin(Lmoon) - 1.2729 * Sin(2 * Lsun)
        deltaEpsilon = 9.21 * Cos(Lmoon) + 0.5522 * Cos(2 * Lsun)

        'Compute mean obliquity of the ecliptic in radians
        Epsilon = 23.452294 - 0.0130125 * t
        ' At JD 2451545.0, t is about 1.0, which gives 23.452294 - 0.0130125 = 23.43928 degrees.
        Epsilon = Epsilon * (PI / 180)

        RARadians = RARadMean
        DecRadians = DecRadMean

        'Nutation corrections in arcsec
        shortTerm = (Cos(Epsilon) + (Sin(Epsilon) * Sin(RARadians) * Tan(DecRadians))) * deltaPsi - (Cos(RARadians) * Tan(DecRadians)) * deltaEpsilon
        ' Tan(Dec) and 1/Cos(Dec) grow without bound toward the poles, so these series lose
        ' accuracy at high declination.
        deltaDecNutation = Sin(Epsilon) * Cos(RARadians) * deltaPsi + Sin(RARadians) * deltaEpsilon

        'Aberration corrections in arcsec
        deltaRAAberration = -20.49 * (Cos(RARadians) * Cos(LambdaSun) * Cos(Epsilon) + Sin(RARadians) * Sin(LambdaSun)) / Cos(DecRadians)
        deltaDecAberration = -20.49 * (Cos(LambdaSun) * Cos(Epsilon) * (Tan(Epsilon) * Cos(DecRadians) - Sin(RARadians) * Sin(DecRadians)) + Cos(RARadians) * Sin(DecRadians) * Sin(LambdaSun))

        'Total corrections in radians
        deltaRA = (shortTerm + deltaRAAberration) / 3600 * (PI / 180)
        deltaDec = (deltaDecNutation + deltaDecAberration) / 3600 * (PI / 180)

        ' Adds the corrections. ApparentToMeanOld subtracts the same terms.
        RARadApp = RARadMean + deltaRA
        DecRadApp = DecRadMean + deltaDec
        MathLib.DeSpin0To2Pi(RARadApp)

        'Make sure the declination doesn't go over the poles
        If DecRadApp > PI / 2 Then DecRadApp = PI / 2
        If DecRadApp < -PI / 2 Then DecRadApp = -PI / 2

    End Sub

    ''' <summary>
    ''' The corrections are evaluated at the apparent place rather than the mean one. This makes the
    ''' routine the inverse of MeanToApparentOld only to first order in the corrections.
    ''' </summary>
    Public Shared Sub ApparentToMeanOld(ByVal JD As Double, ByVal RARadApp As Double, ByVal DecRadApp As Double, ByRef RARadMean As Double, ByRef DecRadMean As Double)
        Dim longTerm, shortTerm, deltaRAAberration, deltaDec, deltaDecNutation, deltaDecAberration, DecRadians, deltaEpsilon, deltaPsi, deltaRA, Epsilon, Lsun, Msun, Lmoon, RARadians As Double

        't is time in Julian centuries since 1900
        Dim t As Double = (JD - 2415020.0) / 36525.0

        'Compute mean solar longitude in degrees
        Lsun = 279.6967 + 36000.7689 * t
        'Convert to radians
        Lsun = Lsun * (PI / 180)

        '==Compute mean solar anomaly in degrees
        Msun = 358.47583 + 35999.04975 * t
        'Convert it to radians
        Msun = Msun * (PI / 180)

        'Compute the equation of centre of the Sun (degrees)
        longTerm = (1.91946 - (0.004789 * t)) * Sin(Msun) + 0.0201 * Sin(2 * Msun)
        'Convert it to radians
        longTerm = longTerm * (PI / 180)

        'True solar longitude
        Dim LambdaSun As Double = Lsun + longTerm

        '==Compute the longitude of the ascending node of the moon's mean orbit (degrees)
        Lmoon = 259.1833 - 1934.142 * t
        'Convert it to radians
        Lmoon = Lmoon * (PI / 180)

        'Compute nutation in longitude and in obliquity (arcsec)
        deltaPsi = -17.2327 * Sin(Lmoon) - 1.2729 * Sin(2 * Lsun)
        deltaEpsilon = 9.21 * Cos(Lmoon) + 0.5522 * Cos(2 * Lsun)

        'Compute mean obliquity of the ecliptic in radians
        Epsilon = 23.452294 - 0.0130125 * t
        Epsilon = Epsilon * (PI / 180)

        RARadians = RARadApp
        DecRadians = DecRadApp

        'Nutation corrections in arcsec
        shortTerm = (Cos(Epsilon) + (Sin(Epsilon) * Sin(RARadians) * Tan(DecRadians))) * deltaPsi - (Cos(RARadians) * Tan(DecRadians)) * deltaEpsilon
        deltaDecNutation = Sin(Epsilon) * Cos(RARadians) * deltaPsi + Sin(RARadians) * deltaEpsilon

        'Aberration corrections in arcsec
        deltaRAAberration = -20.49 * (Cos(RARadians) * Cos(LambdaSun) * Cos(Epsilon) + Sin(RARadians) * Sin(LambdaSun)) / Cos(DecRadians)
        deltaDecAberration = -20.49 * (Cos(LambdaSun) * Cos(Epsilon) * (Tan(Epsilon) * Cos(DecRadians) - Sin(RARadians) * Sin(DecRadians)) + Cos(RARadians) * Sin(DecRadians) * Sin(LambdaSun))

        'Total corrections in radians
        deltaRA = (shortTerm + deltaRAAberration) / 3600 * (PI / 180)
        deltaDec = (deltaDecNutation + deltaDecAberration) / 3600 * (PI / 180)

        ' Subtracts the terms that MeanToApparentOld adds.
        RARadMean = RARadApp - deltaRA
        DecRadMean = DecRadApp - deltaDec
        MathLib.DeSpin0To2Pi(RARadMean)

        'Make sure the declination doesn't go over the poles
        If DecRadMean > PI / 2 Then DecRadMean = PI / 2
        If DecRadMean < -PI / 2 Then DecRadMean = -PI / 2

    End Sub
    '
    Public Shared Function JulianEpoch(ByVal JD As Double) As Double

        'Given a JD in decimal days, return the corresponding Julian Epoch as a decimal year.
        JulianEpoch = 2000 + (JD - 2451545.0) / 365.25

    End Function
    '
    Public Shared Function JulianDay(ByVal JulianEpoch As Double) As Double

        'Given a Julian Epoch in decimal years, return the corresponding JD as a decimal number of days
        JulianDay = (JulianEpoch - 2000) * 365.25 + 2451545.0

    End Function
    '
    'Precession of equatorial coordinates from epoch JD0 to epoch JD1
    'using the precession angles zeta, z and theta.
    Public Shared Sub Precess(ByVal JD0 As Double, ByVal JD1 As Double, ByVal RARad0 As Double, ByVal DecRad0 As Double, ByRef RARad1 As Double, ByRef DecRad1 As Double)
        ' Rotates a unit vector through the three precession angles, so any pair of epochs works,
        ' not only epochs that start at J2000.
        Dim ZetaCoef, ThetaCoef, ArcsecToRad, cosTheta, cosZeta, cosZ, tau As Double

        'Convert JD's to Julian epochs
        Dim Epoch0 As Double = 2000 + (JD0 - 2451545.0) / 365.25
        ' This is the same arithmetic as JulianEpoch. JD 2451910.25 gives epoch 2001.0.
        Dim Epoch1 As Double = 2000 + (JD1 - 2451545.0) / 365.25
        Dim r, sinTheta, sinZeta, sinZ As Double

        'T is the interval in Julian centuries from J2000 to the starting epoch,
        'tau the interval in Julian centuries between the two epochs
        Dim T As Double = (Epoch0 - 2000) / 100
        ' Example: from J2000 to 2025.0, T = 0 and tau = 0.25.
        tau = (Epoch1 - Epoch0) / 100

        ' These are rates in arcseconds per Julian century, adjusted for the starting epoch T.
        ZetaCoef = 2306.2181 + 1.39656 * T - 0.000139 * T ^ 2
        ThetaCoef = 2004.3109 - 0.8533 * T - 0.000217 * T ^ 2

        'Precession angles in arcseconds
        Dim ThetaA, x0, x1 As Double
        ' For T = 0 and tau = 0.25: ZetaA = 2306.2181 * 0.25 + 0.30188 * 0.0625 = 576.57
        ' arcseconds, about 9.6 arcminutes.
        Dim ZetaA As Double = ZetaCoef * tau + (0.30188 - 0.000345 * T) * tau ^ 2
        Dim P11, P21, P31, y0, y1, P12, P22, P32, z0, z1 As Double
        Dim ZA As Double = ZetaCoef * tau + (1.09468 + 0.000066 * T) * tau ^ 2
        ThetaA = ThetaCoef * tau + (-0.42665 - 0.000217 * T) * tau ^ 2

        'Convert arcseconds to radians
        ArcsecToRad = 4.84813681109536E-06
        ' One arcsecond is PI / 648000 radians.
        ZetaA *= ArcsecToRad
        ZA *= ArcsecToRad
        ThetaA *= ArcsecToRad

        cosZeta = Cos(ZetaA)
        sinZeta = Sin(ZetaA)
        cosZ = Cos(ZA)
        sinZ = Sin(ZA)
        cosTheta = Cos(ThetaA)
        sinTheta = Sin(ThetaA)

        'Rotation matrix
        P11 = cosZeta * cosTheta * cosZ - sinZeta * sinZ
        P12 = -sinZeta * cosTheta * cosZ - cosZeta * sinZ
        Dim P13 As Double = -sinTheta * cosZ
        P21 = cosZeta * cosTheta * sinZ + sinZeta * cosZ
        P22 = -sinZeta * cosTheta * sinZ + cosZeta * cosZ
        Dim P23 As Double = -sinTheta * sinZ
        P31 = cosZeta * sinTheta
        P32 = -sinZeta * sinTheta
        Dim P33 As Double = cosTheta

        'Rectangular coordinates of the input position
        x0 = Cos(RARad0) * Cos(DecRad0)
        y0 = Sin(RARad0) * Cos(DecRad0)
        z0 = Sin(DecRad0)

        'Rotate
        x1 = P11 * x0 + P12 * y0 + P13 * z0
        y1 = P21 * x0 + P22 * y0 + P23 * z0
        z1 = P31 * x0 + P32 * y0 + P33 * z0

        'Back to spherical coordinates
        r = Sqrt(x1 ^ 2 + y1 ^ 2)
        ' Atan2 against the equatorial length r keeps the declination defined even when rounding
        ' leaves the vector slightly off unit length. Asin would not.
        DecRad1 = Atan2(z1, r)
        RARad1 = Atan2(y1, x1)

        'Make sure that the right ascension is within the correct range
        If RARad1 < 0 Then RARad1 = RARad1 + 2 * PI
        If RARad1 > 2 * PI Then RARad1 = RARad1 - 2 * PI

    End Sub
    '
    'Theta is measured down from the +Z axis, Theta is in [0, +pi]
    'Phi is the azimuth around the Z axis measured from +X, Phi is in [0, +2pi)
    Public Shared Sub XtoThetaPhi(ByVal P As MathLib.Vect3, ByVal Tsign As Integer, ByRef Theta As Double, ByRef Phi As Double)

        Dim r As Double
        'Calculate phi, or the azimuth around the Z axis in radians
        r = Sqrt(P.X ^ 2 + P.Y ^ 2)
        Phi = Atan2(P.Y, P.X)
        ' Atan2 returns values in (-PI, PI]. Adding 2*PI moves Phi into [0, 2*PI).
        If Phi < 0 Then Phi = Phi + 2 * PI

        'Calculate theta, or the angle down from the Z axis, in radians
        Theta = Atan2(r, P.Z)

        'If Tsign is negative, reverse the sign of theta
        If Tsign < 0 Then
            ' Negating theta while turning phi by PI describes the same direction, because
            ' Sin(-T)*Cos(P+PI) = Sin(T)*Cos(P). Only the sign convention of Theta changes, so
            ' Theta ends up in [-PI, 0].
            Theta = -Theta
            'Rotate phi by PI radians
            Phi = Phi + PI
            MathLib.DeSpin0To2Pi(Phi)
        End If

    End Sub
    '
    Public Shared Function ThetaPhiToX(ByVal Theta As Double, ByVal Phi As Double) As MathLib.Vect3
        ' The inverse of XtoThetaPhi with Tsign = 1. Theta is measured down from +Z, and Phi is
        ' measured from +X toward +Y.
        Dim V As New MathLib.Vect3
        V.X = Cos(Phi) * Sin(Theta)
        V.Y = Sin(Phi) * Sin(Theta)
        V.Z = Cos(Theta)
        MathLib.Normalize(V)
        Return V
    End Function
    '
    Public Shared Function ApparentToX(ByVal RARadApp As Double, ByVal DecRadApp As Double, ByVal LSTRad As Double, ByVal JD As Double, ByVal Latitude As Double, Optional ByVal Refraction As Boolean = False, Optional ByVal Temperature As Double = 15, Optional ByVal Pressure As Double = 1000) As MathLib.Vect3
        'Calculates the xyz direction of the star in the observer's horizon system
        'given apparent RA and declination
        '
        Dim PolarDist As Double
        Dim Observlat As Double
        Dim Theta As Double
        Dim ThetaH As Double 'Hour angle
        Dim Phi As Double
        Dim X As New MathLib.Vect3
        '
        Observlat = MathLib.DegToRad(Latitude)
        Theta = PI / 2 - Observlat
        PolarDist = PI / 2 - DecRadApp
        ThetaH = LSTRad - RARadApp   'This is the Hour Angle in radians
        ' Example: a star on the meridian (hour angle 0) whose declination equals the latitude
        ' gives X = (0, 0, 1), the zenith.
        Phi = -(PI / 2 + ThetaH)
        '
        X.Y = -Cos(Phi) * Sin(PolarDist)
        X.X = Sin(Phi) * Sin(PolarDist) * Cos(Theta) + Cos(PolarDist) * Sin(Theta)
        X.Z = Cos(PolarDist) * Cos(Theta) - Sin(Phi) * Sin(PolarDist) * Sin(Theta)
        MathLib.Normalize(X)
        '
        Dim rho As Double
        Dim theta1 As Double
        ' Refraction changes only the zenith distance. Phi, and therefore the azimuth, is carried
        ' through unchanged.
        If Refraction Then
            'Convert XYZ components to theta and phi
            XtoThetaPhi(X, 1, theta1, rho)
            'Then do the refraction correction
            Refract(theta1, True, Pressure, Temperature)
            'Convert theta and phi to corrected XYZ components
            Return ThetaPhiToX(theta1, rho)
        Else
            Return X
        End If
        '
    End Function
    '
    Public Shared Function J2000toX(ByVal RARad2000 As Double, ByVal DecRad2000 As Double, ByVal LSTRad As Double, ByVal JD As Double, ByVal Latitude As Double, Optional ByVal Refraction As Boolean = False, Optional ByVal Temperature As Double = 15, Optional ByVal Pressure As Double = 1000) As MathLib.Vect3
        'Converts J2000 coordinates to apparent coordinates for JD, then to the xyz direction
        Dim RARadApp As Double
        Dim DecRadApp As Double
        '
        FromJ2000ToJD(JD, RARad2000, DecRad2000, RARadApp, DecRadApp)
        ' The LST passed in must belong to the same instant as JD, because the hour angle comes
        ' from LST minus apparent RA.
        Return ApparentToX(RARadApp, DecRadApp, LSTRad, JD, Latitude, Refraction, Temperature, Pressure)
        '
    End Function
    '
    Public Shared Sub XtoApparent(ByVal R As MathLib.Vect3, ByVal LSTRad As Double, ByVal JD As Double, ByRef RARadApp As Double, ByRef DecRadApp As Double, ByVal Latitude As Double, Optional ByVal Refraction As Boolean = False, Optional ByVal Temperature As Double = 15, Optional ByVal Pressure As Double = 1000)
        '
        'Calculates the apparent RA and dec for a given xyz direction in the observer's horizon system
        '
        Dim delta As Double
        Dim theta1 As Double
        Dim rt As New MathLib.Vect3
        '
        theta1 = PI / 2 - Latitude * (PI / 180)
        rt = R
        '
        Dim rho As Double
        Dim temp As Double
        Dim t As Double
        Dim theta As Double
        If Refraction Then
            'Remove the refraction
            XtoThetaPhi(R, 1, theta, rho)
            ' Refraction is removed before the rotation. This is the reverse of ApparentToX, which
            ' rotates first and refracts afterwards.
            Refract(theta, False, Pressure, Temperature)
            rt = ThetaPhiToX(theta, rho)
        End If
        'Rotate into local equatorial coordinates
        Dim xp As Double = rt.X * Cos(theta1) - rt.Z * Sin(theta1)
        ' This undoes the latitude tilt of ApparentToX. The zenith (0, 0, 1) gives zp = Sin(Lat),
        ' so Dec equals the latitude.
        Dim yp As Double = rt.Y
        Dim zp As Double = rt.X * Sin(theta1) + rt.Z * Cos(theta1)
        '
        delta = Sqrt(xp ^ 2 + yp ^ 2 + zp ^ 2)
        ' The guard skips normalising a zero vector and so avoids a division by zero.
        If delta > 0 Then
            xp = xp / delta
            yp = yp / delta
            zp = zp / delta
        End If
        'Convert from Cartesian to polar (locally equatorial) coordinates
        t = Sqrt(xp * xp + yp * yp)
        DecRadApp = Atan2(zp, t)
        '
        temp = Atan2(-yp, -xp)
        ' The hour angle is -Atan2(-yp, -xp). A direction at the zenith gives 0, so RA = LST.
        RARadApp = LSTRad + temp
        MathLib.DeSpin0To2Pi(RARadApp)
        '
    End Sub
    '
    Public Shared Sub XtoJ2000(ByVal R As MathLib.Vect3, ByVal LSTRad As Double, ByVal JD As Double, ByRef RARad2000 As Double, ByRef DecRad2000 As Double, ByVal Latitude As Double, Optional ByVal Refraction As Boolean = False, Optional ByVal Temperature As Double = 15, Optional ByVal Pressure As Double = 1000)
        Dim RARadApp As Double
        Dim DecRadApp As Double
        ' The three steps (refraction, local rotation, then aberration, nutation and precession)
        ' run in the reverse order of J2000toX.
        XtoApparent(R, LSTRad, JD, RARadApp, DecRadApp, Latitude, Refraction, Temperature, Pressure)
        'Remove the effects of aberration, nutation and precession
        FromJDToJ2000(JD, RARadApp, DecRadApp, RARad2000, DecRad2000)
        '
    End Sub
    '
    Public Shared Sub AltAztoJ2000(ByVal Alt As Double, ByVal Az As Double, ByVal LSTRad As Double, ByVal JD As Double, ByRef RARad2000 As Double, ByRef DecRad2000 As Double, ByVal Latitude As Double, Optional ByVal Refraction As Boolean = False, Optional ByVal Temperature As Double = 15, Optional ByVal Pressure As Double = 1000)
        Dim P As New MathLib.Vect3
        Dim rho As Double
        Dim theta As Double
        ' Alt and Az are in degrees. Az is measured in the opposite sense to Phi.
        AltAztoThetaPhi(Alt, Az, theta, rho)
        'Convert the angles to an XYZ direction
        P = ThetaPhiToX(theta, rho)
        'Convert direction into J2000 coordinates
        XtoJ2000(P, LSTRad, JD, RARad2000, DecRad2000, Latitude, Refraction, Temperature, Pressure)
        '
    End Sub
    '
    Public Shared Sub J2000toAltAz(ByVal RARad2000 As Double, ByVal DecRad2000 As Double, ByVal LSTRad As Double, ByVal JD As Double, ByRef Alt As Double, ByRef Az As Double, ByVal Latitude As Double, Optional ByVal Refraction As Boolean = False, Optional ByVal Temperature As Double = 15, Optional ByVal Pressure As Double = 1000)
        Dim P As New MathLib.Vect3
        P = J2000toX(RARad2000, DecRad2000, LSTRad, JD, Latitude, Refraction, Temperature, Pressure)
        Dim rho As Double
        Dim theta As Double
        ' Tsign = 1 keeps theta in [0, PI], which ThetaPhiToAltAz needs in order to give an
        ' altitude in [-90, 90].
        XtoThetaPhi(P, 1, theta, rho)
        ThetaPhiToAltAz(theta, rho, Alt, Az)
        '
    End Sub
    '
    Public Shared Sub AltAztoThetaPhi(ByVal Alt As Double, ByVal Az As Double, ByRef Theta As Double, ByRef Phi As Double)
        'Convert altitude and azimuth (degrees) into theta and phi (radians)
        Theta = PI / 2 - MathLib.DegToRad(Alt) 'Theta is down from zenith
        ' Example: Alt 30 and Az 90 give Theta = 60 degrees (1.0472 rad) and Phi = -PI/2, which
        ' wraps to 3*PI/2.
        Phi = -MathLib.DegToRad(Az) 'Phi is measured in the opposite sense to the azimuth
        MathLib.DeSpin0To2Pi(Phi)
    End Sub
    '
    Public Shared Sub ThetaPhiToAltAz(ByVal Theta As Double, ByVal Phi As Double, ByRef Alt As Double, ByRef Az As Double)
        'Convert theta and phi (radians) to altitude and azimuth (degrees)
        Alt = MathLib.RadToDeg(PI / 2 - Theta)
        ' Phi = 3*PI/2 gives Az = -270, and the next line turns it into 90.
        Az = -MathLib.RadToDeg(Phi)
        If Az < 0 Then Az = Az + 360           'Keep azimuth in [0 360)
        If Az >= 360 Then Az = Az - 360
    End Sub
    '
    Public Shared Sub Refract(ByRef ZD As Double, ByVal ToApparentPosition As Boolean, ByVal Pressure As Double, ByVal Temperature As Double)
        'ZD = Zenith distance in radians
        'Standard conditions: pressure = 1010 mB, temperature = 283 K (10 deg C)
        Dim modif As Double = Pressure / 1010 * 283 / (273 + Temperature)
        Dim Alt As Double
        Dim ZT As Double
        Dim A As Double
        ' modif scales refraction by density. At 1000 mB and 15 C it is 1000/1010 * 283/288 =
        ' 0.973. Inputs are millibars and degrees Celsius, and ZD is in radians both ways.
        If ToApparentPosition Then
            Alt = 90 - ZD * 180 / PI
            ' At Alt = 0 the correction is 0.017 / Tan(2.016 deg) = 0.483 deg (about 29
            ' arcminutes) before scaling. The term Alt + 5.11 reaches zero at -5.11 degrees.
            A = modif * 0.017 / Tan(MathLib.DegToRad(Alt + 10.3 / (Alt + 5.11)))
            ' The apparent altitude is higher than the true one.
            ZT = Alt + A
            ZD = (90 - ZT) * PI / 180
        Else
            ZT = 90 - ZD * 180 / PI
            ' This gives a first estimate of the true altitude from a formula whose argument is
            ' the apparent altitude.
            A = modif * (1 / 60) / Tan(MathLib.DegToRad(ZT + 7.31 / (ZT + 4.4)))
            Alt = ZT - A
            ' Two more fixed-point steps refine Alt so that applying the forward formula to it
            ' returns ZT.
            A = modif * 0.017 / Tan(MathLib.DegToRad(Alt + 10.3 / (Alt + 5.11)))
            Alt = ZT - A
            A = modif * 0.017 / Tan(MathLib.DegToRad(Alt + 10.3 / (Alt + 5.11)))
            Alt = ZT - A
            ZD = (90 - Alt) * PI / 180
        End If
        '
    End Sub
    '
    Public Shared Sub RiseSetTransit(ByVal RARad2000 As Double, ByVal DecRad2000 As Double, ByVal JD As Double, ByVal LSTRad As Double, ByVal Latitude As Double, ByVal LTRad As Double, ByRef Circumpolar As Boolean, ByRef LTRiseRad As Double, ByRef LTSetRad As Double, ByRef LTTransitRad As Double)
        ' Latitude is in degrees. When Circumpolar is True, LTRiseRad and LTSetRad are not
        ' assigned and keep their incoming values.
        Dim DayFraction As Double
        Dim DecRadApp As Double
        Dim DHourAngle As Double
        Dim Observlat As Double = MathLib.DegToRad(Latitude)
        Dim HourAngleRise As Double
        Dim HourAngleSet As Double
        Dim HourAngleTransit As Double
        Dim RARadApp As Double
        '
        FromJ2000ToJD(JD, RARad2000, DecRad2000, RARadApp, DecRadApp)
        ' x is the cosine of the hour angle at which the star meets the horizon.
        Dim x As Double = -Tan(Observlat) * Tan(DecRadApp)
        ' |x| >= 1 covers both a star that never sets and one that never rises. Both cases set
        ' Circumpolar.
        If x >= 1 Or x <= -1 Then
            Circumpolar = True
        Else
            Circumpolar = False
        End If
        'Circumpolar is true if the object never crosses the horizon
        If Circumpolar = False Then
            ' Atan2(Sqrt(1 - x^2), x) equals Acos(x) in [0, PI]. For latitude 45 and Dec 0, x = 0
            ' and the half-arc is PI/2, or 6 hours.
            Dim Temp1 As Double = Sqrt(1 - x ^ 2)
            DHourAngle = Atan2(Temp1, x)
            HourAngleRise = RARadApp - DHourAngle
            ' The angle still to turn is brought within one turn and expressed as a fraction of a
            ' solar day; a negative value is then moved forward by one sidereal turn: 2 * PI /
            ' 6.300388668550643 of a solar day.
            DayFraction = ((HourAngleRise - LSTRad) Mod (2 * PI)) / 6.300388668550643
            If DayFraction < 0 Then DayFraction = DayFraction + 2 * PI / 6.300388668550643
            LTRiseRad = LTRad + DayFraction * 2 * PI

            If LTRiseRad > 2 * PI Then LTRiseRad = LTRiseRad - 2 * PI
            HourAngleSet = RARadApp + DHourAngle
            DayFraction = ((HourAngleSet - LSTRad) Mod (2 * PI)) / 6.300388668550643
            If DayFraction < 0 Then DayFraction = DayFraction + 2 * PI / 6.300388668550643
            LTSetRad = LTRad + DayFraction * 2 * PI

            If LTSetRad > 2 * PI Then LTSetRad = LTSetRad - 2 * PI
        End If
        'Compute local time of object passing through local meridian
        HourAngleTransit = RARadApp
        DayFraction = (HourAngleTransit - LSTRad) / 6.300388668550643
        If DayFraction < 0 Then DayFraction = DayFraction + 2 * PI / 6.300388668550643
        LTTransitRad = LTRad + DayFraction * 2 * PI

        If LTTransitRad > 2 * PI Then LTTransitRad = LTTransitRad - 2 * PI
        '
    End Sub
    '
    Public Shared Function LongitudeOfPerihelion(ByVal JD As Double) As Double
        ' Tshift converts the UTC-based JD to the TT scale. With 33 leap seconds, (33 + 32.184) s
        ' / 3155760000 s gives 2.07E-08 centuries.
        Dim Tshift As Double = (LeapSeconds + 32.184) / (36525.0 * 86400.0)
        Dim L As Double
        Dim t As Double = (JD - 2451545.0#) / 36525.0 + Tshift
        L = 102.93735 + 1.71953 * t + 0.00046 * t * t
        L = L * PI / 180
        MathLib.DeSpin0To2Pi(L)
        Return L
    End Function
    '
    Public Shared Function Eccentricity(ByVal JD As Double) As Double
        Dim Tshift As Double = (LeapSeconds + 32.184) / (36525.0 * 86400.0)
        Dim t As Double = (JD - 2451545.0#) / 36525.0 + Tshift
        t = (JD - 2451545.0#) / 36525.0
        ' At J2000 (t = 0) the eccentricity is 0.016708617.
        Eccentricity = 0.016708617 - 0.000042037 * t - 0.0000001236 * t * t
    End Function
    '
    'Computes the true geometric longitude of the Sun in radians,
    'used in computing nutation and aberration.
    Public Shared Function LongitudeSun(ByVal JD As Double) As Double
        Dim Cent1 As Double
        Dim Tshift As Double = (LeapSeconds + 32.184) / (36525.0 * 86400.0)
        Dim ltruesun As Double
        Dim LongitudeSunMeanEarth As Double
        Dim ManomSun As Double
        Dim t As Double = (JD - 2451545.0) / 36525.0 + Tshift

        'Mean longitude and mean anomaly of the Sun in degrees
        LongitudeSunMeanEarth = 280.46645 + 36000.76983 * t + 0.0003032 * t ^ 2
        ' At J2000 the mean longitude is 280.46645 degrees. The mean anomaly is 357.5291 degrees
        ' before conversion.
        ManomSun = 357.5291 + 35999.0503 * t - 0.0001559 * t ^ 2 - 0.00000048 * t ^ 3
        ManomSun = ManomSun * (PI / 180)

        'Equation of center
        Cent1 = (1.9146 - 0.004817 * t - 0.000014 * t * t) * Sin(ManomSun)
        Cent1 = Cent1 + (0.019993 - 0.000101 * t) * Sin(2 * ManomSun)
        Cent1 = Cent1 + 0.00029 * Sin(3 * ManomSun)

        ' The true longitude is the mean longitude plus the equation of centre, which is about 1.9
        ' degrees at most.
        ltruesun = LongitudeSunMeanEarth + Cent1
        'Convert to radians in [0, 2 * PI]
        ltruesun = ltruesun * PI / 180
        MathLib.DeSpin0To2Pi(ltruesun)
        LongitudeSun = ltruesun
    End Function
    '
    'Nutation in longitude in radians
    Public Shared Function NLongitude(ByVal JD As Double) As Double
        Dim Tshift As Double = (LeapSeconds + 32.184) / (36525.0 * 86400.0)
        Dim ll As Double
        Dim lsun As Double
        Dim omeg As Double
        Dim t As Double = (JD - 2451545.0) / 36525.0 + Tshift
        t = (JD - 2451545.0) / 36525.0
        '
        omeg = 125.04452 - 1934.136261 * t + 0.0020708 * t ^ 2 + t ^ 3 / 450000
        omeg = omeg * PI / 180
        ll = 218.31654591 + 481267.88134236 * t - 0.00163 * t ^ 2 + t ^ 3 / 538841 - t ^ 4 / 65194000
        ll = ll * PI / 180
        lsun = LongitudeSun(JD)
        ' The terms are in arcseconds. The lunar node term of up to 17.2 arcseconds dominates.
        NLongitude = -17.2 * Sin(omeg) - 1.32 * Sin(2 * lsun) - 0.23 * Sin(2 * ll) + 0.21 * Sin(2 * omeg)
        NLongitude = NLongitude / 3600
        NLongitude = NLongitude * PI / 180
        '
    End Function
    '
    'Nutation in obliquity in radians
    Public Shared Function NObliquity(ByVal JD As Double) As Double
        Dim Tshift As Double = (LeapSeconds + 32.184) / (36525.0 * 86400.0)
        Dim ll As Double
        Dim lsun As Double
        Dim omeg As Double
        Dim t As Double = (JD - 2451545.0) / 36525.0 + Tshift
        t = (JD - 2451545.0) / 36525.0
        omeg = 125.04452 - 1934.136261 * t + 0.0020708 * t ^ 2 + t ^ 3 / 450000
        omeg = omeg * PI / 180
        ll = 218.31654591 + 481267.88134236 * t - 0.00163 * t ^ 2 + t ^ 3 / 538841 - t ^ 4 / 65194000
        ll = ll * PI / 180
        lsun = LongitudeSun(JD)
        ' The terms are in arcseconds. The largest, 9.2 * Cos(omeg), comes from the lunar node.
        NObliquity = 9.2 * Cos(omeg) + 0.57 * Cos(2 * lsun) + 0.1 * Cos(2 * ll) - 0.09 * Cos(2 * omeg)
        'Convert to radian measure
        NObliquity = NObliquity / 3600
        NObliquity = NObliquity * PI / 180
        '
    End Function
    '
    'Mean obliquity of the ecliptic in radians
    Public Shared Function MeanObliquity(ByVal JD As Double) As Double
        ' At J2000 the value is 23.4392911 degrees. At t = 0.25 it falls by 11.70 arcseconds to
        ' 23.43604 degrees.
        Dim Tshift As Double = (LeapSeconds + 32.184) / (36525.0 * 86400.0)
        Dim Eps As Double
        Dim t As Double = (JD - 2451545.0) / 36525.0 + Tshift
        t = (JD - 2451545.0) / 36525.0
        'Value at J2000 in degrees
        Eps = 23.43929111111111
        'Polynomial correction in arcseconds
        Eps = Eps + (-46.815 * t - 0.00059 * t ^ 2 + 0.001813 * t ^ 3) / 3600
        Eps = Eps * PI / 180
        Return Eps
        '
    End Function
    '
    Public Shared Function TrueObliquity(ByVal JD As Double) As Double
        ' The mean obliquity plus the nutation in obliquity, both in radians.
        TrueObliquity = MeanObliquity(JD) + NObliquity(JD)
    End Function
    '
    Public Shared Sub EclipticToCelestialMean(ByVal JD As Double, ByVal LambdaRad As Double, ByVal BetaRad As Double, ByRef RARad As Double, ByRef DecRad As Double)
        '
        Dim Eta As Double = MeanObliquity(JD)
        ' RARad comes back in (-PI, PI] and is not wrapped to [0, 2*PI). Eta is the mean
        ' obliquity.
        RARad = Atan2(Sin(LambdaRad) * Cos(Eta) - Tan(BetaRad) * Sin(Eta), Cos(LambdaRad))
        DecRad = Asin(Sin(BetaRad) * Cos(Eta) + Cos(BetaRad) * Sin(Eta) * Sin(LambdaRad))
        '
    End Sub
    '
    Public Shared Sub EclipticToCelestialTrue(ByVal JD As Double, ByVal LambdaRad As Double, ByVal BetaRad As Double, ByRef RARad As Double, ByRef DecRad As Double)
        '
        Dim Eta As Double = TrueObliquity(JD)
        ' Same formula as EclipticToCelestialMean but with the true obliquity. RA is again
        ' unwrapped.
        RARad = Atan2(Sin(LambdaRad) * Cos(Eta) - Tan(BetaRad) * Sin(Eta), Cos(LambdaRad))
        DecRad = Asin(Sin(BetaRad) * Cos(Eta) + Cos(BetaRad) * Sin(Eta) * Sin(LambdaRad))
        '
    End Sub
    '
    Public Shared Sub CelestialToEclipticTrue(ByVal JD As Double, ByVal RARad As Double, ByVal DecRad As Double, ByRef LambdaRad As Double, ByRef BetaRad As Double)
        '
        Dim Eta As Double = TrueObliquity(JD)
        ' The inverse rotation. LambdaRad comes back in (-PI, PI].
        LambdaRad = Atan2(Sin(RARad) * Cos(Eta) + Tan(DecRad) * Sin(Eta), Cos(RARad))
        BetaRad = Asin(Sin(DecRad) * Cos(Eta) - Cos(DecRad) * Sin(Eta) * Sin(RARad))
        '
    End Sub
    '
    Public Shared Sub CelestialToEclipticMean(ByVal JD As Double, ByVal RARad As Double, ByVal DecRad As Double, ByRef LambdaRad As Double, ByRef BetaRad As Double)
        '
        Dim Eta As Double = MeanObliquity(JD)
        LambdaRad = System.Math.Atan2(System.Math.Sin(RARad) * System.Math.Cos(Eta) + System.Math.Tan(DecRad) * System.Math.Sin(Eta), System.Math.Cos(RARad))
        BetaRad = System.Math.Asin(System.Math.Sin(DecRad) * System.Math.Cos(Eta) - System.Math.Cos(DecRad) * System.Math.Sin(Eta) * System.Math.Sin(RARad))
        '
    End Sub
    '
    'If Forward = True, the input is a mean position and the output the position with nutation applied;
    'if Forward = False, the nutation is removed.
    Public Shared Sub Nutate(ByVal Forward As Boolean, ByVal JD As Double, ByVal RARad0 As Double, ByVal DecRad0 As Double, ByRef RARad1 As Double, ByRef DecRad1 As Double)

        ' Angles are in radians. Forward adds the nutation and otherwise it is subtracted, so two
        ' calls with opposite Forward values nearly cancel.
        Dim BetaRad As Double
        Dim deltaDecNutation As Double
        Dim deltaEpsilon As Double
        Dim Direction As Double

        If Forward Then
            Direction = 1.0#
        Else
            Direction = -1.0#
        End If

        Dim deltaPsi As Double
        Dim deltaRANutation As Double
        Dim ecliptic As Double
        Dim LambdaRad As Double
        ' Above 86 degrees Tan(Dec) exceeds 14.3, so the equatorial formulas are replaced by a
        ' shift in ecliptic longitude.
        If Abs(DecRad0 * 180 / PI) > 86 Then
            'Near the poles, apply the nutation in ecliptic longitude
            ' A mean place goes out with the mean obliquity and back with the true one; a true
            ' place the other way round.
            If Forward Then
                CelestialToEclipticMean(JD, RARad0, DecRad0, LambdaRad, BetaRad)
                EclipticToCelestialTrue(JD, LambdaRad + Direction * NLongitude(JD), BetaRad, RARad1, DecRad1)
            Else
                CelestialToEclipticTrue(JD, RARad0, DecRad0, LambdaRad, BetaRad)
                EclipticToCelestialMean(JD, LambdaRad + Direction * NLongitude(JD), BetaRad, RARad1, DecRad1)
            End If

            'Check for declinations that have gone over the top of the pole
            If DecRad1 > PI / 2 Then
                DecRad1 = PI - DecRad1
                RARad1 = RARad1 + PI
                If RARad1 > 2 * PI Then RARad1 = RARad1 - 2 * PI
            End If
            If -DecRad1 > PI / 2 Then
                DecRad1 = -(PI + DecRad1)
                RARad1 = RARad1 + PI
                If RARad1 > 2 * PI Then RARad1 = RARad1 - 2 * PI
            End If
        Else
            'Use equatorial reduction formulas
            deltaPsi = NLongitude(JD)
            ecliptic = TrueObliquity(JD)
            deltaEpsilon = NObliquity(JD)

            deltaRANutation = (Cos(ecliptic) + Sin(ecliptic) * Sin(RARad0) * Tan(DecRad0)) * deltaPsi - Cos(RARad0) * Tan(DecRad0) * deltaEpsilon
            deltaDecNutation = Sin(ecliptic) * Cos(RARad0) * deltaPsi + Sin(RARad0) * deltaEpsilon
            'Forward mode adds the nutation corrections, otherwise they are subtracted
            RARad1 = RARad0 + Direction * deltaRANutation
            DecRad1 = DecRad0 + Direction * deltaDecNutation

        End If
        '
    End Sub
    '
    'If Forward = True, the input is a mean position and the output the position with aberration applied;
    'if Forward = False, the aberration is removed.
    Public Shared Sub Aberrate(ByVal Forward As Boolean, ByVal JD As Double, ByVal RARad0 As Double, ByVal DecRad0 As Double, ByRef RARad1 As Double, ByRef DecRad1 As Double)

        Dim BetaRad As Double
        Dim deltaBetaAberration As Double
        Dim deltaDecAberration As Double
        Dim Direction As Double
        Dim deltaLambdaAberration As Double
        Dim deltaRAAberration As Double
        Dim EarthOrbitEccentricity As Double
        Dim ecliptic As Double
        Dim LongitudeOfTheSun As Double
        ' The constant is in arcseconds. The results are converted to radians before they are
        ' added.
        Dim ConstantOfAberration As Double = 20.49552  'arcseconds

        LongitudeOfTheSun = LongitudeSun(JD)
        EarthOrbitEccentricity = Eccentricity(JD)
        Dim LambdaRad As Double
        Dim LongitudeOfPerihelionOfTheEarth0 As Double = LongitudeOfPerihelion(JD)
        ecliptic = TrueObliquity(JD)

        If Forward Then
            Direction = 1.0#
        Else
            Direction = -1.0#
        End If

        ' Above 85 degrees 1/Cos(Dec) exceeds 11.5, so the correction is made in ecliptic
        ' coordinates instead.
        If Abs(DecRad0 * 180 / PI) > 85 Then
            'Near the poles, apply the aberration in ecliptic coordinates
            CelestialToEclipticTrue(JD, RARad0, DecRad0, LambdaRad, BetaRad)

            ' The eccentricity terms carry the perihelion longitude. They shift positions by at
            ' most about 0.34 arcseconds.
            deltaLambdaAberration = ConstantOfAberration * (-Cos(LongitudeOfTheSun - LambdaRad) + _
            EarthOrbitEccentricity * Cos(LongitudeOfPerihelionOfTheEarth0 - LambdaRad)) / Cos(BetaRad)
            deltaLambdaAberration = deltaLambdaAberration / 3600.0# * PI / 180

            deltaBetaAberration = -ConstantOfAberration * Sin(BetaRad) * _
            (Sin(LongitudeOfTheSun - LambdaRad) - EarthOrbitEccentricity * Sin(LongitudeOfPerihelionOfTheEarth0 - LambdaRad))
            deltaBetaAberration = deltaBetaAberration / 3600.0# * PI / 180

            'Forward mode adds the aberration corrections, otherwise they are subtracted
            EclipticToCelestialTrue(JD, LambdaRad + Direction * deltaLambdaAberration, BetaRad + Direction * deltaBetaAberration, RARad1, DecRad1)

            'Check for declinations that have gone over the top of the pole
            If DecRad1 > PI / 2 Then
                ' Folds a declination past either pole back into range and turns RA by PI, as in
                ' FromJDToJ2000.
                DecRad1 = PI - DecRad1
                RARad1 = RARad1 + PI
                If RARad1 > 2 * PI Then RARad1 = RARad1 - 2 * PI
            End If
            If -DecRad1 > PI / 2 Then
                DecRad1 = -(PI + DecRad1)
                RARad1 = RARad1 + PI
                If RARad1 > 2 * PI Then RARad1 = RARad1 - 2 * PI
            End If
        Else

            'Equatorial aberration correction for RA
            deltaRAAberration = -Cos(RARad0) * Cos(LongitudeOfTheSun) * Cos(ecliptic) - Sin(RARad0) * Sin(LongitudeOfTheSun)
            deltaRAAberration = deltaRAAberration + EarthOrbitEccentricity * Cos(RARad0) * Cos(LongitudeOfPerihelionOfTheEarth0) * Cos(ecliptic) + EarthOrbitEccentricity * Sin(RARad0) * Sin(LongitudeOfPerihelionOfTheEarth0)
            ' Dividing by Cos(Dec) is why this branch is limited to |Dec| <= 85 degrees.
            deltaRAAberration = deltaRAAberration / Cos(DecRad0)

            'Convert arcseconds to radians
            deltaRAAberration = ConstantOfAberration * deltaRAAberration / 3600.0# * PI / 180

            'Equatorial aberration correction for Dec
            deltaDecAberration = -Cos(LongitudeOfTheSun) * Cos(ecliptic) * (Tan(ecliptic) * Cos(DecRad0) - Sin(RARad0) * Sin(DecRad0))
            deltaDecAberration = deltaDecAberration - Cos(RARad0) * Sin(DecRad0) * Sin(LongitudeOfTheSun)
            deltaDecAberration = deltaDecAberration + EarthOrbitEccentricity * Cos(LongitudeOfPerihelionOfTheEarth0) * Cos(ecliptic) * (Tan(ecliptic) * Cos(DecRad0) - Sin(RARad0) * Sin(DecRad0))
            deltaDecAberration = deltaDecAberration + EarthOrbitEccentricity * Cos(RARad0) * Sin(DecRad0) * Sin(LongitudeOfPerihelionOfTheEarth0)

            'Convert arcseconds to radians
            deltaDecAberration = ConstantOfAberration * deltaDecAberration / 3600.0# * PI / 180

            'Forward mode adds the aberration corrections, otherwise they are subtracted
            RARad1 = RARad0 + Direction * deltaRAAberration
            DecRad1 = DecRad0 + Direction * deltaDecAberration

        End If

    End Sub
    '
    'Converts mean coordinates of date to apparent coordinates of date (radians)
    Public Shared Sub MeanToApparent(ByVal JD As Double, ByVal RARadMean As Double, ByVal DecRadMean As Double, ByRef RARadApp As Double, ByRef DecRadApp As Double)

        ' Nutation is applied before aberration. ApparentToMean removes them in the reverse order
        ' so each step undoes its partner.
        Dim DecRadMean1 As Double
        Dim RARadMean1 As Double
        'First apply nutation
        Nutate(True, JD, RARadMean, DecRadMean, RARadMean1, DecRadMean1)
        'Then apply aberration
        Aberrate(True, JD, RARadMean1, DecRadMean1, RARadApp, DecRadApp)

    End Sub
    '
    'Converts apparent coordinates of date to mean coordinates of date (radians)
    Public Shared Sub ApparentToMean(ByVal JD As Double, ByVal RARadApp As Double, ByVal DecRadApp As Double, ByRef RARadMean As Double, ByRef DecRadMean As Double)

        ' Aberration is removed first because MeanToApparent applied it last.
        Dim DecRadApp1 As Double
        Dim RARadApp1 As Double

        'First remove the aberration
        Aberrate(False, JD, RARadApp, DecRadApp, RARadApp1, DecRadApp1)
        'Then remove the nutation
        Nutate(False, JD, RARadApp1, DecRadApp1, RARadMean, DecRadMean)

    End Sub

End Class
