/*
 * Exposes an ASCOM IFocuserV2 COM driver that passes focuser commands and queries to an
 * UpdaterThread object and reports its state back to clients. The constructor reads the log level
 * and the start-minimized flag from the ASCOM profile, hands the flag to a new updater and starts
 * it, so the updater exists before any member runs. Setting Connected asks the updater to connect,
 * then polls until connecting has finished. Members that read or drive the device call
 * CheckConnected first, which throws unless the updater is in the Updating state and reports the
 * focuser connected. The setup dialog edits the same two settings and writes them back to the
 * profile.
 */
using ASCOM;
using ASCOM.DeviceInterface;
using ASCOM.Utilities;
using System;
using System.Collections;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;

namespace ASCOM.CALNONO
{
    //
    // Your driver's ID is ASCOM.CALNONO.Focuser
    //
    // The Guid attribute sets the CLSID for ASCOM.CALNONO.Focuser
    // The ClassInterface/None attribute prevents an empty interface called
    // _Focuser from being created and used as the [default] interface
    //
    [Guid("5d20584a-2b6f-48cc-9bf8-823b7c6b85bc")]
    [ClassInterface(ClassInterfaceType.None)]
    public class Focuser : IFocuserV2
    {
        /// <summary>
        /// Returned unchanged by Description.
        /// </summary>
        private static string _driverDescription = "ZenbeTro Focuser (CALNONO)";
        /// <summary>
        /// Key under which ReadProfile and WriteProfile store this driver's settings in the Focuser
        /// profile.
        /// </summary>
        private static string _driverId = "ASCOM.CALNONO.Focuser";
        /// <summary>
        /// Created and started in the constructor, so it is set whenever construction succeeds;
        /// every device member reads state or sends commands through it.
        /// </summary>
        private UpdaterThread _updater;
        private Logger _log = new Logger();
        /// <summary>
        /// Target of the last successful Move, used by Position to snap nearby readings. Before any
        /// Move, only a reading within 2 of -999999 would be snapped.
        /// </summary>
        private int _lastMoveTarget = -999999;

        public Focuser()
        {
            _log.LoggerLevel = LoggerLevel.Info;
            // The host process path is logged so each log file shows which client loaded the
            // driver.
            Process currentProcess = Process.GetCurrentProcess();
            string currentProcessPath = currentProcess.MainModule.FileName;
            _log.Info("Initializing Focuser driver for {0}", currentProcessPath);

            try
            {
                bool startCalnonoMinimized;
                // The profile is read first so the log level applies before the updater starts,
                // and so the flag is set on the updater before Start.
                ReadProfile(out startCalnonoMinimized);
                _updater = new UpdaterThread(this, _log);
                _updater.StartCalnonoMinimized = startCalnonoMinimized;
                _updater.Start();
            }
            catch (Exception ex)
            {
                _log.Error("Error starting driver: " + ex.ToString());
                // Rethrown so creating the COM object fails instead of leaving a driver with no
                // running updater.
                throw;
            }
        }

        /// <summary>
        /// Only writes a log line; the updater is stopped in Dispose, not here.
        /// </summary>
        ~Focuser()
        {
            _log.Info("Terminating focus driver");
        }

        //
        // PUBLIC COM INTERFACE IFocuserV2 IMPLEMENTATION
        //


        #region Common properties and methods.

        public void SetupDialog()
        {
            _log.Trace("SetupDialog()");

            using (var form = new SetupDialog())
            {
                // The dialog is pre-filled with the current values so that pressing OK without
                // edits keeps them.
                form.LoggerLevel = _log.LoggerLevel;
                form.StartCalnonoMinimized = _updater.StartCalnonoMinimized;
                var result = form.ShowDialog();
                if (result != System.Windows.Forms.DialogResult.OK)
                {
                    // On cancel, neither the log level nor the flag changes and nothing is written
                    // to the profile.
                    return; // Cancelled
                }

                _log.LoggerLevel = form.LoggerLevel;
                _updater.StartCalnonoMinimized = form.StartCalnonoMinimized;

                // Persisting here lets ReadProfile restore these values the next time the driver
                // is constructed.
                WriteProfile();
            }
        }

        public ArrayList SupportedActions
        {
            get
            {
                _log.Trace("Get SupportedActions -> Empty");
                // A new empty list is built on each call, so callers cannot alter a shared
                // instance.
                return new ArrayList();
            }
        }

