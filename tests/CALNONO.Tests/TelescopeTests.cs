// The program's main loop: TelescopeClass reads Config.txt, builds devices, drivers and the
// server, and Service runs a pass (HOME is a temporary folder, see test.sh).
using System.Collections.Generic;
using System.IO;
using System.Threading;
using Xunit;

namespace CALNONO.Tests
{
    [Collection("Config")]
    public class TelescopeTests
    {
        [Fact]
        public void ServiceRunsAndTheLogReachesItsFile()
        {
            // The port is set before the constructor builds the server, and ShutDown in finally
            // stops it for later tests.
            Config.Server.Port = 55601;
            var telescope = new TelescopeClass();
            try
            {
                telescope.Service();
                Log.WriteString("service pass done");
                Assert.Contains("service pass done", Log.ServiceString());
                Assert.Contains("service pass done", File.ReadAllText(Config.Log.FileName));
            }
            finally
            {
                telescope.ShutDown();
            }
        }

        [Fact]
        public void LogLinesWrittenFromAnotherThreadAreEachServicedOnce()
        {
            bool writingToFile = Config.Log.IsWritingToFile;
            // File writing is off so the 100000 lines do not go to the log file; it is restored in
            // finally.
            Config.Log.IsWritingToFile = false;
            // This clears lines left by earlier code, so the reader counts only this test's lines.
            Log.ServiceString();
            const int count = 100000;
            // The shared deadline ends both loops, even if lines are lost.
            System.DateTime end = System.DateTime.Now.AddSeconds(30);
            int received = 0;
            var lines = new List<string>();
            // The writer keeps fewer than the buffer's 50 lines ahead of the reader.
            var writer = new Thread(() =>
            {
                for (int i = 0; i < count; i++)
                {
                    while (i - Volatile.Read(ref received) > 40 && System.DateTime.Now < end) Thread.Yield();
                    Log.WriteString("line " + i);
                }
            });
            try
            {
                writer.Start();
                while (lines.Count < count && System.DateTime.Now < end)
                {
                    foreach (string line in Log.ServiceString().Split(new[] { "\r\n" }, System.StringSplitOptions.RemoveEmptyEntries))
                        lines.Add(line.Substring(line.IndexOf("line ")));
                    Volatile.Write(ref received, lines.Count);
                }
            }
            finally
            {
                writer.Join();
                Config.Log.IsWritingToFile = writingToFile;
            }
            // All 100000 distinct and 100000 in total means no line was lost or serviced twice.
            Assert.Equal(count, new HashSet<string>(lines).Count);
            Assert.Equal(count, lines.Count);
        }
    }
}
