// The EFA jobs (focuser, rotator, fans, temperatures, homing) through the program's TelescopeClass,
// with DriverEFA talking over a pseudo-terminal to the EFA stand-in (stubs/EfaDevice; its
// temperatures are primary 20, ambient 15, secondary 18 C). HOME is a temporary folder (test.sh).
using System;
using System.Windows.Forms;
using Xunit;

namespace CALNONO.Tests
{
    /// <summary>
    /// Shared by all EfaTests. It starts the EfaDevice process, sets the EFA port and the speed
    /// limits of channels 0 and 1, and connects through ConnectAllAutoConnectDevices. Dispose
    /// disconnects driver 150 and ends the process.
    /// </summary>
    public sealed class EfaFixture : IDisposable
    {
        internal readonly SerialStandIn Device;
        internal readonly TelescopeClass Telescope;

        public EfaFixture()
        {
            Device = new SerialStandIn("stubs/EfaDevice/bin/Debug/net48/EfaDevice.exe");
            try
            {
                Config.Server.Port = Harness.FreePort();

                Telescope = new TelescopeClass();
                Config.EFA.ComPortString = Device.PortName;
                Config.TelescopeSystem.EnabledControllers.EFA = true;
                Config.EFA.MaxSpeedEncPerSec[0] = 400000;
                Config.EFA.MaxSpeedEncPerSec[1] = 1000000;
                Telescope.ConnectAllAutoConnectDevices();
                // The result is not checked here. Each test's constructor asserts the connection.
                Until(() => Status.EFADriver.IsConnected, 10);
            }
            catch
            {
                Device.Dispose();
                throw;
            }
        }

        /// <summary>Runs the program's service loop until done, or for the time given.</summary>
        internal bool Until(Func<bool> done, double seconds) => Harness.Until(Telescope, done, seconds);

        internal string Server(string query) => Harness.Ask(Config.Server.Port, "GET /" + query + " HTTP/1.1\r\n\r\n");

        public void Dispose()
        {
            // The wait result is not checked before the process is ended.
            Telescope.Driver.DisconnectDriver(150);
            Until(() => !Status.EFADriver.IsConnected, 5);
            Device.Dispose();
        }
    }

    [Collection("Config")]
    public class EfaTests : IClassFixture<EfaFixture>
    {
        readonly EfaFixture _f;

        public EfaTests(EfaFixture fixture)
        {
            _f = fixture;
            // Reconnects before every test, because one test disconnects over the server.
            _f.Telescope.Driver.ConnectDriver(150);
            Assert.True(_f.Until(() => Status.EFADriver.IsConnected, 10), "EFA not connected");
        }

        /// <summary>True when the position, read a second after a stop, stays put.</summary>
        bool Stopped(Func<double> position)
        {
            // A one-second wait lets the motion wind down. Two readings 0.8 s apart must then be
            // exactly equal.
            _f.Until(() => false, 1);
            double before = position();
            _f.Until(() => false, 0.8);
            return position() == before;
        }

        [Fact]
        public void ConnectsAtStartUp_DisconnectsWithFansOffAndConnectsOverServer()
        {
            Assert.Equal("1.0", Status.EFADriver.VersionString);
            try
            {
                // Fans are switched on first, so FansAreOn being false after the disconnect shows
                // that the disconnect turned them off.
                Config.Fans.State = (int)enumFansState.On;
                Assert.True(_f.Until(() => Status.Fans.IsOn, 5));
                _f.Server("?device=focuser&cmd=disconnect");
                Assert.True(_f.Until(() => !Status.EFADriver.IsConnected, 5));
                Assert.False(Status.EFADriver.FansAreOn);
            }
            finally
            {
                Config.Fans.State = (int)enumFansState.Off;
            }
            // Runs after the finally block, so the fan state is back to Off before the reconnect.
            _f.Server("?device=focuser&cmd=connect");
            Assert.True(_f.Until(() => Status.EFADriver.IsConnected, 10));
        }

        [Fact]
        public void FocuserGoto_EndsWithTheReadoutAtTheTarget()
        {
            // The panel is created only so its position label can be read.
            var panel = new ucFocuser();
            _f.Server("?device=focuser&cmd=move&position=5000");
            // Accepts either stage: the goto is still flagged as requested, or it is already
            // moving.
            Assert.True(_f.Until(() => Request.EFADriver.NewGoto_Flag[0] || Status.Focuser.IsMovingGoto, 2));
            Assert.True(_f.Until(() => !Status.Focuser.IsGotoStartedOrInProgress, 20));
            // Half a second more of service before ServiceGui, so the label shows the final
            // position.
            _f.Until(() => false, 0.5);
            panel.ServiceGui();
            Assert.Equal("5000", panel.Controls.Find("labelPositionMicron", true)[0].Text);
        }

        [Fact]
        public void FocuserOutAndIn_MoveWhileHeld_StopStops()
        {
            var panel = new ucFocuser();
            double start = Status.Focuser.PositionMicron;
            // With these arguments the focuser must gain more than 500 within 5 s. The same first
            // argument with false stops the manual move.
            panel.generalizedButtonPress(true, true);
            Assert.True(Status.Focuser.ManualMoveActive);
            Assert.True(_f.Until(() => Status.Focuser.PositionMicron > start + 500, 5));
            panel.generalizedButtonPress(true, false);
            Assert.False(Status.Focuser.ManualMoveActive);
            Assert.True(Stopped(() => Status.Focuser.PositionMicron));

            double outer = Status.Focuser.PositionMicron;
            panel.generalizedButtonPress(false, true);
            Assert.True(_f.Until(() => Status.Focuser.PositionMicron < outer - 300, 5));
            // The stop is sent over the server while the inward button is still held.
            _f.Server("?device=focuser&cmd=stop");
            Assert.True(Stopped(() => Status.Focuser.PositionMicron));
        }

