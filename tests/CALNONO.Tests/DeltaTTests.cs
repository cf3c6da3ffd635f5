// The Delta T heater controller jobs (heater modes, temperatures, temperature logs, connect and exit)
// through the program's TelescopeClass, with DriverDeltaTHeater talking over a pseudo-terminal to the
// stand-in (stubs/DeltaTDevice: ambient 10 C; heater 0 warms the backplate, heater 1 the secondary).
// HOME is a temporary folder (test.sh).
using System;
using System.IO;
using System.Linq;
using Xunit;

namespace CALNONO.Tests
{
    /// <summary>
    /// Shared by all tests in DeltaTTests through IClassFixture. It starts the DeltaTDevice process
    /// and creates one TelescopeClass with the Delta T driver aimed at that process's port. It then
    /// runs the service loop until every sensor slot in CelciusArray holds a reading above -200.
    /// Dispose reverses these steps: heaters off, driver 140 disconnected, the enable flag cleared,
    /// the process ended.
    /// </summary>
    public sealed class DeltaTFixture : IDisposable
    {
        /// <summary>
        /// Owns the device process. It is disposed in Dispose, or in the constructor's catch if
        /// setup throws.
        /// </summary>
        internal readonly SerialStandIn Device;
        internal readonly TelescopeClass Telescope;

        public DeltaTFixture()
        {
            // The path is relative, so the tests must run from the folder that holds stubs.
            Device = new SerialStandIn("stubs/DeltaTDevice/bin/Debug/net48/DeltaTDevice.exe");
            try
            {
                // Set before TelescopeClass is created. Server() sends its requests to this same
                // Config.Server.Port.
                Config.Server.Port = Harness.FreePort();

                Telescope = new TelescopeClass();
                // The port and the enable flag are both set before ConnectAllAutoConnectDevices,
                // so that call sees them.
                Config.DeltaTHeaterDriver.ComPortString = Device.PortName;
                Config.TelescopeSystem.EnabledControllers.DeltaTHeater = true;
                Telescope.ConnectAllAutoConnectDevices();
                // Each sensor is read every 4.5 s and its first reading is dropped.
                Until(() => Status.DeltaTHeaterDriver.CelciusArray.All(c => c > -200), 20);
            }
            catch
            {
                // A constructor that throws gives xUnit no fixture object to call Dispose on. The
                // process is therefore ended here before the exception is rethrown.
                Device.Dispose();
                throw;
            }
        }

        /// <summary>Runs the program's service loop until done, or for the time given.</summary>
        internal bool Until(Func<bool> done, double seconds) => Harness.Until(Telescope, done, seconds);

        /// <summary>
        /// Builds a bare GET with no headers and returns the whole raw reply, status line included.
        /// For example, Server("?device=heater&amp;index=1&amp;mode=off") sends "GET
        /// /?device=heater&amp;index=1&amp;mode=off HTTP/1.1" followed by an empty line.
        /// </summary>
        internal string Server(string query) => Harness.Ask(Config.Server.Port, "GET /" + query + " HTTP/1.1\r\n\r\n");

        /// <summary>True once the controller has reported heater i on at the duty given (off for null).</summary>
        internal bool Reports(int i, double? duty, double seconds = 6)
        {
            // For null, only OutputIsOn[i] is checked. Otherwise the output must be on and
            // DutyCyclePercent[i] must equal duty exactly. Returns false if that has not happened
            // within the time given, so callers wrap it in Assert.True.
            return Until(() => duty == null ? !Status.DeltaTHeaterDriver.OutputIsOn[i]
                : Status.DeltaTHeaterDriver.OutputIsOn[i] && Status.DeltaTHeaterDriver.DutyCyclePercent[i] == duty, seconds);
        }

        public void Dispose()
        {
            // Both heaters are set off before the driver is disconnected.
            Config.Heater.State[0] = Config.Heater.State[1] = 0;
            Telescope.Driver.DisconnectDriver(140);
            // Waits at most 5 s, and the result is not checked.
            Until(() => !Status.DeltaTHeaterDriver.IsConnected, 5);
            // Config is static, so this flag would otherwise carry into later tests.
            Config.TelescopeSystem.EnabledControllers.DeltaTHeater = false;
            Device.Dispose();
        }
    }

