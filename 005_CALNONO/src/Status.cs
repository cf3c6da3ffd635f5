/*
 * Keeps process-wide status for server servicing, the program's version text and the interface
 * update loop as static fields of the partial Status class, which other code reads and writes
 * directly.
 */
using System;

namespace CALNONO
{
    internal static partial class Status
    {

        internal static class Server
        {
            /// <summary>
            /// Starting 10000 seconds in the past makes the server read as long unserviced until a
            /// real service time is stored.
            /// </summary>
            internal static DateTime DateTimeLastServiced = DateTime.Now.AddSeconds(-10000);
        }

        internal static class Calnono
        {
            internal static string VersionString = "";
        }

        internal static class Interface
        {
            internal static DateTime DateTimeLastUpdateLoopCompleted = DateTime.Now.AddSeconds(-10000);
            internal static double secondRequiredForUpdateLoop = 0;
            internal static bool BusyShuttingDown = false;
        }

    }
}
