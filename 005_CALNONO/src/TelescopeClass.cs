/*
 * Builds the telescope's subsystems after loading configuration, then drives them all from a
 * repeatedly called Service method. Each pass first acts on pending connect and disconnect request
 * flags. It then runs scripts and the server, reads the camera and drivers, services the devices,
 * and writes the drivers and camera, so devices work on fresh reads and their results go out in
 * the same pass. When enabled, it appends temperature rows to a CSV file, throttled by a
 * configured interval. ShutDown disconnects two drivers and waits up to three seconds for them to
 * report disconnected.
 */
using System;
using TalviRen;

namespace CALNONO
{
    /// <summary>
    /// A class that owns the devices, drivers, scripts, camera and server
    /// of the telescope and services them from the main loop.
    /// </summary>
    class TelescopeClass
    {
        internal DeviceClass       Device;
        internal DriverClass       Driver;
        internal ScriptsClass      Scripts;
        internal MaximCam          Camera;
        internal ServerClass       Server;

        /// <summary>
        /// Starts 10000 seconds in the past so the first logging call writes at once for any
        /// interval under 10000 seconds; with a 60 second interval the first elapsed time is about
        /// 10000, which is over 60.
        /// </summary>
        DateTime dtLastLogTemperature = DateTime.Now.AddSeconds(-10000);


        /// <summary>
        /// Setup the telescope object.
        /// </summary>
        internal TelescopeClass()
        {
            // Settings are loaded before any subsystem is created or serviced, so every later
            // Config read sees the file's values.
            Config.ReadFile();
            this.Device = new DeviceClass();
            this.Driver = new DriverClass();
            this.Scripts = new ScriptsClass();
            this.Camera = new MaximCam();
            
            // The server object is created last and startStopTheServer is called on it straight
            // away.
            Server = new ServerClass();
            this.Server.startStopTheServer();
        }

        /// <summary>
        /// This function constantly services the classes in this object:
        /// pending connect/disconnect requests, scripts, the server, the camera,
        /// the drivers and the devices.  When enabled, the temperatures are
        /// also written to the log file.
        /// </summary>
        internal void Service()
        {
            // Requests are handled before the read and write steps, so a driver connected here
            // takes part in this same pass.
            Service_ConnectOrDisconnect();

            Scripts.Service();
            Server.Service();
            // The reads come before Device.Service and the matching writes after it, so devices
            // act on this pass's data and their output goes out before the next pass.
            Camera.ServiceRead();
            Driver.ServiceRead();       
            Device.Service();
            Driver.ServiceWrite();          
            Camera.ServiceWrite();
            // The flag only enables logging; WriteTemperatureToTextFile itself decides from the
            // interval whether a row is due.
            if (Config.LogTemperature.IsWritingToFile)
            {
                WriteTemperatureToTextFile();
            }
        }

        /// <summary>
        /// Each controller connects only when both its auto-connect setting and its
        /// enabled-controller flag are true; Sitech uses its own Connect call rather than
        /// ConnectDriver with an address.
        /// </summary>
        internal void ConnectAllAutoConnectDevices()
        {
            if (Config.SitechDriver.AutoConnectAtStartUp && Config.TelescopeSystem.EnabledControllers.Sitech) Driver.Sitech.Connect();

            if (Config.EFA.AutoConnectAtStartUp && Config.TelescopeSystem.EnabledControllers.EFA) Driver.ConnectDriver((int)enumAddress.EFA);
            if (Config.DeltaTHeaterDriver.AutoConnectAtStartUp && Config.TelescopeSystem.EnabledControllers.DeltaTHeater) Driver.ConnectDriver((int)enumAddress.DeltaTHeaterDriver);
		}


