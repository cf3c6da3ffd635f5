using System;
using System.IO;
using System.Net;

namespace TalviRen.Net {
    internal class WebUtils {
        /// <summary>
        /// Throws WebException on connection failure, timeout or an error status; the response and
        /// reader are closed before returning, so the connection to the host is free again.
        /// </summary>
        public static String HttpGetString( String url, int timeoutMsec ) {
			HttpWebRequest req = (HttpWebRequest) WebRequest.Create(url);
			req.Timeout = timeoutMsec;
			req.KeepAlive = false;
			using (WebResponse resp = req.GetResponse()) {
				Stream stream = resp.GetResponseStream();
				// Timeout alone covers only getting the response, so reading the body needs its own
				// limit.
				stream.ReadTimeout = timeoutMsec;
				using (StreamReader streamReader = new StreamReader(stream))
					return streamReader.ReadToEnd();
			}
		}
    }
}
