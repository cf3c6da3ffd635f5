/*
 * Holds the fans' display text and colour, their on state and flags for skipping the configured
 * fans-off step, tied to the EFA driver address; Service_UpdateStatusStringAndColor rewrites the
 * text and colour.
 */
namespace CALNONO
{
    internal static partial class Status
    {
        internal static class Fans
        {
            internal static int DriverID = (int)enumAddress.EFA;
            internal static int ID = (int)enumAddress.Fans;
            internal static string StringStatus = "Fans";
            internal static System.Drawing.Color ColorStatus = System.Drawing.Color.FromArgb(128, 128, 128);
            internal static bool IsOn = false;
            internal static bool IgnoreConfig_SetFansOff = false;
            internal static bool IgnoreConfig_SetFansOff_ForDisconnect = false;
        }
    }
}