    /// <summary>
    /// xUnit runs the tests of one collection one after another. That matters here because every
    /// test in the "Config" collection changes the static Config and Status.
    /// </summary>
    [Collection("Config")]
    public class DeltaTTests : IClassFixture<DeltaTFixture>
    {
        readonly DeltaTFixture _f;

        public DeltaTTests(DeltaTFixture fixture)
        {
            _f = fixture;
            // Runs before each test. It can wait up to 10 s because the exit test disconnects the
            // driver and only reconnects it in its finally block.
            Assert.True(_f.Until(() => Status.DeltaTHeaterDriver.IsConnected, 10), "Delta T not connected");
        }

        [Fact]
        public void ConnectsAtStartUp_SwitchesHeatersOffAndDisconnectsAtExit()
        {
            Assert.Equal("1", Status.DeltaTHeaterDriver.VersionString);
            try
            {
                // Heater 0 is switched on first. The off reading after ShutDown then shows that
                // the heater was turned off, not that it was never on.
                Config.Heater.State[0] = 1;
                Config.Heater.PowerPercent_WhenOn[0] = 60;
                Assert.True(_f.Reports(0, 60));

                // As the main window does: its service timer goes on while ShutDown waits.
                var timer = new System.Windows.Forms.Timer { Interval = 100 };
                // A System.Windows.Forms.Timer raises Tick through this thread's message loop.
                // Service is therefore called only while ShutDown processes messages.
                timer.Tick += (s, e) => _f.Telescope.Service();
                timer.Start();
                _f.Telescope.ShutDown();
                timer.Stop();
                // Until now drives Service on its own, for up to 5 s.
                Assert.True(_f.Until(() => !Status.DeltaTHeaterDriver.IsConnected, 5));

                // The driver lets go after 3 s, seen both heaters off or not: ask the controller.
                using (var port = new System.IO.Ports.SerialPort(_f.Device.PortName, 19200) { ReadTimeout = 2000 })
                {
                    // The port is opened only after IsConnected has gone false, so the driver is
                    // done with it.
                    port.Open();
                    port.DiscardInBuffer();   // replies the driver left unread
                    port.Write(new byte[] { 0x3B, 0x04, 0x20, 0x32, 0xB5, 0x00, 0xF5 }, 0, 7);   // status of heater 0
                    var reply = new byte[19];
                    // Read may return fewer bytes than asked for, so it loops until all 19 bytes
                    // are in. With a ReadTimeout of 2000 ms, a silent controller raises
                    // TimeoutException instead of blocking the test.
                    for (int n = 0; n < reply.Length; ) n += port.Read(reply, n, reply.Length - n);
                    Assert.Equal(0, reply[6]);   // off
                }
            }
            finally
            {
                // Heater 0 goes back off, and driver 140 is connected again. The next test's
                // constructor waits for that connection.
                Config.Heater.State[0] = 0;
                _f.Telescope.Driver.ConnectDriver(140);
            }
        }

        [Fact]
        public void HeaterModesFromTheServer_ChangeTheDutyTheControllerReports()
        {
            try
            {
                // Only the mode=on request's reply is checked for "200 OK". The later requests are
                // checked through what the controller reports.
                Assert.Contains("200 OK", _f.Server("?device=heater&index=1&mode=on&power=40"));
                Assert.True(_f.Reports(1, 40));
                _f.Server("?device=heater&index=1&mode=off");
                Assert.True(_f.Reports(1, null));

                Config.Heater.ControlDeltaT_Celcius[1] = 2;   // secondary near ambient: full power
                _f.Server("?device=heater&index=1&mode=control");
                Assert.True(_f.Reports(1, 100));
                Config.Heater.ControlDeltaT_Celcius[1] = -5;  // already warmer than that: off
                Assert.True(_f.Reports(1, null));

                // Ambient is 10 C. A threshold of 15 is above that, so heater 0 takes the 70%
                // power; a threshold of 5 is below it, so the heater goes off.
                _f.Server("?device=heater&index=0&mode=on&power=30");
                Assert.True(_f.Reports(0, 30));
                Config.Heater.WhenAmbientLessThan_Celcius[0] = 15;
                Config.Heater.PowerPercent_WhenAmbientLessThan[0] = 70;
                _f.Server("?device=heater&index=0&mode=on_when_less_than");
                Assert.True(_f.Reports(0, 70));
                Config.Heater.WhenAmbientLessThan_Celcius[0] = 5;
                Assert.True(_f.Reports(0, null));
            }
            finally
            {
                // Puts heater states and the secondary's delta back so the order of tests does not
                // matter.
                Config.Heater.State[0] = Config.Heater.State[1] = 0;
                Config.Heater.ControlDeltaT_Celcius[1] = 2;
            }
        }