		/// <summary>
		/// Each flag is cleared once acted on, so a request runs once. If Connect and Disconnect
		/// are both set, only the connect runs; the disconnect flag stays set and runs on the next
		/// pass.
		/// </summary>
		private void Service_ConnectOrDisconnect()
		{
			//
			// Service Mount Driver and Config connections
            //
			if (Request.Mount.Flag_Connect) {
				Driver.ConnectDriver(Config.Mount.DriverID);
				Request.Mount.Flag_Connect = false;

			} else if (Request.Mount.Flag_Disconnect) {
				Driver.DisconnectDriver(Config.Mount.DriverID);
				Request.Mount.Flag_Disconnect = false;
			}

			//
			// Service Focuser Driver and Config connections
			//
			if (Request.Focuser.Flag_Connect) {
				Driver.ConnectDriver(Config.Focuser.DriverID);
				Request.Focuser.Flag_Connect = false;

			} else if (Request.Focuser.Flag_Disconnect) {
				Driver.DisconnectDriver(Config.Focuser.DriverID);
				Request.Focuser.Flag_Disconnect = false;
			}

			//
			// Service Rotator Driver and Config connections
			//
			if (Request.Rotator.Flag_Connect) {
				Driver.ConnectDriver(Config.Rotator.DriverID);
				Request.Rotator.Flag_Connect = false;

			} else if (Request.Rotator.Flag_Disconnect) {
				Driver.DisconnectDriver(Config.Rotator.DriverID);
				Request.Rotator.Flag_Disconnect = false;
			}

			//
			// Service Fans Driver and Config connections
			//
			if (Request.Fans.Flag_Connect) {
				Driver.ConnectDriver(Config.Fans.DriverID);
				Request.Fans.Flag_Connect = false;

			} else if (Request.Fans.Flag_Disconnect) {
				Driver.DisconnectDriver(Config.Fans.DriverID);
				Request.Fans.Flag_Disconnect = false;
			}

			// Flag_Disconnect and Config.Heater.DriverID are indexed with the same i, so they must
			// be at least as long as Flag_Connect.
			for (int i = 0; i < Request.Heater.Flag_Connect.Length; i++) {
				if (Request.Heater.Flag_Connect[i]) {
					Driver.ConnectDriver(Config.Heater.DriverID[i]);
					Request.Heater.Flag_Connect[i] = false;

				} else if (Request.Heater.Flag_Disconnect[i]) {
					Driver.DisconnectDriver(Config.Heater.DriverID[i]);
					Request.Heater.Flag_Disconnect[i] = false;
				}
			}
		}


		/// <summary>
		/// Called at the end of the program.  Shows the shut down form,
		/// disconnects the EFA and Delta-T heater drivers and waits up to
		/// 3 seconds for them to disconnect before returning.
		/// </summary>
		internal void ShutDown()
        {
            // This flag is set before anything else so other code can tell that shutdown is under
            // way.
            Status.Interface.BusyShuttingDown = true;

            Log.WriteString("Shut Down");

            System.Windows.Forms.Form formShutDown = new FormShutDown();
            formShutDown.Show();

            // Disconnect some drivers faster
            Driver.DisconnectDriver((int)enumAddress.EFA);
            Driver.DisconnectDriver((int)enumAddress.DeltaTHeaterDriver);

            // The loop returns as soon as both drivers report disconnected, or ends after three
            // seconds. DoEvents processes pending window messages so the shutdown form can paint
            // while waiting. Any exception ends the wait without being reported.
            DateTime TimeStart = DateTime.Now;
            try {
                while ((DateTime.Now - TimeStart).TotalSeconds < 3) {
                    // Check if these drivers have shutdown
		            if (Status.EFADriver.IsConnected || Status.DeltaTHeaterDriver.IsConnected) {
                        System.Windows.Forms.Application.DoEvents();
                        if ((DateTime.Now - TimeStart).TotalSeconds > 3) return; // Timeout? : Just close
                    }
                    else return;
                }
            }
            catch {
            }
        }


