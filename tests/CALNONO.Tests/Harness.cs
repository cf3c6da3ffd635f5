// What several tests need of the running program: a free port for its server, its service loop
// run until a condition holds, a request to its server, and a control of its windows by name.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Windows.Forms;

namespace CALNONO.Tests
{
    static class Harness
    {
        /// <summary>A TCP port that is free on this machine.</summary>
        internal static int FreePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        /// <summary>The one control of that name within parent, at any depth.</summary>
        internal static T Find<T>(Control parent, string name) where T : Control => (T)parent.Controls.Find(name, true).Single();

        /// <summary>Runs the program's service loop until done, or for the time given.</summary>
        internal static bool Until(TelescopeClass telescope, Func<bool> done, double seconds, int sleepMsec = 50)
        {
            DateTime end = DateTime.Now.AddSeconds(seconds);
            while (!done() && DateTime.Now < end)
            {
                telescope.Service();
                Thread.Sleep(sleepMsec);
            }
            return done();
        }

        /// <summary>Sends one request to the server and reads the reply until it closes the connection.</summary>
        internal static string Ask(int port, string request)
        {
            using (var client = new TcpClient("127.0.0.1", port))
            {
                client.ReceiveTimeout = 5000;
                byte[] bytes = Encoding.ASCII.GetBytes(request);
                client.GetStream().Write(bytes, 0, bytes.Length);
                return new StreamReader(client.GetStream()).ReadToEnd();
            }
        }
    }
}
