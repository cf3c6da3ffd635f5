/*
 * Small process helpers: finding running processes by name, launching an executable after checking
 * that it exists, and telling bitness from the pointer size.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace TalviRen {
    internal class ProcessUtils {

        public static bool IsProcessRunning(string processName) {
            return Process.GetProcessesByName(processName).Length > 0;
        }

        /// <summary>
        /// Disposing the Process only frees its handle, and the started program keeps running. A
        /// missing file raises ArgumentException.
        /// </summary>
        public static void StartProgram(string pathToExe) {
            if (File.Exists(pathToExe)) {
                using (var p = new Process()) {
                    p.StartInfo.FileName = pathToExe;
                    p.Start();
                }
            }
            else {
                throw new ArgumentException("Executable file not found: " + pathToExe);
            }
        }

        public static bool Is32BitProcess {
            get { return IntPtr.Size == 4; }
        }

        public static bool Is64BitProcess {
            get { return IntPtr.Size == 8; }
        }
    }
}
