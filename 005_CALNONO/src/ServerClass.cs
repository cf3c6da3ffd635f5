/*
 * Runs a small HTTP-style TCP server that reads one request per connection, turns query parameters
 * into focuser, rotator, mount, fan and heater commands through Request, Status and Config, and
 * answers with an XML status document before closing the connection. startStopTheServer builds the
 * listener from Config.Server and starts a background accept thread. That thread and the accept
 * loop share the tcpListener and IsEnabled fields: replacing or clearing the listener, or clearing
 * IsEnabled, ends the loop. Each accepted socket gets a ClientHandler, which starts one
 * asynchronous read. OnReadComplete then parses, dispatches and replies, with early exits for the
 * autofocus log path and heater errors.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Runtime.Remoting;
using System.Diagnostics;
using System.IO;
using System.Threading;

namespace CALNONO
    {
    class ServerClass
        {
        /// <summary>
        /// Current listener, or null while the server is off or after a failed start;
        /// startStopTheServer replaces it, and accept threads compare against it to know when to
        /// exit.
        /// </summary>
        TcpListener tcpListener;
        /// <summary>
        /// Set true only after a listener has started and false when the configured state is off or
        /// the start fails; the accept loop runs only while it is true.
        /// </summary>
        internal bool IsEnabled = false;
        private String[] commandStringArray = new String[20];

        internal ServerClass() {
            }
        /// <summary>
        /// Starts a background accept thread bound to the listener that is current at this moment.
        /// </summary>
        private void StartServerThread() {
            // The listener is copied into a local so the thread keeps serving this instance; later
            // replacement of the field is what tells the thread to stop.
            TcpListener listener = tcpListener;
            Thread t = new Thread(() => ServerThread(listener));
            t.Name = "ServerThread";
            // A background thread does not keep the process running when the foreground threads
            // end.
            t.IsBackground = true;
            t.Start();
            }

        // Each thread serves the listener it was started for, and ends once that one is replaced.
        private void ServerThread(TcpListener listener) {
            // If AcceptSocket throws, the error is traced and the loop test runs again, so a
            // listener that has been replaced or set to null ends the thread instead of looping on
            // it.
            while (IsEnabled && listener == tcpListener)
                {
                try {
                    // AcceptSocket blocks until a client connects; the handler is not stored
                    // anywhere, and from here on the connection is driven by its read callback.
                    Socket socketForClient = listener.AcceptSocket();
                    ClientHandler handler = new ClientHandler(socketForClient);
                    handler.StartRead();


                    }
                catch (Exception E) {
                    Trace.WriteLine("TCP Server error: "+E.ToString());
                    }
                }
            }

        internal void Service()
        {
        }

        /// <summary>
        /// Non-blocking way to accept clients: takes at most one pending connection per call, using
        /// Pending so AcceptSocket never waits. Any exception is discarded, including the one
        /// raised when tcpListener is null, so a call while the server is off does nothing.
        /// </summary>
        public void checkForClients()
        {
            try {
                    if (tcpListener.Pending()) {
                        Socket socketForClient = tcpListener.AcceptSocket();
                        ClientHandler handler = new ClientHandler(socketForClient);
                        handler.StartRead();
                        }
                    }
            catch {
                }
            }

        /// <summary>
        /// Applies the current Config.Server state and port. Any existing listener is always
        /// stopped and dropped first, then a new one is created unless the state is off. Calling it
        /// again after a config change restarts the server with the new settings.
        /// </summary>
        public void startStopTheServer()
        {
                // The old listener is stopped before a new one binds, which frees the port and
                // changes the field, so the old accept thread's loop test fails.
                if (tcpListener != null) {
                    try {
                        tcpListener.Stop();
                        tcpListener = null;
                        }
                    catch {
                        }
                    }

                // The localhost state binds to the loopback address only; every other state that
                // is not off listens on all interfaces.
                if (Config.Server.State != (int)enumServerState.off) {
                    try {
                        if (Config.Server.State == (int)enumServerState.localhost)
                            tcpListener = new TcpListener(IPAddress.Parse("127.0.0.1"), Config.Server.Port);
                        else
                            tcpListener = new TcpListener(IPAddress.Any, Config.Server.Port);
                        tcpListener.Start();
                        // IsEnabled must be true before the thread starts, because the loop tests
                        // it on entry and would otherwise exit at once.
                        IsEnabled = true;
                        StartServerThread();
                        }
                    catch (Exception e) {
                        // On any failure, such as Start throwing because the port cannot be bound,
                        // the server is left fully off and the reason is logged.
                        tcpListener = null;
                        IsEnabled = false;
                        Log.WriteString("Server, cannot listen on port " + Config.Server.Port + ": " + e.Message);
                        }
                    }
                else
                    IsEnabled = false;
        }


        /// <summary>
        /// Serves one accepted connection: a single asynchronous read of up to 1024 bytes, then one
        /// response, then everything is closed. The whole request must arrive in that first read;
        /// bytes beyond the buffer, or sent later, are never read.
        /// </summary>
        class ClientHandler
            {
            /// <summary>
            /// Receives the one read; its 1024-byte size caps how much of the request is parsed.
            /// </summary>
            byte[] buffer;
            Socket socket;
            NetworkStream networkStream;
            AsyncCallback callbackRead;  // the AsyncCallback points to the method which will be called when the read is complete


            public ClientHandler(Socket socketForClient) {
                socket = socketForClient;
                buffer = new byte[1024];
                networkStream = new NetworkStream(socketForClient);
                // The callback delegate is created once here and passed to BeginRead in StartRead.
                callbackRead = new AsyncCallback(OnReadComplete);
                }

            /// <summary>
            /// Begins the only read on this connection; OnReadComplete runs when data arrives or
            /// the peer closes.
            /// </summary>
            public void StartRead() {
                try
                    {
                    // If BeginRead throws, the error is discarded and OnReadComplete never runs
                    // for this connection.
                    networkStream.BeginRead(buffer, 0, buffer.Length, callbackRead, null);
                    }
                catch { }
            }

            /// <summary>
            /// Writes a minimal HTTP 400 reply with a plain-text body and closes the writer and
            /// socket. Content-Length is the character count; the texts passed in are built from
            /// ASCII-decoded request text, so each character is one byte. For example, "Invalid
            /// index: 7" is 16 characters and gives Content-Length: 16. Callers return straight
            /// after, so no XML status follows.
            /// </summary>
            void RespondWithError(NetworkStream netStream, string errorText)
            {
                var stream = new StreamWriter(netStream);
                stream.Write("HTTP/1.1 400 Bad Request\r\n");
                stream.Write("Content-Type: text/plain\r\n");
                stream.Write(string.Format("Content-Length: {0}\r\n", errorText.Length));
                stream.Write("Connection: close\r\n");
                stream.Write("\r\n");
                stream.Write(errorText);
                stream.Flush();
                // Closing the StreamWriter also closes the underlying network stream.
                stream.Close();
                socket.Close();
            }

            /// <summary>
            /// Read callback that does all the work for a request. It ends the read and decodes the
            /// bytes as ASCII, then extracts clientId and handles the /autofocuslog path
            /// separately. Otherwise it trims the text to the query string, picks the device and
            /// runs its command. Every path that does not return early ends by writing the same XML
            /// status document and closing the connection.
            /// </summary>
            void OnReadComplete(IAsyncResult ar)
                {
                // Default device, so a query with cmd= but no recognised device= acts on the
                // focuser; for example device=dome leaves it as focuser.
                string device = "focuser";


                int bytesRead;
                try
                    {
                    // EndRead returns the byte count; 0 means the peer closed without sending, and
                    // that case skips parsing but still gets the status reply.
                    bytesRead = networkStream.EndRead(ar);
                    }
                catch (IOException)
                    {
                    // the client reset the connection
                    networkStream.Close();
                    // On a reset connection nothing is written; the stream and socket are closed
                    // and the callback ends.
                    socket.Close();
                    return;
                    }
                // Parsing runs only when data arrived; an empty read goes straight to the status
                // output below.
                if (bytesRead > 0)     // Only if data was read from the socket
                    {
                    // Convert it to a string
                    string s = Encoding.ASCII.GetString(buffer, 0, bytesRead);

                    // Extract clientId (if exists)
                    string clientId = "";
                    // Takes the first clientId parameter and keeps only its leading letters and
                    // digits; "?clientId=ab12&cmd=x" gives "ab12", and "clientId=ab-12" gives "ab"
                    // because the match stops at the dash.
                    var clientIdMatch = System.Text.RegularExpressions.Regex.Match(s,
                        @"[?&]clientId=([a-zA-Z0-9]+)");
                    if (clientIdMatch.Success)
                    {
                        clientId = clientIdMatch.Groups[1].Value;
                    }

                    // The leading space matches the path right after the method token, as in "GET
                    // /autofocuslog?clientId=ab12 HTTP/1.1"; the test is a plain Contains on the
                    // whole request text. This path replies with plain log lines instead of the
                    // XML status.
                    if (s.Contains(" /autofocuslog"))
                    {
                        var logStreamWriter = new StreamWriter(networkStream);
                        try
                        {
                            logStreamWriter.Write("HTTP/1.1 200 OK\r\n");
                            logStreamWriter.Write("\r\n");
                            // Without a usable clientId the reply is still 200, with a one-line
                            // error as the body.
                            if (clientId == "")
                            {
                                logStreamWriter.WriteLine("ERROR: Must specify alphanumeric clientId");
                            }
                            else
                            {
                                string[] messages =
                                    Status.Scripts.AutoFocus.GetLogMessages(clientId);
                                foreach (string message in messages)
                                {
                                    logStreamWriter.WriteLine(message);
                                }
                            }
                            logStreamWriter.Flush();
                        }
                        catch { }
                        // The stream and socket are closed and the fields cleared; the return
                        // skips the XML status output.
                        logStreamWriter.Close();
                        networkStream.Close();
                        socket.Close();
                        networkStream = null;
                        socket = null;

                        return;
                    }
                    // A query is processed only if a '?' appears within the first 100 characters;
                    // in "GET /?device=mount&cmd=stop HTTP/1.1" it is at index 5. With no '?'
                    // there, no command runs, but the status reply is still sent.
                    int nIndex = s.IndexOf("?");
                    if (nIndex != -1 && nIndex < 100)
                        {
                        // From here s starts at '?', so every later IndexOf test uses > 0 to mean
                        // found, since index 0 holds the '?'.
                        s = s.Substring(nIndex);
                        if (s.ToUpper().Contains("HTTP"))
                            {
                            // Everything from "HTTP" on, the protocol version and headers, is cut
                            // off so later searches see only the query; "?device=fans&mode=off
                            // HTTP/1.1..." becomes "?device=fans&mode=off " with a trailing space.
                            int i = s.IndexOf("HTTP");
                            s = s.Substring(0, i);
                            }

                        // The device= key is found case-sensitively, while the values are compared
                        // lowercased. m3rotate and m3tilt are tested before m3 because "device=m3"
                        // is a prefix of both. Device values with no branch below, such as the m3
                        // ones, just fall through to the status reply.
                        int j = s.IndexOf("device=");
                        if (j > 0)
                            {
                            if (s.ToLower().IndexOf("device=focuser") > 0) device = "focuser";
                            else if (s.ToLower().IndexOf("device=rotator") > 0) device = "rotator";
                            else if (s.ToLower().IndexOf("device=mount") > 0) device = "mount";
                            else if (s.ToLower().IndexOf("device=m3rotate") > 0) device = "m3rotate";
                            else if (s.ToLower().IndexOf("device=m3tilt") > 0) device = "m3tilt";
                            else if (s.ToLower().IndexOf("device=m3") > 0) device = "m3";
                            else if (s.ToLower().IndexOf("device=fans") > 0) device = "fans";
                            else if (s.ToLower().IndexOf("device=heater") > 0) device = "heater";
                            if (Config.Log.Ascom.Enabled)
                                {
                                }
                            }
                        // Focuser commands need cmd=. Matching is by substring, so "cmd=stop"
                        // would also match "cmd=stopautofocus"; that is why both autofocus
                        // commands are tested before the plain stop.
                        if (device == "focuser")
                            {
                            j = s.IndexOf("cmd=");
                            if (j > 0)
                                {
                                if (s.IndexOf("cmd=connect") > 0) Request.ConnectDevice((int)enumAddress.Focuser);
                                else if (s.IndexOf("cmd=disconnect") > 0) Request.DisconnectDevice((int)enumAddress.Focuser);
                                else if (s.IndexOf("cmd=move") > 0)
                                    {
                                    try
                                        {
                                        // increment= is tested first and moves relative to the
                                        // current position; with PositionMicron at 5000,
                                        // increment=-250 targets 4750. position= is an absolute
                                        // target in microns. Each value runs up to the next '&',
                                        // and a value that does not parse is swallowed by the
                                        // catch, so nothing moves.
                                        if (s.Contains("increment="))
                                            {
                                            string tempString = "increment=";
                                            string numString = s.Substring(s.IndexOf(tempString) + tempString.Length);
                                            int idx2 = numString.IndexOf("&");
                                            if (idx2 >= 0) numString = numString.Substring(0, idx2);
                                            double delta = Convert.ToDouble(numString);
                                            Request.Focuser.NewTarget_Microns(delta + Status.Focuser.PositionMicron);
                                            }
                                        else if (s.Contains("position="))
                                            {
                                            string tempString = "position=";
                                            string numString = s.Substring(s.IndexOf(tempString) + tempString.Length);
                                            int idx2 = numString.IndexOf("&");
                                            if (idx2 >= 0) numString = numString.Substring(0, idx2);
                                            double position = Convert.ToDouble(numString);
                                            Request.Focuser.NewTarget_Microns(position);
                                            }
                                        }
                                    catch
                                        {
                                        }
                                    }
                                else if (s.IndexOf("cmd=stopautofocus") > 0)
                                {
                                    // Stops autofocus, passing the caller's clientId, which may be
                                    // empty.
                                    Request.Scripts.AutoFocus(false, false, clientId);
                                }
                                else if (s.IndexOf("cmd=startautofocus") > 0)
                                {
                                    // exposureLength is optional; when it is absent or does not
                                    // parse, TryParse leaves 0.
                                    double overrideExposureSec = 0;
                                    bool changeFiltersAsNeeded = true;
                                    var matchOverrideExposureSec = System.Text.RegularExpressions.Regex.Match(s, @"[?&]exposureLength=([^&]+)");
                                    if (matchOverrideExposureSec.Success)
                                    {
                                        double.TryParse(matchOverrideExposureSec.Groups[1].Value, out overrideExposureSec);
                                    }
                                    // Only the presence of suppressFilterChange anywhere in the
                                    // query matters; any value given with it is ignored.
                                    if (s.Contains("suppressFilterChange"))
                                    {
                                        changeFiltersAsNeeded = false;
                                    }
                                    Request.Scripts.AutoFocus(true, false, clientId, overrideExposureSec, 
                                        changeFiltersAsNeeded);
                                }
                                else if (s.IndexOf("cmd=stop") > 0) Request.Focuser.RateMicronsPerSec(0);

                                }
                            }
                        else if (device == "rotator")
                            {
                            // Rotator commands also need cmd=. For increments the base is the
                            // effective field angle when SitechAltAzDeRotateVisible is set, else
                            // PositionDegree; at 90 degrees, increment=15 targets 105. The same
                            // choice decides which angle the status output reports.
                            j = s.IndexOf("cmd=");
                            if (j > 0)
                                {
                                if (s.IndexOf("cmd=connect") > 0) Request.ConnectDevice((int)enumAddress.Rotator);
                                else if (s.IndexOf("cmd=disconnect") > 0) Request.DisconnectDevice((int)enumAddress.Rotator);
                                else if (s.IndexOf("cmd=move") > 0)
                                    {
                                    try
                                        {
                                        if (s.Contains("increment="))
                                            {
                                            string tempString = "increment=";
                                            string numString = s.Substring(s.IndexOf(tempString) + tempString.Length);
                                            // The value is cut at the next '&' and trimmed, so the
                                            // trailing space left by the HTTP cut does not reach
                                            // the parser.
                                            numString = numString.Split('&')[0].Trim();
                                            double delta = Convert.ToDouble(numString);
                                            if (Config.TelescopeSystem.SitechAltAzDeRotateVisible)
                                            {
                                                Request.Rotator.NewTarget(delta + Status.Rotator.EffectiveFieldAngleDegree);
                                            }
                                            else 
                                            {
                                                Request.Rotator.NewTarget(delta + Status.Rotator.PositionDegree);
                                            }
                                            }
                                        else if (s.Contains("position="))
                                            {
                                            string tempString = "position=";
                                            string numString = s.Substring(s.IndexOf(tempString) + tempString.Length);
                                            numString = numString.Split('&')[0].Trim();
                                            double position = Convert.ToDouble(numString);
                                            Request.Rotator.NewTarget(position);
                                            }
                                        }
                                    catch
                                        {
                                        }
                                    }
                                else if (s.IndexOf("cmd=stop") > 0) Request.Rotator.Stop();
                                else if (s.IndexOf("cmd=findhome") > 0) Request.Scripts.Homing(1, true); // Rotator only (index = 1)
                                }
                            }
                        else if (device == "mount")
                            {
                            // Mount tests are independent ifs rather than an else-if chain, so a
                            // query can trigger several of them in the order connect, disconnect,
                            // move, stop, trackingon, trackingoff; cmd= itself is not checked
                            // first.
                            if (s.IndexOf("cmd=connect") > 0) Request.ConnectDevice((int)enumAddress.Mount);
                            if (s.IndexOf("cmd=disconnect") > 0) Request.DisconnectDevice((int)enumAddress.Mount);
                            if (s.IndexOf("cmd=move") > 0)
                                {
                                try
                                    {
                                    // Move forms are tried in order: RA increment, Dec increment
                                    // (both in arcseconds), then ra plus dec, then ra2000 plus
                                    // dec2000. Any parse error in the chosen form is caught at the
                                    // end, and no target is requested.
                                    if (s.Contains("incrementra="))
                                        {
                                        string tempString = "incrementra=";
                                        string numString = s.Substring(s.IndexOf(tempString) + tempString.Length);
                                        numString = numString.Split('&')[0].Trim();
                                        double val = Convert.ToDouble(numString);
                                        Request.Mount.RaDecIncrementArcsecond(true, val);
                                        }
                                    else if (s.Contains("incrementdec="))
                                        {
                                        string tempString = "incrementdec=";
                                        string numString = s.Substring(s.IndexOf(tempString) + tempString.Length);
                                        numString = numString.Split('&')[0].Trim(); 
                                        double val = Convert.ToDouble(numString);
                                        Request.Mount.RaDecIncrementArcsecond(false, val); 
                                        }
                                    else if (s.Contains("ra=") && s.Contains("dec="))
                                        {
                                        string raTempString = "ra=";
                                        string raString = s.Substring(s.IndexOf(raTempString) + raTempString.Length);
                                        raString = raString.Split('&')[0].Trim();
                                        // Only "%20" is decoded, so "ra=12%2030%2000" reaches the
                                        // converter as "12 30 00"; other percent escapes pass
                                        // through unchanged.
                                        double raRad = utilDisplayNum.ConvertHMS2Rad(raString.Replace("%20", " "));

                                        string decTempString = "dec=";
                                        string decString = s.Substring(s.IndexOf(decTempString) + decTempString.Length);
                                        decString = decString.Split('&')[0].Trim();
                                        double decRad = utilDisplayNum.ConvertDMS2Rad(decString.Replace("%20", " "));
                                        string tempString = "tsign=";
                                        // tsign defaults to 0 and j2000 to false unless given.
                                        // Int16.Parse and Boolean.Parse throw on bad text, which
                                        // skips the target request through the catch below.
                                        short tsign = 0;
                                        if (s.Contains(tempString))
                                            {
                                            decString = s.Substring(s.IndexOf(tempString) + tempString.Length);
                                            decString = decString.Split('&')[0].Trim();
                                            tsign = Int16.Parse(decString);
                                            }
                                        tempString = "j2000=";
                                        bool j2000 = false;
                                        if (s.Contains(tempString))
                                            {
                                            decString = s.Substring(s.IndexOf(tempString) + tempString.Length);
                                            decString = decString.Split('&')[0].Trim();
                                            j2000 = Boolean.Parse(decString);
                                            }
                                        Log.WriteString("Server request Target");
                                        Request.Mount.RaDecNewTarget(raRad, decRad, j2000, tsign);
                                        }
                                    else if (s.Contains("ra2000=") && s.Contains("dec2000="))
                                        {
                                        string raTempString = "ra2000=";
                                        string raString = s.Substring(s.IndexOf(raTempString) + raTempString.Length);
                                        raString = raString.Split('&')[0].Trim();
                                        double raRad = utilDisplayNum.ConvertHMS2Rad(raString.Replace("%20", " "));

                                        string decTempString = "dec2000=";
                                        string decString = s.Substring(s.IndexOf(decTempString) + decTempString.Length);
                                        decString = decString.Split('&')[0].Trim();
                                        double decRad = utilDisplayNum.ConvertDMS2Rad(decString.Replace("%20", " "));
                                        string tempString = "meridian_side="; 
                                        // meridian_side defaults to 1 when absent; "east" gives 1,
                                        // "west" gives -1, and any other text, including other
                                        // letter cases, gives 0.
                                        short tsign = 1;
                                        if (s.Contains(tempString))
                                            {
                                            decString = s.Substring(s.IndexOf(tempString) + tempString.Length);
                                            decString = decString.Split('&')[0].Trim();
                                            if (decString == "east") tsign = 1;
                                                else if (decString == "west") tsign = -1;
                                                else tsign = 0;
                                            }
                                        Log.WriteString("Server, Mount Request Target");
                                        Request.Mount.RaDecNewTarget(raRad, decRad, false, tsign);
                                        }
                                    }
                                catch { }
                                }
                            if (s.IndexOf("cmd=stop") > 0) Request.Mount.Stop();
                            // trackingon sets the target to the mount's current position; stop and
                            // trackingoff both call the same Stop.
                            if (s.IndexOf("cmd=trackingon") > 0) Request.Mount.RaDecTarget_AtCurrentPosition();
                            if (s.IndexOf("cmd=trackingoff") > 0) Request.Mount.Stop();
                            }
                        else if (device == "fans")
                            {
                            // Fans need no cmd=. If both modes appear, mode=off wins because it is
                            // tested last.
                            if (s.IndexOf("mode=normal") > 0)
                                {
                                Status.Fans.IgnoreConfig_SetFansOff = false;
                                }
                            if (s.IndexOf("mode=off") > 0)
                                {
                                Status.Fans.IgnoreConfig_SetFansOff = true ;
                                }
                            }
                        else if (device == "heater")
                            {
                            // Splits the query into name and value pairs; the leading '?' is
                            // excluded by the character class, and a name with no '=' maps to an
                            // empty value. ToDictionary throws on a repeated name, so a query that
                            // repeats a parameter never reaches the heater settings or the status
                            // reply.
                            var httpParam =
                                System.Text.RegularExpressions.Regex.Matches(s, @"([^?=&]+)(=([^&]*))?")
                                .Cast<System.Text.RegularExpressions.Match>()
                                .ToDictionary(x => x.Groups[1].Value, x => x.Groups[3].Value);

                            // Reads one parameter: when it is absent, hasValue is false and value
                            // is the default. Strings are returned as given; integers are parsed,
                            // and a bad number records an error and yields 0. Any other type
                            // throws, and only int and string are used below.
                            void GetParam<T>(string name, List<string> errorsList, out bool hasValue, out T value)
                            {
                                string val;
                                bool gotit = httpParam.TryGetValue(name, out val);
                                hasValue = gotit;
                                if (!hasValue)
                                {
                                    value = default(T);
                                    return;
                                }

                                if (typeof(T) == typeof(string))
                                {
                                    value = (T)(object)val;
                                }
                                else if (typeof(T) == typeof(int))
                                {
                                    try
                                    {
                                        // int.Parse accepts surrounding whitespace, so "40 " at
                                        // the end of the query still parses.
                                        value = (T)(object)int.Parse(val);
                                    }
                                    catch
                                    {
                                        errorsList.Add("Unable to parse integer parameter: '" + name + "'");
                                        value = default(T);
                                    }
                                }
                                else
                                {
                                    throw new InvalidOperationException("Unsupported type: " + typeof(T));
                                }
                            }

                            var errorsList = new List<string>();
                            // All three parameters are read before validation, so parse errors are
                            // collected in order: index, then mode, then power.
                            bool hasIndex; int index;      GetParam<int>("index", errorsList, out hasIndex, out index);
                            bool hasMode; string mode;     GetParam<string>("mode", errorsList, out hasMode, out mode);
                            bool hasPower; int power;      GetParam<int>("power", errorsList, out hasPower, out power);

                            // index is required and must be non-negative. When mode is given, it
                            // must also be below the count of Config.Heater.State, and when power
                            // is given, below the count of PowerPercent_WhenOn. If State has 2
                            // entries, index=2&mode=on is rejected with "Invalid index: 2". When
                            // index fails to parse, it stays 0 and passes this check, but its
                            // parse error was already recorded.
                            if (!hasIndex)
                            {
                                errorsList.Add("Missing required parameter: index");
                            }
                            else if (index < 0
                                || (hasMode && index >= Config.Heater.State.Count())
                                || (hasPower && index >= Config.Heater.PowerPercent_WhenOn.Count()))
                            {
                                errorsList.Add("Invalid index: " + index);
                            }

                            if (errorsList.Count > 0)
                            {
                                // Only the first collected error is reported, and no setting is
                                // changed.
                                RespondWithError(networkStream, errorsList[0]);
                                return;
                            }

                            // Mode is applied before power, so an unknown mode returns with a 400
                            // before any power value is stored. With neither mode nor power given,
                            // the index is only validated and nothing changes.
                            if (hasMode)
                            {
                                mode = mode.ToLower().Trim();
                                if (mode == "on")
                                    {
                                    Config.Heater.State[index] = (int)EnumHeater_ConfigStates.ALWAYS_ON;
                                    }
                                else if (mode == "off")
                                    {
                                    Config.Heater.State[index] = (int)EnumHeater_ConfigStates.OFF;
                                    }
                                else if (mode == "on_when_less_than")
                                    {
                                    Config.Heater.State[index] = (int)EnumHeater_ConfigStates.ON_WHEN;
                                    }
                                else if (mode == "control")
                                    {
                                    Config.Heater.State[index] = (int)EnumHeater_ConfigStates.CONTROL;
                                    }
                                else
                                {
                                    RespondWithError(networkStream, "Invalid mode: " + mode);
                                    return;
                                }
                            }

                            if (hasPower)
                            {
                                // Power is clamped to 0..100; power=150 stores 100 and power=-5
                                // stores 0.
                                if (power < 0) power = 0;
                                if (power > 100) power = 100;
                                Config.Heater.PowerPercent_WhenOn[index] = power;
                            }
                            
                            }
                        }
                    }
                else
                    {
                    }

                // OUTPUT:
                device = device.ToLower();
                // Every path that reaches here, including an empty read, a query without '?' and a
                // device with no branch, gets this same XML status document.
                var sw = new StreamWriter(networkStream);
                String responseBody = 
                "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
                responseBody	+= "<system>";
                // The time and date come from the UTC clock. The time fields are padded to two
                // digits; month and day are not, so month 3 and day 7 give "-3-7".
                DateTime localTime = DateTime.UtcNow;
                String timeString = localTime.Hour.ToString("00") + ":" + localTime.Minute.ToString("00") + ":" + localTime.Second.ToString("00");
                responseBody	= responseBody + "<utc>" + timeString + "</utc>";
                responseBody	= responseBody + "<date>" + localTime.Year.ToString() + "-" + localTime.Month
                                + "-" + localTime.Day + "</date>";
                responseBody	+= "<application>CALNONO</application>";
                responseBody	= responseBody + "<version>" + Status.Calnono.VersionString + "</version>";
                responseBody	= responseBody + "<date_config>" + Config.Date_LastReadOrWriteFile_String + "</date_config>";
                responseBody	= responseBody + "<time_config>" + Config.Time_LastReadOrWriteFile_String + "</time_config>";
                responseBody	+= "<config>";
                responseBody	+= "<focuser>";
                // Limits are encoder counts divided by counts per unit, rounded to whole numbers;
                // slot 0 is the focuser and slot 1 the rotator. For example, 200000 counts at 10
                // counts per micron gives 20000.
                responseBody	= responseBody + "<max_position>" + (Config.EFA.MaxPositionEncoder[0]/Config.Focuser.EncoderCountsPerUnit).ToString("0") + "</max_position>";
                responseBody	= responseBody + "<max_rate>" + (Config.EFA.MaxSpeedEncPerSec[0]/Config.Focuser.EncoderCountsPerUnit).ToString("0") + "</max_rate>";
                responseBody	+= "<unit>micron</unit>";
                responseBody	+= "</focuser>";
                responseBody	+= "<rotator>";
                responseBody	= responseBody + "<max_position>" + (Config.EFA.MaxPositionEncoder[1]/Config.Rotator.EncoderCountsPerUnit).ToString("0") + "</max_position>";
                responseBody	= responseBody + "<max_rate>" + (Config.EFA.MaxSpeedEncPerSec[1]/Config.Rotator.EncoderCountsPerUnit).ToString("0") + "</max_rate>";
                responseBody	+= "<unit>degree</unit>";
                responseBody	+= "</rotator>";
                responseBody	+= "</config>";
                responseBody	+= "<status>";
                responseBody	+= "<focuser>";
                // Focuser connected and connecting are always emitted; position and autofocus
                // details appear only while it is connected.
                responseBody	= responseBody + "<connected>" + Status.IsConnectedDevice(Status.Focuser.ID).ToString() + "</connected>";
                // Reports connecting while the driver is busy connecting or a connect request is
                // still flagged.
                bool connectBusy = Status.EFADriver.IsBusyConnecting || Request.Focuser.Flag_Connect;
                responseBody	= responseBody + "<connecting>" + connectBusy.ToString() + "</connecting>";
                if (Status.IsConnectedDevice(Status.Focuser.ID))
                    {
                    responseBody	= responseBody + "<position>" + Status.Focuser.PositionMicron.ToString("0") + "</position>";
                    responseBody	= responseBody + "<moving>" + Status.Focuser.IsGotoStartedOrInProgress.ToString() + "</moving>";
                    responseBody	= responseBody + "<auto_focus_busy>" + Status.Scripts.AutoFocus.IsStartingOrRunning.ToString() + "</auto_focus_busy>";
                    responseBody	= responseBody + "<auto_focus_permitted>" + Status.Scripts.AutoFocus.AutoFocusPermitted.ToString() + "</auto_focus_permitted>";
                    responseBody	= responseBody + "<auto_focus_last_result_success>" + Status.Scripts.AutoFocus.LatestResult_Success.ToString() + "</auto_focus_last_result_success>";
                    responseBody	= responseBody + "<auto_focus_last_result_datetime>" + Status.Scripts.AutoFocus.LatestResult_DateTime.ToString() + "</auto_focus_last_result_datetime>";
                    responseBody	= responseBody + "<auto_focus_last_result_diameter_px>" + Status.Scripts.AutoFocus.LatestResult_DiameterPx.ToString() + "</auto_focus_last_result_diameter_px>";
                    responseBody	= responseBody + "<auto_focus_last_result_tolerance_microns>" + Status.Scripts.AutoFocus.LatestResult_TolerMicrons.ToString() + "</auto_focus_last_result_tolerance_microns>";
                    responseBody	= responseBody + "<auto_focus_last_result_position_microns>" + Status.Scripts.AutoFocus.LatestResult_PositionMicron.ToString() + "</auto_focus_last_result_position_microns>";
                    responseBody	= responseBody + "<auto_focus_last_result_status_text>" + Status.Scripts.AutoFocus.LatestResultString + "</auto_focus_last_result_status_text>";
                    }
                responseBody	+= "</focuser>";
                responseBody	+= "<rotator>";
                // All rotator fields, connected included, appear only while it is connected, so a
                // disconnected rotator yields an empty element.
                if (Status.IsConnectedDevice(Status.Rotator.ID))
                    {
                    double pos = Status.Rotator.PositionDegree;
                    if (Config.TelescopeSystem.SitechAltAzDeRotateVisible)
                    {
                        pos = Status.Rotator.EffectiveFieldAngleDegree;
                    }
                    responseBody	= responseBody + "<connected>" + Status.IsConnectedDevice(Status.Rotator.ID).ToString() + "</connected>";
                    responseBody	= responseBody + "<position>" + pos.ToString("0.000") + "</position>";
                    // Counts as moving while a goto is started or running, or while the derotator
                    // is still settling.
                    responseBody	= responseBody + "<moving>" + (Status.Rotator.IsGotoStartedOrInProgress || Status.Rotator.IsWaitingForDerotatorToSettle).ToString() + "</moving>";
                    }
                responseBody	+= "</rotator>";
                responseBody	+= "<mount>";
                // All mount fields appear only while it is connected; angles are also given in
                // radians to seven decimals.
                if (Status.IsConnectedDevice((int)enumAddress.Mount))
                    {
                    responseBody	= responseBody + "<connected>" + Status.IsConnectedDevice((int)enumAddress.Mount).ToString() + "</connected>";
                    responseBody	= responseBody + "<moving>" + Status.Mount.IsSlewing.ToString() + "</moving>";
                    responseBody	= responseBody + "<tracking>" + Status.Mount.TargetIsActive.ToString() + "</tracking>";
                    responseBody	= responseBody + "<ra>" + utilDisplayNum.RadToHMS(Status.Mount.Ra, 3) + "</ra>";
                    responseBody	= responseBody + "<dec>" + utilDisplayNum.RadToDMS_PlusMinus90(Status.Mount.Dec) + "</dec>";
                    string meridianside = "East";
                    // Only Tsign -1 is reported as West; 1, 0 and any other value report East.
                    if (Status.Mount.Tsign == -1) meridianside = "West";
                    responseBody	= responseBody + "<meridian_side>" + meridianside + "</meridian_side>";
                    responseBody	= responseBody + "<ra_target>" + utilDisplayNum.RadToHMS(Status.Mount.TargetRA, 3) + "</ra_target>";
                    responseBody	= responseBody + "<dec_target>" + utilDisplayNum.RadToDMS_PlusMinus90(Status.Mount.TargetDec) + "</dec_target>";
                    responseBody	= responseBody + "<ra_2000>" + utilDisplayNum.RadToHMS(Status.Mount.Ra2000, 3) + "</ra_2000>";
                    responseBody	= responseBody + "<dec_2000>" + utilDisplayNum.RadToDMS_PlusMinus90(Status.Mount.Dec2000) + "</dec_2000>";
                    responseBody	= responseBody + "<ra_radian>" + Status.Mount.Ra.ToString("0.0000000") + "</ra_radian>";
                    responseBody	= responseBody + "<dec_radian>" + Status.Mount.Dec.ToString("0.0000000") + "</dec_radian>";
                    responseBody	= responseBody + "<azm_radian>" + Status.Mount.AzmRadian.ToString("0.0000000") + "</azm_radian>";
                    responseBody	= responseBody + "<alt_radian>" + Status.Mount.AltRadian.ToString("0.0000000") + "</alt_radian>";
                    responseBody	= responseBody + "<ra_target_radians>" + Status.Mount.TargetRA.ToString("0.0000000") + "</ra_target_radians>";
                    responseBody	= responseBody + "<dec_target_radians>" + Status.Mount.TargetDec.ToString("0.0000000") + "</dec_target_radians>";
                    responseBody	= responseBody + "<lst_radian>" + Status.Mount.LstRadController.ToString("0.0000000") + "</lst_radian>";
                    responseBody	= responseBody + "<tsign>" + Status.Mount.Tsign.ToString() + "</tsign>";
                    responseBody	+= "<type>GEM</type>";
                    }
                responseBody	+= "</mount>";
                responseBody	+= "<temperature>";
                // Each temperature is emitted only when it is above -200.
                if (Status.Temperature.CelciusPrimary > -200)
                    responseBody	= responseBody + "<primary>" + Status.Temperature.CelciusPrimary.ToString("0.0") + "</primary>";
                if (Status.Temperature.CelciusAmbient > -200)
                    responseBody	= responseBody + "<ambient>" + Status.Temperature.CelciusAmbient.ToString("0.0") + "</ambient>";
                if (Status.Temperature.CelciusSecondary > -200)
                    responseBody	= responseBody + "<secondary>" + Status.Temperature.CelciusSecondary.ToString("0.0") + "</secondary>";
                if (Status.Temperature.CelciusBackplate > -200)
                    responseBody	= responseBody + "<primary_backplate>" + Status.Temperature.CelciusBackplate.ToString("0.0") + "</primary_backplate>";
                if (Status.Temperature.CelciusAmbientDeltaT > -200)
                    responseBody	= responseBody + "<ambient_delta_t>" + Status.Temperature.CelciusAmbientDeltaT.ToString("0.0") + "</ambient_delta_t>";
                if (Status.Temperature.CelciusAmbientEfa > -200)
                    responseBody	= responseBody + "<ambient_efa>" + Status.Temperature.CelciusAmbientEfa.ToString("0.0") + "</ambient_efa>";

                double ascomTemp = -100;
                // The ascom value is always emitted and taken from the ambient or primary reading
                // as configured, without the -200 test above.
                if (Config.Temperature.AscomTemperatureSensor == TemperatureSensor.Ambient)
                    {
                    ascomTemp = Status.Temperature.CelciusAmbient;
                    }
                else
                    {
                    ascomTemp = Status.Temperature.CelciusPrimary;
                    }
                responseBody	= responseBody + "<ascom>" + ascomTemp.ToString("0.0") + "</ascom>";
                responseBody	+= "</temperature>";
                responseBody	+= "<fans>";
                // The ON/OFF text appears only while the EFA driver is connected; otherwise the
                // fans element is empty.
                if (Status.EFADriver.IsConnected)
                    {
                    if ( Status.Fans.IsOn) responseBody	+= "ON";
                    else responseBody	+= "OFF";
                    }
                    responseBody	+= "</fans>";
                responseBody	+= "</status>";
                responseBody	+= "</system>";

                // Sends a status line, a blank line and the body, with no Content-Length, so the
                // close that follows marks the end of the body. Write errors are discarded so the
                // closes still run.
                try {
                    sw.Write("HTTP/1.1 200 OK\r\n");
                    sw.Write("\r\n");
                    sw.WriteLine(responseBody);
                    sw.Flush();
                    }
                catch {
                    }
                // The writer, stream and socket are closed and the fields cleared; the handler is
                // finished with this connection.
                sw.Close();
                networkStream.Close();
                socket.Close();
                networkStream = null;
                socket = null;
                }
		    }
	    }
    }
