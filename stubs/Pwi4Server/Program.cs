// Stand-in for the mount-control program's HTTP server, which CALNONO's rotator derotation reads
// (TalviRen.SDK.Pwi4Comm) and which the telescope-driver stand-in ASCOM.PWI4.Telescope talks to.
// It simulates an alt-az mount tracking a target (MountSim) and answers GET requests with the
// status as key=value lines:
//   /status
//   /external_devices/update?name=rotator&is_ready_to_observe=True|False  (remembered, echoed in the status)
//   /mount/goto_ha_dec?ha_degs=H&dec_degs=D                                (starts a slew)
// Usage: mono Pwi4Server.exe [--port 8220] [--lat 33] [--ha -10] [--dec 20] [--slew-seconds 5]
// It listens on 127.0.0.1 only and prints gotos and changes of the rotator's readiness.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Net;
using System.Text;

namespace MountStandIn
{
    static class Program
    {
        static int Main(string[] args)
        {
            var opt = new Dictionary<string, string> { { "--port", "8220" }, { "--ha", "-10" }, { "--dec", "20" }, { "--slew-seconds", "5" },
                { "--lat", Environment.GetEnvironmentVariable("MOUNT_STANDIN_LATITUDE") ?? "33" } };
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                if (!opt.ContainsKey(args[i])) { Console.Error.WriteLine("unknown option " + args[i]); return 2; }
                opt[args[i]] = args[i + 1];
            }
            Func<string, double> num = k => double.Parse(opt[k], CultureInfo.InvariantCulture);
            var mount = new MountSim(num("--lat"), num("--ha"), num("--dec"), num("--slew-seconds"));

            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + opt["--port"] + "/");
            listener.Start();
            Console.WriteLine("mount stand-in listening on 127.0.0.1:" + opt["--port"]);
            string readyToObserve = "unknown";
            while (true)
            {
                HttpListenerContext ctx = listener.GetContext();
                var q = ctx.Request.QueryString;
                string path = ctx.Request.Url.AbsolutePath;
                int code = 200;
                if (path == "/external_devices/update" && q["name"] == "rotator" && q["is_ready_to_observe"] != null)
                {
                    if (readyToObserve != q["is_ready_to_observe"])
                        Console.WriteLine("rotator is_ready_to_observe=" + q["is_ready_to_observe"]);
                    readyToObserve = q["is_ready_to_observe"];
                }
                else if (path == "/mount/goto_ha_dec" && q["ha_degs"] != null && q["dec_degs"] != null)
                {
                    Console.WriteLine("goto " + ctx.Request.Url.Query);
                    mount.Goto(double.Parse(q["ha_degs"], CultureInfo.InvariantCulture), double.Parse(q["dec_degs"], CultureInfo.InvariantCulture));
                }
                else if (path != "/status")
                    code = 404;
                string body = code == 200 ? mount.StatusText("rotator.is_ready_to_observe=" + readyToObserve + "\n") : "not found\n";
                byte[] bytes = Encoding.UTF8.GetBytes(body);
                ctx.Response.StatusCode = code;
                ctx.Response.ContentType = "text/plain";
                ctx.Response.ContentLength64 = bytes.Length;
                ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
                ctx.Response.Close();
            }
        }
    }
}
