using System;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using CALNONO.UserControls;
using Xunit;

namespace CALNONO.Tests
{
    [Collection("Config")]
    public class SitechTests
    {
        const string StandIn = "stubs/SitechDevice/bin/Debug/net48/SitechDevice.exe";

        // Services the driver as the main loop does until done() or the time has passed.
        static void Run(DriverClass driver, Func<bool> done, double seconds = 3)
        {
            // done() is checked before each pass and the loop waits 50 ms after it. The time limit
            // ends the loop even if done() never holds, leaving the assertions that follow to
            // report the failure; 3 s allows about 60 passes.
            for (DateTime end = DateTime.Now.AddSeconds(seconds); !done() && DateTime.Now < end; Thread.Sleep(50))
            {
                driver.ServiceRead();
                driver.ServiceWrite();
            }
        }

        // How many file descriptors of this process hold the port's pseudo-terminal open.
        static int Handles(string port)
        {
            // sh receives the process id as $0 and the port link as $1. readlink -f resolves the
            // link to its /dev/pts path, and grep -c counts the fd entries pointing at it,
            // printing 0 when none match.
            var ls = Process.Start(new ProcessStartInfo("sh", "-c \"ls -l /proc/$0/fd | grep -c -- \\\"-> $(readlink -f $1)$\\\"\" "
                + Process.GetCurrentProcess().Id + " " + port) { UseShellExecute = false, RedirectStandardOutput = true });
            // Output is read to its end before WaitForExit, so the child cannot block on a full
            // pipe.
            string count = ls.StandardOutput.ReadToEnd();
            ls.WaitForExit();
            return int.Parse(count.Trim());
        }

        [Fact]
        public void SimulatorConnectsMovesAtTheRateAndDisconnects()
        {
            // In simulator mode no serial port is opened.
            Config.SitechDriver.IsSimulator = true;
            var driver = new DriverClass();
            driver.ConnectDriver(128);
            Status.Service_UpdateStatusStringAndColor();
            Assert.Equal("Sim Mount", Status.GetStatusString(1));
            Request.SitechDriver.Phi.RateCountsPerSec(10000);
            double start = Status.SitechDriver.Phi.EncCountsMotor;
            // At 10000 counts per second, 1000 counts take about 0.1 s of motion, well inside the
            // 3 s limit.
            Run(driver, () => Status.SitechDriver.Phi.EncCountsMotor > start + 1000);
            Request.SitechDriver.Phi.RateCountsPerSec(0);
            Assert.True(Status.SitechDriver.Phi.EncCountsMotor > start + 1000);
            driver.DisconnectDriver(128);
            Assert.False(driver.IsConnected(128));
        }

        [Fact]
        public void StandInCountsAndHomeBitsReachStatusAndReconnectWorks()
        {
            using (var device = new SerialStandIn(StandIn))
            {
                Config.SitechDriver.IsSimulator = false;
                Config.SitechDriver.ComPortString = device.PortName;
                var driver = new DriverClass();
                driver.ConnectDriver(128);
                Assert.True(driver.IsConnected(128));
                // A count of exactly one shows that connecting opened the port once.
                Assert.Equal(1, Handles(device.PortName));
                Request.SitechDriver.Phi.EncoderAxisSet(1000);
                Request.SitechDriver.Theta.EncoderAxisSet(-1000);
                Run(driver, () => Status.SitechDriver.Phi.EncCountsAxis == 1000 && Status.SitechDriver.Theta.EncCountsAxis == -1000);
                Assert.Equal(-1000, Status.SitechDriver.Theta.EncCountsAxis);
                Assert.True(Status.SitechDriver.Phi.HomeMask);
                Assert.False(Status.SitechDriver.Theta.HomeMask);

                driver.DisconnectDriver(128);
                Assert.False(driver.IsConnected(128));
                // Zero descriptors after disconnect shows the port was closed, and the reconnect
                // that follows shows it can be opened again.
                Assert.Equal(0, Handles(device.PortName));
                driver.ConnectDriver(128);
                Assert.True(driver.IsConnected(128));
                driver.DisconnectDriver(128);
            }
        }

