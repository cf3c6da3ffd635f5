// Stand-in for the mount-control program's telescope driver (ProgId ASCOM.PWI4.Telescope). Like
// the real one it holds no mount of its own: every answer comes from the mount program's HTTP
// server (here the Pwi4Server stand-in) at 127.0.0.1, port MOUNT_STANDIN_PORT or 8220.
// CommandString(name) returns the value of that key in the server's status.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;

namespace MountStandIn
{
    [ProgId("ASCOM.PWI4.Telescope")]
    public class MountProgramTelescope
    {
        bool connected;

        public bool Connected
        {
            get { return connected; }
            set
            {
                if (value) Status();   // throws when the server does not answer
                connected = value;
            }
        }

        public bool Slewing { get { return bool.Parse(Value("mount.is_slewing")); } }
        public bool Tracking { get { return bool.Parse(Value("mount.is_tracking")); } }
        public double Altitude { get { return Number("mount.altitude_degs"); } }
        public double Azimuth { get { return Number("mount.azimuth_degs"); } }
        public double SiteLatitude { get { return Number("site.latitude_degs"); } }

        public string CommandString(string command, bool raw)
        {
            return Value(command);
        }

        double Number(string key)
        {
            return double.Parse(Value(key), CultureInfo.InvariantCulture);
        }

        string Value(string key)
        {
            if (!connected) throw new InvalidOperationException("Not connected");
            string v;
            if (!Status().TryGetValue(key, out v)) throw new ArgumentException("Unknown status item " + key);
            return v;
        }

        static Dictionary<string, string> Status()
        {
            string port = Environment.GetEnvironmentVariable("MOUNT_STANDIN_PORT") ?? "8220";
            var req = (HttpWebRequest)WebRequest.Create("http://127.0.0.1:" + port + "/status");
            req.Timeout = 2000;
            req.KeepAlive = false;
            var values = new Dictionary<string, string>();
            using (var resp = req.GetResponse())
            using (var reader = new StreamReader(resp.GetResponseStream()))
            {
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    int eq = line.IndexOf('=');
                    if (eq > 0) values[line.Substring(0, eq)] = line.Substring(eq + 1);
                }
            }
            return values;
        }
    }
}