        [Fact]
        public void TimeWindows_TurnOffAndHeatMore()
        {
            // Read once, so both windows span from an hour before to an hour after the same
            // instant.
            TimeSpan now = DateTime.Now.TimeOfDay;
            try
            {
                // With a delta of -5 alone, the heater would be off, as the -5 case in the modes
                // test shows for heater 1. The test expects 100 because the high-power window
                // covers now and so uses the 5 C delta.
                Config.Heater.ControlDeltaT_Celcius[0] = -5;
                Config.Heater.ControlDeltaT_Celcius_HighPower = 5;
                Config.DeltaTHeaterDriver.HighPowerBasedOnTimes = true;
                Config.DeltaTHeaterDriver.HighPowerBegin = now - TimeSpan.FromHours(1);
                Config.DeltaTHeaterDriver.HighPowerEnd = now + TimeSpan.FromHours(1);
                Config.Heater.State[0] = 2;
                Assert.True(_f.Reports(0, 100));

                // Begin and end are set before the enable flag, so the window is complete once it
                // is switched on. Heater 0 must then go off, even inside the high-power window.
                Config.DeltaTHeaterDriver.DisableHeatersBetweenTimesBegin = now - TimeSpan.FromHours(1);
                Config.DeltaTHeaterDriver.DisableHeatersBetweenTimesEnd = now + TimeSpan.FromHours(1);
                Config.DeltaTHeaterDriver.DisableHeatersBetweenTimes = true;
                Assert.True(_f.Reports(0, null));
            }
            finally
            {
                Config.Heater.State[0] = 0;
                Config.Heater.ControlDeltaT_Celcius[0] = 1;
                // Both window flags are cleared in one assignment.
                Config.DeltaTHeaterDriver.HighPowerBasedOnTimes = Config.DeltaTHeaterDriver.DisableHeatersBetweenTimes = false;
            }
        }

        [Fact]
        public void Temperatures_WithOffsetsAndAmbientChoice_InTheServersReply()
        {
            // A second device process, for the EFA. The using block ends it after the finally
            // block has disconnected driver 150.
            using (var efa = new SerialStandIn("stubs/EfaDevice/bin/Debug/net48/EfaDevice.exe"))
            {
                try
                {
                    Config.Temperature.Offset.Ambient = 1.5;
                    Config.Temperature.AscomTemperatureSensor = TemperatureSensor.Ambient;
                    Status.Temperature.InitializeArrays();   // no averages from before the offset
                    Config.EFA.ComPortString = efa.PortName;
                    _f.Telescope.Driver.ConnectDriver(150);
                    // Waits until both ambient sources have a reading, EFA and Delta T alike.
                    Assert.True(_f.Until(() => Status.Temperature.CelciusAmbientEfa > -200 && Status.Temperature.CelciusAmbientDeltaT > -200, 15));

                    string reply = _f.Server("?device=focuser");
                    // The Delta T ambient of 10 C plus the 1.5 offset gives 11.5. The EFA ambient
                    // of 15 C plus 1.5 gives 16.5. With AscomTemperatureSensor set to Ambient,
                    // ascom shows 11.5. The plain ambient value follows Delta T while
                    // SingleTemperaturePreferDeltaT is true, and the EFA when it is false.
                    Assert.Contains("<ambient>11.5</ambient>", reply);
                    Assert.Contains("<ambient_delta_t>11.5</ambient_delta_t>", reply);
                    Assert.Contains("<ambient_efa>16.5</ambient_efa>", reply);
                    Assert.Contains("<ascom>11.5</ascom>", reply);
                    Config.Temperature.SingleTemperaturePreferDeltaT = false;
                    Assert.Contains("<ambient>16.5</ambient>", _f.Server("?device=focuser"));
                }
                finally
                {
                    Config.Temperature.Offset.Ambient = 0;
                    Config.Temperature.AscomTemperatureSensor = TemperatureSensor.Primary;
                    Config.Temperature.SingleTemperaturePreferDeltaT = true;
                    // The EFA is disconnected and the arrays are cleared, so values that include
                    // the offset do not reach later tests.
                    _f.Telescope.Driver.DisconnectDriver(150);
                    _f.Until(() => !Status.EFADriver.IsConnected, 5);
                    Status.Temperature.InitializeArrays();
                }
            }
        }

