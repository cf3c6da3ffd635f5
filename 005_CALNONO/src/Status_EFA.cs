/*
 * Holds the EFA driver's connection flags, temperature readings and per-axis encoder, goto and
 * command-timestamp state as shared static fields. Initialize resets the temperature slots and
 * should run before those readings are shown. Two-entry arrays hold one value per axis; elsewhere,
 * entry 0 is read for the focuser and entry 1 for the rotator.
 */
using System;

namespace CALNONO
{
    internal static partial class Status
    {
        internal static class EFADriver
        {
            internal static string VersionString = "";
            internal static bool IsConnected = false;
            internal static bool IsBusyConnecting = false;
            internal static bool IsBusyDisconnecting = false;
            /// <summary>
            /// Three temperature slots, paired by index with DateTimeArray below.
            /// </summary>
            internal static double[] CelsiusArray = new double[3];
            internal static System.DateTime[] DateTimeArray = new System.DateTime[3];
            internal static double[] PositionEncoder = new double[2];
            /// <summary>
            /// Each timestamp starts 10000 seconds in the past, so any age check treats it as stale
            /// until a real value is written.
            /// </summary>
            internal static System.DateTime[] PositionEncoder_DateTime = new System.DateTime[2] { System.DateTime.Now.AddSeconds(-10000), System.DateTime.Now.AddSeconds(-10000) };
            internal static double[] PositionEncoder_TwoSecondAgo = new double[2];
            /// <summary>
            /// Holds the next encoder position and time to be used as the two-second-ago reference,
            /// kept apart from PositionEncoder_TwoSecondAgo so the reference can be swapped in
            /// later.
            /// </summary>
            internal static double[] PositionEncoder_TwoSecondAgo_Next = new double[2];
            internal static System.DateTime[] PositionEncoder_TwoSecondAgo_Next_DateTime = new System.DateTime[2] { System.DateTime.Now.AddSeconds(-10000), System.DateTime.Now.AddSeconds(-10000) };
            internal static double[] EncoderTargetFinalGoto = new double[2];
            internal static bool[] IsMoving = new bool[2];
            internal static bool[] IsMovingGoto = new bool[2];
            internal static bool[] EncoderResetAcked = new bool[2];
            internal static bool[] GOTO_OVER = new bool[2];
            internal static bool FansAreOn = false;
            internal static System.DateTime[] DateTimeSuccessfullySentStopDetectOn = new System.DateTime[2] { System.DateTime.Now.AddSeconds(-10000), System.DateTime.Now.AddSeconds(-10000) };
            internal static System.DateTime[] DateTimeSuccessfullySent_TurnOffRangeLimitMax = new System.DateTime[2] { System.DateTime.Now.AddSeconds(-10000), System.DateTime.Now.AddSeconds(-10000) };
            internal static System.DateTime[] DateTimeSuccessfullySent_TurnOffRangeLimitMin = new System.DateTime[2] { System.DateTime.Now.AddSeconds(-10000), System.DateTime.Now.AddSeconds(-10000) };

            internal static void Initialize()
            {
                InitializeArrays();
            }

            /// <summary>
            /// Writes -273, a value below any real reading, into each temperature slot and stamps
            /// it with the current time. The loop is bounded by DateTimeArray.Length, so
            /// CelsiusArray must be at least as long; both hold three entries.
            /// </summary>
            private static void InitializeArrays()
            {
                for (int j = 0; j < DateTimeArray.Length; j++)
                {
                    CelsiusArray[j] = -273;
                    DateTimeArray[j] = System.DateTime.Now;
                }
            }
        }
    }
}
