/*
 * Converts between radians and sexagesimal text, D M S for angles and H M S for time, and screens
 * typed characters for text input. The parsers strip unit marks, split the string into up to three
 * fields and scale them into radians. The formatters share RadToDMS_or_HMS and differ only in
 * range folding, sign display, decimal places and left padding. System.Linq supplies the char
 * Contains used by FixDecimal.
 */
using System;
using System.Linq;
using System.Windows.Forms;

namespace CALNONO // Simple display formatting routines 
{
    static class utilDisplayNum
    {
        /// <summary>
        /// Turns marks into colons so Degs2Rads can split on them; for example, +12°30'36" becomes
        /// "12:30:36".
        /// </summary>
        internal static double ConvertDMS2Rad(string input)
        {
            String temp = input.Replace("+", "");
            temp = temp.Replace("°", ":");
            temp = temp.Replace("'", ":");
            temp = temp.Replace("\"", "");
            temp = temp.Trim();
            return Degs2Rads(temp);
        }

        /// <summary>
        /// Example: "5h30m15s" becomes "5:30:15" and is passed to Time2Rads.
        /// </summary>
        internal static double ConvertHMS2Rad(string input)
        {
            String temp = input.Replace("h", ":");
            temp = temp.Replace("m", ":");
            temp = temp.Replace("s", "");
            temp = temp.Trim();
            return Time2Rads(temp);
        }

        /// <summary>
        /// An empty string returns false; otherwise every character must pass IsNum.
        /// </summary>
        internal static bool StringIsNum(string s)
        {
            if (s.Length < 1)
                return false;
            for (int i = 0; i < s.Length; i++)
                if (IsNum(s[i]) == false)
                    return false;
            return true;
        }

        internal static bool StringIsDegs(string s)
        {
            if (s.Length < 1)
                return false;
            for (int i = 0; i < s.Length; i++)
                if (IsNumOrDelim(s[i]) == false)
                    return false;
            return true;
        }

        /// <summary>
        /// The '-' and '.' checks must come before the "&lt; '0'" test, because both characters sit
        /// below '0' and would otherwise be rejected. The result is digits, '-' and '.'.
        /// </summary>
        internal static bool IsNum(char c)
        {
            if (c > 0x39)
                return false;     // > '9'
            if (c == '-')
                return true;
            if (c == '.')
                return true;
            if (c < 0x30)
                return false;      // < '0' 
            return true;
        }

        /// <summary>
        /// Accepts digits, ':' and ';' (the range '0' to ';'), plus '-', '.' and space.
        /// </summary>
        internal static bool IsNumOrDelim(char c)
        {
            if (c > 0x3B)
                return false;     // > ';'
            if (c == '-')
                return true;
            if (c == '.')
                return true;
            if (c == ' ')
                return true;
            if (c < 0x30)
                return false;      // < '0' 
            return true;
        }

        /// <summary>
        /// Splits on space, comma, colon or semicolon into at most three fields, with anything past
        /// the second delimiter going to the third. Only the first field is screened by
        /// StringIsNum; a failing first field returns 0.
        /// </summary>
        internal static double Degs2Rads(string degs)
        {
            bool negative = false;
            char[] delimiterChars = { ' ', ',', ':', ';' };
            string[] words = null;

            words = degs.Split(delimiterChars, 3, StringSplitOptions.RemoveEmptyEntries);

            if (!StringIsNum(words[0]))
                return 0;

            double answer = Convert.ToDouble(words[0]);

            // The sign is read from the text, not the value, so "-0:30" still comes out negative:
            // Convert gives 0, but the leading '-' sets negative.
            if (words[0].StartsWith("-"))
            {
                answer = 0 - answer;
                negative = true;
            }

            if (words.GetLength(0) <= 1)
            {
                if (negative)
                    return (0 - answer) * Constants.pi / 180;
                else
                    return answer * Constants.pi / 180;
            }
            double min = Convert.ToDouble(words[1]);

            if (words.GetLength(0) <= 2)
            {
                answer = (answer + (min / 60)) * Constants.pi / 180;
                if (negative)
                    return (0 - answer);
                else
                    return answer;
            }
            double sec = Convert.ToDouble(words[2]);
            // Example: "12:30:36" gives 12 + 30/60 + 36/3600 = 12.51°, then × π/180.
            answer = (answer + (min / 60) + (sec / 3600)) * Constants.pi / 180;
            if (negative)
                answer = 0 - answer;

            return answer;
        }

