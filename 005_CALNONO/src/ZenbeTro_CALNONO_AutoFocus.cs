using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using TalviRen;
using TalviRen.Net;

namespace CALNONO
{
    namespace ComObjects
    {

        [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDispatch)]
        [System.Runtime.InteropServices.ProgId("ZenbeTro.CALNONO.AutoFocus")]
        [System.Runtime.InteropServices.ComVisible(true)]
        [System.Runtime.InteropServices.Guid("A5D5CB3C-1DD9-47EB-A0FB-C2E5159E1EE5")]
        public class ZenbeTro_CALNONO_AutoFocus
        {
            /// <summary>
            /// Defaults point to the local machine on port 55555, with a timeout of 10 * 1000 =
            /// 10000 ms for each request.
            /// </summary>
            public ZenbeTro_CALNONO_AutoFocus()
            {
                this.Host = "127.0.0.1";
                this.Port = 55555;
                this.ServerTimeoutMilliseconds = 10 * 1000;
            }

            public string Host
            {
                get { return _host; }
                set { _host = value; }
            }
            public int Port
            {
                get { return _port; }
                set { _port = value; }
            }

            public int ServerTimeoutMilliseconds
            {
                get { return _serverTimeoutMilliseconds; }
                set { _serverTimeoutMilliseconds = value; }
            }

            /// <summary>
            /// Sent with the start and log requests: the server keeps the autofocus log lines
            /// for the client that started the run and hands them out only by this id.
            /// </summary>
            private readonly string _clientId = Guid.NewGuid().ToString("N");

            private Queue<string> _logMessages = new Queue<string>();
            private object _syncLock = new object();

            /// <summary>
            /// Starts the program at this assembly's own file location when no process named
            /// "CALNONO" is running. It queues a note of the launch, so the caller sees it through
            /// NextLogMessage.
            /// </summary>
            public void StartPwiIfNeeded()
            {
                if (false == ProcessUtils.IsProcessRunning("CALNONO"))
                {
                    string pwiPath = System.Reflection.Assembly.GetExecutingAssembly().Location;
                    ProcessUtils.StartProgram(pwiPath);
                    _logMessages.Enqueue("Launching " + pwiPath);
                }
            }

            /// <summary>
            /// Any exception from the request, such as an unreachable server or a timeout, goes
            /// into the log queue and the property returns false, so polling it does not throw.
            /// </summary>
            public bool IsPwiResponding
            {
                get
                {
                    try
                    {
                        string statusXml = this.HttpGet("?");
                        // Needs at least one character between the <system> tags, so an empty
                        // element or a reply that is not status XML counts as not responding.
                        if (Regex.IsMatch(statusXml, "<system>.+</system>"))
                            return true;
                    }
                    catch (Exception ex)
                    {
                        _logMessages.Enqueue("IsPwiResponding error: " + ex.Message);
                    }
                    return false;
                }
            }

            public void ConnectFocuser()
            {
                this.CheckValidStatusResponse(this.HttpGet("?device=focuser&cmd=connect"));
            }

            public bool IsFocuserConnected
            {
                get
                {
                    string statusXml = this.HttpGet("?");
                    // Case-insensitive, so "True" or "TRUE" both match. Unlike IsPwiResponding, a
                    // failed request throws here.
                    return Regex.IsMatch(statusXml, "<focuser>.*<connected>.*True.*</connected>.*</focuser>", RegexOptions.IgnoreCase);
                }
            }

