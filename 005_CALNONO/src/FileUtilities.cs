/*
 * Builds the folder and file paths the program uses under the user's Documents folder, Program
 * Files and the executable's directory. It also formats the current local or UTC date and time as
 * strings, reads a plate-solve result file, and creates a file's parent folder when it is missing.
 * Every path property recomputes its value on each read, chaining from MyDocuments down through
 * the ZenbeTro Instruments and CALNONO folders. The observing folders for today embed
 * getCurrentDateString, so their value changes once the local date rolls over. None of the
 * properties creates a folder; parseDirectoryAndCreateIfNotExisting does that for a given file
 * path.
 */
using System;
using System.IO;
using System.Windows.Forms;

using TalviRen;

namespace CALNONO
{
    static class FileUtilities
    {

        internal static string MyDocuments
        {
            get { return Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments); }
        }

        internal static string DocumentsZenbeTroInstruments
        {
            get { return Path.Combine(MyDocuments, "ZenbeTro Instruments"); }
        }

        internal static string DocumentsCalnono
        {
            get { return Path.Combine(DocumentsZenbeTroInstruments, "CALNONO"); }
        }

        internal static string DocumentsMount
        {
            get { return Path.Combine(DocumentsCalnono, "Mount"); }
        }

        internal static string DocumentsPlateSolve
        {
            get { return Path.Combine(DocumentsCalnono, "PlateSolve"); }
        }

        internal static string DocumentsConfig
        {
            get { return Path.Combine(DocumentsCalnono, "Config"); }
        }

        internal static string DocumentsM3
        {
            get { return Path.Combine(DocumentsCalnono, "M3"); }
        }

        internal static string DocumentsScripts
        {
            get { return Path.Combine(DocumentsCalnono, "Scripts"); }
        }

        internal static string DocumentsCalnonoLogs
        {
            get { return Path.Combine(DocumentsCalnono, "Log"); }
        }

        internal static string DocumentsScriptsAutoFocus
        {
            get { return Path.Combine(DocumentsScripts, "pw_autofocus.js"); }
        }

        internal static string DocumentsSavedPositionsMount
        {
            get { return Path.Combine(DocumentsMount, "MountPosition.csv"); }
        }

        internal static string DocumentsObservingDefault
        {
            get { return PathUtil.CombinePaths(DocumentsZenbeTroInstruments, "Images", "Default"); }
        }

        internal static string DocumentsObservingDefaultImages
        {
            get { return PathUtil.CombinePaths(DocumentsZenbeTroInstruments, "Images", "Default", "Images"); }
        }

        /// <summary>
        /// The Logs folder sits beside Default under Images, not inside Default as the two
        /// properties above do.
        /// </summary>
        internal static string DocumentsObservingDefaultLogs
        {
            get { return PathUtil.CombinePaths(DocumentsZenbeTroInstruments, "Images", "Logs"); }
        }

        internal static string DocumentsObservingToday
        {
            // The folder name is the local date as year, two-digit month and two-digit day with no
            // separators. For example, year 2031, month 4 and day 7 give Images\20310407.
            get { return PathUtil.CombinePaths(DocumentsZenbeTroInstruments, "Images", getCurrentDateString() ); }
        }

        internal static string DocumentsObservingTodayFocusImages
        {
            get { return Path.Combine(DocumentsObservingToday, "Focus"); }
        }

        internal static string DocumentsObservingTodayImages
        {
            get { return Path.Combine(DocumentsObservingToday, "Images"); }
        }
  

