namespace CALNONO
{
    internal static partial class Status
    {
        /// <summary>
        /// These fields are initialised with the ID and label also used by the rotator; status text
        /// is overwritten on the first status update.
        /// </summary>
        internal static class Fans
        {
            internal static int DriverID = 150;
            internal static int ID = 20;
            internal static string StringStatus = "Rotator";
            internal static System.Drawing.Color ColorStatus = System.Drawing.Color.FromArgb(128, 128, 128);
            internal static bool IsOn = false;
            internal static bool IgnoreConfig_SetFansOff = false;
            internal static bool IgnoreConfig_SetFansOff_ForDisconnect = false;
        }
    }
}