            public void StartAutofocus()
            {
                this.CheckValidStatusResponse(this.HttpGet("?cmd=startautofocus&clientId=" + _clientId));
            }
            public void StopAutofocus()
            {
                this.CheckValidStatusResponse(this.HttpGet("?cmd=stopautofocus"));
            }
            public bool IsAutofocusRunning
            {
                get
                {
                    string statusXml = this.HttpGet("?");
                    // Lowercasing the whole reply makes the tag and value match case-insensitive.
                    // The match is still exact text, so whitespace inside the element gives false.
                    if (statusXml.ToLower().Contains("<auto_focus_busy>true</auto_focus_busy>"))
                        return true;
                    return false;
                }
            }
            public bool IsAutofocusDesired
            {
                get
                {
                    string statusXml = this.HttpGet("?");
                    if (statusXml.ToLower().Contains("<auto_focus_permitted>true</auto_focus_permitted>"))
                        return true;
                    return false;
                }
            }
            /// <summary>
            /// Reports the result of the most recent run as the server states it, with no check of
            /// which client started that run.
            /// </summary>
            public bool Success
            {
                get
                {
                    string statusXml = this.HttpGet("?");
                    if (statusXml.ToLower().Contains("<auto_focus_last_result_success>true</auto_focus_last_result_success>"))
                        return true;
                    return false;
                }
            }

            /// <summary>
            /// Returns queued messages first and asks the server only when the queue is empty. It
            /// returns null if nothing arrives, for example after a fetch error that has already
            /// been reported once. The lock is held across the network call, so other callers wait
            /// until it finishes.
            /// </summary>
            public string NextLogMessage
            {
                get
                {
                    lock (_syncLock)
                    {
                        if (_logMessages.Count == 0)
                            this.GetLogMessages();

                        if (_logMessages.Count > 0)
                            return _logMessages.Dequeue();
                        else
                            return null;
                    }
                }
            }

            string HttpGet(string path)
            {
                string url = this.MakeUrl(path);
                return WebUtils.HttpGetString(url, this.ServerTimeoutMilliseconds);
            }

            string MakeUrl(string path)
            {
                return string.Format("http://{0}:{1}/{2}", this.Host, this.Port, path);
            }

            /// <summary>
            /// The raw reply is included in the exception message, so the caller can see what the
            /// server actually sent.
            /// </summary>
            void CheckValidStatusResponse(string responseXml)
            {
                if (false == Regex.IsMatch(responseXml, "<system>.+</system>"))
                {
                    throw new Exception("Unrecognized response from CALNONO server: '" + responseXml + "'");
                }
            }

            /// <summary>
            /// Set once a fetch error has been queued, so repeated failures add only one error line
            /// until a fetch succeeds again.
            /// </summary>
            bool _lastLogMessageIsError = false;
            void GetLogMessages()
            {
                try
                {
                    string logMsgsXml = this.HttpGet("autofocuslog?clientId=" + _clientId);
                    // Splitting on '\n' and then trimming a trailing '\r' handles both LF and CRLF
                    // replies. Blank or whitespace-only lines are dropped.
                    string[] logMsgs = logMsgsXml.Split('\n');
                    foreach (string logMsg in logMsgs)
                    {
                        if (logMsg.Trim().Length > 0)
                        {
                            // Taking this lock again inside NextLogMessage works because C#
                            // monitors are reentrant on the same thread.
                            lock (_syncLock)
                            {
                                _logMessages.Enqueue(logMsg.TrimEnd('\r'));
                            }
                        }
                    }

                    _lastLogMessageIsError = false;
                }
                catch (Exception ex)
                {
                    if (false == _lastLogMessageIsError)
                    {
                        // This is a real error, so record it as a log message.
                        lock (_syncLock)
                        {
                            _logMessages.Enqueue("Error retrieving log messages from CALNONO server: " + ex.Message);
                        }
                        _lastLogMessageIsError = true;
                    }
                }
            }

            /// <summary>
            /// Fetches log lines every 500 ms with no exit condition, filling the queue ahead of
            /// NextLogMessage. A fetch error here is queued rather than ending the loop.
            /// </summary>
            void AutofocusThread()
            {
                while (true)
                {
                    this.GetLogMessages();

                    Thread.Sleep(500);
                }
            }
            string _host;
            int _port;
            int _serverTimeoutMilliseconds;
        }
    }
}