        /// <summary>
        /// Same parsing as Degs2Rads, but the scale is hours: 12 h = π rad, so "6" returns π/2.
        /// </summary>
        internal static double Time2Rads(string time)
        {
            bool negative = false;
            char[] delimiterChars = { ' ', ',', ':', ';' };
            string[] words = null;

            words = time.Split(delimiterChars, 3, StringSplitOptions.RemoveEmptyEntries);

            if (!StringIsNum(words[0]))
                return 0;

            double answer = Convert.ToDouble(words[0]);

            if (words[0].StartsWith("-"))
            {
                answer = 0 - answer;
                negative = true;
            }

            if (words.GetLength(0) <= 1)
            {
                if (negative)
                    return (0 - answer) * Constants.pi / 12;
                else
                    return answer * Constants.pi / 12;
            }
            double min = Convert.ToDouble(words[1]);

            if (words.GetLength(0) <= 2)
            {
                answer = (answer + (min / 60)) * Constants.pi / 12;
                if (negative)
                    return (0 - answer);
                else
                    return answer;
            }
            double sec = Convert.ToDouble(words[2]);
            answer = (answer + (min / 60) + (sec / 3600)) * Constants.pi / 12;
            if (negative)
                answer = 0 - answer;

            return answer;
        }

        internal static string DegreeToDMS_PlusMinusNoLimits(double inDouble, bool dontShowArcseconds)
        {
            double inRadians = Constants.pi * inDouble / 180.0;
            return RadToDMS_PlusMinusNoLimits(inRadians, dontShowArcseconds);
        }


        internal static string FixedWidth_RadToDMS_PlusMinusNoLimits(double inDouble)
        {
            return FixedWidth(RadToDMS_PlusMinusNoLimits(inDouble), 13);
        }
        internal static string RadToDMS_PlusMinusNoLimits(double inDouble)
        {
            return RadToDMS_or_HMS(inDouble, 2, true, true);
        }

        internal static string FixedWidth_RadToDMS_PlusMinusNoLimits(double inDouble, bool dontShowArcseconds)
        {
            return FixedWidth(RadToDMS_PlusMinusNoLimits(inDouble, dontShowArcseconds), 13);
        }

        /// <summary>
        /// Cuts at the last space to drop the seconds field; "+57 17 44.81" becomes "+57 17".
        /// </summary>
        internal static string RadToDMS_PlusMinusNoLimits(double inDouble, bool dontShowArcseconds)
        {
            string value = RadToDMS_PlusMinusNoLimits(inDouble);
            if (dontShowArcseconds)
            {
                int index = value.LastIndexOf(" ");
                value = value.Substring(0, index);
            }
            return value;
        }

        /// <summary>
        /// The string is padded on the left to a total width; longer strings are never cut.
        /// </summary>
        internal static string FixedWidth(string inputString, int totalWidth)
        {
            while (inputString.Length < totalWidth)
            {
                inputString = " " + inputString;
            }
            return inputString;
        }

        internal static string FixedWidth_RadToDMS_0to360(double inDouble)
        {
            return FixedWidth(RadToDMS_0to360(inDouble), 12);
        }
        /// <summary>
        /// Folds the angle into [0, 2π] by whole turns before formatting. Because the upper test is
        /// strict, exactly 2π is left as it is.
        /// </summary>
        internal static string RadToDMS_0to360(double inDouble)
        {
            while (inDouble < 0)
                inDouble = inDouble + Constants.twoPi;
            while (inDouble > Constants.twoPi)
                inDouble = inDouble - Constants.twoPi;
            return RadToDMS_PlusMinusNoLimits(inDouble);
        }
        /// <summary>
        /// Shows RA as a signed offset within ±12 h. Angles above π become 2π − angle with a '-'
        /// sign, so 23 h prints as -1 h. Negative inputs print as their magnitude with '-'.
        /// </summary>
        internal static string FixedWidth_RadToHMS_PlusMinus12hours(double inDouble, int requiredDecimalPlaces)
        {
            String theSign = "+";
            if (inDouble > Constants.pi)
            {
                theSign = "-";
                inDouble = Constants.twoPi - inDouble;
            }
            if (inDouble < 0)
            {
                theSign = "-";
                inDouble = -1.0 * inDouble;
            }
            string hourString = theSign + RadToHMS(inDouble, requiredDecimalPlaces);
            hourString = FixedWidth(hourString, 13);
            return hourString;
        }
        internal static string FixedWidth_RadToHMS(double inDouble, int requiredDecimalPlaces)
        {
            return FixedWidth(RadToHMS(inDouble, requiredDecimalPlaces), 13);
        }
        internal static string RadToHMS(double inDouble, int requiredDecimalPlaces)
        {
            return RadToDMS_or_HMS(inDouble, requiredDecimalPlaces, false, false);
        }