        public string Action(string actionName, string actionParameters)
        {
            _log.Trace("Action({0}, {1}) (NOT SUPPORTED)", actionName, actionParameters);
            throw new ASCOM.MethodNotImplementedException("Action");
        }

        public void CommandBlind(string command, bool raw)
        {
            _log.Trace("CommandBlind({0}, {1}) (NOT SUPPORTED)", command, raw);
            throw new ASCOM.MethodNotImplementedException("CommandBlind");
        }

        public bool CommandBool(string command, bool raw)
        {
            _log.Trace("CommandBool({0}, {1}) (NOT SUPPORTED)", command, raw);
            throw new ASCOM.MethodNotImplementedException("CommandBool");
        }

        public string CommandString(string command, bool raw)
        {
            _log.Trace("CommandString({0}, {1}) (NOT SUPPORTED)", command, raw);
            throw new ASCOM.MethodNotImplementedException("CommandString");
        }

        public void Dispose()
        {
            _log.Trace("Dispose()");
            // Asks the updater to stop; the object is not usable for device calls afterwards.
            _updater.RequestStop();
        }

        public bool Connected
        {
            get
            {
                // Both conditions are needed: the updater must be in the Updating state and must
                // also report the focuser itself as connected.
                bool result = (_updater.State == UpdaterThreadState.Updating) && _updater.FocuserIsConnected;
                _log.Trace("Get Connected -> {0}", result);
                return result;
            }
            set
            {
                _log.Trace("Set Connected = {0}", value);
                if (value)
                {
                    _log.Info("Connecting...");
                    // The request is followed by polling because the loop below checks the updater
                    // state every 100 ms.
                    _updater.ConnectAndStartUpdating();
                    // Blocks the calling thread until the updater has left ConnectingToPwi and is
                    // no longer connecting the focuser; only then are the results checked.
                    while ((_updater.State == UpdaterThreadState.ConnectingToPwi) ||
                           (_updater.FocuserIsConnecting))
                    {
                        Thread.Sleep(100);
                    }
                    // The two checks separate the failures: not Updating means the CALNONO link
                    // failed; Updating without a connected focuser means the device itself failed.
                    if (_updater.State != UpdaterThreadState.Updating)
                    {
                        _log.Error("Unable to connect to CALNONO");
                        throw new COMException("Unable to connect to CALNONO");
                    }
                    if (!_updater.FocuserIsConnected)
                    {
                        _log.Error("Unable to connect to focuser");
                        throw new COMException("Error connecting to focuser");
                    }
                    _log.Info("Connection successful!");
                }
                else
                {
                    // Disconnecting only stops updating; the updater object stays alive for a
                    // later connect.
                    _updater.StopUpdating();
                }
            }
        }

        public string Description
        {
            get
            {
                _log.Trace("Get Description -> {0}", _driverDescription);
                return _driverDescription;
            }
        }

        public string DriverInfo
        {
            get
            {
                string driverInfo = "CALNONO ASCOM driver for ZenbeTro Focuser";
                _log.Trace("Get DriverInfo -> {0}", driverInfo);
                return driverInfo;
            }
        }

        public string DriverVersion
        {
            get
            {
                _log.Trace("Get DriverVersion");
                Version version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version;
                String driverVersion = String.Format(CultureInfo.InvariantCulture, "{0}.{1}", version.Major, version.Minor);
                _log.Trace("Get DriverVersion Result -> {0}", driverVersion);
                return driverVersion;
            }
        }

        public short InterfaceVersion
        {
            get
            {
                _log.Trace("Get InterfaceVersion -> 2");
                return 2;
            }
        }

        #endregion

        #region IFocuserV2 Implementation

        public bool Absolute
        {
            get
            {
                _log.Trace("Get Absolute -> true");
                return true;
            }
        }

        public void Halt()
        {
            _log.Trace("Halt()");
            CheckConnected();
            _updater.HaltFocuser();
        }

        public bool IsMoving
        {
            get
            {
                // The value is read for the log before CheckConnected, so it is logged even when
                // the check then throws.
                _log.Trace("Get IsMoving -> {0}", _updater.IsMoving);
                CheckConnected();
                return _updater.IsMoving;
            }
        }

        public bool Link
        {
            get
            {
                bool result = Connected;
                _log.Trace("Get Link -> {0}", result);
                return result;
            }
            set
            {
                _log.Trace("Set Link = {0}", value);
                // Routed through Connected, so setting Link blocks and throws exactly as setting
                // Connected does.
                this.Connected = value;
            }
        }