        /// <summary>
        /// Write the current temperature to the specified text file
        /// </summary>
        private void WriteTemperatureToTextFile() { 

            DateTime dtNow = System.DateTime.Now;
            // Rows are throttled by the configured interval. With WriteTimeSeconds of 30 and a
            // last write at 12:00:00, a call at 12:00:20 is skipped and a call at 12:00:31 writes.
            if ((dtNow - dtLastLogTemperature).TotalSeconds > Config.LogTemperature.WriteTimeSeconds) {
                string strTextFile = Config.LogTemperature.FileName;
                FileUtilities.parseDirectoryAndCreateIfNotExisting(strTextFile);
                // The header is written only when the file is created, with the fan and heater
                // columns added if that option is on at that moment.
                if (!System.IO.File.Exists(strTextFile)) {
                    string strHeader = "Time,Ambient,PrimaryMirror,SecondaryMirror,Primary Backplate,AmbientEFA,AmbientDeltaT";
                    if (Config.LogTemperature.LogFansAndHeaters) {
                        strHeader += ",EFAConnected,FansOn,DeltaTConnected,PrimaryHeaterPct,SecondaryHeaterPct";
                    }
                    System.IO.FileInfo fileInfo = new System.IO.FileInfo(strTextFile);
                    using (System.IO.StreamWriter txtFile = fileInfo.AppendText()) {
                        txtFile.WriteLine(strHeader);
                    }
                }
                // The time is stored before the row is built, so a skipped row still waits a full
                // interval before the next try.
                dtLastLogTemperature = dtNow;

                string strLineToAppend = "";
                bool bAnyChanged = false;

                // Ambient
                strLineToAppend += ","; // Time goes before
                // Values of -200 or less count as no reading: the field is left empty but its
                // comma stays, so columns line up. With ambient -300 and primary 5.2, the row so
                // far is ",,5.2".
                if (Status.Temperature.CelciusAmbient > -200) {
                    strLineToAppend += StringUtil.FormatDoubleStrict(Status.Temperature.CelciusAmbient, "0.0");
                    bAnyChanged = true;
                }
                // Primary Mirror
                strLineToAppend += ",";
                if (Status.Temperature.CelciusPrimary > -200) {
                    strLineToAppend += StringUtil.FormatDoubleStrict(Status.Temperature.CelciusPrimary, "0.0");
                    bAnyChanged = true;
                }
                // Secondary Mirror
                strLineToAppend += ",";
                if (Status.Temperature.CelciusSecondary > -200) {
                    strLineToAppend += StringUtil.FormatDoubleStrict(Status.Temperature.CelciusSecondary, "0.0");
                    bAnyChanged = true;
                }
                // Backplate
                strLineToAppend += ",";
                if (Status.Temperature.CelciusBackplate > -200) {
                    strLineToAppend += StringUtil.FormatDoubleStrict(Status.Temperature.CelciusBackplate, "0.0");
                    bAnyChanged = true;
                }
                // AmbientEFA
                strLineToAppend += ",";
                if (Status.Temperature.CelciusAmbientEfa > -200) {
                    strLineToAppend += StringUtil.FormatDoubleStrict(Status.Temperature.CelciusAmbientEfa, "0.0");
                    bAnyChanged = true;
                }
                // AmbientDeltaT
                strLineToAppend += ",";
                if (Status.Temperature.CelciusAmbientDeltaT > -200) {
                    strLineToAppend += StringUtil.FormatDoubleStrict(Status.Temperature.CelciusAmbientDeltaT, "0.0");
                    bAnyChanged = true;
                }

                // These columns are appended whenever the option is on but do not set bAnyChanged,
                // so they alone never cause a row to be written. Duty cycle indexes 0 and 1 fill
                // the primary and secondary columns in the header's order.
                if (Config.LogTemperature.LogFansAndHeaters) {
		            int FansOn = Status.Fans.IsOn?1:0;
                    double PrimaryPct = Status.Heater.DutyCyclePercent[0];
                    double SecondaryPct = Status.Heater.DutyCyclePercent[1];
                    strLineToAppend += "," + (Status.EFADriver.IsConnected?1:0).ToString();
		            strLineToAppend += "," + FansOn.ToString();
                    strLineToAppend += "," + (Status.DeltaTHeaterDriver.IsConnected?1:0).ToString();
                    strLineToAppend += "," + StringUtil.FormatDoubleStrict(PrimaryPct);
                    strLineToAppend += "," + StringUtil.FormatDoubleStrict(SecondaryPct);
                }

                // A row is written only when at least one temperature had a reading.
                if (bAnyChanged) {
                    System.IO.FileInfo fileInfo = new System.IO.FileInfo(strTextFile);
                    // The time fills the first field, reserved earlier by the leading comma.
                    strLineToAppend = FileUtilities.getCurrentTimeStringFormated() + strLineToAppend;
                    using (System.IO.StreamWriter txtFile = fileInfo.AppendText()) {
                        txtFile.WriteLine(strLineToAppend);
                    }
                }
            }
        }


        public class DeviceMountSyncClass
        {
            public DeviceMountSyncClass()
            {
            }
        }
    }
}
