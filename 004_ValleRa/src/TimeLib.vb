Option Strict On
Option Explicit On 

''' <summary>
''' Shared date and sidereal conversions, plus a per-instance interval timer and a background
''' measurement of the system clock offset.
''' </summary>
Public Class TimeLib
    Public Declare Function QueryPerformanceCounter Lib "kernel32" (ByRef lpPerformanceCount As Long) As Integer
    Public Declare Function QueryPerformanceFrequency Lib "kernel32" (ByRef lpPerformanceFrequency As Long) As Integer
    Private Timer0 As Long
    Private TRD As System.Threading.Thread
    Public TimeOffset As Double
    Public TimeOffsetValid As Boolean


    ''' <summary>
    ''' January and February count as months 13 and 14 of the previous year. The Gregorian
    ''' correction C applies only after 1582-10-15, compared as yyyymmdd. For 2000-01-01: C = -13, D
    ''' = 730134 and E = 428, so JD0 = 2451544.5.
    ''' </summary>
    Private Shared Function JD0(ByVal UTC As Date) As Double
        'Find Julian Date for 0 hours UT on the requested date given in UTC.
        Dim A, B, C As Long
        Dim D, E As Long
        Const TransitionDate As Double = 15821015.0
        Dim TestDate As Double
        Dim YY, MM As Long

        MM = UTC.Month
        YY = UTC.Year
        If MM = 1 Or MM = 2 Then
            YY = YY - 1
            MM = MM + 12
        End If

        A = CLng(Int(YY / 100))
        B = CLng(Int(A / 4))

        C = 0       'C is zero for old Julian calendar.
        TestDate = UTC.Year * 10000 + UTC.Month * 100 + UTC.Day
        If TestDate > TransitionDate Then
            C = 2 - A + B
        End If
        D = CLng(Int(365.25 * YY))
        E = CLng(Int(30.6001 * (MM + 1)))
        JD0 = C + D + E + UTC.Day + 1720994.5
    End Function

    ''' <summary>
    ''' Adds the day fraction to JD0, so 2000-01-01 12:00 gives 2451545.0.
    ''' </summary>
    Public Shared Function JD(ByVal UTC As Date) As Double
        'Find Julian day for the given UTC 
        'Refer to Meeus, Chapters 4 and 7.

        JD = JD0(UTC) + UTC.Hour / 24.0 + _
                        UTC.Minute / 1440.0 + _
                        UTC.Second / 86400.0 + _
                        UTC.Millisecond / 86400000.0
    End Function

    ''' <summary>
    ''' T is in Julian centuries from JD 2415020, and w0 is the ratio of sidereal to solar time. The
    ''' result keeps UTC's calendar date, so only its time of day is meaningful.
    ''' </summary>
    Public Shared Function UTtoGST(ByVal UTC As Date) As Date
        'Convert input UTC time to GST .
        Dim JDD, T, ThGmn, rHrs As Double
        Dim HrG, MinG, SecG, MilliSecG As Integer
        Dim Hr, rJ, ThG As Double

        Const w0 As Double = 1.002737908 '(collins)

        UTtoGST = UTC
        JDD = JD0(UTC)
        'GST at UT 0 hrs 
        T = (JDD - 2415020) / 36525
        ThGmn = 6.6460656 + 2400.051262 * T + 0.00002581 * T * T
        rHrs = UTC.Hour + UTC.Minute / 60.0 + UTC.Second / 3600.0 + UTC.Millisecond / 3600000.0
        Hr = rHrs
        rJ = Hr * w0
        ThG = ThGmn + rJ

        ' Only values above 24 are reduced, and the time fields below are truncated rather than
        ' rounded.
        Do While ThG > 24.0
            ThG = ThG - 24
        Loop

        HrG = CInt(Int(ThG))
        MinG = CInt(Int((ThG - HrG) * 60))
        SecG = CInt(Int((ThG - HrG - MinG / 60) * 3600))
        MilliSecG = CInt(Int((ThG - HrG - MinG / 60 - SecG / 3600) * 3600.0 * 1000.0))
        UTtoGST = New Date(UTC.Year, UTC.Month, UTC.Day, HrG, MinG, SecG, MilliSecG)

    End Function

    ''' <summary>
    ''' JD 2451545.0 gives 2000.0.
    ''' </summary>
    Public Shared Function JulianEpoch(ByVal JD As Double) As Double
        'Refer to Meeus page 62 eqn 10.2 .
        JulianEpoch = 2000.0 + (JD - 2451545.0) / 365.25
    End Function

    Public Shared Function GSTtoLST(ByVal GST As Date, ByVal Longitude As Double) As Date
        Dim GSTD, HrG, MinG, SecG, MilliSecG As Double
        Dim MinLS, SecLS, MilliSecLS As Integer
        Dim GSTHr As Integer
        Dim LST As Double
        Dim LonHr As Double

        ' Longitude is in degrees with east positive, so -75 becomes -5 hours.
        LonHr = Longitude / 15.0
        GSTtoLST = GST
        HrG = GST.Hour
        MinG = GST.Minute
        SecG = GST.Second
        MilliSecG = GST.Millisecond
        GSTD = HrG + MinG / 60.0 + SecG / 3600.0 + MilliSecG / 3600000.0 + LonHr
        LST = GSTD
        ' A single wrap is enough for a longitude within ±360. The date is kept unchanged even
        ' when the time wraps.
        If LST < 0 Then LST = LST + 24
        If LST >= 24 Then LST = LST - 24
        ' The fields are split from whole milliseconds, so that rounding in the fractional hour
        ' cannot leave a field at -1 or 60, which Date rejects.
        Dim LSTms As Long = CLng(Math.Round(LST * 3600000.0)) Mod 86400000
        GSTHr = CInt(LSTms \ 3600000)
        MinLS = CInt((LSTms \ 60000) Mod 60)
        SecLS = CInt((LSTms \ 1000) Mod 60)
        MilliSecLS = CInt(LSTms Mod 1000)

        GSTtoLST = New Date(GST.Year, GST.Month, GST.Day, GSTHr, MinLS, SecLS, MilliSecLS)
    End Function

    Public Shared Function LSTtoLSTRad(ByVal LST As Date) As Double
        Dim XHrh, XMinh, XSech, XMillisech, XHours As Double
        XHrh = LST.Hour
        XMinh = LST.Minute
        XSech = LST.Second
        XMillisech = LST.Millisecond
        XHours = XHrh + XMinh / 60.0 + XSech / 3600.0 + XMillisech / 3600000.0
        'LST Rad = Hours x Pi / 12.0 .
        LSTtoLSTRad = XHours * Math.PI / 12.0
        MathLib.DeSpin0To2Pi(LSTtoLSTRad)
    End Function

    ''' <summary>
    ''' Seconds since Timer0, which is set in New, rounded to microseconds. Returns 0 when no
    ''' counter frequency is available.
    ''' </summary>
    Public Function Seconds(Optional ByVal Initialize As Boolean = False) As Double
        'Returns seconds elapsed since a fixed reference time.
        Dim Timer1 As Long  'Current timer value.
        Dim Frequency As Long   'Frequency of the timer.

        QueryPerformanceCounter(Timer1)
        QueryPerformanceFrequency(Frequency)
        If Frequency > 0 Then
            Seconds = Math.Round((Timer1 - Timer0) / Frequency, 6)
        Else
            Seconds = 0.0
        End If
    End Function

    ''' <summary>
    ''' An absolute counter reading that is meaningful only as a difference between two calls.
    ''' </summary>
    Public Shared Function Time() As Double
        Dim Timer1 As Long  'Current timer value.
        Dim Frequency As Long   'Frequency of the timer.

        QueryPerformanceCounter(Timer1)
        QueryPerformanceFrequency(Frequency)
        If Frequency > 0 Then
            Time = Math.Round(Timer1 / Frequency, 6)
        Else
            Time = 0.0
        End If

    End Function

    Public Sub New()
        'When this class is instantiated, set the default reference time
        'used in the Seconds Function.
        Dim Ph As Long
        ' Every instance also starts its own background clock-offset query.
        QueryPerformanceCounter(Ph)
        Timer0 = Ph
        StartTimeOffset()

    End Sub

    ''' <summary>
    ''' Runs w32tm /monitor through cmd and takes the text after "NTP: " up to the next space.
    ''' </summary>
    Private Sub GetTimeOffset()
        'Ask internet how much the system clock is running ahead of the time.
        'It normally takes a few seconds to get this status.
        Dim LenS, IPos, DeltaSecondsPos As Integer
        Dim SOut, SAfterNTP, DeltaSeconds As String
        Dim Proc As Process = New Process()
        Dim psi As ProcessStartInfo = New ProcessStartInfo()
        ' Readers see False until parsing ends. Every failure still sets TimeOffsetValid to True,
        ' with TimeOffset = 1.0E+99, so callers must check the value as well.
        TimeOffsetValid = False
        psi.FileName = "cmd"
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        psi.UseShellExecute = False
        psi.CreateNoWindow = True
        Proc.StartInfo = psi
        Proc.Start()

        Dim StdOut As IO.StreamReader = Proc.StandardOutput
        Dim StdIn As IO.StreamWriter = Proc.StandardInput
        StdIn.WriteLine("C:\windows\system32\w32tm.exe /monitor /computers:pool.ntp.org")
        ' Without "exit", cmd would not terminate and ReadToEnd would not return.
        StdIn.WriteLine("exit")
        SOut = StdOut.ReadToEnd()
        StdIn.Close()
        StdOut.Close()
        Proc.WaitForExit()
        Proc.Dispose()

        LenS = Len(SOut)
        IPos = InStr(SOut, "NTP: ")
        If IPos = 0 Then
            TimeOffset = 1.0E+99
            TimeOffsetValid = True
            Exit Sub
        End If
        SAfterNTP = Right(SOut, LenS - (IPos + 4))
        DeltaSecondsPos = InStr(SAfterNTP, " ")
        ' Fewer than three characters before the space count as a failure.
        If DeltaSecondsPos < 4 Then
            TimeOffset = 1.0E+99
            TimeOffsetValid = True
            Exit Sub
        End If

        ' Drops the space and the character before it. "+0.1234567s " gives "+0.1234567".
        DeltaSeconds = Left(SAfterNTP, DeltaSecondsPos - 2)
        If IsNumeric(DeltaSeconds) Then
            TimeOffset = CDbl(DeltaSeconds)         '(seconds).
        Else
            TimeOffset = 1.0E+99
            TimeOffsetValid = True
            Exit Sub
        End If

        TimeOffsetValid = True
    End Sub

    Public Sub StartTimeOffset()

        TimeOffsetValid = False
        TRD = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf GetTimeOffset))
        ' A background thread does not keep the process alive while w32tm is still running.
        TRD.IsBackground = True
        TRD.Start()

    End Sub

    ''' <summary>
    ''' Local time in seconds since 0001-01-01, from 100-ns ticks.
    ''' </summary>
    Public Shared Function GetTimeInSeconds() As Double
        'Get the current system time in seconds.
        GetTimeInSeconds = Now.Ticks / 10000000.0
    End Function

    Public Shared Function GetEpochNow() As Double
        Dim UT As Date
        Dim tJD As Double
        ' JD expects UTC, so local time is converted first.
        UT = Now.ToUniversalTime
        tJD = JD(UT)
        GetEpochNow = JulianEpoch(tJD)
    End Function
End Class