        internal static string ProgramFiles
        {
            get { return Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles); }
        }

        internal static string ProgramFilesCalnono
        {
            get { return PathUtil.CombinePaths(ProgramFiles, "ZenbeTro Instruments", "CALNONO"); }
        }

        internal static string PdfHelpFile
        {
            // This resolves against the running executable's directory through
            // Paths.CurrentExecutableDir, not against ProgramFilesCalnono. The help file is found
            // wherever the program actually runs from.
            get { return Path.Combine(Paths.CurrentExecutableDir, "CALNONO_Help.pdf"); }
        }


        internal static string VersionInfoFile
        {
            get { return Path.Combine(Paths.CurrentExecutableDir, "CHANGELOG.txt"); }
        }


        #region Time Related Functions

        /// <summary>
        /// This gives local 24-hour time with zero padding. For example, 9:05:03 plus 7 ms becomes
        /// 09:05:03.007; getLocalTimeStringWithMillseconds produces the same format.
        /// </summary>
        internal static string getCurrentTimeString_withMilliseconds()
        {
            DateTime localTime = System.DateTime.Now;
            string theTime = localTime.Hour.ToString("00") + ":" +
                             localTime.Minute.ToString("00") + ":" +
                             localTime.Second.ToString("00") + "." +
                             localTime.Millisecond.ToString("000");
            return theTime;
        }
        /// <summary>
        /// The fields have no separators, so 9:05:03 becomes 090503. Each of these helpers reads
        /// the clock separately, so combining results from two calls can straddle a second or
        /// midnight.
        /// </summary>
        internal static string getCurrentTimeString()
        {
            DateTime localTime = System.DateTime.Now;
            string theTime = localTime.Hour.ToString("00") +
                             localTime.Minute.ToString("00") +
                             localTime.Second.ToString("00");
            return theTime;
        }
        internal static string getCurrentDateString()
        {
            DateTime localTime = System.DateTime.Now;
            // The year is not padded, while month and day are padded to two digits.
            string theDate = localTime.Year.ToString() +
                             localTime.Month.ToString("00") +
                             localTime.Day.ToString("00");
            return theDate;
        }
        internal static string getCurrentTimeStringFormated()
        {
            DateTime localTime = System.DateTime.Now;
            string theTime = localTime.Hour.ToString("00") + ":" +
                             localTime.Minute.ToString("00") + ":" +
                             localTime.Second.ToString("00");
            return theTime;
        }

        internal static string getLocalTimeStringWithMillseconds()
        {
            DateTime localTime = System.DateTime.Now;
            string theTime = localTime.Hour.ToString("00") + ":" +
                             localTime.Minute.ToString("00") + ":" +
                             localTime.Second.ToString("00") + "." +
                             localTime.Millisecond.ToString("000");
            return theTime;
        } 
        internal static string getCurrentUTimeStringFormated()
        {
            // This reads UtcNow, so unlike its neighbours the result is UTC and not local time.
            DateTime localTime = System.DateTime.UtcNow;
            string theTime = localTime.Hour.ToString("00") + ":" +
                             localTime.Minute.ToString("00") + ":" +
                             localTime.Second.ToString("00");
            return theTime;
        }
        internal static string getCurrentDateStringFormated()
        {
            DateTime localTime = System.DateTime.Now;
            string theDate = localTime.Year.ToString() + "-" +
                             localTime.Month.ToString("00") + "-" +
                             localTime.Day.ToString("00");
            return theDate;
        }
        #endregion

        #region File Related Subroutines
        /// <summary>
        /// Returns true only when the file exists, its last line equals the marker text ignoring
        /// case, and nothing in the try block throws. An empty file makes the last-line index
        /// throw, which is caught and gives false.
        /// </summary>
        internal static bool readPlateSolve_APM_File(string fileName, ref double RaSolved, ref double DecSolved)
        {
            if (File.Exists(fileName))
            {
                try
                {
                    string[] lines = System.IO.File.ReadAllLines(fileName);
                    string theString = "";
                    string newString1 = "";
                    if (lines[lines.Length - 1].ToUpper() != "VALID PLATE SOLUTION")
                    {
                        return false;
                    }
                    // NOW SEE IF THE PLATE SOLUTION IS THERE.
                    theString = lines[0];
                    // The first line is read as comma-separated fields: the first is RA and the
                    // second is Dec. For example, "12.5,45.2,x" sets RaSolved to 12.5 and
                    // DecSolved to 45.2.
                    int i = theString.IndexOf(",");
                    // With no comma, theString is left whole, so the second search also fails.
                    // Both ref values then stay unchanged, yet the method still returns true.
                    if (i != -1)
                    {
                        newString1 = theString.Substring(0, i);
                        RaSolved = newString1.ParseDoubleStrict();
                        theString = theString.Substring(i + 1);
                    }
                    // Dec is only assigned when a comma follows the second field, so "12.5,45.2"
                    // updates RA only. Because RA is written before Dec is parsed, an exception
                    // from the Dec parse leaves RaSolved already changed while the method returns
                    // false.
                    i = theString.IndexOf(",");
                    if (i != -1)
                    {
                        newString1 = theString.Substring(0, i);
                        DecSolved = newString1.ParseDoubleStrict();
                    }
                    return true;
                }
                catch
                {
                }
                return false;
            }
            return false;
        }

        /// <summary>
        /// Takes a full file path, not a folder path, and strips the file name to get the folder to
        /// create.
        /// </summary>
        internal static void parseDirectoryAndCreateIfNotExisting(string fileString)
        {
            string directoryString;
            directoryString = Path.GetDirectoryName(fileString);
            // Directory.CreateDirectory also creates any missing intermediate folders. One call is
            // therefore enough for a deep path such as a file under DocumentsObservingTodayImages.
            if (!Directory.Exists(directoryString))
                Directory.CreateDirectory(directoryString);
        }
        #endregion

    }
}
