using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;

namespace TalviRen {
    /// <summary>
    /// Appends timestamped lines to one file, creating its folder, while the enabled checker (if
    /// one is set) says so. A log that cannot be written is skipped rather than stopping the caller.
    /// </summary>
    public class SimpleLogger {
        private readonly string _path;
        private readonly object _locker = new object();
        private readonly Dictionary<string, DateTime> _lastWriteById = new Dictionary<string, DateTime>();
        private Func<bool> _isEnabled = () => true;

        public SimpleLogger(string path) {
            _path = path;
        }

        public void SetLogEnabledChecker(Func<bool> isEnabled) {
            _isEnabled = isEnabled;
        }

        public void Write(string line, params object[] args) {
            if (!_isEnabled())
                return;
            if (args != null && args.Length > 0)
                line = string.Format(CultureInfo.InvariantCulture, line, args);
            lock (_locker) {
                try {
                    Directory.CreateDirectory(Path.GetDirectoryName(_path));
                    File.AppendAllText(_path, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture) + " " + line + Environment.NewLine);
                }
                catch (IOException) {
                }
                catch (UnauthorizedAccessException) {
                }
            }
        }

        /// <summary>Writes the line only if the last line with this id is at least minIntervalMsec old.</summary>
        public void WriteRateLimited(string logEntryId, int minIntervalMsec, string line) {
            if (!_isEnabled())
                return;
            DateTime now = DateTime.UtcNow;
            lock (_locker) {
                DateTime last;
                if (_lastWriteById.TryGetValue(logEntryId, out last) && (now - last).TotalMilliseconds < minIntervalMsec)
                    return;
                _lastWriteById[logEntryId] = now;
            }
            Write(line);
        }
    }
}
