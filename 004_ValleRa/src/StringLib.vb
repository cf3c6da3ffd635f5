Option Strict On
Option Explicit On

''' <summary>
''' Shared helpers that convert angles and times between text and numbers. Angles come in degrees or
''' radians, and times or right ascension in hours or radians.
''' </summary>
Public Class StringLib
    ''' <summary>
    ''' A non-numeric S returns DefaultVal without clamping it. A numeric S is rounded first and
    ''' then clamped, so StrToDouble("3.14159", 2) gives 3.14.
    ''' </summary>
    Public Shared Function StrToDouble(ByVal S As String, ByVal NDigits As Integer, _
                                       Optional ByVal DefaultVal As Double = 0.0, _
                                       Optional ByVal MinVal As Double = -1.0E+100, _
                                       Optional ByVal MaxVal As Double = +1.0E+100) As Double
        Dim DRet As Double
        'Attempt to convert the string to a double value.
        'Use the default value if this is not possible.
        If IsNumeric(S) Then
            DRet = Math.Round(CDbl(S), NDigits)   'Round to desired number of digits.
            If DRet > MaxVal Then DRet = MaxVal
            If DRet < MinVal Then DRet = MinVal
        Else
            DRet = DefaultVal
        End If
        StrToDouble = DRet
    End Function


    Public Shared Function TimeToStr(ByVal T As Date) As String
        'Convert to string in format hh:mm:ss .
        TimeToStr = StrPadLeftZeros(T.Hour.ToString, 2) & ":" & _
                    StrPadLeftZeros(T.Minute.ToString, 2) & ":" & _
                    StrPadLeftZeros(T.Second.ToString, 2)
    End Function

    Public Shared Function TimeRadtoStr(ByVal RA As Double) As String
        Dim D, Min, Hr As Double
        Dim MinI, HrI As Integer
        Dim SHr, SMin As String
        'Get RA in hours:
        D = RA * 12.0 / Math.PI
        'Change to Hour, Min format:
        Hr = Int(D)     'Whole part is hours.
        ' Whole hours are truncated and minutes are rounded. RA = 1 rad gives 3.8197 h, so Hr = 3
        ' and D = 49.18, which displays as 03:49.
        D = 60.0 * (D - Hr)    'Now D is minutes and fractional part of minutes.
        Min = Math.Round(D) 'Extract integer closest to minutecount.
        MinI = CInt(Min)
        HrI = CInt(Hr)
        ' Minutes that round up to 60 carry into the hour, and hour 24 wraps to 0, so 23:59:40
        ' displays as 00:00.
        If MinI = 60 Then
            MinI = 0
            HrI = HrI + 1
            If HrI = 24 Then HrI = 0
        End If
        'Write output of hrs, min.
        SMin = LTrim(Str(MinI))
        If Len(SMin) < 2 Then SMin = "0" & SMin
        SHr = LTrim(Str(HrI))
        If Len(SHr) < 2 Then SHr = "0" & SHr
        TimeRadtoStr = SHr & ":" & SMin
    End Function

    ''' <summary>
    ''' Strings already at least Number long are returned unchanged.
    ''' </summary>
    Public Shared Function StrPadLeftZeros(ByVal S As String, ByVal Number As Integer) As String
        Dim SRet As String
        SRet = S
        Do While SRet.Length < Number
            SRet = "0" & SRet
        Loop
        StrPadLeftZeros = SRet
    End Function

    ''' <summary>
    ''' Without AddZeros trailing zeros are lost, so 2.50 becomes "2.5"; with AddZeros the "F"
    ''' format keeps NDigits decimals, giving "2.50". Both use the current culture's decimal
    ''' separator.
    ''' </summary>
    Public Shared Function DoubleToStr(ByVal Val As Double, _
                                       ByVal NDigits As Integer, _
                                       Optional ByVal AddZeros As Boolean = False) As String
        Dim SRet As String
        Dim ValRound As Double
        ValRound = Math.Round(Val, NDigits)
        SRet = ValRound.ToString
        If AddZeros Then SRet = ValRound.ToString("F" & NDigits.ToString)
        DoubleToStr = SRet
    End Function

    ''' <summary>
    ''' With AllowMinutes, 0.5 is shown as 30'. With AllowSeconds as well, 0.01 becomes 0.6 minutes,
    ''' which is under 2, so it is shown as 36".
    ''' </summary>
    Public Shared Function DegToStr(ByVal Val As Double, _
                                    ByVal NDigits As Integer, _
                                    Optional ByVal AddSymbol As Boolean = False, _
                                    Optional ByVal AddZeros As Boolean = False, _
                                    Optional ByVal AllowMinutes As Boolean = False, _
                                    Optional ByVal AllowSeconds As Boolean = False) As String
        'AllowMinutes allows value to be displayed in minutes if its absolute value is less than 2 degrees.
        'AllowSeconds allows value to be displayed in seconds if its absolute value is less than 2 minutes.
        Dim SRet As String
        Dim D As Double
        D = Val
        If (Math.Abs(D) >= 2.0) Or (Not AllowMinutes) Then
            SRet = DoubleToStr(D, NDigits, AddZeros)
            If AddSymbol Then SRet = SRet & Chr(176)    'Add degrees symbol.
        Else 'In minutes mode or seconds mode.
            D = D * 60.0
            If (Math.Abs(D) >= 2.0) Or (Not AllowSeconds) Then   'In minutes mode.
                SRet = DoubleToStr(D, NDigits, AddZeros) & "'"
            Else 'In seconds mode.
                D = D * 60.0
                SRet = DoubleToStr(D, NDigits, AddZeros) & _
                            """"
            End If
        End If
        DegToStr = SRet
    End Function

    Public Shared Function DegToStrDegMinSec(ByVal Val As Double, _
                                      Optional ByVal NDigits As Integer = 0) As String
        'Converts a double to a string in the format:  DD MM SS
        'where DD is degrees, MM is minutes and SS is seconds.
        Dim SRet, SFormat As String
        Dim I As Double
        Dim SS As Double
        Dim DegInt, MinInt As Integer
        Dim DSign As Integer
        Dim D As Double
        If Double.IsNaN(Val) Then
            DegToStrDegMinSec = "NaN"
        ElseIf Double.IsInfinity(Val) Then
            DegToStrDegMinSec = "Infinity"
        Else
            SFormat = "00."
            For I = 1 To NDigits    'Set format string for seconds of arc.
                SFormat = SFormat & "0"
            Next I
            DegToStrDegMinSec = ""
            D = Val
            ' Values outside -360 to +360 return an empty string.
            If D < -360.0 Then Exit Function
            If D > +360 Then Exit Function
            ' The sign is removed before Int so that truncation works on the magnitude. Int(-1.5)
            ' would give -2, but -1.5 correctly becomes "-01 30 00".
            If D < 0.0 Then DSign = -1 Else DSign = +1
            D = DSign * D                   'Make all angles positive.
            DegInt = CInt(Int(D))           'Separate degrees of arc.
            D = (D - DegInt) * 60.0         'Remainder to minutes of arc.
            MinInt = CInt(Int(D))           'Separate minutes of arc.
            D = (D - MinInt) * 60.0         'Remainder to seconds of arc.
            SS = Math.Round(D, NDigits)     'Round seconds to requested number of decimal places.
            ' Rounding can reach 60 seconds. With NDigits = 0, 10.99999 gives 10, 59 and 59.964,
            ' which carries to "11 00 00". Degrees are not wrapped after the carry.
            If SS = 60.0 Then               'Deal with seconds rounding up to 60.
                MinInt = MinInt + 1
                SS = 0.0
            End If
            If MinInt = 60 Then         'Deal with minutes rolled up to 60 by the rounding.
                MinInt = 0
                DegInt = DegInt + 1
            End If
            SRet = DegInt.ToString("D2") & " " & _
                   MinInt.ToString("D2") & " " & _
                   Format(SS, SFormat)
            If DSign < 0 Then SRet = "-" & SRet
            DegToStrDegMinSec = SRet
        End If
    End Function

    Public Shared Function DecRadtoStrDegMinSec(ByVal DecRad As Double, _
                                          Optional ByVal NDigits As Integer = 0) As String
        'Output is string in format DD MM SS, where DD is degrees,
        'MM is minutes and SS is seconds.
        Dim SRet As String
        SRet = DegToStrDegMinSec(MathLib.RadToDeg(DecRad), NDigits)
        DecRadtoStrDegMinSec = SRet
    End Function

    Public Shared Function RARadtoStrHrMinSec(ByVal RARad As Double, _
                                        Optional ByVal NDigits As Integer = 0) As String
        'Output is string in format HH MM SS, where HH is hours,
        'MM is minutes and SS is seconds.
        Dim SRet As String
        ' Radians times 12/pi gives hours, which reuse the degree formatter with the same rounding
        ' and carries. pi/2 gives "06 00 00".
        SRet = DegToStrDegMinSec(RARad * 12.0 / Math.PI, NDigits)
        RARadtoStrHrMinSec = SRet
    End Function

    Public Shared Function StrToDecRad(ByVal DecStr As String) As Double
        'Convert a Deg:Min:Sec string to decimal radians.
        Dim D As Double
        D = StrToDegrees(DecStr)
        ' The failure value -1.0E+100 is passed through unchanged rather than converted to
        ' radians.
        If D = -1.0E+100 Then
            StrToDecRad = -1.0E+100
        Else
            StrToDecRad = MathLib.DegToRad(D)
        End If
    End Function

    ''' <summary>
    ''' Accepts D, D M or D M S, with ":", letters, symbols or a space as separators. Minutes or
    ''' seconds of 60 or more return -1.0E+100, and degrees are not range-checked. "12:30:36" gives
    ''' 12.51.
    ''' </summary>
    Public Shared Function StrToDegrees(ByVal DecStr As String) As Double
        'Convert a Deg:Min:Sec string to degrees.
        Dim ISt As Integer
        Dim SDecX, SDecC As String
        Dim S As String

        Dim DecC, DecS As Double    'Value in minutes and seconds respectively.
        Dim Dec As Double           'Value in degrees.
        Dim DecSign, DSign, MSign As Integer
        Dim SSec As String

        StrToDegrees = -1.0E+100

        'If an empty string is entered, abort.
        S = Trim(DecStr)
        If Len(S) = 0 Then Exit Function

        'Look for separating ":" character, or degrees sign.
        ISt = InStr(S, ":")
        ' Separators are tried in this priority order, not by position. A ":" anywhere wins over
        ' an earlier "d".
        If ISt = 0 Then ISt = InStr(S, "d")
        If ISt = 0 Then ISt = InStr(S, "D")
        If ISt = 0 Then ISt = InStr(S, Chr(176))
        If ISt = 0 Then ISt = InStr(S, " ")
        ' A plain number with no separator is returned as-is, without range checks.
        If ISt = 0 Then
            If IsNumeric(S) = False Then
                StrToDegrees = -1.0E+100
            Else
                StrToDegrees = CDbl(S)
            End If
            Exit Function
        End If
        ' A string that starts with its separator leaves SDecX empty, which then fails the
        ' IsNumeric test.
        SDecX = Left(S, ISt - 1)
        SDecC = ""
        SSec = ""
        S = Right(S, Len(S) - ISt)
        S = Trim(S)
        If Len(S) > 0 Then
            SDecC = S
            ISt = InStr(S, ":")
            If ISt = 0 Then ISt = InStr(S, "m")
            If ISt = 0 Then ISt = InStr(S, "M")
            If ISt = 0 Then ISt = InStr(S, "'")
            If ISt = 0 Then ISt = InStr(S, " ")
            If ISt > 0 Then
                SDecC = Left(S, ISt - 1)
                SSec = Trim(Right(S, Len(S) - ISt))
                ISt = InStr(SSec, ":")
                If ISt = 0 Then ISt = InStr(SSec, "s")
                If ISt = 0 Then ISt = InStr(SSec, "S")
                If ISt = 0 Then ISt = InStr(SSec, """")
                If ISt > 0 Then SSec = Left(SSec, ISt - 1)
            End If
        End If

        DecSign = 1
        DSign = 1
        MSign = 1
        'Look for sign symbols at beginning of strings.
        If Left(SDecX, 1) = "-" Then
            DecSign = -1
            SDecX = Right(SDecX, Len(SDecX) - 1)
        End If

        'Convert degree string (if any) to value.
        If IsNumeric(SDecX) = False Then StrToDegrees = -1.0E+100 : Exit Function
        Dec = CDbl(SDecX)
        'Add minutes and seconds string to double values.
        If Len(SDecC) > 0 Then
            If Left(SDecC, 1) = "-" Then
                DSign = -1
                SDecC = Right(SDecC, Len(SDecC) - 1)
            End If
            If IsNumeric(SDecC) = False Then
                StrToDegrees = -1.0E+100
                Exit Function
            End If
            DecC = CDbl(SDecC)
        End If
        If Len(SSec) > 0 Then
            If Left(SSec, 1) = "-" Then
                MSign = -1
                SSec = Right(SSec, Len(SSec) - 1)
            End If
            If IsNumeric(SSec) = False Then
                StrToDegrees = -1.0E+100
                Exit Function
            End If
            DecS = CDbl(SSec)
        End If
        ' Only one minus sign is allowed in total.
        If ((DecSign = -1) And (DSign = -1)) Or _
           ((DecSign = -1) And (MSign = -1)) Or _
           ((DSign = -1) And (MSign = -1)) Then
            StrToDegrees = -1.0E+100
            Exit Function
        End If
        ' A minus sign may sit on a later field only when every earlier field is zero, so "0 -30"
        ' gives -0.5 and "1 -30" is rejected.
        If (DSign = -1) And (Dec <> 0) Then
            'Sign in minutes conflicts with non-zero degrees string.
            StrToDegrees = -1.0E+100
            Exit Function
        End If
        If (MSign = -1) And ((Dec <> 0) Or (DecC <> 0)) Then
            'Sign in seconds conflicts with non-zero degrees string or minutes string. 
            StrToDegrees = -1.0E+100
            Exit Function
        End If
        If (DecC >= 60) Or (DecS >= 60) Then
            StrToDegrees = -1.0E+100
            Exit Function
        Else
            StrToDegrees = DecSign * DSign * MSign * (Dec + DecC / 60 + DecS / 3600)
        End If
    End Function

    ''' <summary>
    ''' Unlike StrToDegrees, no sign handling is done and hours are not range-checked. Failure
    ''' returns -1.0E+100.
    ''' </summary>
    Public Shared Function StrToRARad(ByVal RAStr As String) As Double
        'Convert an Hr:Min:Sec string to radians.

        Dim ISt As Integer
        Dim SRAH, SRAM, SRAS As String
        Dim S As String

        Dim RAH, RAM, RAS As Double
        Dim RA As Double

        StrToRARad = -1.0E+100

        'If an empty string is entered, abort.
        S = Trim(RAStr)
        If Len(S) = 0 Then Exit Function

        'Look for separating character.
        ISt = InStr(S, ":")
        If ISt = 0 Then ISt = InStr(S, "h")
        If ISt = 0 Then ISt = InStr(S, "H")
        If ISt = 0 Then ISt = InStr(S, " ")
        ' A bare number with no separator is converted as degrees, not hours, so "90" and
        ' "6:00:00" both give pi/2.
        If ISt = 0 Then
            If IsNumeric(S) = False Then Exit Function
            StrToRARad = MathLib.DegToRad(CDbl(S))
            Exit Function
        End If
        SRAH = Left(S, ISt - 1)
        SRAM = ""
        SRAS = ""
        S = Right(S, Len(S) - ISt)
        S = Trim(S)
        If Len(S) > 0 Then
            SRAM = S
            ISt = InStr(S, ":")
            If ISt = 0 Then ISt = InStr(S, "m")
            If ISt = 0 Then ISt = InStr(S, "M")
            If ISt = 0 Then ISt = InStr(S, "'")
            If ISt = 0 Then ISt = InStr(S, " ")
            If ISt > 0 Then
                SRAM = Left(S, ISt - 1)
                SRAS = Trim(Right(S, Len(S) - ISt))
                ISt = InStr(SRAS, ":")
                If ISt = 0 Then ISt = InStr(SRAS, "s")
                If ISt = 0 Then ISt = InStr(SRAS, "S")
                If ISt = 0 Then ISt = InStr(SRAS, """")
                If ISt > 0 Then SRAS = Left(SRAS, ISt - 1)
            End If
        End If

        'Convert each string to value.
        If IsNumeric(SRAH) = False Then Exit Function
        RAH = CDbl(SRAH)
        If Len(SRAM) > 0 Then
            If IsNumeric(SRAM) = False Then Exit Function
            RAM = CDbl(SRAM)
        End If
        If Len(SRAS) > 0 Then
            If IsNumeric(SRAS) = False Then Exit Function
            RAS = CDbl(SRAS)
        End If
        If (RAM >= 60) Or (RAS >= 60) Then Exit Function
        RA = RAH + RAM / 60 + RAS / 3600
        StrToRARad = Math.PI * RA / 12  'Convert to radians.
    End Function

    Public Shared Function DecDegMinToStr(ByVal DecSign As Integer, _
                             ByVal DecD As Double, _
                             ByVal DecM As Double) As String
        'Convert to string in form ±DD°[MM'] .
        Dim SRet As String
        Dim SM, SD As String
        ' Str puts a leading space before non-negative numbers, and LTrim removes it before
        ' padding, so 5 becomes "05".
        SM = LTrim(Str(DecM))
        If Len(SM) < 2 Then SM = "0" & SM
        SD = LTrim(Str(DecD))
        If DecM <> 0 Then
            SRet = SD & Chr(176) & SM & "'"
        Else
            SRet = SD & Chr(176)
        End If
        ' Any DecSign other than -1 gives "+".
        If DecSign = -1 Then
            SRet = "-" & SRet
        Else
            SRet = "+" & SRet
        End If
        DecDegMinToStr = SRet
    End Function

    ''' <summary>
    ''' Hours are not padded. Minutes appear when either minutes or seconds are non-zero, so the
    ''' results are "6h", "6h05m" or "6h00m30s".
    ''' </summary>
    Public Shared Function RADegMinSecToStr(ByVal RAH As Double, _
                             ByVal RAM As Double, _
                             ByVal RAS As Double) As String
        'Convert to string in form HHhMMmSSs.
        Dim SRet As String
        Dim SH, SM, SS As String
        SS = LTrim(Str(RAS))
        If Len(SS) < 2 Then SS = "0" & SS
        SM = LTrim(Str(RAM))
        If Len(SM) < 2 Then SM = "0" & SM
        SH = LTrim(Str(RAH))
        SRet = SH & "h"
        If (RAM <> 0) Or (RAS <> 0) Then SRet = SRet & SM & "m"
        If RAS <> 0 Then SRet = SRet & SS & "s"
        RADegMinSecToStr = SRet
    End Function

    Public Shared Function TrimDelimited(ByVal S As String, _
                                         ByVal Delimiter As String, _
                                         ByVal MaxLength As Integer) As String
        'Remove leading parts of the string, each up to a delimiter, while it is longer than MaxLength.
        Dim SRet As String
        Dim Count As Integer
        Dim Position As Integer
        If IsNothing(S) Then
            SRet = ""
        Else
            SRet = S
            Position = 1
            ' At most 10 pieces are removed. When no delimiter is left, InStr returns 0, Right
            ' keeps the whole string, and Position = 0 ends the loop. "a/b/c" with "/" and
            ' MaxLength 3 gives "b/c".
            Do While (SRet.Length > MaxLength) And (Position > 0) And (Count < 10)
                Position = InStr(SRet, Delimiter)
                SRet = Right(SRet, SRet.Length - Position)
                Count = Count + 1
            Loop
        End If
        TrimDelimited = SRet
    End Function

    ''' <summary>
    ''' Returns characters P1 through P2, 1-based and inclusive, with P2 clamped to the string
    ''' length. Extract("abcdef", 2, 4) gives "bcd", and P1 &gt; P2 gives "".
    ''' </summary>
    Public Shared Function Extract(ByVal S As String, _
                                   ByVal P1 As Long, _
                                   ByVal P2 As Long) As String
        Dim SRet As String
        Dim LenS As Integer
        Dim P2L As Integer
        P2L = CInt(P2)
        If P2L > Len(S) Then P2L = Len(S)
        SRet = Left(S, P2L)
        LenS = CInt(1 + P2L - P1)
        If LenS < 0 Then LenS = 0
        SRet = Right(SRet, LenS)
        Extract = SRet
    End Function

    Public Shared Function Vect3ToStr(ByVal V As MathLib.Vect3, _
                                      Optional ByVal Prec As Integer = 4) As String
        ' Each component is rounded to Prec decimals and written with the current culture's number
        ' format.
        Vect3ToStr = CStr(Math.Round(V.X, Prec)) & "," & _
                     CStr(Math.Round(V.Y, Prec)) & "," & _
                     CStr(Math.Round(V.Z, Prec))
    End Function

    ''' <summary>
    ''' Pads on the right with spaces, and leaves longer strings unchanged.
    ''' </summary>
    Public Shared Function PadStr(ByVal S As String, ByVal Num As Integer) As String
        Dim SS As String
        SS = S
        Do While Len(SS) < Num
            SS = SS & " "
        Loop
        PadStr = SS
    End Function

    ''' <summary>
    ''' For a single-character C, removes at most one C from each end, so "xxabx" with "x" gives
    ''' "xab". S itself is not modified.
    ''' </summary>
    Public Shared Function TrimEnds(ByRef S As String, ByVal C As String) As String
        'Remove the character C from the ends of the string S 
        Dim SS As String
        SS = S
        If Len(SS) > 0 Then
            Dim I As Integer
            I = InStr(SS, C)
            If I = 1 Then
                SS = Right(SS, Len(SS) - 1)
            End If
            If Len(SS) > 0 Then
                I = InStrRev(SS, C)
                If I = Len(SS) Then
                    SS = Left(SS, Len(SS) - 1)
                End If
            End If
        End If
        TrimEnds = SS
    End Function

    ''' <summary>
    ''' Parses a FITS DATE-OBS or DATE value, with or without its single quotes:
    ''' yyyy-mm-dd, yyyy-mm-ddThh:mm:ss[.sss] or the old dd/mm/yy. Returns False when S is no date.
    ''' </summary>
    Public Shared Function StrToDateTime(ByVal S As String, ByRef UT As Date) As Boolean
        Dim SS As String = TrimEnds(Trim(S), "'").Trim()
        Dim Formats() As String = {"yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "dd/MM/yy"}
        Return Date.TryParseExact(SS, Formats, Globalization.CultureInfo.InvariantCulture, _
                                  Globalization.DateTimeStyles.AdjustToUniversal Or Globalization.DateTimeStyles.AssumeUniversal, UT)
    End Function

End Class
