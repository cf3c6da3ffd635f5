using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using ASCOM.Utilities;

namespace ASCOM.CALNONO
{
	/// <summary>
	/// An updater thread that monitors the focuser status.
	/// </summary>
	internal class UpdaterThread
	{
		/// <summary>How frequently the thread refreshes the data.</summary>
		private const int REFRESH_INTERVAL_MSEC = (1000/4);
		/// <summary>We try for a maximum of this many milliseconds to connect on init.  After that we consider it a failure.</summary>
		private const int INITIAL_CONNECT_TIMEOUT_MSEC = 15*1000;
		/// <summary>WeakReference to the Focuser instance that owns this thread.</summary>
		private WeakReference _focuserInstance;
		/// <summary>Logger object to use.</summary>
		private Logger _log;
		/// <summary>True to start CALNONO minimized.  If false, start it normally.  This flag is satisfied only when we're specifically starting CALNONO.</summary>
		private bool _startCalnonoMinimized;
		/// <summary>General lock object.</summary>
		private object _locker = new object();
		/// <summary>Strings we want to send.</summary>
		private string[] _sendStringArray = new string[10];
		/// <summary>Index of the last item of _sendStringArray that we loaded.</summary>
		private int _sendIndexLastLoaded = -1;
		/// <summary>The index of the last item of _sendStringArray that we sent out.</summary>
		private int _sendIndexLastSent = -1;
		/// <summary>Stopwatch we use to determine time since last move cmd sent.</summary>
		Stopwatch _timeSinceLastMoveCommandSent = new Stopwatch();
		/// <summary>Date string of the last config we received.  Used to detect changes.</summary>
		private string _configDateString = null;
		/// <summary>Time string of the last config we received.  Used to detect changes.</summary>
		private string _configTimeString = null;
		/// <summary>Our state.</summary>
		private UpdaterThreadState _state;
		/// <summary>Whether the config has been read yet.</summary>
		private bool _configHasBeenRead;
		/// <summary>Whether the focuser is connected or not.  False if it is unknown.</summary>
		private bool _focuserIsConnected;
		/// <summary>Whether the focuser is connecting.</summary>
		private bool _focuserIsConnecting;
		/// <summary>Whether the focuser is moving.</summary>
		private bool _isMoving;
		/// <summary>Position of the focuser in microns.</summary>
		private double _positionMicrons;
		/// <summary>Temperature of the focuser in Celsius.</summary>
		private double _temperatureCelsius;
		/// <summary>Maximum position of the focuser.</summary>
		private double _maxPosition;
		/// <summary>Flag telling this thread to keep running or stop.</summary>
		private bool _keepRunning = true;

		/// <summary>Implements a thread to handle getting updates from CALNONO.</summary>
		/// <param name="focuser"></param>
		public UpdaterThread(Focuser focuser, Logger logger)
		{
			_focuserInstance = new WeakReference(focuser);
			_log = logger;
			_focuserIsConnected = false;
			_configHasBeenRead = false;
			_isMoving = false;
			_positionMicrons = 0;
			// -100 is the initial temperature before any reading. Receive uses -101 and -102 for
			// its own failure cases.
			_temperatureCelsius = -100;
			// This is the default travel limit until a config block with max_position has been
			// read.
			_maxPosition = 30000;
			_state = UpdaterThreadState.Disconnected;
		}

		/// <summary>True to start CALNONO minimized.  If false, start it normally.  This flag is satisfied only when we're specifically starting CALNONO.</summary>
		public bool StartCalnonoMinimized
		{
			get { return _startCalnonoMinimized; }
			set { _startCalnonoMinimized = value; }
		}

		/// <summary>Start the thread.</summary>
		public void Start()
		{
			Thread t = new Thread(new ThreadStart(UpdaterThreadLoop));
			t.Name = "CALNONO Focuser Status Updater";
			// As a background thread it does not keep the process alive on exit.
			t.IsBackground = true;
			t.Start();
		}

		/// <summary>Request this thread to stop.  May take a few seconds to happen.</summary>
		public void RequestStop()
		{
			// The loop checks this flag only once per pass, after the sleep and any pending socket
			// exchange, so stopping can take several seconds.
			_keepRunning = false;
		}

		/// <summary>Our thread state.</summary>
		public UpdaterThreadState State
		{
			get { return _state; }
			private set { _state = value; }
		}

