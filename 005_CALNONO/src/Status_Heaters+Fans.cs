/*
 * Holds the DeltaT heater driver's connection flags, two output states and duty cycles, and three
 * temperature slots with their times. Initialize resets the temperature slots to a placeholder.
 */
using System;
namespace CALNONO
{
    internal static partial class Status
    {
        internal static class DeltaTHeaterDriver
        {
            internal static string VersionString = "";
            internal static bool IsBusyConnecting = false;
            internal static bool IsConnected = false;
            internal static bool IsBusyDisconnecting = false;
            internal static bool IgnoreConfig_SetHeatersOff_ForDisconnect = false;
            internal static bool[] OutputIsOn = new bool[2];
            internal static double[] DutyCyclePercent = new double[2];
            internal static double[] CelciusArray = new double[3];
            internal static System.DateTime[] DateTimeArray = new System.DateTime[3];

            internal static void Initialize()
            {
                InitializeArrays();
            }

            /// <summary>
            /// Puts -273, below any real reading, in each of the three slots and stamps each with
            /// the current time; the loop follows DateTimeArray.Length, so CelciusArray must be at
            /// least that long.
            /// </summary>
            private static void InitializeArrays()
            {
                for (int j = 0; j < DateTimeArray.Length; j++)
                {
                    CelciusArray[j] = -273;
                    DateTimeArray[j] = System.DateTime.Now;
                }
            }
        }
    }
}
