// CALNONO's TCP server (ServerClass, started by TelescopeClass) from a plain TCP client: the status
// reply, each command group, as an HTTP request or as the raw line the ASCOM driver sends, and the
// error replies. The server listens on a free port, not on the usual 55555.
using System;
using System.Net.Sockets;
using Xunit;

namespace CALNONO.Tests
{
    /// <summary>
    /// xUnit runs the classes of one collection one after another, so the static Config, Status and
    /// Request values these tests set are not changed by the other "Config" classes while they run.
    /// </summary>
    [Collection("Config")]
    public class ServerTests : IDisposable
    {
        static int port;
        /// <summary>
        /// One TelescopeClass and one listener serve every test of the class, because Start runs
        /// once, when the class's statics are first used.
        /// </summary>
        static readonly TelescopeClass Telescope = Start();

        static TelescopeClass Start()
        {
            Config.Server.State = 0; // no listener on the usual port while TelescopeClass starts
            var telescope = new TelescopeClass();
            // The free port is picked after the constructor, and State and Port are set before
            // startStopTheServer, which opens or closes the listener by Config.Server.State
            // (StateZeroStopsTheListener relies on this).
            port = Harness.FreePort();
            Config.Server.State = 1;
            Config.Server.Port = port;
            telescope.Server.startStopTheServer();
            return telescope;
        }

        /// <summary>
        /// xUnit makes a new instance for each test and disposes it afterwards, so flags are
        /// cleared both before and after every test, and each assertion sees only what that test's
        /// command set.
        /// </summary>
        public ServerTests() => Dispose();

        /// <summary>Clears the requests the commands raise, so that no later service pass acts on them.</summary>
        public void Dispose()
        {
            Request.Focuser.Flag_Connect = Request.Focuser.Flag_Disconnect = Request.Focuser.NewRate_Flag = Request.Focuser.NewTarget_Flag = false;
            Request.Rotator.Flag_Connect = Request.Rotator.Flag_Stop = Request.Rotator.NewTarget_Flag = Request.Scripts.HomingStart_Flag[1] = false;
            Request.Mount.Flag_Connect = Request.Mount.Flag_Disconnect = Request.Mount.Flag_NewTargetRaDec = false;
        }

        /// <summary>Sends one request and reads the reply until the server closes the connection.</summary>
        static string Ask(string request) => Harness.Ask(port, request);

        /// <summary>
        /// The query is wrapped in a GET request line, a Host header and the empty line that ends
        /// the headers.
        /// </summary>
        static string Get(string query) => Ask("GET /" + query + " HTTP/1.1\r\nHost: localhost\r\n\r\n");

        [Fact]
        public void StatusReplyHoldsConfigAndStatusOfEachDevice()
        {
            string reply = Ask("?device=focuser&cmd=getsystem");
            Assert.StartsWith("HTTP/1.1 200 OK", reply);
            // The expected maximum is encoder counts of index 0 divided by counts per unit,
            // rounded to a whole number, e.g. 50000 / 10 gives "5000".
            string maxPosition = (Config.EFA.MaxPositionEncoder[0] / Config.Focuser.EncoderCountsPerUnit).ToString("0");
            Assert.Contains("<config><focuser><max_position>" + maxPosition + "</max_position>", reply);
            Assert.Contains("<status><focuser><connected>", reply);
            foreach (string tag in new[] { "<rotator>", "<mount>", "<temperature>", "<ascom>", "<fans>", "</system>" })
                Assert.Contains(tag, reply);
        }

        [Fact]
        public void FocuserCommandsSetItsRequests()
        {
            // The trailing "&" shows that an empty last parameter is accepted.
            Ask("?device=focuser&cmd=connect&");
            Assert.True(Request.Focuser.Flag_Connect);
            Ask("?device=focuser&cmd=move&position=1234&");
            Assert.Equal(1234, Request.Focuser.NewTarget_Micron);
            Get("?device=focuser&cmd=move&increment=-20");
            // An increment is relative to the current position, e.g. PositionMicron 500 gives a
            // target of 480.
            Assert.Equal(Status.Focuser.PositionMicron - 20, Request.Focuser.NewTarget_Micron);
            Get("?device=focuser&cmd=stop");
            Assert.True(Request.Focuser.NewRate_Flag);
            // Stop is sent as a new rate of zero, not as a flag of its own.
            Assert.Equal(0, Request.Focuser.NewRate_MicronsPerSec);
            Get("?device=focuser&cmd=disconnect");
            Assert.True(Request.Focuser.Flag_Disconnect);
        }