        [Fact]
        public void StandInAxisTurnsBackWithTheFirstFrameOfANegativeRate()
        {
            double period = Config.SitechDriver.TimePeriodWrite_Seconds;
            using (var device = new SerialStandIn(StandIn))
            {
                Config.SitechDriver.IsSimulator = false;
                Config.SitechDriver.ComPortString = device.PortName;
                // At 0.5 s between frames, a rate of 100000 counts per second moves about 50000
                // counts per frame, so a turn back is plain in the counts.
                Config.SitechDriver.TimePeriodWrite_Seconds = 0.5;
                var driver = new DriverClass();
                driver.ConnectDriver(128);
                Request.SitechDriver.Phi.RateCountsPerSec(100000);
                // The rate turns negative at the first reply. Each reply shows the motion up to
                // its frame, so the third ends the time that the first negative frame was in force.
                var counts = new System.Collections.Generic.List<double>();
                DateTime lastRead = Status.SitechDriver.DateTimeLastRead;
                Run(driver, () =>
                {
                    // A changed DateTimeLastRead marks a new reply, so one count is taken per
                    // reply.
                    if (Status.SitechDriver.DateTimeLastRead == lastRead) return false;
                    lastRead = Status.SitechDriver.DateTimeLastRead;
                    if (counts.Count == 0) Request.SitechDriver.Phi.RateCountsPerSec(-100000);
                    counts.Add(Status.SitechDriver.Phi.EncCountsMotor);
                    return counts.Count == 3;
                }, 5);
                Request.SitechDriver.Phi.RateCountsPerSec(0);
                driver.DisconnectDriver(128);
                // The period is restored before the assertions, so a failing assertion does not
                // leave 0.5 s for later tests.
                Config.SitechDriver.TimePeriodWrite_Seconds = period;
                Assert.Equal(3, counts.Count);
                Assert.True(counts[2] < counts[1], string.Join(", ", counts));
            }
        }

        [Fact]
        public void MountRateFromRestIsLimitedByTheAccelerationFromTheFirstCall()
        {
            var phi = new DeviceMountChannel(2);
            // A new channel is at rest, so asking for full speed on the first call gets less than
            // half of it.
            Assert.True(phi.ServiceReturnApprovedRate(Config.Mount.Phi.MaxVelRad) < Config.Mount.Phi.MaxVelRad / 2);
        }

        [Fact]
        public void LeaveAcsStopsTheStatusFrames()
        {
            using (var device = new SerialStandIn(StandIn))
            {
                Config.SitechDriver.IsSimulator = false;
                Config.SitechDriver.ComPortString = device.PortName;
                var driver = new DriverClass();
                driver.ConnectDriver(128);
                DateTime connected = DateTime.Now;
                // The test waits for a reply after connecting, so the frames were running before
                // LeaveACS.
                Run(driver, () => Status.SitechDriver.DateTimeLastRead > connected);
                Request.SitechDriver.LeaveACS();
                // The first 0.5 s lets any frame already under way arrive; the second must then
                // bring no new reply.
                Run(driver, () => false, 0.5);
                DateTime lastRead = Status.SitechDriver.DateTimeLastRead;
                Run(driver, () => false, 0.5);
                driver.DisconnectDriver(128);
                Assert.Equal(lastRead, Status.SitechDriver.DateTimeLastRead);
            }
        }

        [Fact]
        public void SettingsSwitchFromSimulatorToHardwareDisconnectsFirst()
        {
            var telescope = new TelescopeClass();
            Config.SitechDriver.IsSimulator = true;
            telescope.Driver.ConnectDriver(128);
            bool? connectedAtSave = null;
            var service = new System.Windows.Forms.Timer { Interval = 100 };
            service.Tick += delegate { telescope.Service(); };
            var user = new System.Windows.Forms.Timer { Interval = 300 };
            // ShowConfigDialog runs a modal message loop on this thread, so both timers tick
            // during it. The service timer runs the main loop, and this one acts as the user once
            // a FormConfig is visible. Stop comes first so it acts once. IsConnected is read right
            // after save, and the form is closed if save left it open, so ShowConfigDialog
            // returns.
            user.Tick += delegate
            {
                var form = Application.OpenForms.OfType<FormConfig>().FirstOrDefault(f => f.Visible);
                if (form == null) return;
                user.Stop();
                ((CheckBox)form.Controls.Find("checkBoxControllerSitechSimulator", true)[0]).Checked = false;
                ((Button)form.Controls.Find("buttonSave", true)[0]).PerformClick();
                connectedAtSave = Status.SitechDriver.IsConnected;
                if (form.DialogResult == DialogResult.None) form.Close();
            };
            service.Start();
            user.Start();
            Config.ShowConfigDialog(1);
            service.Dispose();
            user.Dispose();
            // connectedAtSave stays null if the form never appeared, and Assert.False fails on
            // null.
            Assert.False(connectedAtSave);
            Assert.False(Config.SitechDriver.IsSimulator);
        }

        [Fact]
        public void HomeSensorIsInterruptedWithinTheArcOnly()
        {
            // The arc runs from 350° for 30°, through 0° to 20°, so 10° is inside and 30° outside.
            // With a length of -30 it runs back from 350° to 320°, so 330° is inside and 355°
            // outside.
            var sensor = new ucHomeSensorVisualizer { InterrupterStartAngleDegs = 350, InterrupterLengthDegs = 30 };
            sensor.AxisPositionDegs = 10;
            Assert.True(sensor.IsInterrupted);
            sensor.AxisPositionDegs = 30;
            Assert.False(sensor.IsInterrupted);
            sensor.InterrupterLengthDegs = -30;
            sensor.AxisPositionDegs = 330;
            Assert.True(sensor.IsInterrupted);
            sensor.AxisPositionDegs = 355;
            Assert.False(sensor.IsInterrupted);
        }
    }
}
