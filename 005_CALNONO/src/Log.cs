using System.IO;

namespace CALNONO
{
    /// <summary>
    /// Rolling buffer of the last 50 timestamped lines. WriteString may run on any thread;
    /// ServiceString drains new lines and optionally appends them to the log file.
    /// </summary>
    internal static class Log
    {
        private static int stringArrayLength = 50;
        /// <summary>
        /// Both indices start at the last slot, so the buffer reads as empty and the first write
        /// lands in slot 0.
        /// </summary>
        private static int indexServiced = stringArrayLength - 1;
        private static int indexWritten = stringArrayLength - 1;
        internal static int IndexServiced
        {
            get { return indexServiced; }
        }
        private static string[] stringArray = new string[stringArrayLength];
        private static object _writeStringLocker = new object();
        internal static void WriteString(string theString)
        {
            lock (_writeStringLocker)
            {
                // add time stamp
                theString = FileUtilities.getLocalTimeStringWithMillseconds() + ", " + theString;

                // update index
                indexWritten++;
                // Wraps to slot 0. If more than 50 lines arrive between two ServiceString calls,
                // the oldest unserviced ones are overwritten.
                if (indexWritten >= stringArray.Length)
                    indexWritten = 0;

                // save string
                stringArray[indexWritten] = theString;
            }
        }
        /// <summary>
        /// Returns every line written since the previous call, newest first, and appends that text
        /// to Config.Log.FileName when file logging is on.
        /// </summary>
        internal static string ServiceString()
        {

            string result = "";

            // write the log file
            // The string array is sometimes written from a different thread, so the lines are
            // taken under the writer's lock.
            lock (_writeStringLocker)
            {
                int stopIndex = indexWritten;
                int startIndex = indexServiced;

                int index = stopIndex;
                // Walks backwards from the newest entry down to, but not including, the last serviced
                // one. Example: serviced 3, written 6 gives lines 6, 5, 4.
                while (index != startIndex)
                {
                    result += stringArray[index] + "\r\n";
                    index--;
                    if (index < 0)
                        index = stringArrayLength - 1;
                }
                // Marks everything up to the snapshot as handled, so the next call starts after it.
                indexServiced = stopIndex;
            }

            // write if there's anything to write, and the Log is writing to the FileName
            if (result != "" && Config.Log.IsWritingToFile)
            {
                // File errors are ignored; the lines are still returned to the caller and are not
                // retried.
                try
                {
                    FileUtilities.parseDirectoryAndCreateIfNotExisting(Config.Log.FileName);
                    FileInfo logFileInfo = new FileInfo(Config.Log.FileName);
                    using (StreamWriter sw = logFileInfo.AppendText())
                    {
                        sw.WriteLine(result);
                    }
                }
                catch { /* do nothing */ }
            }

            // return the string
            return result;
        }
    }
}
