using System;
using System.Globalization;
using System.Text;

namespace TalviRen {
    /// <summary>
    /// Numbers in files and on the wire are written and read in the invariant culture, whatever the
    /// machine's regional settings. The strict pair refuses what is not a finite number.
    /// </summary>
    public static class StringUtil {
        public static string FormatDoubleStrict(double value, string format = null) {
            if (double.IsNaN(value) || double.IsInfinity(value))
                throw new ArgumentException("Not a finite number: " + value.ToString(CultureInfo.InvariantCulture));
            return value.ToStringInvariant(format);
        }

        public static double ParseDoubleStrict(this string text) {
            if (text == null)
                throw new ArgumentNullException("text");
            double value = double.Parse(text.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture);
            if (double.IsNaN(value) || double.IsInfinity(value))
                throw new FormatException("Not a finite number: " + text);
            return value;
        }

        public static string ToStringInvariant(this double value, string format = null) {
            return value.ToString(format ?? "R", CultureInfo.InvariantCulture);
        }

        /// <summary>Bytes as two-digit upper-case hex, separated by spaces.</summary>
        public static string ToHexString(byte[] bytes) {
            var sb = new StringBuilder(bytes.Length * 3);
            foreach (byte b in bytes) {
                if (sb.Length > 0)
                    sb.Append(' ');
                sb.Append(b.ToString("X2", CultureInfo.InvariantCulture));
            }
            return sb.ToString();
        }
    }
}
