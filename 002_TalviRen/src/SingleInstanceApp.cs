/*
 * Keeps a single instance of an app by holding a named global mutex for as long as the RunApp
 * handler runs. A second Run with the same name finds the mutex taken and raises AppAlreadyRunning
 * instead. IsAppRunning reuses this check with no RunApp handler, and ShowOtherInstance brings
 * another process with the same name to the front through User32 calls.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading;
using System.Diagnostics;
using System.Collections.Generic;

namespace TalviRen
{
    public class SingleInstanceApp
    {
        [DllImport("User32")]
        private static extern int SetForegroundWindow(IntPtr hwnd);

        [DllImport("User32")]
        private static extern bool ShowWindow(IntPtr hwnd, int cmdshow);

        private const int SW_RESTORE = 9;

        public event Action AppAlreadyRunning;
        public event Action RunApp;
        public string MutexName { get; private set; }
        public string GlobalMutexName { get { return MakeGlobalMutexName(MutexName); } }

        public SingleInstanceApp(string mutexName)
        {
            this.MutexName = mutexName;
        }

        public void Run()
        {
            bool haveMutex = false;
            using (var mutex = new Mutex(false, GlobalMutexName))
            {
                try
                {
                    // A zero timeout tests the mutex without blocking. A mutex left abandoned by a
                    // process that ended while holding it still passes ownership here, so it
                    // counts as acquired.
                    try { haveMutex = mutex.WaitOne(0, false); }
                    catch (AbandonedMutexException) { Trace.WriteLine("Handled AbandonMutexException"); haveMutex = true; /* abandoned mutexes can be acquired */ }

                    if (haveMutex)
                    {
                        if (RunApp != null) RunApp();
                    }
                }
                finally { if (haveMutex) mutex.ReleaseMutex(); }
            }

            // This is raised only after the mutex has been disposed.
            if (!haveMutex)
            {
                if (AppAlreadyRunning != null) AppAlreadyRunning();
            }
        }

        private static string MakeGlobalMutexName(string mutexName)
        {
            // Doubled braces emit literal braces, so "abc" becomes Global\{abc}. The Global prefix
            // puts the name in the namespace shared by all sessions.
            return String.Format(@"Global\{{{0}}}", mutexName);
        }

        /// <summary>
        /// With no other holder, Run takes and releases the mutex at once, and the result is false.
        /// </summary>
        public static bool IsAppRunning(string mutexName)
        {
            bool isRunning = false;
            SingleInstanceApp instance = new SingleInstanceApp(mutexName);
            instance.AppAlreadyRunning += () => { isRunning = true; };
            instance.Run();
            return isRunning;
        }

        /// <summary>
        /// Check if this process is the only instance, then show the main window of the other process.
        /// </summary>
        public static bool ShowOtherInstance()
        {
            var candidates = new List<string>();
            Process myProcess = Process.GetCurrentProcess();
            string myProcName = myProcess.ProcessName;
            candidates.Add(myProcName);
            // Both forms of the name are searched: "App" yields "App" and "App.vshost".
            if (myProcName.EndsWith(".vshost"))
            {
                candidates.Add(myProcName.Replace(".vshost", ""));
            }
            else
            {
                candidates.Add(myProcName + ".vshost");
            }
            foreach (string procName in candidates)
            {
                Process[] processes = Process.GetProcessesByName(procName);
                foreach (Process otherProcess in processes)
                {
                    if (otherProcess.Id == myProcess.Id) continue; // this is our own process, ignore
                    var window = otherProcess.MainWindowHandle;
                    // The first other process found decides the result. A zero window handle ends
                    // the search with false, and no further processes are tried.
                    if (window == IntPtr.Zero) return false; // failed to get window, return false
                    ShowWindow(window, SW_RESTORE);
                    SetForegroundWindow(window);
                    return true;
                }
            }
            return false;
        }
    }
}