		/// <summary>Whether the config has been read yet or not.</summary>
		public bool ConfigHasBeenRead
		{
			get { return _configHasBeenRead; }
			private set { _configHasBeenRead = value; }
		}

		/// <summary>Whether the focuser is currently connected or not.</summary>
		public bool FocuserIsConnected
		{
			get { return _focuserIsConnected; }
			private set { _focuserIsConnected = value; }
		}

		/// <summary>Whether the focuser is connecting or not.</summary>
		public bool FocuserIsConnecting
		{
			get { return _focuserIsConnecting; }
			private set { _focuserIsConnecting = value; }
		}

		/// <summary>Whether the focuser is currently moving.</summary>
		public bool IsMoving
		{
			get { return _isMoving; }
			private set { _isMoving = value; }
		}

		/// <summary>The current position of the focuser in microns.</summary>
		public double PositionMicrons
		{
			get { return _positionMicrons; }
			private set { _positionMicrons = value; }
		}

		/// <summary>The current temperature of the focuser in Celsius.</summary>
		public double TemperatureCelsius
		{
			get { return _temperatureCelsius; }
			private set { _temperatureCelsius = value; }
		}

		/// <summary>The maximum position of the focuser.</summary>
		public double MaxPosition
		{
			get { return _maxPosition; }
			private set { _maxPosition = value; }
		}

		/// <summary>Begin the process of connecting to CALNONO and look for updates.</summary>
		public void ConnectAndStartUpdating()
		{
			// A second connect request while updating sets the state back to ConnectingToPwi and
			// returns without checking the process. The loop then sends a fresh connect command.
			if (State == UpdaterThreadState.Updating)
			{
				State = UpdaterThreadState.ConnectingToPwi;
				return;
			}
			// In any other state (ConnectingToPwi already) the state is left as it is, but the
			// process check below still runs.
			if (State == UpdaterThreadState.Disconnected || State == UpdaterThreadState.LostConnection)
				State = UpdaterThreadState.ConnectingToPwi;

			// Check and see if CALNONO is already running.  If it's not running, then we will need to start it.
			if (IsCalnonoRunning())
			{
				_log.Info("CALNONO Already Running");
			}
			else
			{
				string exe = CalnonoExeFilePath;
				_log.Info("CALNONO doesn't seem to be running. Launching {0}", exe);
				// A missing executable throws with a distinct error code. A failed launch throws
				// with the default code. Either way the state has already been set to
				// ConnectingToPwi.
				if (File.Exists(exe))
				{
					try
					{
						Process p = new Process();
						p.StartInfo.FileName = exe;
						if (StartCalnonoMinimized)
						{
							// This argument is only passed when this driver starts CALNONO. An
							// already-running instance is left as it is.
							p.StartInfo.Arguments = "/minimized";
						}
						p.Start();
					}
					catch (Exception ex)
					{
						_log.Error("Error starting CALNONO: " + ex.Message);
						throw new DriverException("Error starting CALNONO: " + ex.Message);
					}
				}
				else
				{
					_log.Error("ERROR - CALNONO executable not found!");
					throw new DriverException("CALNONO executable not found at '" + exe + "'", ErrorCodes.DriverBase + 1);
				}
			}
		}

		/// <summary>Call this when the last connection is removed to disconnect from CALNONO and stop updates.</summary>
		public void StopUpdating()
		{
			// NOTE - DO NOT actually kill CALNONO, even if we were the ones that started it!  Leave it running.
			State = UpdaterThreadState.Disconnected;
		}

		/// <summary>Move the focuser to the given position.</summary>
		public void MoveFocuser(int targetPosition)
		{
			lock (_locker)
			{
				// The stopwatch is restarted before the flag and command so that Receive sees a
				// recent move and keeps IsMoving true for 2 seconds.
				_timeSinceLastMoveCommandSent = Stopwatch.StartNew();

				// We assume the focuser starts to move right away from this call.
				IsMoving = true;
				// Formatting with "0" sends the integer with no separators, e.g. 12500 gives
				// "position=12500".
				EnqueueCommand("cmd=move&position=" + targetPosition.ToString("0"));
			}
		}