        public int MaxIncrement
        {
            get
            {
                _log.Trace("Get MaxIncrement -> {0}", (int)_updater.MaxPosition);
                CheckConnected();
                // Equals MaxStep, so a client may ask for a single move across the whole range.
                return (int)_updater.MaxPosition;
            }
        }

        public int MaxStep
        {
            get
            {
                _log.Trace("Get MaxStep -> {0}", (int)_updater.MaxPosition);
                CheckConnected();
                return (int)_updater.MaxPosition;
            }
        }

        public void Move(int Position)
        {
            _log.Trace("Move({0})", Position);
            CheckConnected();
            _updater.MoveFocuser(Position);
            // Stored only after MoveFocuser returns without throwing, so a failed move leaves the
            // previous target in place.
            _lastMoveTarget = Position;
        }

        public string Name
        {
            get
            {
                string name = "CALNONO Focuser";
                _log.Trace("Get Name -> {0}", name);
                return name;
            }
        }

        public int Position
        {
            get
            {
                _log.Trace("Get Position");
                CheckConnected();

                int position = Convert.ToInt32(_updater.PositionMicrons);
                // Readings within 2 of the last target report the target itself: after Move(5000),
                // a reading of 4998 or 5002 returns 5000, while 4997 is returned as is.
                if (Math.Abs(position - _lastMoveTarget) <= 2)
                {
                    _log.Trace("Reporting position = {0}, but is actually {1}", _lastMoveTarget, position);
                    position = _lastMoveTarget;
                }

                _log.Trace("Get Position Result -> {0}", position);
                return position;
            }
        }

        public double StepSize
        {
            get
            {
                _log.Trace("Get StepSize -> 1");
                // With StepSize fixed at 1, positions are reported in the same units as the value
                // read from PositionMicrons.
                return 1;
            }
        }

        public bool TempComp
        {
            get
            {
                _log.Trace("Get TempComp -> false");
                return false;
            }
            set
            {
                // The value is discarded, so TempComp always reads false afterwards.
                _log.Trace("Set TempComp -> {0} (IGNORED)", value);
            }
        }

        public bool TempCompAvailable
        {
            get
            {
                _log.Trace("Get TempCompAvailable -> false");
                return false;
            }
        }

        public double Temperature
        {
            get
            {
                _log.Trace("Get Temperature -> {0}", _updater.TemperatureCelsius);
                CheckConnected();
                return _updater.TemperatureCelsius;
            }
        }

        #endregion

        #region Private helper

        private void CheckConnected()
        {
            // Uses the Connected getter, so each check applies both connection conditions and also
            // writes a trace line.
            if (!Connected)
            {
                _log.Trace("Throwing exception. State = " + _updater.State);
                throw new ASCOM.NotConnectedException("Unable to communicate with CALNONO. State = " + _updater.State);
            }
        }

        private void ReadProfile(out bool startCalnonoMinimized)
        {
            using (Profile profile = new Profile())
            {
                profile.DeviceType = "Focuser";
                // Falls back to "Info" when the value is missing.
                string loggerLevelStr = profile.GetValue(_driverId, "LoggerLevel", string.Empty, "Info");
                // Matching is exact and case-sensitive; any other text, such as "info", falls back
                // to Info.
                switch (loggerLevelStr)
                {
                    case "Trace": _log.LoggerLevel = LoggerLevel.Trace; break;
                    case "Debug": _log.LoggerLevel = LoggerLevel.Debug; break;
                    case "Info": _log.LoggerLevel = LoggerLevel.Info; break;
                    case "Warning": _log.LoggerLevel = LoggerLevel.Warning; break;
                    case "Error": _log.LoggerLevel = LoggerLevel.Error; break;
                    default: _log.LoggerLevel = LoggerLevel.Info; break;
                }
                // Compared after lowercasing, so "True" and "TRUE" both enable the flag, and any
                // other text disables it.
                startCalnonoMinimized = profile.GetValue(_driverId, "StartPwi3Minimized", string.Empty, "false").ToLower() == "true";
            }
        }

        private void WriteProfile()
        {
            using (Profile profile = new Profile())
            {
                profile.DeviceType = "Focuser";
                // The enum name is written, and it matches the case labels in ReadProfile, so the
                // level is restored when the profile is read back.
                profile.WriteValue(_driverId, "LoggerLevel", _log.LoggerLevel.ToString());
                profile.WriteValue(_driverId, "StartPwi3Minimized", _updater.StartCalnonoMinimized ? "true" : "false");
            }
        }

        #endregion
    }
}
