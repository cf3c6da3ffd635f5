/*
 * Holds per-heater state for two heaters, indexed 0 and 1, each reached through the DeltaT heater
 * driver address: display text, colour, power and duty cycle. The display text and colour are
 * overwritten by Service_UpdateStatusStringAndColor.
 */
namespace CALNONO
{
    internal static partial class Status
    {
        internal static class Heater
        {
            internal static int DriverID = (int)enumAddress.DeltaTHeaterDriver;
            internal static int[] ID = new int[2] { (int)enumAddress.Heater0, (int)enumAddress.Heater1 };
            internal static string[] StringStatus = new string[2] { "Prim Heat", "Sec Heat" };
            internal static System.Drawing.Color[] ColorStatus = new System.Drawing.Color[2] { System.Drawing.Color.FromArgb(128, 128, 128), System.Drawing.Color.FromArgb(128, 128, 128) };
            internal static bool[] PowerIsOn = new bool[2];
            /// <summary>
            /// Duty cycle starts at 100 percent for both heaters until a real value is stored.
            /// </summary>
            internal static double[] DutyCyclePercent = new double[2] { 100, 100 };
            internal static bool[] IgnoreConfig_SetHeaterOff = new bool[2];
        }
    }
}