		/// <summary>Stop the focuser.</summary>
		public void HaltFocuser()
		{
			lock (_locker)
			{
				EnqueueCommand("cmd=stop");
			}
		}

		/// <summary>Scan through all processes to see if we can find a process named CALNONO.</summary>
		/// <returns></returns>
		private bool IsCalnonoRunning()
		{
			Process[] processlist = Process.GetProcesses();
			foreach (Process process in processlist)
			{
				// The match is on the exact process name without extension, so a differently named
				// copy is not detected and would be launched again.
				try
				{
					if (process.ProcessName == "CALNONO")
						return true;
				}
				catch (InvalidOperationException) { }	// The process ended after the list was taken (Mono reads the name then).
			}
			return false;
		}

		/// <summary>Returns the ProgramFiles(x86) folder, taking 32/64-bit processes into account.</summary>
		private static string ProgramFilesX86
		{
			get
			{
				if (Is32BitProcess)
				{
					// In a 32-bit process on 64-bit Windows, ProgramFiles already maps to the x86
					// folder. A 64-bit process must read PROGRAMFILES(X86) instead.
					return Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles);
				}
				return Environment.GetEnvironmentVariable("PROGRAMFILES(X86)");
			}
		}

		/// <summary>True if this process runs as a 32-bit process.</summary>
		private static bool Is32BitProcess
		{
			get { return IntPtr.Size == 4; }
		}

		/// <summary>Path to the CALNONO EXE.</summary>
		private static string CalnonoExeFilePath
		{
			get
			{
				string exe = Path.Combine(ProgramFilesX86, "ZenbeTro Instruments");
				exe = Path.Combine(exe, "CALNONO");
				exe = Path.Combine(exe, "CALNONO.exe");
				return exe;
			}
		}

		/// <summary>Enqueues the given command string for sending in the near future.</summary>
		private void EnqueueCommand(string command)
		{
			lock (_locker)
			{
				_sendIndexLastLoaded++;
				// The queue is a fixed ring of 10 slots. More than 10 commands enqueued between
				// sends wrap around and reuse earlier slots.
				if (_sendIndexLastLoaded >= _sendStringArray.Length)
					_sendIndexLastLoaded = 0;
				// Each command is wrapped as a query string addressed to the focuser device, with
				// a trailing '&'.
				_sendStringArray[_sendIndexLastLoaded] = "?device=focuser&" + command + "&";
			}
		}

		/// <summary>Return the next command string that needs to be sent, or null if there is no pending command string.</summary>
		/// <returns></returns>
		private string DequeueCommand()
		{
			lock (_locker)
			{
				// Is there anything to send?
				if (_sendIndexLastSent != _sendIndexLastLoaded)
				{
					_sendIndexLastSent++;
					if (_sendIndexLastSent >= _sendStringArray.Length)
						_sendIndexLastSent = 0;
					return _sendStringArray[_sendIndexLastSent];
				}
			}

			return null;
		}

		/// <summary>Try to open a socket.  Return it if we are successful. If not, throw an Exception.</summary>
		/// <returns>Socket object that has been successfully opened.</returns>
		private Socket ConnectSocket()
		{
			IPHostEntry ipHostInfo = Dns.GetHostEntry(Dns.GetHostName());
			foreach (System.Net.IPAddress ipAddress in ipHostInfo.AddressList)
			{
				IPEndPoint remoteEP = new IPEndPoint(IPAddress.Parse("127.0.0.1"), 55555);
				Socket sender = new Socket(remoteEP.AddressFamily, SocketType.Stream, ProtocolType.Tcp);
				sender.Connect(remoteEP);
				if (sender.Connected)
					return sender;
			}
			_log.Warning("ERROR - Failed to connect to host!");
			return null;
		}

		/// <summary>Send a request to the socket and read back the response.</summary>
		private void SocketSendMessage()
		{
			// Get the string to send
			string sendString = DequeueCommand();
			// With nothing queued, each pass polls with getsystem, so there is exactly one request
			// per connection.
			if (sendString == null)
				sendString = "?device=focuser&cmd=getsystem";

			// Useful vars
			byte[] sendBuffer = Encoding.ASCII.GetBytes(sendString);

			// A fresh socket is opened for every request. The reply is read until the closing
			// system tag, not until the connection closes.
			Socket sender = ConnectSocket();
			if (sender == null)
				return;

			try
			{
				// Blocking call to Send. For non-blocking, use sender.BeginSend() and store the IAsyncResult for EndSend() at the
				// end of this method.
				sender.Send(sendBuffer, sendBuffer.Length, SocketFlags.None);

				// Read back all responses.
				Receive(sender);
			}
			finally
			{
				sender.Close();
			}
		}

