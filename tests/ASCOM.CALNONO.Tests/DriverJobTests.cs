// The focuser driver's jobs against a running CALNONO, started as the README starts it: through a
// copy of the Mono binary named CALNONO (the driver looks for a process of that name), here with
// HOME at a temporary folder whose Config.txt points the EFA at its stand-in (stubs/EfaDevice on a
// pseudo-terminal). The driver always talks to port 55555. Needs a display (Xvfb) and the build.
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using CALNONO.Tests;
using Xunit;

namespace ASCOM.CALNONO.Tests
{
    public class DriverJobTests
    {
        [Fact]
        public void ConnectMoveHaltAndDisconnect()
        {
            // The driver's port must be free for the program started here (another CALNONO would answer).
            var probe = new TcpListener(IPAddress.Loopback, 55555);
            probe.Start();
            probe.Stop();
            string home = Path.Combine(Path.GetTempPath(), "calnono" + Guid.NewGuid().ToString("N"));
            using (var efa = new SerialStandIn("stubs/EfaDevice/bin/Debug/net48/EfaDevice.exe"))
            using (Process program = StartCalnono(home, efa.PortName))
            {
                try
                {
                    var focuser = new Focuser();
                    focuser.Connected = true;
                    Assert.True(focuser.Connected);
                    Assert.Equal(25000, focuser.MaxStep);
                    Assert.Equal(25000, focuser.MaxIncrement);

                    int target = focuser.Position + 300;
                    focuser.Move(target);
                    WaitWhileMoving(focuser);
                    Assert.Equal(target, focuser.Position);
                    Assert.Equal(20.0, focuser.Temperature);

                    focuser.Move(target + 5000);
                    Thread.Sleep(500);
                    focuser.Halt();
                    WaitWhileMoving(focuser);
                    int halted = focuser.Position;
                    Assert.InRange(halted, target + 1, target + 4999);
                    Thread.Sleep(1000);
                    Assert.Equal(halted, focuser.Position);

                    focuser.Connected = false;
                    Assert.False(focuser.Connected);
                    focuser.Dispose();
                }
                finally
                {
                    program.Kill();
                    Directory.Delete(home, true);
                }
            }
        }

        [Fact]
        public void ConnectsToAServerStillStartingAfterIdleTime()
        {
            // The driver idles past its 15-second connect window, then asks for a program that is
            // not running yet: it launches it (a script that does nothing) and the server answers a
            // second later. The reply has no temperature, and its closing tag comes in two pieces.
            string programFiles = Path.Combine(Path.GetTempPath(), "calnono" + Guid.NewGuid().ToString("N"));
            string exe = Path.Combine(programFiles, "ZenbeTro Instruments", "CALNONO", "CALNONO.exe");
            Directory.CreateDirectory(Path.GetDirectoryName(exe));
            File.WriteAllText(exe, "#!/bin/sh\n");
            Process.Start("chmod", "+x \"" + exe + "\"").WaitForExit();
            string oldProgramFiles = Environment.GetEnvironmentVariable("PROGRAMFILES(X86)");
            Environment.SetEnvironmentVariable("PROGRAMFILES(X86)", programFiles);
            var server = new TcpListener(IPAddress.Loopback, 55555);
            var focuser = new Focuser();
            try
            {
                Thread.Sleep(16000);
                new Thread(() => { Thread.Sleep(1000); server.Start(); AnswerInTwoPieces(server); }) { IsBackground = true }.Start();
                focuser.Connected = true;
                Assert.True(focuser.Connected);
                Assert.Equal(1234, focuser.Position);
                Assert.Equal(20000, focuser.MaxStep);
                Assert.Equal(-101.0, focuser.Temperature);
                focuser.Connected = false;
            }
            finally
            {
                focuser.Dispose();
                server.Stop();
                Environment.SetEnvironmentVariable("PROGRAMFILES(X86)", oldProgramFiles);
                Directory.Delete(programFiles, true);
            }
        }

        /// <summary>Answers every request with the same status until the listener stops.</summary>
        static void AnswerInTwoPieces(TcpListener server)
        {
            const string reply = "<?xml version=\"1.0\" encoding=\"UTF-8\"?><system><date_config>2026-12-16</date_config>" +
                "<time_config>03:00:00</time_config><config><focuser><max_position>20000</max_position></focuser></config>" +
                "<status><focuser><connected>True</connected><connecting>False</connecting><position>1234</position>" +
                "<moving>False</moving></focuser></status></sys";
            try
            {
                while (true)
                    using (TcpClient client = server.AcceptTcpClient())
                    {
                        client.NoDelay = true;
                        NetworkStream stream = client.GetStream();
                        stream.Read(new byte[2000], 0, 2000);
                        byte[] first = System.Text.Encoding.ASCII.GetBytes(reply), second = System.Text.Encoding.ASCII.GetBytes("tem>\r\n");
                        stream.Write(first, 0, first.Length);
                        Thread.Sleep(100);
                        stream.Write(second, 0, second.Length);
                    }
            }
            catch (SocketException) { }   // the listener stopped
            catch (InvalidOperationException) { }
        }

        static Process StartCalnono(string home, string efaPort)
        {
            string config = Path.Combine(home, "ZenbeTro Instruments", "CALNONO", "Config");
            Directory.CreateDirectory(config);
            File.WriteAllLines(Path.Combine(config, "Config.txt"), new[] {
                "System,EnabledControllers_EFA,True", "EFA,ComPortString," + efaPort,
                "EFA,MaxPositionEncoder_0,2500000", "Focuser,EncoderCountsPerUnit,100",
                "Server,Port,55555", "Server,State,1" });
            string mono = Path.Combine(home, "CALNONO");
            File.Copy(Process.GetCurrentProcess().MainModule.FileName, mono);
            Process.Start("chmod", "+x " + mono).WaitForExit();
            var start = new ProcessStartInfo(mono, Path.Combine(SerialStandIn.RepoRoot, "bin", "CALNONO.exe")) { UseShellExecute = false };
            start.EnvironmentVariables["HOME"] = home;
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            return Process.Start(start);
        }

        static void WaitWhileMoving(Focuser focuser)
        {
            for (int i = 0; i < 120 && focuser.IsMoving; i++)
                Thread.Sleep(250);
        }
    }
}
