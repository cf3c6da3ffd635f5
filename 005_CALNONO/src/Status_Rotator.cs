/*
 * Holds the rotator's position, target and field angles in degrees, motion and derotation flags
 * and display text and colour. Derived properties combine pending requests and derotation flags to
 * say whether a goto is underway or the derotator is still settling.
 */
using System;

namespace CALNONO
{
    internal static partial class Status
    {
        internal static class Rotator
        {
            internal static int DriverID = 0;
            internal static int ID = (int)enumAddress.Rotator;
            internal static string StringStatus = "Rotator";
            internal static System.Drawing.Color ColorStatus = System.Drawing.Color.FromArgb(128, 128, 128);
            internal static DateTime LastPositionUpdate = DateTime.MinValue;
            internal static double PositionDegree = 0;
            internal static DateTime LastFieldAngleUpdate = DateTime.MinValue;
            internal static double TelescopeFieldAngleDegree = 0;
            internal static double EffectiveFieldAngleDegree = 0;
            /// <summary>
            /// Backing field for TargetFieldAngleDegree so that every change passes through the
            /// logging setter.
            /// </summary>
            private static double _targetFieldAngleDegree = 0;

            internal static double TargetFieldAngleDegree
            {
                get
                {
                    return _targetFieldAngleDegree;
                }
                // Logs every assignment, even one that repeats the current value, with four
                // decimals, before storing it.
                set
                {
                    Log.WriteString(string.Format("New target field angle: {0:0.0000} degrees", value));
                    _targetFieldAngleDegree = value;
                }
            }
            internal static double TargetDegree = 0;
            internal static double RateMeasuredDegreePerSec = 0;
            internal static bool ManualMoveActive = false;
            internal static bool IsMoving = false;
            internal static bool IsMovingGoto = false;
            internal static bool IsDerotating = false;
            internal static bool IsDerotationOnTarget = false;
            internal static bool SitechAltAzDeRotateActive = false;
            internal static double SitechAltAzDeRotateRate_ArcsecPerSec = 0.0;

            /// <summary>
            /// Stays null until a derotation error is recorded.
            /// </summary>
            internal static string DerotationMountLastError = null;

            internal static string DerotationMountStatus = "";

            /// <summary>
            /// True if a new target is requested, the rotator reports a goto, or the EFA goto flag
            /// for entry 1 is set, so a request counts before motion begins.
            /// </summary>
            internal static bool IsGotoStartedOrInProgress
            {
                get
                {
                    if
                    (
                        Request.Rotator.NewTarget_Flag
                        || IsMovingGoto
                        || Request.EFADriver.NewGoto_Flag[1]
                    )
                        return true;
                    else
                        return false;
                }
            }

            /// <summary>
            /// True only while derotation is on but not yet on target;
            /// Service_UpdateStatusStringAndColor shows this as Settling.
            /// </summary>
            internal static bool IsWaitingForDerotatorToSettle
            {
                get
                {
                    return IsDerotating && !IsDerotationOnTarget;
                }
            }
        }
    }
}