		/// <summary>Receive standard all-around response from CALNONO and parse it.</summary>
		/// <param name="socket">Socket to receive from.</param>
		private void Receive(Socket socket)
		{
			Byte[] bytesReceived = new Byte[2000];

			bool keepReceiving = true;
			string xmlResult = "";
			int bytes = 0;

			Stopwatch timeSinceReceive = Stopwatch.StartNew();
			do
			{
				// Require a response timeout even if keepReceiving == true.
				// If we don't get it within 5 seconds, something bad is probably going on.
				if (timeSinceReceive.ElapsedMilliseconds > 5 * 1000)
				{
					_log.Warning("Timed out after 5 seconds");
					throw new Exception("Timeout.");
				}

				try
				{
					bytes = socket.Receive(bytesReceived);
				}
				catch (SocketException se)
				{
					// These codes are treated as "no data yet": the loop sleeps 100 ms and tries
					// again. Every other socket error propagates to the thread loop.
					if (se.SocketErrorCode == SocketError.WouldBlock ||
						se.SocketErrorCode == SocketError.IOPending ||
						se.SocketErrorCode == SocketError.NoBufferSpaceAvailable)
					{
						_log.Warning("Sleep off empty buffer (code = {0})", se.SocketErrorCode);
						// socket buffer is probably empty, wait and try again
						Thread.Sleep(100);
					}
					else
						throw se;
				}

				string newString = Encoding.ASCII.GetString(bytesReceived, 0, bytes);
				xmlResult += newString;
				// Receiving stops once the reply so far holds the closing system tag, also when
				// the tag is split across two chunks.
				if (xmlResult.Contains("</system>"))
				{
					// Got a full response.  Stop now.
					keepReceiving = false;
				}
			} while (keepReceiving);

			//
			// Parse the response from the server:
			//
			string status = ExtractTag("status", xmlResult);
			// Check if the "config" section changed.
			string configDate = ExtractTag("date_config", xmlResult);
			string configTime = ExtractTag("time_config", xmlResult);
			// The config block is reparsed only when its date or time string changes. The initial
			// nulls make the first response containing these tags always parse, and a response
			// without them leaves the default travel limit.
			if (configDate != _configDateString || configTime != _configTimeString)
			{
				// Yes, it changed.
				_configDateString = configDate;
				_configTimeString = configTime;
				string configSection = ExtractTag("config", xmlResult);
				string focuserConfig = ExtractTag("focuser", configSection);
				string maxPosString = ExtractTag("max_position", focuserConfig);
				MaxPosition = Convert.ToDouble(maxPosString);
				ConfigHasBeenRead = true;
			}
			string focuserTag = ExtractTag("focuser", status);
			bool movingFlag = false;
			if (String.IsNullOrEmpty(focuserTag))
			{
				_log.Debug("Focuser is NOT connected");
				FocuserIsConnected = false;
				FocuserIsConnecting = false;
			}
			else if (ExtractTag("connected", focuserTag) == "False")
			{
				FocuserIsConnected = false;
				string connecting = ExtractTag("connecting", focuserTag);
				if (connecting == "True")
				{
					FocuserIsConnecting = true;
				}
				else
				{
					FocuserIsConnecting = false;
				}
			}
			else
			{
				FocuserIsConnected = true;
				FocuserIsConnecting = false;
				_log.Debug("Focuser is connected");

				string position = ExtractTag("position", focuserTag);
				_log.Debug("Position = {0}", position);
				// A missing position tag gives null, which converts to 0. A non-numeric value
				// throws.
				PositionMicrons = Convert.ToDouble(position);

				string moving = ExtractTag("moving", focuserTag);
				_log.Debug("Moving = {0}", moving);
				// Convert.ToBoolean throws on anything other than "True"/"False"
				// (case-insensitive). The exception reaches the thread loop and is treated as a
				// lost connection when updating.
				movingFlag = Convert.ToBoolean(moving);
			}

			// Figure out if we are moving.  This is complicated because we don't want to
			// just trust CALNONO's status blindly.  If we just sent a Move cmd within a couple seconds
			// then assume the focuser is moving.  Otherwise, we _do_ trust what CALNONO says.
			// Under the lock, so that a move sent meanwhile is not overwritten by this older status.
			lock (_locker)
			{
				if (_timeSinceLastMoveCommandSent.IsRunning && _timeSinceLastMoveCommandSent.ElapsedMilliseconds < (2 * 1000))
				{
					IsMoving = true;
				}
				else
				{
					IsMoving = movingFlag;
				}
			}

			string temperature = ExtractTag("temperature", status);
			string tempAscom = ExtractTag("ascom", temperature);
			// -101 marks a missing temperature/ascom tag and -102 an unparsable value, so the two
			// cases stay distinguishable from the -100 initial value.
			if (tempAscom == null)
			{
				TemperatureCelsius = -101;
			}
			else
			{
				double tempC;
				if (!Double.TryParse(tempAscom, out tempC))
				{
					TemperatureCelsius = -102;
				}
				else
				{
					TemperatureCelsius = tempC;
				}
			}
		}

