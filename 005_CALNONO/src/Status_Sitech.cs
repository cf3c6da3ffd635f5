/*
 * Holds raw values read from the Sitech controller: connection and last read and write times,
 * clock values at connect and now, a digital input byte and per-axis encoder counts, home mask,
 * hand pad, rate and blinky flags, with reset requests for each axis's blinky flag.
 */
using System;

namespace CALNONO
{
    internal static partial class Status
    {
        internal static class SitechDriver
        {
            internal static bool IsConnected = false;

            /// <summary>
            /// Both times start 10000 seconds in the past, so reads and writes look stale until the
            /// first real exchange.
            /// </summary>
            internal static DateTime DateTimeLastRead = DateTime.Now.AddSeconds(-10000);
            internal static DateTime DateTimeLastWrite = DateTime.Now.AddSeconds(-10000);

            internal static bool RequestBlinkyResetPhi = false;
            internal static bool RequestBlinkyResetTheta = false;

            /// <summary>
            /// These at-connect values are baselines against which the later clock readings can be
            /// measured.
            /// </summary>
            internal static DateTime PcDateTimeAtConnect;
            internal static double PcSecondsAtConnect = 0;
            internal static DateTime PcDateTime;
            internal static double PcSecondClock;
            internal static double MillisecondClock;
            internal static double MillisecondClockAtConnect = 0;
            internal static byte DigInput = 0;

            /// <summary>
            /// Phi and Theta have the same fields, one set per axis.
            /// </summary>
            internal static class Phi
            {
                internal static double EncCountsMotor;
                internal static double EncCountsAxis;
                internal static bool HomeMask;
                internal static bool HandPadButtonActive;
                internal static double RateSetCountsPerSec;
                internal static bool Blinky;
            }

            internal static class Theta
            {
                internal static double EncCountsMotor;
                internal static double EncCountsAxis;
                internal static bool HomeMask;
                internal static bool HandPadButtonActive;
                internal static double RateSetCountsPerSec;
                internal static bool Blinky;
            }
        }
    }
}
