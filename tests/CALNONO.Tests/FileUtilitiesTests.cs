// Reading the plate-solve program's result file (FileUtilities.readPlateSolve_APM_File).
using System.Globalization;
using System.IO;
using System.Threading;
using Xunit;

namespace CALNONO.Tests
{
    public class FileUtilitiesTests
    {
        [Fact]
        public void PlateSolveFileWithDotDecimalsReadsTheSameUnderACommaLocale()
        {
            string file = Path.GetTempFileName();
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            try
            {
                // Dot decimals, as the file is written.
                File.WriteAllLines(file, new[] { "1.25,0.5,", "Valid plate solution" });
                // de-DE uses a comma as its decimal separator. A parse that followed the current
                // culture would misread "1.25".
                Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
                double ra = 0, dec = 0;
                Assert.True(FileUtilities.readPlateSolve_APM_File(file, ref ra, ref dec));
                Assert.Equal(1.25, ra);
                Assert.Equal(0.5, dec);
            }
            finally
            {
                // Restores the thread's culture and removes the file even when an assertion fails.
                Thread.CurrentThread.CurrentCulture = culture;
                File.Delete(file);
            }
        }
    }
}
