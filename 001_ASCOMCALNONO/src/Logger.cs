/*
 * Appends timestamped, formatted lines to a text file for each instance under the user's documents
 * folder, filtered by a LoggerLevel threshold. Each level method writes only when the threshold is
 * at or below its own level; WriteLine serializes writes with a lock and creates the folder on
 * first use.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace ASCOM.CALNONO
{
    class Logger
    {
        private object _locker = new object();

        private string _logFilePath;

        public Logger()
        {
            string myDocuments = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            string folderName = Path.Combine(myDocuments, "ZenbeTro Instruments");
            folderName = Path.Combine(folderName, "CALNONO");
            folderName = Path.Combine(folderName, "Log");
            folderName = Path.Combine(folderName, "ASCOM Logs");

            // The start time, process name and hash code are joined into the name so that
            // instances from different processes, or created at different times, write to separate
            // files.
            string fileName = string.Format("ASCOM Focuser Log {0} ({1}) {2}.txt", DateTime.Now.ToString("yyyy-MM-dd HH_mm_ss"), Process.GetCurrentProcess().ProcessName, this.GetHashCode());

            _logFilePath = Path.Combine(folderName, fileName);

            // Errors only, until the owner raises or lowers the threshold.
            this.LoggerLevel = LoggerLevel.Error;
        }

        public LoggerLevel LoggerLevel { get; set; }

        public void Error(string message, params object[] args)
        {
            // A message is written only when the threshold is at or below this method's level; the
            // other level methods use the same rule.
            if (this.LoggerLevel <= LoggerLevel.Error)
            {
                WriteLine(message, args);
            }
        }

        public void Warning(string message, params object[] args)
        {
            if (this.LoggerLevel <= LoggerLevel.Warning)
            {
                WriteLine(message, args);
            }
        }

        public void Info(string message, params object[] args)
        {
            if (this.LoggerLevel <= LoggerLevel.Info)
            {
                WriteLine(message, args);
            }
        }

        public void Debug(string message, params object[] args)
        {
            if (this.LoggerLevel <= LoggerLevel.Debug)
            {
                WriteLine(message, args);
            }
        }

        public void Trace(string message, params object[] args)
        {
            if (this.LoggerLevel <= LoggerLevel.Trace)
            {
                WriteLine(message, args);
            }
        }

        private void WriteLine(string message, params object[] args)
        {
            // The lock keeps lines from different threads from being interleaved in the file.
            lock (_locker)
            {
                try
                {
                    string now = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff  ");
                    // If the braces in a message do not match its args, string.Format throws, and
                    // the catch below drops that line.
                    string messageLine = now + string.Format(message, args) + Environment.NewLine;
                    string directoryName = Path.GetDirectoryName(_logFilePath);
                    // The folder is created on first write, so no directory exists until something
                    // is logged.
                    if (!Directory.Exists(directoryName))
                    {
                        Directory.CreateDirectory(directoryName);
                    }

                    // Opens, appends and closes the file for each line, so nothing stays buffered
                    // if the process ends.
                    File.AppendAllText(_logFilePath, messageLine);
                }
                catch { } // Ignore all errors
            }
        }
    }
}
