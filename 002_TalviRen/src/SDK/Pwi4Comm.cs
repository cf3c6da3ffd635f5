using System;
using TalviRen.Net;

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

        private string Request(string pathAndQuery) {
            return WebUtils.HttpGetString("http://" + Host + ":" + Port + pathAndQuery, ServerTimeoutMsec);
        }
    }
}
