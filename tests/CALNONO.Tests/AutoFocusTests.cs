// The autofocus script through TelescopeClass's service loop, with the EFA controller stand-in
// (stubs/EfaDevice on a pseudo-terminal), the camera stand-in (stubs/MaxIm, which asks the
// program's server for the focuser position) and the plate-solve stand-in (bin/PlateSolve2).
// HOME is a temporary folder (test.sh); the images go to a folder of each test.
using System;
using System.IO;
using Xunit;

namespace CALNONO.Tests
{
    /// <summary>
    /// Both test classes in the "Config" collection change the static Config and Status, and xUnit
    /// runs the tests of one collection one after another, so no two tests change these settings at
    /// once.
    /// </summary>
    [Collection("Config")]
    public class AutoFocusTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so each test gets its own images folder,
        /// named with a fresh Guid.
        /// </summary>
        readonly string _images = Path.Combine(Path.GetTempPath(), "af-" + Guid.NewGuid().ToString("N"));
        readonly SerialStandIn _efa;
        readonly TelescopeClass _telescope;

        public AutoFocusTests()
        {
            // The port is chosen before the environment variable below hands it to the camera
            // process, which asks this server for the focuser position.
            Config.Server.Port = Harness.FreePort();
            _efa = new SerialStandIn("stubs/EfaDevice/bin/Debug/net48/EfaDevice.exe");
            _telescope = new TelescopeClass();
            Environment.SetEnvironmentVariable("MAXIM_STANDIN_SERVER", "127.0.0.1:" + Config.Server.Port);

            Config.TelescopeSystem.EnabledControllers.EFA = true;
            Config.EFA.ComPortString = _efa.PortName;
            Config.TelescopeSystem.ThePrograms.PlatesolveString = Path.Combine(SerialStandIn.RepoRoot, "bin", "PlateSolve2", "PlateSolve2.exe");
            Config.Scripts.AutoFocus.FolderString = _images;
            Config.Scripts.AutoFocus.Steps = 5;
            Config.Scripts.AutoFocus.StepSize_Micron = 500;
            Config.Scripts.AutoFocus.Exposure_Second = 0.2;
            Config.Scripts.AutoFocus.RepeatCount = 1;
            // The connect request is acted on only while Serve runs the service loop, so the
            // constructor waits until the focuser is connected and reports a position less than a
            // second old.
            Request.ConnectDevice(Status.Focuser.ID);
            Serve(30, () => Status.IsConnectedDevice(Status.Focuser.ID) && Status.Focuser.LastPositionUpdate > DateTime.Now.AddSeconds(-1));
        }

        /// <summary>
        /// Fails the test with "timed out" when Harness.Until returns false, i.e. when the
        /// condition does not hold within the given seconds.
        /// </summary>
        void Serve(double seconds, Func<bool> until)
        {
            Assert.True(Harness.Until(_telescope, until, seconds, 20), "timed out");
        }

        /// <summary>
        /// Sets the best focus as an absolute position for the camera to read from the environment
        /// before the script starts: a start of 12000 µm and an offset of 300 give 12300. It
        /// returns the start so callers can check moves against it.
        /// </summary>
        double RunAutoFocus(double bestFocusFromStartMicron)
        {
            double start = Status.Focuser.PositionMicron;
            Environment.SetEnvironmentVariable("MAXIM_STANDIN_BEST_FOCUS_MICRON", (start + bestFocusFromStartMicron).ToString(System.Globalization.CultureInfo.InvariantCulture));
            Request.Scripts.AutoFocus(true, false, "tests");
            // The script runs only while the service loop is pumped, so this waits up to 120 s
            // until it is neither starting nor running.
            Serve(120, () => !Status.Scripts.AutoFocus.IsStartingOrRunning);
            return start;
        }

        [Fact]
        public void AutoFocusMovesTheFocuserToTheBestFocusOfTheImages()
        {
            double start = RunAutoFocus(300);

            Assert.True(Status.Scripts.AutoFocus.LatestResult_Success, Status.Scripts.AutoFocus.LatestResultString);
            // With a start of 12000 µm the focuser must end between 12250 and 12350 µm.
            Assert.InRange(Status.Focuser.PositionMicron, start + 300 - 50, start + 300 + 50);
            Assert.InRange(Status.Scripts.AutoFocus.LatestResult_PositionMicron, start + 300 - 50, start + 300 + 50);
            Assert.Contains(Status.Scripts.AutoFocus.GetLogMessages("tests"), line => line.StartsWith("Best focus"));
        }

        [Fact]
        public void AutoFocusWithoutThePlateSolveProgramFailsAndReturnsToTheStart()
        {
            // A path inside this test's images folder, which holds no such file.
            Config.TelescopeSystem.ThePrograms.PlatesolveString = Path.Combine(_images, "missing.exe");

            double start = RunAutoFocus(300);
            // After the failure the focuser returns to the start, so this waits until no goto is
            // pending and the position is within 5 µm of it.
            Serve(30, () => !Status.Focuser.IsGotoStartedOrInProgress && Math.Abs(Status.Focuser.PositionMicron - start) < 5);

            Assert.False(Status.Scripts.AutoFocus.LatestResult_Success);
            Assert.StartsWith("AutoFocus failed: Plate-solve program not found", Status.Scripts.AutoFocus.LatestResultString);
        }

        [Fact]
        public void CameraImageHasTheRowsOfItsHeightFraction()
        {
            string file = Path.Combine(_images, "half-height.fits");
            Directory.CreateDirectory(_images);
            Request.Maxim.Connect();
            Serve(30, () => Status.Maxim.IsConnected);
            Request.Maxim.Image(0.1, 1, -1, 0, 0, 1, 0.5, -1);
            Serve(30, () => Status.Maxim.ImageReady && !Request.Maxim.FlagImage);
            Request.Maxim.Save(file);
            Serve(30, () => Status.Maxim.ImageSaved);
            Request.Maxim.Release(false);

            // A FITS header comes in 2880-byte blocks, and the first block holds the axis sizes;
            // 512 rows are half of the 1024 columns.
            string header = System.Text.Encoding.ASCII.GetString(File.ReadAllBytes(file), 0, 2880);
            Assert.Contains("NAXIS1  = " + "1024".PadLeft(20), header);
            Assert.Contains("NAXIS2  = " + "512".PadLeft(20), header);
        }

        /// <summary>
        /// The focuser is disconnected, and the EFA driver given up to 10 s to let go, before the
        /// serial device goes away.
        /// </summary>
        public void Dispose()
        {
            Request.DisconnectDevice(Status.Focuser.ID);
            Serve(10, () => !Status.EFADriver.IsConnected);
            _efa.Dispose();
            // The folder exists only where a test created it; a missing folder throws
            // DirectoryNotFoundException, an IOException.
            try { Directory.Delete(_images, true); } catch (IOException) { }
        }
    }
}