        internal static string FixedWidth_RadToDMS_PlusMinus90(double inDouble)
        {
            return FixedWidth(RadToDMS_PlusMinus90(inDouble), 13);
        }
        internal static string RadToDMS_PlusMinus90(double inDouble)
        {
            return RadToDMS_or_HMS(inDouble, 2, true, true);
        }

        /// <summary>
        /// Scales radians so that π becomes 12 (hours) or 180 (degrees), then peels off whole units
        /// and minutes and leaves seconds. The sign is handled separately on the magnitude.
        /// Example: 1 rad as DMS is 57.29578°, giving d = 57, m = 17 and s = 44.806, which prints
        /// "+57 17 44.81".
        /// </summary>
        internal static string RadToDMS_or_HMS(double inDouble, int requiredDecimalPlaces, bool isDMS, bool showPlusSignIfPositive)
        {
            double maxValue = 12.0;
            if (isDMS)
                maxValue = 180.0;
            double d = 0.0;
            double m = 0.0;
            double s = 0.0;
            bool negative = false;
            if (inDouble < 0)
            {
                inDouble = -1 * inDouble;
                negative = true;
            }
            inDouble = maxValue / Constants.pi * inDouble;
            d = Math.Floor(inDouble);
            inDouble = Math.Abs(inDouble - d) * 60.0;
            m = Math.Floor(inDouble);
            s = (inDouble - m) * 60.0;
            // round to nearest  0.01 arcsec, or to the places shown when fewer, so that a carry
            // to 60 is caught below
            s = Math.Round(s, Math.Min(2, requiredDecimalPlaces));

            // Rounding can turn 59.996 s into 60.00, so the carry moves into minutes and then, if
            // needed, into degrees or hours.
            if (s >= 60.0)
            {
                s = 0.0;
                m += 1;
            }

            if (m >= 60.0)
            {
                m = 0.0;
                d += 1;
            }

            String value = "";
            if (negative)
                value += "-";
            else if (showPlusSignIfPositive)
                value += "+";

            // Builds "00" followed by requiredDecimalPlaces zeros after a point; for example 3
            // gives "00.000". The whole-unit field is not padded.
            string formatString = "00";
            for (int i = 0; i < requiredDecimalPlaces; i++)
            {
                if (i == 0)
                    formatString += ".";
                formatString += "0";
            }


            value += d.ToString() + " " + m.ToString("00") + " " + s.ToString(formatString);

            return value;
        }


        /// <summary>
        /// Builds "0" for zero places and "0.00" for two.
        /// </summary>
        internal static string GetStringFormat(int decimalPlaces)
        {
            string formatString = "0";
            for (int i = 0; i < decimalPlaces; i++)
            {
                if (i == 0)
                    formatString += ".0";
                else
                    formatString += "0";
            }
            return formatString;
        }

        /// <summary>
        /// Keeps backspace, space and ASCII letters; any other character is replaced by '\r'.
        /// </summary>
        internal static char FixLetters(char c)
        {
            if ((c == 0x08) || (c == 0x20) || ((c >= 0x61) && (c <= 0x7a)) || ((c >= 0x41) && (c <= 0x5a)))
                return c;
            else
                return '\r';
        }

        /// <summary>
        /// Like FixLetters but allows digits instead of space.
        /// </summary>
        internal static char FixLettersNumbers(char c)
        {
            if ((c == 0x08) || ((c >= 0x61) && (c <= 0x7a)) || ((c >= 0x41) && (c <= 0x5a)) || ((c >= 0x30) && (c <= 0x39)))
                return c;
            else
                return '\r';
        }

        /// <summary>
        /// Allows backspace, '.' and digits. A '.' is also replaced when the existing text dec
        /// already contains one, so at most one decimal point gets through.
        /// </summary>
        internal static char FixDecimal(string dec, char c)
        {
            char result = c;
            if ((c == 0x08) || (c == 0x2E) || (c == 0x30) || (c == 0x31) || (c == 0x32) || (c == 0x33) || (c == 0x34) || (c == 0x35) || (c == 0x36) || (c == 0x37) || (c == 0x38) || (c == 0x39))
            {
            }
            else
            {
                result = '\r';
            }
            if ((c == 0x2E) && dec.Contains('.'))
            {
                result = '\r';
            }
            return result;
        }
    }
}
