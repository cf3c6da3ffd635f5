using System.IO;
using System.Net;

namespace TalviRen.SDK {
    /// <summary>
    /// HTTP client of the mount-control program. Each request is a plain GET whose reply is the
    /// program's status as key=value lines. Host and port are settings; the defaults point at this
    /// machine.
    /// </summary>
    public class Pwi4Comm {
        public static string DefaultHost = "127.0.0.1";
        public static int DefaultPort = 8220;

        public string Host = DefaultHost;
        public int Port = DefaultPort;
        public int ServerTimeoutMsec = 5000;

        public string GetStatusText() {
            return Request("/status");
        }

        /// <summary>Sends the request and parses the status that comes back.</summary>
        public Pwi4Status RequestAndGetStatus(string pathAndQuery) {
            return new Pwi4Status(Request(pathAndQuery));
        }

        /// <summary>
        /// The response is closed before returning: the framework allows only two open connections
        /// to one host, so a response left open would stall the third request until it times out.
        /// </summary>
        private string Request(string pathAndQuery) {
            var req = (HttpWebRequest)WebRequest.Create("http://" + Host + ":" + Port + pathAndQuery);
            req.Timeout = ServerTimeoutMsec;
            req.ReadWriteTimeout = ServerTimeoutMsec;
            req.KeepAlive = false;
            using (WebResponse resp = req.GetResponse())
            using (var reader = new StreamReader(resp.GetResponseStream())) {
                return reader.ReadToEnd();
            }
        }
    }
}
