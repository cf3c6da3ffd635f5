// Test fixture: joins a device stand-in of stubs/ (a console program speaking the device's bytes on
// standard input and output) to a pseudo-terminal with socat, which the driver opens as its serial
// port. The link is a /dev/ttyUSB<n> name, which Mono's SerialPort.GetPortNames() lists; the test
// process needs LD_PRELOAD of bin/libttyshim.so (test.sh sets it) for SerialPort.Open on it.
using System;
using System.Diagnostics;
using System.IO;
using System.Threading;

namespace CALNONO.Tests
{
    internal sealed class SerialStandIn : IDisposable
    {
        readonly Process _socat;

        /// <summary>The link to give the driver as its port name.</summary>
        internal string PortName { get; }

        /// <param name="standInExe">Path of the stand-in's exe, relative to the repository root.</param>
        internal SerialStandIn(string standInExe, string arguments = "")
        {
            string exe = Path.Combine(RepoRoot, standInExe);
            if (!File.Exists(exe))
                throw new FileNotFoundException("stand-in not built", exe);
            // A number picked at random keeps stand-ins started at the same time apart.
            int n = new Random().Next(100, 1000);
            while (File.Exists("/dev/ttyUSB" + n)) n++;
            PortName = "/dev/ttyUSB" + n;
            // socat's output is caught, so that it holds open no pipe of the test run's own.
            var psi = new ProcessStartInfo("socat", $"PTY,link={PortName},raw,echo=0 \"EXEC:mono {exe} {arguments}".TrimEnd() + "\"")
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardError = true
            };
            _socat = Process.Start(psi);
            for (int i = 0; i < 100 && !File.Exists(PortName); i++)
                Thread.Sleep(100);
            if (!File.Exists(PortName))
            {
                Dispose();
                throw new TimeoutException("socat made no link " + PortName);
            }
        }

        internal static string RepoRoot
        {
            get
            {
                var dir = new DirectoryInfo(Path.GetDirectoryName(typeof(SerialStandIn).Assembly.Location));
                while (dir != null && !File.Exists(Path.Combine(dir.FullName, "build.proj")))
                    dir = dir.Parent;
                return dir?.FullName ?? throw new DirectoryNotFoundException("repository root");
            }
        }

        /// <summary>Stops socat, which ends the stand-in and removes the link.</summary>
        public void Dispose()
        {
            try
            {
                // SIGTERM, which socat passes on to the stand-in (Process.Kill would send SIGKILL).
                if (!_socat.HasExited)
                    Process.Start("kill", "-TERM " + _socat.Id).WaitForExit();
                if (!_socat.WaitForExit(5000))
                    _socat.Kill();
            }
            catch (InvalidOperationException) { }
            _socat.Dispose();
        }
    }
}
