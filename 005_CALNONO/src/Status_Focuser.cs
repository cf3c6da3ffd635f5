/*
 * Holds the focuser's position, target, measured rate and motion flags in microns, plus its
 * display text and colour. IsGotoStartedOrInProgress combines these with pending requests, so a
 * goto counts as active before motion is reported.
 */
using System;

namespace CALNONO
{
    internal static partial class Status
    {
        internal static class Focuser
        {
            internal static int DriverID = 0;
            internal static int ID = (int)enumAddress.Focuser;
            internal static string StringStatus = "Focuser";
            internal static System.Drawing.Color ColorStatus = System.Drawing.Color.FromArgb(128, 128, 128);
            /// <summary>
            /// Position and target both start at 10000 microns, so the focuser is not seen as off
            /// target before the first reading.
            /// </summary>
            internal static double PositionMicron = 10000;
            internal static DateTime LastPositionUpdate = DateTime.MinValue;
            internal static double TargetMicron = 10000;
            internal static double RateMeasuredMicronPerSec = 0;
            internal static bool ManualMoveActive = false;
            internal static bool IsMoving = false;
            internal static bool IsMovingGoto = false;
            internal static bool AscomIsConnected = false;

            /// <summary>
            /// True if a new target is requested, the focuser reports a goto, or the EFA goto flag
            /// for entry 0 is set; any one is enough, so a queued request counts before movement
            /// starts.
            /// </summary>
            internal static bool IsGotoStartedOrInProgress
            {
                get
                {
                    if
                    (
                        Request.Focuser.NewTarget_Flag
                        || IsMovingGoto
                        || Request.EFADriver.NewGoto_Flag[0]
                    )
                        return true;
                    else
                        return false;
                }
            }
        }
    }
}