        [Fact]
        public void TemperatureLogs_GainRowsAtTheirPeriod()
        {
            // Both files are deleted first, so only rows written during this test are counted.
            string csv = Config.LogTemperature.FileName;
            string recent = Path.Combine(FileUtilities.DocumentsConfig, "RecentTemperatureData.txt");
            if (File.Exists(csv)) File.Delete(csv);
            if (File.Exists(recent)) File.Delete(recent);
            try
            {
                Config.LogTemperature.IsWritingToFile = true;
                Config.LogTemperature.WriteTimeSeconds = 2;
                Config.LogTemperature.LogFansAndHeaters = true;
                _f.Until(() => false, 5.5);   // rows at 0, 2 and 4 s; the recent data every 5 s
            }
            finally
            {
                // Logging is stopped before the file is read, even if the wait throws.
                Config.LogTemperature.IsWritingToFile = false;
            }
            string[] lines = File.ReadAllLines(csv);
            Assert.Equal("Time,Ambient,PrimaryMirror,SecondaryMirror,Primary Backplate,AmbientEFA,AmbientDeltaT,EFAConnected,FansOn,DeltaTConnected,PrimaryHeaterPct,SecondaryHeaterPct", lines[0]);
            // Two or three data rows, which allows for timing at the edges of the 5.5 s.
            Assert.InRange(lines.Length - 1, 2, 3);
            // Ambient and AmbientDeltaT must both read 10.0 from the Delta T controller, and
            // DeltaTConnected must be 1. The EFA columns may be empty, because the EFA is not
            // connected here.
            Assert.Matches(@"^[0-9:]+,10\.0,[0-9.]*,[0-9.]+,[0-9.]+,[0-9.]*,10\.0,[01],[01],1,[0-9.]+,[0-9.]+$", lines[lines.Length - 1]);
            // The second field of at least one line in the recent-data file must be "10".
            Assert.True(File.ReadAllLines(recent).Any(l => l.Split(',')[1].Trim() == "10"));
        }

        [Fact]
        public void SecondarySensorLost_SwitchesTheSecondaryHeaterOff()
        {
            try
            {
                Config.Heater.State[1] = 1;
                // Heater 1 must first be on at its own configured on-power.
                Assert.True(_f.Reports(1, Config.Heater.PowerPercent_WhenOn[1]));
                Config.DeltaTHeaterDriver.SensorID_Array[1] = 9;   // no such sensor on the controller
                _f.Until(() => false, 1);                          // a reading of sensor 2 still on its way
                // After that second, the secondary reading, the EFA status and the averaged
                // temperatures are all cleared. No secondary temperature remains anywhere.
                Status.DeltaTHeaterDriver.CelciusArray[1] = -273;
                Status.EFADriver.Initialize();                     // and no EFA secondary to fall back on
                Status.Temperature.InitializeArrays();
                // State 2 with no secondary temperature: the test expects the heater to go off.
                Config.Heater.State[1] = 2;
                Assert.True(_f.Reports(1, null));
            }
            finally
            {
                Config.Heater.State[1] = 0;
                // The sensor id goes back to 2. The test then waits for a valid secondary reading
                // so later tests start with one.
                Config.DeltaTHeaterDriver.SensorID_Array[1] = 2;
                _f.Until(() => Status.Temperature.CelciusSecondary > -200, 15);
            }
        }
    }
}
