/*
 * Resolves the folders the program relies on: the entry assembly's file and folder, the user's
 * documents folder, the 32-bit program files folder, and a home folder inside documents.
 */
using System;
using System.IO;
using System.Reflection;

namespace TalviRen {
    internal class Paths {
        public const string ZENBETRO_DIR_NAME = "ZenbeTro Instruments";

        public static string CurrentExecutableFilePath {
            get { return Assembly.GetEntryAssembly().Location; }
        }

        public static string CurrentExecutableDir {
            get { return Path.GetDirectoryName(CurrentExecutableFilePath); }
        }

        public static string MyDocs {
            get { return Environment.GetFolderPath(Environment.SpecialFolder.Personal); }
        }

        /// <summary>
        /// A 32-bit process gets the ProgramFiles special folder, which 64-bit Windows redirects to
        /// the x86 folder; a 64-bit process reads the PROGRAMFILES(X86) environment variable.
        /// </summary>
        public static string ProgramFilesX86 {
            get {
                if (ProcessUtils.Is32BitProcess) {
                    return Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles);
                }
                else {
                    return Environment.GetEnvironmentVariable("PROGRAMFILES(X86)");
                }
            }
        }

        public static string ZenbeTroHomeDir { 
            get { return Path.Combine(MyDocs, ZENBETRO_DIR_NAME); } 
        }
    }
}
