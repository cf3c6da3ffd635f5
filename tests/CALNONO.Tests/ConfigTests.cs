// Config.txt round trip (Config.WriteFile, then Config.ReadFile). The file goes to
// $HOME/ZenbeTro Instruments/CALNONO/Config, so the tests run with HOME at a temporary folder.
using Xunit;

namespace CALNONO.Tests
{
    /// <summary>
    /// Shares the collection with AutoFocusTests, so the two never change Config at once.
    /// </summary>
    [Collection("Config")]
    public class ConfigTests
    {
        /// <summary>
        /// Derives every value from v, so two calls with different v differ in every field: v = 2.5
        /// gives Bin 2, StepSize 250.5, Port 50002 and ResetTargetPaWhileSlewing false, while v =
        /// 20 gives 20, 2000.5, 50020 and true.
        /// </summary>
        static void Set(double v)
        {
            Config.Location.LongitudeDegree = v;
            Config.Location.LatitudeDegree = v + 1;
            Config.Location.Timezone = v + 2;
            Config.Scripts.PlateSolve.Bin = (int)v;
            Config.Scripts.PlateSolve.ExposureTime = v + 3;
            Config.Scripts.PlateSolve.PlateScaleX = v + 4;
            Config.Scripts.PlateSolve.PlateScaleY = v + 5;
            Config.TelescopeSystem.ResetTargetPaWhileSlewing = v > 10;
            Config.Scripts.AutoFocus.StepSize_Micron = v * 100 + 0.5;
            Config.Scripts.AutoFocus.RepeatCount = (int)v;
            Config.EFA.HomeEncoder[0] = v * 1000;
            Config.EFA.HomeEncoder[1] = v * 2000;
            Config.Focuser.Offset = v + 6;
            Config.Server.Port = 50000 + (int)v;
            Config.TelescopeSystem.ThePrograms.PlatesolveString = "/opt/solver " + v + "/PlateSolve2.exe";
        }

        /// <summary>
        /// Lists the same fields as Set, in a fixed order, so Assert.Equal can compare two
        /// snapshots element by element.
        /// </summary>
        static object[] Get() => new object[]
        {
            Config.Location.LongitudeDegree, Config.Location.LatitudeDegree, Config.Location.Timezone,
            Config.Scripts.PlateSolve.Bin, Config.Scripts.PlateSolve.ExposureTime, Config.Scripts.PlateSolve.PlateScaleX, Config.Scripts.PlateSolve.PlateScaleY,
            Config.TelescopeSystem.ResetTargetPaWhileSlewing, Config.Scripts.AutoFocus.StepSize_Micron, Config.Scripts.AutoFocus.RepeatCount,
            Config.EFA.HomeEncoder[0], Config.EFA.HomeEncoder[1], Config.Focuser.Offset, Config.Server.Port,
            Config.TelescopeSystem.ThePrograms.PlatesolveString
        };

        [Fact]
        public void ReadFileGetsBackWhatWriteFileWrote()
        {
            // The EFA section (focuser, auto focus) is written only while the EFA is enabled.
            Config.TelescopeSystem.EnabledControllers.EFA = true;
            Set(2.5);
            object[] written = Get();
            Config.WriteFile();
            // Overwrites every field in memory, so the assertion passes only if ReadFile restores
            // each one from the file.
            Set(20);
            Assert.True(Config.ReadFile());
            Assert.Equal(written, Get());
        }
    }
}
