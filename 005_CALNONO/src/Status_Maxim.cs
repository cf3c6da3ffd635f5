/*
 * Tracks the camera session's connect, image-ready, waiting and saved flags, plus a stored readout
 * mode and the list of available modes.
 */
namespace CALNONO
{
    internal static partial class Status
    {
        internal static class Maxim
        {
            internal static bool IsConnected = false;
            internal static bool TryingToConnect = false;
            internal static bool ImageReady = false;
            internal static bool IsWaitingOnImage = false;
            internal static bool ImageSaved = false;


            /// <summary>
            /// Starts at -1 until a mode is recorded.
            /// </summary>
            internal static short OriginalReadoutMode = -1;
            internal static object[] ReadoutModes = null;

            /// <summary>
            /// Clears the five session flags only; OriginalReadoutMode and ReadoutModes keep their
            /// values across a reset.
            /// </summary>
            internal static void ResetStatus()
            {
                IsConnected = false;
                TryingToConnect = false;
                ImageReady = false;
                IsWaitingOnImage = false;
                ImageSaved = false;
            }
        }
    }
}