        [Fact]
        public void RotatorMovesToThePositionGivenOverTheServer()
        {
            _f.Server("?device=rotator&cmd=move&position=300&");
            // Done only when the rotator is within 0.001 degree of 300 and no goto is in progress.
            Assert.True(_f.Until(() => Math.Abs(Status.Rotator.PositionDegree - 300) < 0.001 && !Status.Rotator.IsGotoStartedOrInProgress, 20));
        }

        [Fact]
        public void Fans_FollowTheConfiguredStateAndTheServersMode()
        {
            try
            {
                // The primary reads 20 C. With a threshold of 19 the fans turn on. At 20.3 they
                // stay on for the 2.5 s checked.
                Config.Fans.State = (int)enumFansState.PrimaryAbove;
                Config.Fans.PrimaryTemperatureAboveCelcius = 19;
                Assert.True(_f.Until(() => Status.Fans.IsOn, 10));
                Config.Fans.PrimaryTemperatureAboveCelcius = 20.3;   // in the dead zone: stays on
                _f.Until(() => false, 2.5);
                Assert.True(Status.Fans.IsOn);

                // The reply to mode=off still reports ON. The fans go off only on later service
                // passes.
                Assert.Contains("<fans>ON</fans>", _f.Server("?device=fans&mode=off"));
                Assert.True(_f.Until(() => !Status.Fans.IsOn, 5));
                Config.Fans.PrimaryTemperatureAboveCelcius = 19;
                _f.Server("?device=fans&mode=normal");
                Assert.True(_f.Until(() => Status.Fans.IsOn, 5));

                // Primary minus ambient is 20 - 15 = 5, below the threshold of 6, so the fans go
                // off.
                Config.Fans.State = (int)enumFansState.PrimaryMinusAmbient;   // 20 - 15 = 5
                Config.Fans.PrimaryMinusAmbientTemperatureAboveCelcius = 6;
                Assert.True(_f.Until(() => !Status.Fans.IsOn, 5));
            }
            finally
            {
                Config.Fans.State = (int)enumFansState.Off;
                // Cleared in case the mode=off request left it set.
                Status.Fans.IgnoreConfig_SetFansOff = false;
            }
        }

        [Fact]
        public void EfaTemperatures_AppearInTheServersReply()
        {
            Assert.True(_f.Until(() => Status.Temperature.CelciusPrimary > -200 && Status.Temperature.CelciusSecondary > -200
                && Status.Temperature.CelciusAmbient > -200, 10));
            string reply = _f.Server("?device=focuser");
            // Values are shown with one decimal place.
            Assert.Contains("<primary>20.0</primary>", reply);
            Assert.Contains("<ambient>15.0</ambient>", reply);
            Assert.Contains("<secondary>18.0</secondary>", reply);
        }

        [Fact]
        public void Home_EndsWithTheFocuserAtTheHomePosition()
        {
            // Moves out to 8000 first, so homing has ground to cover.
            _f.Server("?device=focuser&cmd=move&position=8000");
            Assert.True(_f.Until(() => Math.Abs(Status.Focuser.PositionMicron - 8000) < 1 && !Status.Focuser.IsGotoStartedOrInProgress, 20));

            try
            {
                Config.EFA.HomeEncoder[0] = 1000;   // the stand-in's hard stop is at 0
                Request.Scripts.Homing(0, true);
                // HomingState must leave 0 within 2 s (started) and return to 0 within 30 s
                // (finished).
                Assert.True(_f.Until(() => Status.Scripts.HomingState[0] != 0, 2));
                Assert.True(_f.Until(() => Status.Scripts.HomingState[0] == 0, 30));
                _f.Until(() => false, 0.5);
                // The test expects the encoder to read HomeEncoder after homing, even though the
                // hard stop is at 0.
                Assert.Equal(1000, Status.EFADriver.PositionEncoder[0]);
            }
            finally
            {
                Config.EFA.HomeEncoder[0] = 0;
            }
        }

        [Fact]
        public void HomeStop_EndsHomingWhereTheFocuserIs()
        {
            _f.Server("?device=focuser&cmd=move&position=8000");
            Assert.True(_f.Until(() => Math.Abs(Status.Focuser.PositionMicron - 8000) < 1 && !Status.Focuser.IsGotoStartedOrInProgress, 20));

            Request.Scripts.Homing(0, true);
            // Homing is cancelled partway, once the focuser is below 7000.
            Assert.True(_f.Until(() => Status.Focuser.PositionMicron < 7000, 5));
            Request.Scripts.Homing(0, false);
            _f.Until(() => false, 0.1);
            Assert.Equal(0, Status.Scripts.HomingState[0]);
            Assert.True(Stopped(() => Status.Focuser.PositionMicron));
            // Staying above 1000 shows that the focuser did not run on to the hard stop.
            Assert.True(Status.Focuser.PositionMicron > 1000);
        }
    }

    [Collection("Config")]
    public class FocuserConversionTests
    {
        [Fact]
        public void ReversedConversions_AreInverses()
        {
            try
            {
                // Reversed direction with a minimum of 1000000: converting 1234 to encoder counts
                // and back must give 1234 to 6 places.
                Config.Focuser.ReversePositiveDirection = true;
                Config.EFA.MinPositionEncoder[0] = 1000000;
                Assert.Equal(1234, DeviceFocuserClass.ConvertEncoderToUnit(DeviceFocuserClass.ConvertUnitToEncoder(1234)), 6);
            }
            finally
            {
                Config.Focuser.ReversePositiveDirection = false;
                Config.EFA.MinPositionEncoder[0] = 0;
            }
        }
    }
}
