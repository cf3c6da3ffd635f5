// The program's main loop: TelescopeClass reads Config.txt, builds devices, drivers and the
// server, and Service runs a pass (HOME is a temporary folder, see test.sh).
using System.IO;
using Xunit;

namespace CALNONO.Tests
{
    [Collection("Config")]
    public class TelescopeTests
    {
        [Fact]
        public void ServiceRunsAndTheLogReachesItsFile()
        {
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
    }
}