		/// <summary>Given &lt;tagName&gt;blah&lt;/tagName&gt;, returns the value inside the tag.</summary>
		private string ExtractTag(string tagName, string xmlText)
		{
			string startTag = "<" + tagName + ">";
			string endTag = "</" + tagName + ">";
			// A missing outer tag gives null, which holds no inner tag either.
			if (xmlText == null)
				return null;
			int start = xmlText.IndexOf(startTag);
			if (start < 0)
				return null;
			start = start + startTag.Length;
			int end = xmlText.IndexOf(endTag, start);
			if (end < 0)
				return null;
			return xmlText.Substring(start, end - start);
		}

		/// <summary>The thread runs this method.</summary>
		private void UpdaterThreadLoop()
		{
			Stopwatch timeSinceConnect = Stopwatch.StartNew();
			// The loop ends once stop is requested or the owning Focuser has been garbage
			// collected. The weak reference keeps this thread from holding the driver alive.
			while (_keepRunning && _focuserInstance.IsAlive)
			{
				if (State == UpdaterThreadState.ConnectingToPwi || State == UpdaterThreadState.Updating)
				{
					try
					{
						// "cmd=connect" is queued on every pass in ConnectingToPwi. It goes out
						// ahead of any older queued commands only if the queue is empty.
						if (State == UpdaterThreadState.ConnectingToPwi)
							EnqueueCommand("cmd=connect");
						SocketSendMessage();
						// The timer is restarted after every successful exchange and while idle. The
						// 15-second give-up window therefore counts from the last success or from
						// the connect request, not from thread start.
						timeSinceConnect = Stopwatch.StartNew();	// Restart the timer.
						// Only a completed send-and-receive moves ConnectingToPwi to Updating. A
						// thrown exception skips this and is handled below.
						if (State == UpdaterThreadState.ConnectingToPwi)
						{
							State = UpdaterThreadState.Updating;
						}
					}
					catch (Exception ex)
					{
						// A failure while still connecting and inside the 15-second window leaves
						// the state unchanged, so the next pass retries and queues another connect
						// command.
						if (State == UpdaterThreadState.ConnectingToPwi && timeSinceConnect.ElapsedMilliseconds > INITIAL_CONNECT_TIMEOUT_MSEC)
						{
							// We've been trying to connect for a global timeout and still haven't managed to.  Give up.
							_log.Error("UNHANDLED EXCEPTION DURING REFRESH: " + ex.ToString());
							State = UpdaterThreadState.Disconnected;
						}
						else if (State == UpdaterThreadState.Updating)
						{
							// We have been updating and now suddenly lost connection 
							_log.Error("LOST ACTIVE CONNECTION: " + ex.ToString());
							State = UpdaterThreadState.LostConnection;
						}
					}
				}
				else
					timeSinceConnect = Stopwatch.StartNew();	// Idle: a connect request gets its full window.

				// Sleep a bit.
				Thread.Sleep(REFRESH_INTERVAL_MSEC);

				// Collect garbage now since this thread is so light, we never seem to provoke garbage collection otherwise
				GC.Collect();
			}
			_log.Info("UpdaterThread finished");
		}
	}
}