        [Fact]
        public void RotatorCommandsTakeANumberGivenLast()
        {
            Get("?device=rotator&cmd=connect");
            Assert.True(Request.Rotator.Flag_Connect);
            Get("?device=rotator&cmd=move&position=45.5");
            Assert.Equal(45.5, Request.Rotator.NewTarget_Degree);
            Ask("?device=rotator&cmd=move&increment=10");
            Assert.Equal(Status.Rotator.PositionDegree + 10, Request.Rotator.NewTarget_Degree);
            Get("?device=rotator&cmd=stop");
            Assert.True(Request.Rotator.Flag_Stop);
            Get("?device=rotator&cmd=findhome");
            // findhome raises the homing script flag at index 1, the one Dispose clears.
            Assert.True(Request.Scripts.HomingStart_Flag[1]);
        }

        [Fact]
        public void MountCommandsConnectAndTakeATargetGivenLast()
        {
            Get("?device=mount&cmd=connect");
            Assert.True(Request.Mount.Flag_Connect);
            // %20 decodes to spaces, so RA is "6 00 00", which is 6 h × 15° = 90° = π/2, and Dec
            // "-30 00 00" is -π/6.
            Get("?device=mount&cmd=move&ra=6%2000%2000&dec=-30%2000%2000");
            Assert.True(Request.Mount.Flag_NewTargetRaDec);
            Assert.Equal(Math.PI / 2, Request.Mount.Flag_NewTargetRaRad, 6);
            Assert.Equal(-Math.PI / 6, Request.Mount.Flag_NewTargetDecRad, 6);
            Get("?device=mount&cmd=disconnect");
            Assert.True(Request.Mount.Flag_Disconnect);
        }

        [Fact]
        public void FansAndHeaterSettings()
        {
            Get("?device=fans&mode=off");
            Assert.True(Status.Fans.IgnoreConfig_SetFansOff);
            Get("?device=fans&mode=normal");
            Assert.False(Status.Fans.IgnoreConfig_SetFansOff);
            // The power of 150 is stored as 100 percent, and mode "control" as State 2.
            Assert.StartsWith("HTTP/1.1 200 OK", Get("?device=heater&index=1&mode=control&power=150"));
            Assert.Equal(2, Config.Heater.State[1]);
            Assert.Equal(100, Config.Heater.PowerPercent_WhenOn[1]);
        }

        [Fact]
        public void AutoFocusLogOfAClient()
        {
            // Log lines are read back by the client id that was active when they were written.
            Status.Scripts.AutoFocus.SetActiveFocusClientId("client7");
            Status.Scripts.AutoFocus.Log("focus step 3");
            Assert.Contains("focus step 3", Get("autofocuslog?clientId=client7"));
            Assert.Contains("ERROR: Must specify alphanumeric clientId", Get("autofocuslog"));
        }

        [Theory]
        [InlineData("?device=heater&mode=on", "Missing required parameter: index")]
        [InlineData("?device=heater&index=x", "Unable to parse integer parameter: 'index'")]
        [InlineData("?device=heater&index=2&mode=on", "Invalid index: 2")]
        [InlineData("?device=heater&index=0&mode=warm", "Invalid mode: warm")]
        public void HeaterErrorsAreBadRequestsThatCloseTheConnection(string query, string error)
        {
            // Each row hits one check: a missing index, an index that is not an integer, an index
            // out of range (index 1 is accepted elsewhere, 2 is not), or an unknown mode. The body
            // after the blank line is the message alone.
            string reply = Get(query);
            Assert.StartsWith("HTTP/1.1 400 Bad Request", reply);
            Assert.EndsWith("\r\n\r\n" + error, reply);
        }

        [Fact]
        public void AClientThatResetsTheConnectionLeavesTheServerRunning()
        {
            var client = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
            client.Connect("127.0.0.1", port);
            // The pause lets the server accept the connection before it is reset.
            System.Threading.Thread.Sleep(200);
            // With lingering on and a timeout of zero, Close sends a reset instead of an orderly
            // shutdown.
            client.LingerState = new LingerOption(true, 0); // Close resets the connection
            client.Close();
            // The pause gives the server time to meet the reset before the next request checks
            // that it still answers.
            System.Threading.Thread.Sleep(500);
            Assert.StartsWith("HTTP/1.1 200 OK", Ask("?device=focuser&cmd=getsystem"));
        }

        [Fact]
        public void StateZeroStopsTheListener()
        {
            try
            {
                Config.Server.State = 0;
                Telescope.Server.startStopTheServer();
                // The TcpClient constructor connects at once, so a refused connection throws here.
                Assert.Throws<SocketException>(() => new TcpClient("127.0.0.1", port));
            }
            finally
            {
                // The listener is restarted even when the assertion fails, because the rest of the
                // class shares it.
                Config.Server.State = 1;
                Telescope.Server.startStopTheServer();
            }
        }
    }
}
