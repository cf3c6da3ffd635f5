/*
 * These tests check the field-derotation maths and the rotator rate that DeviceRotatorClass
 * writes. One test compares ParallacticAngle with a position worked by hand. Two others run
 * AssertRotatorFollowsField, once with a Pwi4Server process reached through Pwi4Comm (direct) and
 * once through the custom driver set in DerotationCustomAscomDriver. The constructor runs before
 * each test: it points HOME at a temporary folder and copies AscomTelescopeStandIn.dll beside the
 * program's assembly. AssertRotatorFollowsField makes service passes through Pass. It measures how
 * far the field angle turns in about a second and checks the rate sent to EFA channel 1 against
 * that turn.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Threading;
using CALNONO;
using TalviRen;
using TalviRen.Astro;
using TalviRen.Maths;
using TalviRen.SDK;
using Xunit;

namespace CALNONO.Tests
{
    public class DerotationTests
    {
        static readonly string RepoRoot = FindRepoRoot();

        static string FindRepoRoot()
        {
            var dir = new DirectoryInfo(Path.GetDirectoryName(typeof(DerotationTests).Assembly.Location));
            // Walks up from the test assembly's folder until a folder holds build.proj.
            while (!File.Exists(Path.Combine(dir.FullName, "build.proj")))
                dir = dir.Parent;
            return dir.FullName;
        }

        public DerotationTests()
        {
            Environment.SetEnvironmentVariable("HOME", Path.Combine(Path.GetTempPath(), "calnono-derotation-tests"));
            // CreateObject finds the telescope-driver stand-ins only beside the program's assembly.
            string driver = Path.Combine(RepoRoot, "bin", "AscomTelescopeStandIn.dll");
            // Overwrites any copy left by an earlier run.
            File.Copy(driver, Path.Combine(Path.GetDirectoryName(typeof(DeviceRotatorClass).Assembly.Location), Path.GetFileName(driver)), true);
        }

        [Fact]
        public void ParallacticAngleOfKnownPosition()
        {
            // Latitude 45, declination 0, hour angle 45 west: altitude 30, azimuth 180 + atan(sqrt 2),
            // parallactic angle atan(1 / sqrt 2).
            double deg = 180 / Math.PI;
            var haDec = new AltAz(Angle.FromDegs(30), Angle.FromDegs(180 + Math.Atan(Math.Sqrt(2)) * deg)).ToHaDec(Angle.FromDegs(45));
            // Compared to 6 decimal places.
            Assert.Equal(Math.Atan(1 / Math.Sqrt(2)) * deg, haDec.ParallacticAngle(Angle.FromDegs(45)).Degs, 6);
        }

        [Fact]
        public void DerotatesWithMountProgram()
        {
            int port = Harness.FreePort();
            var server = Process.Start(new ProcessStartInfo("mono", $"\"{Path.Combine(RepoRoot, "stubs", "Pwi4Server", "bin", "Debug", "net48", "Pwi4Server.exe")}\" --port {port}")
                { UseShellExecute = false, RedirectStandardOutput = true });
            try
            {
                // Pwi4Comm's default port and the MOUNT_STANDIN_PORT variable both carry the port
                // just chosen.
                Pwi4Comm.DefaultPort = port;
                Environment.SetEnvironmentVariable("MOUNT_STANDIN_PORT", port.ToString());
                var comm = new Pwi4Comm();
                // Polls up to 100 times, 100 ms apart, about 10 s in all, until GetStatusText
                // stops throwing WebException. If it never succeeds, the loop just ends and the
                // assertions run anyway.
                for (int i = 0; i < 100; i++)
                {
                    try { comm.GetStatusText(); break; }
                    catch (WebException) { Thread.Sleep(100); }
                }
                AssertRotatorFollowsField(direct: true);
            }
            finally
            {
                // Killed in finally, so the server process does not outlive a failing test.
                server.Kill();
            }
        }

        [Fact]
        public void DerotatesWithCustomDriver()
        {
            AssertRotatorFollowsField(direct: false);
        }

        /// <summary>
        /// Two service passes a second apart: the rate sent to the rotator's EFA channel must turn
        /// the rotator against the field rotation seen between them, plus the error to the target.
        /// </summary>
        static void AssertRotatorFollowsField(bool direct)
        {
            Config.TelescopeSystem.SitechAltAzDeRotateVisible = true;
            Config.TelescopeSystem.DerotateUsePwi4Direct = direct;
            Config.TelescopeSystem.DerotationCustomAscomDriver = "SiTech.Telescope";
            Status.Rotator.DerotationMountLastError = null;
            // Channel 1's encoder starts at 180 rotator units.
            Status.EFADriver.PositionEncoder[1] = Config.Rotator.ConvertUnitToEncoder(180);
            var rotator = new DeviceRotatorClass(20, 150);
            try
            {
                Pass(rotator);  // connects the mount
                var clock = Stopwatch.StartNew();
                double fieldAngle1 = Pass(rotator);
                Request.Rotator.SitechAltAzDeRotateActive = true;  // holds the current field angle
                // Sleeps for whatever remains of a second since the clock started. The rate then
                // uses the elapsed time actually measured.
                Thread.Sleep(Math.Max(0, 1000 - (int)clock.ElapsedMilliseconds));
                double seconds = clock.Elapsed.TotalSeconds;
                double fieldAngle2 = Pass(rotator);

                Assert.Null(Status.Rotator.DerotationMountLastError);
                Assert.True(Status.Rotator.IsDerotating);
                // For example, a field angle moving from 10.000 to 10.015 over 1.0 s gives a
                // fieldRate of 0.015 degrees per second. The rotator must then turn at -0.015 plus
                // errorDegs.
                double fieldRate = (fieldAngle2 - fieldAngle1) / seconds;
                double errorDegs = MathUtil.Rerange(Status.Rotator.TargetFieldAngleDegree - Status.Rotator.EffectiveFieldAngleDegree, -180, 180);
                // The rate is in encoder counts per second. Subtracting ConvertEncoderToUnit(0)
                // removes any constant offset of the conversion and leaves the rate in rotator
                // units per second.
                double rotatorRate = MathUtil.Rerange(Config.Rotator.ConvertEncoderToUnit(Request.EFADriver.NewRateRequested_EncoderPerSec[1]) - Config.Rotator.ConvertEncoderToUnit(0), -180, 180);
                // A field rate this slow would be lost in the 0.001 tolerance of the next check.
                Assert.True(Math.Abs(fieldRate) > 0.005, "field rotation too slow to measure: " + fieldRate);
                Assert.Equal(-fieldRate + errorDegs, rotatorRate, 0.001);
            }
            finally
            {
                // Static settings: leave no derotation on for the other tests.
                Config.TelescopeSystem.SitechAltAzDeRotateVisible = false;
                Request.Rotator.SitechAltAzDeRotateActive = false;
            }
        }

        static double Pass(DeviceRotatorClass rotator)
        {
            // Stamps channel 1's position time with now before the status is read, then writes to
            // the driver. Returns the field angle seen in that pass.
            Status.EFADriver.PositionEncoder_DateTime[1] = DateTime.Now;
            rotator.ServiceGetStatusFromDriver();
            rotator.ServiceWriteToDriver();
            return Status.Rotator.TelescopeFieldAngleDegree;
        }
    }
}
