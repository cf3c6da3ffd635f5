/*
 * Keeps the program's settings as static fields in nested static classes, saves them to and loads
 * them from a text file of "section,key,value" lines, and opens the settings dialog for one
 * device. ShowConfigDialog maps a device ID to a dialog page and calls WriteFile only when the
 * dialog returns OK. WriteFile always writes a System header and the general sections. It writes
 * the SITECH group, the EFA group (with its focuser, autofocus, fan and rotator lines) and the
 * Delta T heater group only while that controller's flag is true. ReadFile loads every line first,
 * then passes each three-part line to HandleConfigLine, which sets the matching static field and
 * ignores unknown sections or keys. Parallel *_Default classes hold starting values, and some live
 * fields copy them when their class initializes.
 */
using System;
using System.IO;
using System.Collections.Generic;
using TalviRen;

namespace CALNONO
{
    /// <summary>
    /// Every setting is a static field, so all callers share one set of values with no instance to
    /// pass around. ReadFile, HandleConfigLine and the dialog all change these fields in place.
    /// </summary>
    static class Config
    {
        #region Static Methods that Show the Config Dialog
        /// <summary>
        /// Opens a modal settings dialog on the page chosen for deviceID, and saves the whole
        /// configuration to disk if the user confirms.
        /// </summary>
        static internal void ShowConfigDialog(int deviceID)
        {
            string configForm = "";
            // An ID not listed below leaves configForm as the empty string, and the dialog is
            // still built and shown with that empty page name.
            switch (deviceID)
            {
                // Several device IDs share one page: the focuser, rotator and fans all open "EFA",
                // and the Delta T driver and both heaters open "Delta T Heater".
                case (int)enumAddress.Temperature: configForm = "Temperature"; break;
                case (int)enumAddress.Mount: configForm = "Mount"; break;
                case (int)enumAddress.Focuser: configForm = "EFA"; break;
                case (int)enumAddress.Rotator: configForm = "EFA"; break;
                case (int)enumAddress.Fans: configForm = "EFA"; break;
                case (int)enumAddress.DeltaTHeaterDriver: configForm = "Delta T Heater"; break;
                case (int)enumAddress.Heater0: configForm = "Delta T Heater"; break;
                case (int)enumAddress.Heater1: configForm = "Delta T Heater"; break;
                case (int)enumAddress.Server: configForm = "Server"; break;
                case (int)enumAddress.ScriptsAutoFocus: configForm = "Auto Focus"; break;
            }
            FormConfig c = new FormConfig(configForm);
            // ShowDialog blocks until the dialog closes. Only an OK result triggers WriteFile, so
            // Cancel or closing the window leaves the file on disk as it was.
            System.Windows.Forms.DialogResult ret = c.ShowDialog();
            if (ret == System.Windows.Forms.DialogResult.OK)
            {
                WriteFile();
            }
            // Dispose runs after WriteFile returns. WriteFile catches its own exceptions, so a
            // failed save still reaches this line and the form is released.
            c.Dispose();
        }
        #endregion

        #region Static Methods to Write and Read Config File
        /// <summary>
        /// Rebuilt on every access from FileUtilities.DocumentsConfig, so WriteFile, ReadFile and
        /// the log messages all use the same full path at that moment.
        /// </summary>
        static internal string ConfigPathAndFilename
        {
            get { return Path.Combine(FileUtilities.DocumentsConfig, "Config.txt"); }
        }

        /// <summary>
        /// Both strings are set when the Config type initializes and are refreshed by each
        /// WriteFile; ReadFile does not change them.
        /// </summary>
        static internal string Date_LastReadOrWriteFile_String = FileUtilities.getCurrentDateStringFormated();
        static internal string Time_LastReadOrWriteFile_String = FileUtilities.getCurrentTimeStringFormated();

        /// <summary>
        /// Overwrites the whole configuration file with the current static values. Errors are
        /// logged and not rethrown, and the method returns nothing, so callers cannot tell whether
        /// the save worked except from the log.
        /// </summary>
        static internal void WriteFile()
        {
            try
            {
                // The full file path is passed here, not just its folder. This runs before
                // File.CreateText, which throws DirectoryNotFoundException when the folder is
                // missing.
                FileUtilities.parseDirectoryAndCreateIfNotExisting(ConfigPathAndFilename);

                // File.CreateText truncates an existing file. If an exception happens partway
                // through, the file keeps only the lines written so far and the earlier content is
                // already gone; the catch below only logs it.
                using (StreamWriter ConfigFile = File.CreateText(Config.ConfigPathAndFilename))
                {
                    // HandleConfigLine's System branch has no case for Application, Version, Date
                    // or Time, so these four header lines are skipped on reading.
                    ConfigFile.WriteLine("System,Application,CALNONO");
                    ConfigFile.WriteLine("System,Version," + Status.Calnono.VersionString);

                    // The timestamp is taken inside the writer block, so the fields show the time
                    // of the most recent write attempt even if a later line throws.
                    Date_LastReadOrWriteFile_String = FileUtilities.getCurrentDateStringFormated();
                    Time_LastReadOrWriteFile_String = FileUtilities.getCurrentTimeStringFormated();
                    ConfigFile.WriteLine("System,Date," + Date_LastReadOrWriteFile_String);
                    ConfigFile.WriteLine("System,Time," + Time_LastReadOrWriteFile_String);

                    // A controller flag is written only when it is true. A disabled controller
                    // therefore has no line, and reading such a file leaves that flag at its
                    // current value, which is false when the program starts because the backing
                    // fields start false.
                    if (Config.TelescopeSystem.EnabledControllers.EFA)
                        ConfigFile.WriteLine("System,EnabledControllers_EFA," + Config.TelescopeSystem.EnabledControllers.EFA.ToString());
                    if (Config.TelescopeSystem.EnabledControllers.DeltaTHeater)
                        ConfigFile.WriteLine("System,EnabledControllers_DeltaTHeater," + Config.TelescopeSystem.EnabledControllers.DeltaTHeater.ToString());
                    if (Config.TelescopeSystem.EnabledControllers.Sitech)
                        ConfigFile.WriteLine("System,EnabledControllers_SITECH," + Config.TelescopeSystem.EnabledControllers.Sitech.ToString());
                    
                    // Log.IsDisplaying and Log.DisplayTimeSeconds are not written, though
                    // HandleConfigLine accepts both; they keep their in-memory values across a
                    // save and reload.
                    ConfigFile.WriteLine("Log,IsWritingToFile," + Config.Log.IsWritingToFile.ToString());
                    ConfigFile.WriteLine("Log,FolderString," + Config.Log.FolderString.ToString());
                    ConfigFile.WriteLine("Log,LogEfaCommunication," + Config.Log.LogEfaCommunication.ToString());
                    ConfigFile.WriteLine("Log,LogDeltaTCommunication," + Config.Log.LogDeltaTCommunication.ToString());
                    ConfigFile.WriteLine("Log,LogDerotationInfo," + Config.Log.LogDerotationInfo.ToString());

                    ConfigFile.WriteLine("LogTemperature,IsWritingToFile," + Config.LogTemperature.IsWritingToFile.ToString());
                    // The "0" format rounds to whole seconds, so 60.4 is saved as "60" and 59.6 as
                    // "60"; the fraction is lost on the next read.
                    ConfigFile.WriteLine("LogTemperature,WriteTimeSeconds," + Config.LogTemperature.WriteTimeSeconds.ToString("0"));
                    ConfigFile.WriteLine("LogTemperature,LogFansAndHeaters," + Config.LogTemperature.LogFansAndHeaters.ToString());

                    ConfigFile.WriteLine("LogAscom,Enabled," + Config.Log.Ascom.Enabled.ToString());

                    // The SITECH settings are saved only while that controller is enabled. After a
                    // save with it disabled, the next read leaves the SITECH fields at their
                    // defaults.
                    if (Config.TelescopeSystem.EnabledControllers.Sitech)
                    {
                        ConfigFile.WriteLine("SITECH,ComPortString," + Config.SitechDriver.ComPortString);
                        ConfigFile.WriteLine("SITECH,IsSimulator," + Config.SitechDriver.IsSimulator.ToString());
                        ConfigFile.WriteLine("SITECH,AutoConnectAtStartUp," + Config.SitechDriver.AutoConnectAtStartUp.ToString());
                    }

                    // Everything inside this block (EFA, Focuser, Scripts_AutoFocus, Fans and
                    // Rotator) is dropped from the file when the EFA controller is disabled, even
                    // though autofocus and fan settings are not EFA fields themselves.
                    if (Config.TelescopeSystem.EnabledControllers.EFA)
                    {
                        ConfigFile.WriteLine("EFA,ComPortString," + Config.EFA.ComPortString);
                        ConfigFile.WriteLine("EFA,AutoConnectAtStartUp," + Config.EFA.AutoConnectAtStartUp.ToString());
                        // Each EFA array has two entries, written as _0 and _1. The defaults in
                        // EFA build entry 0 from focuser counts and entry 1 from rotator counts,
                        // and DividingEnc treats channel 1 as the rotator.
                        ConfigFile.WriteLine("EFA,MaxRateEncoderPerSec_0," + Config.EFA.MaxSpeedEncPerSec[0].ToStringInvariant());
                        ConfigFile.WriteLine("EFA,MaxRateEncoderPerSec_1," + Config.EFA.MaxSpeedEncPerSec[1].ToStringInvariant());
                        ConfigFile.WriteLine("EFA,MinPositionEncoder_0," + Config.EFA.MinPositionEncoder[0].ToStringInvariant());
                        ConfigFile.WriteLine("EFA,MaxPositionEncoder_0," + Config.EFA.MaxPositionEncoder[0].ToStringInvariant());
                        ConfigFile.WriteLine("EFA,MinPositionEncoder_1," + Config.EFA.MinPositionEncoder[1].ToStringInvariant());
                        ConfigFile.WriteLine("EFA,MaxPositionEncoder_1," + Config.EFA.MaxPositionEncoder[1].ToStringInvariant());
                        ConfigFile.WriteLine("EFA,BacklashEncoder_0," + Config.EFA.BacklashEncoder[0].ToStringInvariant());
                        ConfigFile.WriteLine("EFA,BacklashEncoder_1," + Config.EFA.BacklashEncoder[1].ToStringInvariant());
                        ConfigFile.WriteLine("EFA,SlowGotoRangeEncoder_0," + Config.EFA.SlowGotoRangeEncoder[0].ToStringInvariant());
                        ConfigFile.WriteLine("EFA,SlowGotoRangeEncoder_1," + Config.EFA.SlowGotoRangeEncoder[1].ToStringInvariant());
                        ConfigFile.WriteLine("EFA,HomeEncoder_0," + Config.EFA.HomeEncoder[0].ToStringInvariant());
                        ConfigFile.WriteLine("EFA,HomeEncoder_1," + Config.EFA.HomeEncoder[1].ToStringInvariant());

                        ConfigFile.WriteLine("Focuser,HardwareID," + Config.Focuser.HardwareID.ToString());
                        ConfigFile.WriteLine("Focuser,ReversePositiveDirection," + Config.Focuser.ReversePositiveDirection.ToString());
                        ConfigFile.WriteLine("Focuser,EncoderCountsPerUnit," + Config.Focuser.EncoderCountsPerUnit.ToStringInvariant());
                        ConfigFile.WriteLine("Focuser,Offset," + Config.Focuser.Offset.ToStringInvariant());

                        ConfigFile.WriteLine("Scripts_AutoFocus,Bin," + Config.Scripts.AutoFocus.Bin.ToString());
                        // The "0.00" format keeps two decimals, so 2.5 is written as "2.50" and
                        // 1.236 as "1.24"; a third decimal does not survive a save.
                        ConfigFile.WriteLine("Scripts_AutoFocus,Exposure_Second," + Config.Scripts.AutoFocus.Exposure_Second.ToStringInvariant("0.00"));
                        ConfigFile.WriteLine("Scripts_AutoFocus,SaveAllFiles," + Config.Scripts.AutoFocus.SaveAllFiles.ToString());
                        ConfigFile.WriteLine("Scripts_AutoFocus,Steps," + Config.Scripts.AutoFocus.Steps.ToString());
                        ConfigFile.WriteLine("Scripts_AutoFocus,RepeatCount," + Config.Scripts.AutoFocus.RepeatCount.ToString());
                        ConfigFile.WriteLine("Scripts_AutoFocus,StepSize_Micron," + Config.Scripts.AutoFocus.StepSize_Micron.ToStringInvariant());
                        ConfigFile.WriteLine("Scripts_AutoFocus,SubframeCentral_QuarterPixels," + Config.Scripts.AutoFocus.SubframeCentral_QuarterPixels.ToString());
                        ConfigFile.WriteLine("Scripts_AutoFocus,FolderString," + Config.Scripts.AutoFocus.FolderString);
                        ConfigFile.WriteLine("Scripts_AutoFocus,ChangeFilterBeforeImage," + Config.Scripts.AutoFocus.ChangeFilterBeforeImage.ToString());
                        ConfigFile.WriteLine("Scripts_AutoFocus,FilterIndexBeforeImageStartAtOne," + Config.Scripts.AutoFocus.FilterIndexBeforeImageStartAtOne.ToString());
                        ConfigFile.WriteLine("Scripts_AutoFocus,AutoClosePlateSolve," + Config.Scripts.AutoFocus.AutoClosePlateSolve.ToString());
                        ConfigFile.WriteLine("Scripts_AutoFocus,AutoClosePlateSolveAfterSeconds," + Config.Scripts.AutoFocus.AutoClosePlateSolveAfterSeconds.ToString());
                        ConfigFile.WriteLine("Scripts_AutoFocus,SimulateAutoFocus," + Config.Scripts.AutoFocus.SimulateAutoFocus.ToString());
                        ConfigFile.WriteLine("Scripts_AutoFocus,ReadoutMode," + Config.Scripts.AutoFocus.ReadoutMode.ToString());

                        // Fans.State is written as a plain integer and read back with
                        // Convert.ToInt16, so it must fit in a 16-bit signed range to reload.
                        ConfigFile.WriteLine("Fans,State," + Config.Fans.State.ToString());
                        ConfigFile.WriteLine("Fans,FanPowerOffUponSoftwareExit," + Config.Fans.FanPowerOffUponSoftwareExit.ToString());
                        ConfigFile.WriteLine("Fans,PrimaryMinusAmbientTemperatureAboveCelcius," + Config.Fans.PrimaryMinusAmbientTemperatureAboveCelcius.ToStringInvariant());
                        ConfigFile.WriteLine("Fans,PrimaryTemperatureAboveCelcius," + Config.Fans.PrimaryTemperatureAboveCelcius.ToStringInvariant());
                        ConfigFile.WriteLine("Fans,DeadZoneCelcius," + Config.Fans.DeadZoneCelcius.ToStringInvariant());

                        ConfigFile.WriteLine("Rotator,HardwareID," + Config.Rotator.HardwareID.ToString());
                        ConfigFile.WriteLine("Rotator,ReversePositiveDirection," + Config.Rotator.ReversePositiveDirection.ToString());
                        ConfigFile.WriteLine("Rotator,EncoderCountsPerUnit," + Config.Rotator.EncoderCountsPerUnit.ToStringInvariant());
                        ConfigFile.WriteLine("Rotator,Offset," + Config.Rotator.Offset.ToStringInvariant());
                    }

                    // The heater driver and both heater channels are saved only while the Delta T
                    // heater controller is enabled.
                    if (Config.TelescopeSystem.EnabledControllers.DeltaTHeater)
                    {
                        ConfigFile.WriteLine("DeltaTHeaterDriver,ComPortString," + Config.DeltaTHeaterDriver.ComPortString);
                        ConfigFile.WriteLine("DeltaTHeaterDriver,PowerOffUponSoftwareExit," + Config.DeltaTHeaterDriver.PowerOffUponSoftwareExit.ToString());
                        ConfigFile.WriteLine("DeltaTHeaterDriver,AutoConnectAtStartUp," + Config.DeltaTHeaterDriver.AutoConnectAtStartUp.ToString());
                        ConfigFile.WriteLine("DeltaTHeaterDriver,DisableHeatersBetweenTimes," + Config.DeltaTHeaterDriver.DisableHeatersBetweenTimes.ToString());
                        ConfigFile.WriteLine("DeltaTHeaterDriver,DisableHeatersBetweenTimesBegin," + Config.DeltaTHeaterDriver.DisableHeatersBetweenTimesBegin.TotalSeconds.ToString());
                        ConfigFile.WriteLine("DeltaTHeaterDriver,DisableHeatersBetweenTimesEnd," + Config.DeltaTHeaterDriver.DisableHeatersBetweenTimesEnd.TotalSeconds.ToString());
                        ConfigFile.WriteLine("DeltaTHeaterDriver,HighPowerBasedOnTimes," + Config.DeltaTHeaterDriver.HighPowerBasedOnTimes.ToString());
                        ConfigFile.WriteLine("DeltaTHeaterDriver,HighPowerBegin," + Config.DeltaTHeaterDriver.HighPowerBegin.TotalSeconds.ToString());
                        ConfigFile.WriteLine("DeltaTHeaterDriver,HighPowerEnd," + Config.DeltaTHeaterDriver.HighPowerEnd.TotalSeconds.ToString());

                        // Only entries 0 and 1 are written, which matches the two-element Heater
                        // arrays.
                        ConfigFile.WriteLine("Heater,State_0," + Config.Heater.State[0].ToString());
                        ConfigFile.WriteLine("Heater,State_1," + Config.Heater.State[1].ToString());
                        ConfigFile.WriteLine("Heater,PowerPercent_WhenOn_0," + Config.Heater.PowerPercent_WhenOn[0].ToStringInvariant());
                        ConfigFile.WriteLine("Heater,PowerPercent_WhenOn_1," + Config.Heater.PowerPercent_WhenOn[1].ToStringInvariant());
                        ConfigFile.WriteLine("Heater,ControlDeltaT_Celcius_0," + Config.Heater.ControlDeltaT_Celcius[0].ToStringInvariant());
                        ConfigFile.WriteLine("Heater,ControlDeltaT_Celcius_1," + Config.Heater.ControlDeltaT_Celcius[1].ToStringInvariant());
                        
                        // The reader at the matching case uses the same "LessThans_0" spelling, so
                        // the pair round-trips. Changing the spelling on one side only would make
                        // the value be silently dropped on reload.
                        ConfigFile.WriteLine("Heater,PowerPercent_WhenAmbientLessThans_0," + Config.Heater.PowerPercent_WhenAmbientLessThan[0].ToStringInvariant());
                        ConfigFile.WriteLine("Heater,PowerPercent_WhenAmbientLessThan_1," + Config.Heater.PowerPercent_WhenAmbientLessThan[1].ToStringInvariant());
                        ConfigFile.WriteLine("Heater,WhenAmbientLessThan_Celcius_0," + Config.Heater.WhenAmbientLessThan_Celcius[0].ToStringInvariant());
                        ConfigFile.WriteLine("Heater,WhenAmbientLessThan_Celcius_1," + Config.Heater.WhenAmbientLessThan_Celcius[1].ToStringInvariant());
                        // The high-power delta T is a single value shared by both heaters, not a
                        // per-channel array.
                        ConfigFile.WriteLine("Heater,ControlDeltaT_Celcius_HighPower," + Config.Heater.ControlDeltaT_Celcius_HighPower.ToStringInvariant());
                    }

                    // Temperature, TelescopeSystem, Location, PlateSolve and Server lines are
                    // written whatever the controller flags are.
                    ConfigFile.WriteLine("Temperature,AvgTimeSeconds," + Config.Temperature.AvgTimeSeconds.ToStringInvariant());
                    ConfigFile.WriteLine("Temperature,Offset_PrimaryMirror," + Config.Temperature.Offset.PrimaryMirror.ToStringInvariant());
                    ConfigFile.WriteLine("Temperature,Offset_Ambient," + Config.Temperature.Offset.Ambient.ToStringInvariant());
                    ConfigFile.WriteLine("Temperature,Offset_SecondaryMirror," + Config.Temperature.Offset.SecondaryMirror.ToStringInvariant());
                    ConfigFile.WriteLine("Temperature,Offset_PrimaryBackplate," + Config.Temperature.Offset.PrimaryBackplate.ToStringInvariant());
                    // The enum is stored as its integer value. On reading, only the exact string
                    // "1" selects Ambient, and every other value selects Primary.
                    ConfigFile.WriteLine("Temperature,AscomTemperatureSensor," + ((int)Config.Temperature.AscomTemperatureSensor).ToString());
                    ConfigFile.WriteLine("Temperature,ShowBothAmbients," + Config.Temperature.ShowBothAmbients.ToString());
                    ConfigFile.WriteLine("Temperature,SingleTemperaturePreferDeltaT," + Config.Temperature.SingleTemperaturePreferDeltaT.ToString());

                    // Only the plate-solve program path is saved, under the key "Programs"; the
                    // other paths in ThePrograms are always rebuilt at start up.
                    ConfigFile.WriteLine("TelescopeSystem,Programs," + Config.TelescopeSystem.ThePrograms.PlatesolveString);
                    // The file key names differ from some field names: SitechAltAzDeRotateEnabled
                    // holds SitechAltAzDeRotateVisible, and ResetTargetPaUponSlewing holds
                    // ResetTargetPaWhileSlewing. The keys are the file format, so renaming them
                    // stops existing files from loading those values.
                    ConfigFile.WriteLine("TelescopeSystem,SitechAltAzDeRotateEnabled," + Config.TelescopeSystem.SitechAltAzDeRotateVisible.ToString());
                    ConfigFile.WriteLine("TelescopeSystem,DerotateUsePwi4Direct," + Config.TelescopeSystem.DerotateUsePwi4Direct.ToString());
                    ConfigFile.WriteLine("TelescopeSystem,MaintainPositionAngleWhileSlewing," + Config.TelescopeSystem.MaintainPositionAngleWhileSlewing.ToString());
                    ConfigFile.WriteLine("TelescopeSystem,ResetTargetPaUponSlewing," + Config.TelescopeSystem.ResetTargetPaWhileSlewing.ToString());
                    ConfigFile.WriteLine("TelescopeSystem,TargetPaForSlewDegs," + Config.TelescopeSystem.TargetPaForSlewDegs.ToString());
                    ConfigFile.WriteLine("TelescopeSystem,OffsetPaBy180ForNorthernTargets," + Config.TelescopeSystem.OffsetPaBy180ForNorthernTargets.ToString());
                    ConfigFile.WriteLine("TelescopeSystem,DerotationCustomAscomDriver," + Config.TelescopeSystem.DerotationCustomAscomDriver.ToString());
                    ConfigFile.WriteLine("TelescopeSystem,DerotationOnByDefault," + Config.TelescopeSystem.DerotationOnByDefault.ToString());

                    ConfigFile.WriteLine("Location,LongitudeDegree," + Config.Location.LongitudeDegree.ToStringInvariant());
                    ConfigFile.WriteLine("Location,LatitudeDegree," + Config.Location.LatitudeDegree.ToStringInvariant());
                    ConfigFile.WriteLine("Location,ElevationMeters," + Config.Location.ElevationMeters.ToStringInvariant());
                    // DST_Source is the integer that Location.getDST switches on: 0, 1, or any
                    // other value.
                    ConfigFile.WriteLine("Location,DST_Source," + Config.Location.DST_Source.ToString());
                    ConfigFile.WriteLine("Location,TimeZone," + Config.Location.Timezone.ToStringInvariant());

                    ConfigFile.WriteLine("PlateSolve,Bin," + Config.Scripts.PlateSolve.Bin.ToString());
                    // The "0.0" format keeps one decimal, so 5 is written as "5.0" and 2.26 as
                    // "2.3".
                    ConfigFile.WriteLine("PlateSolve,ExposureTime," + Config.Scripts.PlateSolve.ExposureTime.ToStringInvariant("0.0"));
                    ConfigFile.WriteLine("PlateSolve,PlateScaleX," + Config.Scripts.PlateSolve.PlateScaleX.ToStringInvariant());
                    ConfigFile.WriteLine("PlateSolve,PlateScaleY," + Config.Scripts.PlateSolve.PlateScaleY.ToStringInvariant());

                    ConfigFile.WriteLine("Server,Port," + Config.Server.Port.ToString());
                    ConfigFile.WriteLine("Server,State," + Config.Server.State.ToString());
                    
                    ConfigFile.Close();
                }
                // The success message is logged only after the using block has disposed the
                // writer, so it follows a complete write.
                CALNONO.Log.WriteString("Configuration file written: " + Config.ConfigPathAndFilename);
            }
            catch (Exception ex)
            {
                // The exception message goes to the log and the method returns normally; the
                // in-memory settings are unchanged.
                CALNONO.Log.WriteString("Error - Configuration file NOT written: " + Config.ConfigPathAndFilename + ": " + ex.Message);
            }
        }

        /// <summary>
        /// Returns false when the file is missing, cannot be read, or any line fails to convert;
        /// otherwise it returns true. Fields are not reset first, so any key absent from the file
        /// keeps whatever value it already had.
        /// </summary>
        static internal bool ReadFile()
        {
            if (!File.Exists(Config.ConfigPathAndFilename))
            {
                CALNONO.Log.WriteString("Error - Configuration file does not exist: " + Config.ConfigPathAndFilename);
                return false;
            }
            // All lines are read and the file is closed before any field is changed, so an I/O
            // error leaves every setting untouched.
            List<string> lines = new List<string>();
            try
            {
                using (StreamReader MyFile = new StreamReader(Config.ConfigPathAndFilename))
                {
                    string line;
                    while ((line = MyFile.ReadLine()) != null) lines.Add(line);
                }
            }
            catch (Exception ex)
            {
                CALNONO.Log.WriteString("Error reading configuration file '" + Config.ConfigPathAndFilename + "': " + ex.Message);
                return false;
            }

            foreach (string line in lines)
            {
                // The split stops at three parts, so commas inside the value survive:
                // "Log,FolderString,C:\a,b" gives the parts "Log", "FolderString" and "C:\a,b".
                // Blank lines and lines with fewer than two commas are skipped silently.
                string[] parts = line.Split(new char[] { ',' }, 3);
                if (parts.Length == 3)
                {
                    // Each part is trimmed, so "Server, Port , 55555" still matches. Leading and
                    // trailing spaces in a path or port name are also removed.
                    string first = parts[0].Trim();
                    string second = parts[1].Trim();
                    string third = parts[2].Trim();
                    try
                    {
                        // A bad value stops the loop on that line. Earlier lines have already been
                        // applied and later ones never are, which leaves a mix of file and prior
                        // values.
                        HandleConfigLine(first, second, third);
                    }
                    catch (Exception ex)
                    {
                        CALNONO.Log.WriteString("Error reading configuration line '" + line + "': " + ex.Message);
                        return false;
                    }
                }
            }

            CALNONO.Log.WriteString("Configuration file read: " + Config.ConfigPathAndFilename);
            return true;
        }

        /// <summary>
        /// Matches the section and key exactly and case-sensitively, then converts the value into
        /// the matching static field. An unknown section or key does nothing. A conversion error
        /// (FormatException or OverflowException) propagates to ReadFile, which logs it and stops.
        /// </summary>
        static private void HandleConfigLine(string firstString, string secondString, string thirdString)
        {
            if (firstString == "Location")
            {
                switch (secondString)
                {
                    case "LongitudeDegree": Config.Location.LongitudeDegree = thirdString.ParseDoubleStrict(); break;                    
                    case "LatitudeDegree": Config.Location.LatitudeDegree = thirdString.ParseDoubleStrict(); break;
                    case "ElevationMeters": Config.Location.ElevationMeters = thirdString.ParseDoubleStrict(); break;
                    // Convert.ToInt16 throws OverflowException for values outside -32768..32767
                    // even when the target field is an int. For example, "40000" aborts the whole
                    // read here and in the other Int16 cases below.
                    case "DST_Source": Config.Location.DST_Source = Convert.ToInt16(thirdString) ; break;
                    case "TimeZone": Config.Location.Timezone = thirdString.ParseDoubleStrict(); break;
                }
            }
            else if (firstString == "PlateSolve")
            {
                switch (secondString)
                {
                    case "ExposureTime": Config.Scripts.PlateSolve.ExposureTime = thirdString.ParseDoubleStrict(); break;
                    case "Bin": Config.Scripts.PlateSolve.Bin = Convert.ToInt16(thirdString); break;
                    case "PlateScaleX": Config.Scripts.PlateSolve.PlateScaleX = thirdString.ParseDoubleStrict(); break;
                    case "PlateScaleY": Config.Scripts.PlateSolve.PlateScaleY = thirdString.ParseDoubleStrict(); break;
                }
            }
            else if (firstString == "Server")
            {
                switch (secondString)
                {
                    // Port and State use Convert.ToInt32, so any 32-bit value loads; no range
                    // check is made here.
                    case "Port": Config.Server.Port = Convert.ToInt32(thirdString); break;
                    case "State": Config.Server.State = Convert.ToInt32(thirdString); break;
                }
            }
            else if (firstString == "System")
            {
                switch (secondString)
                {
                    // These assignments go through the EnabledControllers setters, which refresh
                    // Gui.dtEnableDisableTabs only when the flag actually changes.
                    case "EnabledControllers_EFA": Config.TelescopeSystem.EnabledControllers.EFA = Convert.ToBoolean(thirdString); break;
                    case "EnabledControllers_DeltaTHeater": Config.TelescopeSystem.EnabledControllers.DeltaTHeater = Convert.ToBoolean(thirdString); break;
                    case "EnabledControllers_SITECH": Config.TelescopeSystem.EnabledControllers.Sitech = Convert.ToBoolean(thirdString); break;
                }
            }
            else if (firstString == "SITECH")
            {
                switch (secondString)
                {
                    case "IsSimulator": Config.SitechDriver.IsSimulator = Convert.ToBoolean(thirdString); break;
                    // The port name is stored as given after trimming; nothing checks that it
                    // names a real port.
                    case "ComPortString": Config.SitechDriver.ComPortString = thirdString; break;
                    case "AutoConnectAtStartUp": Config.SitechDriver.AutoConnectAtStartUp = Convert.ToBoolean(thirdString); break;
                }
            }
            else if (firstString == "EFA")
            {
                switch (secondString)
                {
                    case "ComPortString": Config.EFA.ComPortString = thirdString; break;
                    case "AutoConnectAtStartUp": Config.EFA.AutoConnectAtStartUp = Convert.ToBoolean(thirdString); break;
                    // Array entries are replaced in place, so any code holding a reference to
                    // these arrays sees the new values at once.
                    case "MaxRateEncoderPerSec_0": Config.EFA.MaxSpeedEncPerSec[0] = thirdString.ParseDoubleStrict(); break;
                    case "MaxRateEncoderPerSec_1": Config.EFA.MaxSpeedEncPerSec[1] = thirdString.ParseDoubleStrict(); break;
                    case "MinPositionEncoder_0": Config.EFA.MinPositionEncoder[0] = thirdString.ParseDoubleStrict(); break;
                    case "MaxPositionEncoder_0": Config.EFA.MaxPositionEncoder[0] = thirdString.ParseDoubleStrict(); break;
                    case "MinPositionEncoder_1": Config.EFA.MinPositionEncoder[1] = thirdString.ParseDoubleStrict(); break;
                    case "MaxPositionEncoder_1": Config.EFA.MaxPositionEncoder[1] = thirdString.ParseDoubleStrict(); break;
                    case "BacklashEncoder_0": Config.EFA.BacklashEncoder[0] = thirdString.ParseDoubleStrict(); break;
                    case "BacklashEncoder_1": Config.EFA.BacklashEncoder[1] = thirdString.ParseDoubleStrict(); break;
                    case "SlowGotoRangeEncoder_0": Config.EFA.SlowGotoRangeEncoder[0] = thirdString.ParseDoubleStrict(); break;
                    case "SlowGotoRangeEncoder_1": Config.EFA.SlowGotoRangeEncoder[1] = thirdString.ParseDoubleStrict(); break;
                    case "HomeEncoder_0": Config.EFA.HomeEncoder[0] = thirdString.ParseDoubleStrict(); break;
                    case "HomeEncoder_1": Config.EFA.HomeEncoder[1] = thirdString.ParseDoubleStrict(); break;
                }
            }
            else if (firstString == "Focuser")
            {
                switch (secondString)
                {
                    case "HardwareID": Config.Focuser.HardwareID = Convert.ToInt16(thirdString); break;
                    case "ReversePositiveDirection": Config.Focuser.ReversePositiveDirection = Convert.ToBoolean(thirdString); break;
                    case "EncoderCountsPerUnit": Config.Focuser.EncoderCountsPerUnit = thirdString.ParseDoubleStrict(); break;
                    case "Offset": Config.Focuser.Offset = thirdString.ParseDoubleStrict(); break;
                }
            }
            else if (firstString == "Scripts_AutoFocus")
            {
                switch (secondString)
                {
                    // AutoFocus Bin is parsed with Convert.ToInt32, while Steps, RepeatCount and
                    // the other integer fields in this section go through Convert.ToInt16.
                    case "Bin": Config.Scripts.AutoFocus.Bin = Convert.ToInt32(thirdString); break;
                    case "Exposure_Second": Config.Scripts.AutoFocus.Exposure_Second = thirdString.ParseDoubleStrict(); break;
                    case "SaveAllFiles": Config.Scripts.AutoFocus.SaveAllFiles = Convert.ToBoolean(thirdString); break;
                    case "Steps": Config.Scripts.AutoFocus.Steps = Convert.ToInt16(thirdString); break;
                    case "RepeatCount": Config.Scripts.AutoFocus.RepeatCount = Convert.ToInt16(thirdString); break;
                    case "StepSize_Micron": Config.Scripts.AutoFocus.StepSize_Micron = thirdString.ParseDoubleStrict(); break;
                    case "SubframeCentral_QuarterPixels": Config.Scripts.AutoFocus.SubframeCentral_QuarterPixels = Convert.ToBoolean(thirdString); break;
                    case "FolderString": Config.Scripts.AutoFocus.FolderString = thirdString; break;
                    case "ChangeFilterBeforeImage": Config.Scripts.AutoFocus.ChangeFilterBeforeImage = Convert.ToBoolean(thirdString); break;
                    case "FilterIndexBeforeImageStartAtOne": Config.Scripts.AutoFocus.FilterIndexBeforeImageStartAtOne = Convert.ToInt16(thirdString); break;
                    case "AutoClosePlateSolve": Config.Scripts.AutoFocus.AutoClosePlateSolve = Convert.ToBoolean(thirdString); break;
                    case "AutoClosePlateSolveAfterSeconds": Config.Scripts.AutoFocus.AutoClosePlateSolveAfterSeconds = Convert.ToInt16(thirdString); break;
                    case "SimulateAutoFocus": Config.Scripts.AutoFocus.SimulateAutoFocus = Convert.ToBoolean(thirdString); break;
                    case "ReadoutMode": Config.Scripts.AutoFocus.ReadoutMode = Convert.ToInt16(thirdString); break;
                }
            }
            else if (firstString == "Rotator")
            {
                switch (secondString)
                {
                    case "HardwareID": Config.Rotator.HardwareID = Convert.ToInt16(thirdString); break;
                    case "ReversePositiveDirection": Config.Rotator.ReversePositiveDirection = Convert.ToBoolean(thirdString); break;
                    case "EncoderCountsPerUnit": Config.Rotator.EncoderCountsPerUnit = thirdString.ParseDoubleStrict(); break;
                    case "Offset": Config.Rotator.Offset = thirdString.ParseDoubleStrict(); break;
                }
            }
            else if (firstString == "DeltaTHeaterDriver")
            {
                switch (secondString)
                {
                    case "ComPortString": Config.DeltaTHeaterDriver.ComPortString = thirdString; break;
                    case "AutoConnectAtStartUp": Config.DeltaTHeaterDriver.AutoConnectAtStartUp= Convert.ToBoolean(thirdString); break;
                    case "PowerOffUponSoftwareExit": Config.DeltaTHeaterDriver.PowerOffUponSoftwareExit = Convert.ToBoolean(thirdString); break;
                    case "DisableHeatersBetweenTimes": Config.DeltaTHeaterDriver.DisableHeatersBetweenTimes = Convert.ToBoolean(thirdString); break;
                    case "DisableHeatersBetweenTimesBegin": Config.DeltaTHeaterDriver.DisableHeatersBetweenTimesBegin = TimeSpan.FromSeconds(Convert.ToDouble(thirdString)); break;
                    case "DisableHeatersBetweenTimesEnd": Config.DeltaTHeaterDriver.DisableHeatersBetweenTimesEnd = TimeSpan.FromSeconds(Convert.ToDouble(thirdString)); break;
                    case "HighPowerBasedOnTimes": Config.DeltaTHeaterDriver.HighPowerBasedOnTimes = Convert.ToBoolean(thirdString); break;
                    case "HighPowerBegin": Config.DeltaTHeaterDriver.HighPowerBegin = TimeSpan.FromSeconds(Convert.ToDouble(thirdString)); break;
                    case "HighPowerEnd": Config.DeltaTHeaterDriver.HighPowerEnd = TimeSpan.FromSeconds(Convert.ToDouble(thirdString)); break;
                }
            }
            else if (firstString == "Heater")
            {
                switch (secondString)
                {
                    // Heater states are read into the shared Heater.State array, whose two entries
                    // start at zero.
                    case "State_0": Config.Heater.State[0] = Convert.ToInt16(thirdString); break;
                    case "State_1": Config.Heater.State[1] = Convert.ToInt16(thirdString); break;
                    case "PowerPercent_WhenOn_0": Config.Heater.PowerPercent_WhenOn[0] = thirdString.ParseDoubleStrict(); break;
                    case "PowerPercent_WhenOn_1": Config.Heater.PowerPercent_WhenOn[1] = thirdString.ParseDoubleStrict(); break;
                    case "ControlDeltaT_Celcius_0": Config.Heater.ControlDeltaT_Celcius[0] = thirdString.ParseDoubleStrict(); break;
                    case "ControlDeltaT_Celcius_1": Config.Heater.ControlDeltaT_Celcius[1] = thirdString.ParseDoubleStrict(); break;
                    case "PowerPercent_WhenAmbientLessThans_0": Config.Heater.PowerPercent_WhenAmbientLessThan[0] = thirdString.ParseDoubleStrict(); break;
                    case "PowerPercent_WhenAmbientLessThan_1": Config.Heater.PowerPercent_WhenAmbientLessThan[1] = thirdString.ParseDoubleStrict(); break;
                    case "WhenAmbientLessThan_Celcius_0": Config.Heater.WhenAmbientLessThan_Celcius[0] = thirdString.ParseDoubleStrict(); break;
                    case "WhenAmbientLessThan_Celcius_1": Config.Heater.WhenAmbientLessThan_Celcius[1] = thirdString.ParseDoubleStrict(); break;
                    case "ControlDeltaT_Celcius_HighPower": Config.Heater.ControlDeltaT_Celcius_HighPower = thirdString.ParseDoubleStrict(); break;
                }
            }
            else if (firstString == "Fans")
            {
                switch (secondString)
                {
                    case "State": Config.Fans.State = Convert.ToInt16(thirdString); break;
                    case "FanPowerOffUponSoftwareExit": Config.Fans.FanPowerOffUponSoftwareExit = Convert.ToBoolean(thirdString); break;
                    case "PrimaryMinusAmbientTemperatureAboveCelcius": Config.Fans.PrimaryMinusAmbientTemperatureAboveCelcius = thirdString.ParseDoubleStrict(); break;
                    case "PrimaryTemperatureAboveCelcius": Config.Fans.PrimaryTemperatureAboveCelcius = thirdString.ParseDoubleStrict(); break;
                    case "DeadZoneCelcius": Config.Fans.DeadZoneCelcius = thirdString.ParseDoubleStrict(); break;
                }
            }
            else if (firstString == "Log")
            {
                switch (secondString)
                {
                    // IsDisplaying and DisplayTimeSeconds are accepted here even though WriteFile
                    // never produces them, so they load only from a file written by hand.
                    case "IsDisplaying": Config.Log.IsDisplaying = Convert.ToBoolean(thirdString); break;
                    case "DisplayTimeSeconds": Config.Log.DisplayTimeSeconds = thirdString.ParseDoubleStrict(); break;                    
                    case "IsWritingToFile": Config.Log.IsWritingToFile = Convert.ToBoolean(thirdString); break;
                    case "FolderString": Config.Log.FolderString = thirdString; break;                    
                    case "LogEfaCommunication": Config.Log.LogEfaCommunication = Convert.ToBoolean(thirdString); break;                    
                    case "LogDeltaTCommunication": Config.Log.LogDeltaTCommunication = Convert.ToBoolean(thirdString); break;                    
                    case "LogDerotationInfo": Config.Log.LogDerotationInfo = Convert.ToBoolean(thirdString); break;
                }
            }
            else if (firstString == "LogTemperature")
            {
                switch (secondString)
                {
                    case "IsWritingToFile": Config.LogTemperature.IsWritingToFile = Convert.ToBoolean(thirdString); break;
                    case "WriteTimeSeconds": Config.LogTemperature.WriteTimeSeconds = thirdString.ParseDoubleStrict(); break;
                    case "LogFansAndHeaters": Config.LogTemperature.LogFansAndHeaters = Convert.ToBoolean(thirdString); break;
                }
            }
            else if (firstString == "LogAscom")
            {
                switch (secondString)
                {
                    case "Enabled": Config.Log.Ascom.Enabled = Convert.ToBoolean(thirdString); break;
                }
            }
            else if (firstString == "Temperature")
            {
                switch (secondString)
                {
                    case "AvgTimeSeconds": Config.Temperature.AvgTimeSeconds = thirdString.ParseDoubleStrict(); break;
                    case "Offset_PrimaryMirror": Config.Temperature.Offset.PrimaryMirror = thirdString.ParseDoubleStrict(); break;
                    case "Offset_Ambient": Config.Temperature.Offset.Ambient = thirdString.ParseDoubleStrict(); break;
                    case "Offset_SecondaryMirror" : Config.Temperature.Offset.SecondaryMirror = thirdString.ParseDoubleStrict(); break;
                    case "Offset_PrimaryBackplate" : Config.Temperature.Offset.PrimaryBackplate = thirdString.ParseDoubleStrict(); break;
                    case "AscomTemperatureSensor": 
                        {
                            // Any value other than exactly "1", including "0" or an unknown
                            // number, falls back to Primary.
                            if (thirdString == "1") Config.Temperature.AscomTemperatureSensor = TemperatureSensor.Ambient;
                            else Config.Temperature.AscomTemperatureSensor = TemperatureSensor.Primary;
                        }
                        break;
                    // bool.Parse accepts "True" or "False" in any letter case and throws
                    // FormatException for anything else, the same result Convert.ToBoolean gives
                    // for a non-null string.
                    case "ShowBothAmbients": Config.Temperature.ShowBothAmbients = bool.Parse(thirdString); break;
                    case "SingleTemperaturePreferDeltaT": Config.Temperature.SingleTemperaturePreferDeltaT = bool.Parse(thirdString); break;
                }
            }
            else if (firstString == "TelescopeSystem")
            {
                switch (secondString)
                {
                    // Only the plate-solve path is restored. AutoMountModel.File copied this path
                    // when its own class initialized and is not updated here.
                    case "Programs": Config.TelescopeSystem.ThePrograms.PlatesolveString = thirdString; break;

                    case "SitechAltAzDeRotateEnabled": Config.TelescopeSystem.SitechAltAzDeRotateVisible = Convert.ToBoolean(thirdString); break;
                    case "DerotateUsePwi4Direct": Config.TelescopeSystem.DerotateUsePwi4Direct = Convert.ToBoolean(thirdString); break;
                    case "MaintainPositionAngleWhileSlewing": Config.TelescopeSystem.MaintainPositionAngleWhileSlewing = Convert.ToBoolean(thirdString); break;
                    case "OffsetPaBy180ForNorthernTargets": Config.TelescopeSystem.OffsetPaBy180ForNorthernTargets = Convert.ToBoolean(thirdString); break;
                    case "ResetTargetPaUponSlewing": Config.TelescopeSystem.ResetTargetPaWhileSlewing = Convert.ToBoolean(thirdString); break;
                    // Like the writer, this uses the current culture rather than
                    // ParseDoubleStrict.
                    case "TargetPaForSlewDegs": Config.TelescopeSystem.TargetPaForSlewDegs = Convert.ToDouble(thirdString); break;
                    case "DerotationCustomAscomDriver": Config.TelescopeSystem.DerotationCustomAscomDriver = thirdString; break;
                    case "DerotationOnByDefault": Config.TelescopeSystem.DerotationOnByDefault = Convert.ToBoolean(thirdString); break;
                }
            }
        }
        #endregion



        /// <summary>
        /// Fan thresholds and state. DriverID points at the EFA controller, which matches
        /// ShowConfigDialog sending the Fans device to the "EFA" page.
        /// </summary>
        internal static class Fans
        {
            internal static int State = 0;
            internal static double PrimaryTemperatureAboveCelcius = 25;
            internal static double PrimaryMinusAmbientTemperatureAboveCelcius = 1.0; //Difference between ambient and primary in Celcius
            internal static double DeadZoneCelcius = 0.5;
            internal static bool FanPowerOffUponSoftwareExit = true;
            internal static string StringID = "Fans";
            internal static int DriverID = (int)enumAddress.EFA;
        }

        /// <summary>
        /// Each field copies its value from FocuserHedrickFocuser_Default when this class
        /// initializes. Later edits to either class do not affect the other.
        /// </summary>
        internal static class Focuser
        {
            internal static int DriverID = FocuserHedrickFocuser_Default.DriverID;
            internal static int HardwareID = FocuserHedrickFocuser_Default.HardwareID;
            internal static string unitString = FocuserHedrickFocuser_Default.unitString;
            internal static int DecimalPlaces = FocuserHedrickFocuser_Default.DecimalPlaces;
            internal static bool ReversePositiveDirection = FocuserHedrickFocuser_Default.ReversePositiveDirection;
            internal static double EncoderCountsPerUnit = FocuserHedrickFocuser_Default.EncoderCountsPerUnit;
            internal static double Offset = FocuserHedrickFocuser_Default.Offset;
        }
        /// <summary>
        /// Hedrick focuser starting values. EncoderCountsPerUnit 115.1344 makes 1000 microns equal
        /// 115,134.4 counts.
        /// </summary>
        internal static class FocuserHedrickFocuser_Default
        {
            internal static int HardwareID = (int)enumDeviceHardware.FocuserHedrick;
            internal static int DriverID = (int)enumAddress.EFA;
            internal static string unitString = "Microns";
            internal static int DecimalPlaces = 0;
            internal static double EncoderCountsPerUnit =115.1344;
            internal static bool ReversePositiveDirection = false; //Default from factory
            internal static double Offset = 0;
        }
        /// <summary>
        /// IRF90 focuser values have no HardwareID. EFA's initial MaxPositionEncoder[0] is built
        /// from this EncoderCountsPerUnit.
        /// </summary>
        internal static class FocuserIRF90_Default
        {
            internal static int DriverID = (int)enumAddress.EFA;
            internal static string unitString = "Microns";
            internal static int DecimalPlaces = 0;
            internal static double EncoderCountsPerUnit = 207.2876;
            internal static bool ReversePositiveDirection = false; //Default from factory
            internal static double Offset = 0;
        }

        /// <summary>
        /// Live heater settings. Index 0 and 1 match the StringID names "Prim Heat" and "Sec Heat".
        /// Each array is created separately from those in Heater_Default, so writing here never
        /// changes the defaults.
        /// </summary>
        internal static class Heater
        {
            internal static string[] StringID = new string[] { "Prim Heat", "Sec Heat" };
            internal static int[] DriverID = new int[] { (int)enumAddress.DeltaTHeaterDriver, (int)enumAddress.DeltaTHeaterDriver };
            /// <summary>
            /// A new int[2] starts as { 0, 0 } until the file supplies State_0 and State_1.
            /// </summary>
            internal static int[] State = new int[2];
            internal static double[] PowerPercent_WhenOn = new double[] { 70, 30 };
            internal static double[] PowerPercent_WhenAmbientLessThan = new double[] { 70, 30 };
            internal static double[] WhenAmbientLessThan_Celcius = new double[] { 15.0, 15.0 };
            internal static double[] ControlDeltaT_Celcius = new double[] { 1.0, 2.0 };
            /// <summary>
            /// A single value used for both channels, saved as ControlDeltaT_Celcius_HighPower.
            /// </summary>
            internal static double ControlDeltaT_Celcius_HighPower = 5.0;
        }
        /// <summary>
        /// Same starting values as Heater, held in separate arrays so they stay unchanged when
        /// Heater is edited.
        /// </summary>
        internal static class Heater_Default
        {
            internal static string[] StringID = new string[] { "Prim Heat", "Sec Heat" };
            internal static int[] DriverID = new int[] { (int)enumAddress.DeltaTHeaterDriver, (int)enumAddress.DeltaTHeaterDriver };
            internal static int[] State = new int[2];
            internal static double[] PowerPercent_WhenOn = new double[] { 70, 30 };
            internal static double[] PowerPercent_WhenAmbientLessThan = new double[] { 70, 30 };
            internal static double[] WhenAmbientLessThan_Celcius = new double[] { 15.0, 15.0 };
            internal static double[] ControlDeltaT_Celcius = new double[] { 1.0, 2.0 };
            internal static double ControlDeltaT_Celcius_HighPower = 5.0;
        }

        /// <summary>
        /// Mount limits and encoder constants. None of them are written to or read from the
        /// configuration file, so they are fixed at their initial values unless other code assigns
        /// them.
        /// </summary>
        internal static class Mount
        {
            internal static string StringID = "Mount";
            internal static int DriverID = (int)enumAddress.Sitech;
            internal static string defaultPxpFileName = "Default_Mount_Model.PXP";
            /// <summary>
            /// Config.Mount.Phi and the top-level Config.Phi differ: EncoderTypeMotor is true here
            /// and false there, EncCountsPerRevMotor is 11797925 versus 28307692, and
            /// MaxPositionGotoRad is 3.4033920413889422 versus 2.8797932657906435. Which class a
            /// caller names decides which values it gets.
            /// </summary>
            internal static class Phi
            {
                internal static bool EncoderTypeMotor = true;
                internal static double EncCountsPerRevMotor = 11797925;
                internal static double EncCountsPerRevAxis = 14352714;
                internal static double TimeScale = 0.5;
                internal static double TrackingRmsErrorAlert_Arcsecond = 0.25;
                internal static double GotoRmsErrorRequirement_Arcsecond = 0.4;
                internal static double RMSWindowSecond = 3;
                /// <summary>
                /// Math.PI / 180 is one degree expressed in radians, about 0.01745.
                /// </summary>
                internal static double SlipAlertRadians = Math.PI / 180;
                internal static double MaxVelRad = 0.04363323129985824;
                internal static double MaxAccelRad = 0.08726646259971647;
                internal static double MaxPositionRad = 3.5255650890285457;
                internal static double MinPositionRad = -0.3839724354387525;
                internal static double MaxPositionTrackRad = 3.420845333908886;
                internal static double MinPositionTrackRad = -0.2792526803190927;
                internal static double MaxPositionGotoRad = 3.4033920413889422;
                internal static double MinPositionGotoRad = -0.2617993877991494;
                /// <summary>
                /// Home, the motor and axis offsets and park all sit at Math.PI / 2 on this axis,
                /// and at 0, 0, 0 and -Math.PI / 2 on Theta.
                /// </summary>
                internal static double HomePositionRad = Math.PI / 2.0;
                internal static double OffsetRadMotor = Math.PI / 2.0;
                internal static double OffsetRadAxis = Math.PI / 2.0;
                internal static double ParkEncoderRadians = Math.PI / 2.0;
                internal static double HomeFindRateStop = 0.000000048481368110953598356378e0;//intermittent zero pulses found at 0.000000048481368110933598356378
                internal static double HomeFindRateStart = 0.034906585039886590169e0;
            }
            /// <summary>
            /// Theta limits are symmetric about zero: the outer range is ±π, and the track and goto
            /// ranges are narrower mirrored pairs. The axis differs from Phi in
            /// EncCountsPerRevAxis, TimeScale 0.25 and its two RMS thresholds.
            /// </summary>
            internal static class Theta
            {
                internal static bool EncoderTypeMotor = true;
                internal static double EncCountsPerRevMotor = 11797925;
                internal static double EncCountsPerRevAxis = 14351984;
                internal static double TimeScale = 0.25;
                internal static double TrackingRmsErrorAlert_Arcsecond = 0.5;
                internal static double GotoRmsErrorRequirement_Arcsecond = 0.2;
                internal static double RMSWindowSecond = 3;
                internal static double SlipAlertRadians = Math.PI / 180;
                internal static double MaxVelRad = 0.04363323129985824;
                internal static double MaxAccelRad = 0.08726646259971647;
                internal static double MaxPositionRad = Math.PI;
                internal static double MinPositionRad = -Math.PI;
                internal static double MaxPositionTrackRad = 2.96705972839036025205;
                internal static double MinPositionTrackRad = -2.96705972839036025205;
                internal static double MaxPositionGotoRad = 2.87979326579064351725;
                internal static double MinPositionGotoRad = -2.87979326579064351725;
                internal static double HomePositionRad = 0;
                internal static double OffsetRadMotor = 0;
                internal static double OffsetRadAxis = 0;
                internal static double ParkEncoderRadians = -Math.PI / 2.0;
                internal static double HomeFindRateStop = 0.000000048481368110953598356378e0;
                internal static double HomeFindRateStart = 0.034906585039886590169e0;
            }
        }
        /// <summary>
        /// A second Phi set at the Config level, separate from Config.Mount.Phi. It is not
        /// persisted, and its differing fields are listed on Mount.Phi.
        /// </summary>
        internal static class Phi
        {
            internal static bool EncoderTypeMotor = false;
            internal static double TimeScale = 0.5;
            internal static double TrackingRmsErrorAlert_Arcsecond = 0.25;
            internal static double GotoRmsErrorRequirement_Arcsecond = 0.4;
            internal static double RMSWindowSecond = 3;
            internal static double SlipAlertRadians = Math.PI / 180;
            internal static double EncCountsPerRevMotor = 28307692;
            internal static double EncCountsPerRevAxis = 14352714;
            internal static double MaxVelRad = 0.04363323129985824;
            internal static double MaxAccelRad = 0.08726646259971647;
            internal static double MaxPositionRad = 3.5255650890285457;
            internal static double MinPositionRad = -0.3839724354387525;
            internal static double MaxPositionTrackRad = 3.420845333908886;
            internal static double MinPositionTrackRad = -0.2792526803190927;
            internal static double MaxPositionGotoRad = 2.8797932657906435;
            internal static double MinPositionGotoRad = -0.2617993877991494;
            internal static double HomePositionRad = Math.PI / 2.0;
            internal static double OffsetRadMotor = Math.PI / 2.0;
            internal static double OffsetRadAxis = Math.PI / 2.0;
            internal static double ParkEncoderRadians = Math.PI / 2.0;
            internal static double HomeFindRateStop = 0.000000048481368110953598356378e0;//intermittent zero pulses found at 0.000000048481368110933598356378
            internal static double HomeFindRateStart = 0.034906585039886590169e0;
        }

        internal static class Rotator
        {
            /// <summary>
            /// Turns an encoder count into degrees in [0, 360). With the defaults (36408 counts per
            /// degree, reversed, Offset 0), 3,276,720 counts gives 3276720 / 36408 = 90, then 360 -
            /// 90 = 270 degrees.
            /// </summary>
            internal static double ConvertEncoderToUnit(double Encoder)
            {
                double outValue = 0;
                if (ReversePositiveDirection)
                {
                    outValue = 360 - Encoder / EncoderCountsPerUnit;
                }
                else
                {
                    outValue = Encoder / EncoderCountsPerUnit;
                }
                // The offset is added after the reversal, so it shifts the displayed angle the
                // same way in either direction setting.
                outValue = outValue + Offset;

                while (outValue < 0) outValue = outValue + 360;
                while (outValue >= 360) outValue = outValue - 360;
                return outValue;
            }
            /// <summary>
            /// Inverse of ConvertEncoderToUnit, wrapped into [0, 360 * EncoderCountsPerUnit).
            /// Reversed: 270 degrees gives (360 - 270) * 36408 = 3,276,720 counts, the value that
            /// converts back to 270.
            /// </summary>
            internal static double ConvertUnitToEncoder(double Unit)
            {
                double outValue = 0;
                if (ReversePositiveDirection)
                {
                    outValue = (360 - (Unit - Offset)) * EncoderCountsPerUnit;
                }
                else
                {
                    // Not reversed with Offset 10: Unit 5 gives (5 - 10) * 36408 = -182,040, and
                    // one wrap adds 13,106,880 to give 12,924,840, which ConvertEncoderToUnit
                    // turns back into 355 + 10 = 365, then wraps to 5.
                    outValue = ((Unit - Offset) * EncoderCountsPerUnit);
                }

                while (outValue < 0) outValue = outValue + 360*EncoderCountsPerUnit;
                while (outValue >= 360 * EncoderCountsPerUnit) outValue = outValue - 360 * EncoderCountsPerUnit;
                return outValue;
            }
            internal static string StringID = "IRF90 Rotator";
            internal static int DriverID = (int)enumAddress.EFA;
            internal static int HardwareID = (int)enumDeviceHardware.RotatorIRF90;
            internal static string unitString = "Degree";
            internal static int DecimalPlaces = 3;
            /// <summary>
            /// One full turn is 360 * 36408 = 13,106,880 counts, the span both conversion methods
            /// wrap to.
            /// </summary>
            internal static double EncoderCountsPerUnit = 36408.0;
            internal static bool ReversePositiveDirection = true; //Default from factory
            internal static double Offset = 0;
        }
        /// <summary>
        /// Same starting values as Rotator, kept apart so that EFA's initial limits and home
        /// position do not change when Rotator is edited.
        /// </summary>
        internal static class Rotator_IRF90_Default
        {
            internal static string StringID = "IRF90 Rotator";
            internal static int DriverID = (int)enumAddress.EFA;
            internal static int HardwareID = (int)enumDeviceHardware.RotatorIRF90;
            internal static string unitString = "Degree";
            internal static int DecimalPlaces = 3;
            internal static double EncoderCountsPerUnit = 36408.0;
            internal static bool ReversePositiveDirection = true; //Default from factory
            internal static double Offset = 0;
        }

        /// <summary>
        /// Live settings for the Delta T heater controller. The four TimeSpan fields are times of
        /// day saved as total seconds. AutoRequestData_Seconds, timerSend_ms and SensorID_Array are
        /// not persisted.
        /// </summary>
        internal static class DeltaTHeaterDriver
        {
            internal static int ID = (int)enumAddress.DeltaTHeaterDriver;
            internal static string ComPortString = "COM1";
            internal static bool AutoConnectAtStartUp = true;
            internal static double AutoRequestData_Seconds = 0.1;
            internal static int timerSend_ms = 100;
            internal static bool PowerOffUponSoftwareExit = true;
            internal static int[] SensorID_Array = { 1, 2, 3 };

            internal static bool DisableHeatersBetweenTimes = false;
            /// <summary>
            /// Defaults 9:00 to 20:00. They are saved as 32400 and 72000 seconds while
            /// DisableHeatersBetweenTimes governs whether they are used.
            /// </summary>
            internal static TimeSpan DisableHeatersBetweenTimesBegin = new TimeSpan(9, 0, 0);
            internal static TimeSpan DisableHeatersBetweenTimesEnd = new TimeSpan(20, 0, 0);

            //Use high power between times
            internal static bool HighPowerBasedOnTimes = false;
            internal static TimeSpan HighPowerBegin = new TimeSpan(6, 0, 0);
            internal static TimeSpan HighPowerEnd = new TimeSpan(9, 0, 0);
        }
        /// <summary>
        /// Partial default set. Its AutoRequestData_Seconds is 0.7, while DeltaTHeaterDriver starts
        /// at 0.1.
        /// </summary>
        internal static class DeltaTHeaterDriver_Default
        {
            internal static int ID = (int)enumAddress.DeltaTHeaterDriver;
            internal static bool AutoConnectAtStartUp = true;
            internal static bool PowerOffUponSoftwareExit = true;
            internal static int[] SensorID_Array = { 1, 2, 3 };
            internal static double AutoRequestData_Seconds = 0.7;
        }

        /// <summary>
        /// Two-channel EFA controller settings. Array entry 0 is built from focuser counts and
        /// entry 1 from rotator counts.
        /// </summary>
        internal static class EFA
        {
            /// <summary>
            /// Equals (16777216 + span) / 2, where span is the full travel of the channel in
            /// counts. Channel 1 uses 360 * 36408 = 13,106,880 and gives 14,942,048. Every other
            /// channel number uses 40000 * Focuser.EncoderCountsPerUnit, which is 4,605,376 with
            /// the Hedrick default and gives 10,691,296. It reads the current Rotator and Focuser
            /// values on each call.
            /// </summary>
            internal static double DividingEnc(int channel)
            {
                if (channel == 1)
                    return (16777216 - ((16777216 - 360 * Config.Rotator.EncoderCountsPerUnit) / 2));
                else
                    return (16777216 - ((16777216 - 40000 * Config.Focuser.EncoderCountsPerUnit) / 2));
            }
            internal static int ID = (int)enumAddress.EFA;
            internal static string ComPortString = "COM1";
            internal static bool AutoConnectAtStartUp = true;
            internal static double AutoRequestData_Seconds = 0.1;
            internal static int timerSend_ms = 100;
            internal static int[] SensorID_Array = { 0, 1, 2 };
            /// <summary>
            /// A new double[2] starts as { 0, 0 }, so both channels start with a zero lower limit.
            /// </summary>
            internal static double[] MinPositionEncoder = new double[2];
            /// <summary>
            /// These evaluate to 30000 * 207.2876 = 6,218,628 for channel 0 (IRF90 focuser counts)
            /// and 362 * 36408 = 13,179,696 for channel 1. They are computed once, when EFA
            /// initializes, and later Focuser or Rotator changes do not alter them.
            /// </summary>
            internal static double[] MaxPositionEncoder = new double[] { 30000 * Config.FocuserIRF90_Default.EncoderCountsPerUnit, 362 * Config.Rotator_IRF90_Default.EncoderCountsPerUnit };
            internal static double[] MaxSpeedEncPerSec = new double[] { 100000, 100000 };
            internal static double[] BacklashEncoder = new double[2];
            internal static double[] SlowGotoRangeEncoder = new double[] { 150000, 150000 };
            /// <summary>
            /// Channel 1 home is 16777216 - 2 * 36408 = 16,704,400 counts.
            /// </summary>
            internal static double[] HomeEncoder = new double[] { 0, 16777216 - 2 * Config.Rotator_IRF90_Default.EncoderCountsPerUnit };
        }

        /// <summary>
        /// Three sensor titles with three zero offsets that line up by index. EFA.SensorID_Array
        /// holds { 0, 1, 2 }.
        /// </summary>
        internal static class EfaTempSensor_Default
        {
            internal static string[] SensorTitle_Array = new string[]
            { 
                "Primary",
                "Ambient",
                "Secondary" 
            };
            internal static double[] Sensor_Offset_Celcius = new double[3];
        }

        /// <summary>
        /// Same numbers as EFA's starting arrays, held in separate arrays so they stay unchanged
        /// when EFA is edited.
        /// </summary>
        internal static class EfaIRF90_Default
        {
            internal static double[] MinPositionEncoder = new double[2];
            internal static double[] MaxPositionEncoder = new double[] { 30000 * Config.FocuserIRF90_Default.EncoderCountsPerUnit, 362 * Config.Rotator_IRF90_Default.EncoderCountsPerUnit };
            internal static double[] MaxSpeedEncPerSec = new double[] { 100000, 100000 };
            internal static double[] BacklashEncoder = new double[2];
            internal static double[] SlowGotoRangeEncoder = new double[] { 150000, 150000 };
            internal static double[] HomeEncoder = new double[] { 0, 16777216 - 2 * Config.Rotator_IRF90_Default.EncoderCountsPerUnit };
        }
        /// <summary>
        /// Hedrick single-focuser set: channel 0 maximum is 30000 * 115.1344 = 3,454,032, and every
        /// channel 1 entry is zero.
        /// </summary>
        internal static class EfaHedrickFocuser_Default
        {
            internal static double[] MinPositionEncoder = new double[2];
            internal static double[] MaxPositionEncoder = new double[] { 30000 * Config.FocuserHedrickFocuser_Default.EncoderCountsPerUnit, 0};
            internal static double[] MaxSpeedEncPerSec = new double[] { 100000, 0};
            internal static double[] BacklashEncoder = new double[2];
            internal static double[] SlowGotoRangeEncoder = new double[] { 150000, 0 };
            internal static double[] HomeEncoder = new double[2];
        }

        /// <summary>
        /// Mount controller connection settings. Only IsSimulator, ComPortString and
        /// AutoConnectAtStartUp are saved, and only while the SITECH controller is enabled.
        /// </summary>
        internal static class SitechDriver
        {
            internal static bool IsSimulator = true;
            internal static int ID = (int)enumAddress.Sitech;
            internal static string ComPortString = "COM5";
            internal static bool AutoConnectAtStartUp = true;
            internal static double TimePeriodWrite_Seconds = 0.04;
        }

        /// <summary>
        /// Window layout files sit in a "Gui" subfolder of DocumentsConfig. Each path is rebuilt on
        /// every access.
        /// </summary>
        internal static class Gui
        {
            internal static string PathAndFileName_Position { get { return PathUtil.CombinePaths(FileUtilities.DocumentsConfig, "Gui", "Position.txt"); } }
            internal static string PathAndFileName_Size { get { return PathUtil.CombinePaths(FileUtilities.DocumentsConfig, "Gui", "Size.txt"); } }
            internal static string PathAndFileName_WindowState { get { return PathUtil.CombinePaths(FileUtilities.DocumentsConfig, "Gui", "WindowState.txt"); } }
            /// <summary>
            /// Starts at the time the Gui class initializes. The EnabledControllers setters
            /// overwrite it whenever a controller flag changes, so comparing it with an earlier
            /// reading shows that the set of enabled controllers has changed.
            /// </summary>
            static private DateTime _dtEnableDisableTabs = DateTime.Now;
            static internal DateTime dtEnableDisableTabs
            {
                get
                {
                    return _dtEnableDisableTabs;
                }
                set
                {
                    _dtEnableDisableTabs=value;
                }
            }
            /// <summary>
            /// Both values are fixed by their getters and cannot be set or loaded from the file.
            /// </summary>
            static internal double RefreshGraphicsSeconds { get { return 1.0; } }
            static internal double TemperaturePlotWindowSeconds { get { return 3600; } }  //Hr in Seconds

        }

        /// <summary>
        /// Site position and time settings. Timezone holds hours from UTC as a double, so a
        /// half-hour zone can be written as 5.5.
        /// </summary>
        internal static class Location
        {
            /// <summary>
            /// A DST_Source of 0 forces false and 1 forces true. Any other value, including the
            /// default 2 and negatives, asks the local time zone whether daylight saving is in
            /// effect now.
            /// </summary>
            static internal bool getDST()
            {
                if (DST_Source == 0) return false;
                else if (DST_Source == 1) return true;
                else
                {
                    return TimeZone.CurrentTimeZone.IsDaylightSavingTime(DateTime.Now);
                }
            }
            static internal double LongitudeDegree = -105.528575;
            static internal double LatitudeDegree = 33.0;
            static internal double ElevationMeters = 3000.0;
            static internal double Timezone = -7;   //Mountain Standard Time (Daylight Saving Time is -6.0) 
            static internal int DST_Source = 2;
        }

        internal static class Log
        {
            //Display Log
            static internal string FolderString
            {
                get
                {
                    return _folderString;
                }
                set
                {
                    _folderString = value;
                }
            }
            //Make string combining folder and filename
            static internal string FileName
            {
                get
                {
                    // The date is read on every access, so when the formatted date changes the
                    // next log write goes to a new file.
                    string fileName = "CALNONO_Log_" + FileUtilities.getCurrentDateStringFormated() + ".txt";
                    return PathUtil.CombinePaths(FolderString, fileName);
                }
            }
            static internal bool IsDisplaying = true;
            static internal double DisplayTimeSeconds = 0.3;
            static internal bool IsWritingToFile = true;
            static internal bool LogEfaCommunication = false;
            static internal bool LogDeltaTCommunication = false;
            static internal bool LogDerotationInfo = false;

            /// <summary>
            /// Static fields initialize in textual order before first use, so FolderString already
            /// returns this default even though the property is declared above it.
            /// </summary>
            static private string _folderString = PathUtil.CombinePaths(FileUtilities.DocumentsCalnono,"Log");
            static internal Log_Ascom Ascom = new Log_Ascom();
        }
        /// <summary>
        /// Starting log values kept apart from Log. Setting Log.FolderString does not change the
        /// FolderString held here.
        /// </summary>
        internal static class Log_Default
        {
            static internal bool IsDisplaying = true;
            static internal double DisplayTimeSeconds = 0.3;

            static internal bool IsWritingToFile = true;
            static internal bool LogEfaCommunication = false;
            static internal string FolderString = PathUtil.CombinePaths(FileUtilities.DocumentsCalnono, "Log");
        }
        /// <summary>
        /// Temperature logging has no folder of its own: it always follows Log.FolderString, so
        /// changing the main log folder moves both logs.
        /// </summary>
        internal static class LogTemperature
        {
            //Temperature Log
            static internal string FolderString { get { return Config.Log.FolderString; } }

            //Make string combining folder and filename
            static internal string FileName
            {
                get
                {
                    // Like Log.FileName, the date is taken on each access, giving one CSV file per
                    // date string.
                    string fileName = "Temperature_" + FileUtilities.getCurrentDateStringFormated() + ".csv";
                    return PathUtil.CombinePaths(FolderString, fileName);
                }
            }
            static internal bool IsWritingToFile = false;
            static internal double WriteTimeSeconds = 60;
            static internal bool LogFansAndHeaters = false;
            
        }
        /// <summary>
        /// Its FolderString is separate from the folder LogTemperature actually uses, which is
        /// Log.FolderString.
        /// </summary>
        internal static class LogTemperature_Default
        {
            static internal bool IsWritingToFile = false;
            static internal double WriteTimeSeconds = 60;
            static internal bool LogFansAndHeaters = false;
            static internal string FolderString = PathUtil.CombinePaths(FileUtilities.DocumentsCalnono, "Log");
        }

        /// <summary>
        /// Port and State are saved and loaded. ServicePeriod_Seconds is not persisted.
        /// </summary>
        internal static class Server
        {
            static internal int Port = 55555;
            static internal int State = 1;
            static internal double ServicePeriod_Seconds = 0.1;
        }

        internal static class TelescopeSystem
        {
            /// <summary>
            /// Each controller flag sits behind a property that stamps Gui.dtEnableDisableTabs only
            /// when the value really changes, so setting the current value again, as ReadFile may
            /// do, leaves the stamp alone.
            /// </summary>
            internal static class EnabledControllers
            {
                private static bool sitech=false;
                private static bool efa = false;
                private static bool deltaHeater = false;
                static internal bool Sitech
                {
                    get { return sitech; }
                    set
                    {
                        // The stamp is written before the new value, so code polling the time can
                        // see it change just before the flag itself does.
                        if (value != sitech)
                        {
                            Config.Gui.dtEnableDisableTabs = DateTime.Now;
                            sitech = value;
                        }
                    }
                }
                static internal bool EFA
                {
                    get { return efa; }
                    set
                    {
                        if (value != efa)
                        {
                            Config.Gui.dtEnableDisableTabs = DateTime.Now;
                            efa = value;
                        }
                    }
                }
                static internal bool DeltaTHeater
                {
                    get { return deltaHeater; }
                    set
                    {
                        if (value != deltaHeater)
                        {
                            Config.Gui.dtEnableDisableTabs = DateTime.Now;
                            deltaHeater = value;
                        }
                    }
                }
            }

            /// <summary>
            /// All program and horizon paths are built when this class initializes. Only
            /// PlatesolveString can later be replaced from the file.
            /// </summary>
            internal static class ThePrograms
            {
                static internal string PlatesolveString = PathUtil.CombinePaths(Paths.CurrentExecutableDir, "PlateSolve2", "PlateSolve2.exe");
                static internal string HartmanString = PathUtil.CombinePaths(FileUtilities.DocumentsZenbeTroInstruments, "Apps", "Hartmann", "Hartmann.exe");
                static internal string CalPointsString = PathUtil.CombinePaths(FileUtilities.DocumentsZenbeTroInstruments, "Apps", "CalPoints", "CalPointsXP.exe");
                static internal string HrzFileName = PathUtil.CombinePaths(FileUtilities.DocumentsMount, "Horizon.hrz");
                static internal string AltAzFileName = PathUtil.CombinePaths(FileUtilities.DocumentsMount, "Horizon.cpz");
            }

            /// <summary>
            /// Derotation and slew position-angle options, all saved under the TelescopeSystem
            /// section. Two of them use file keys that differ from their field names.
            /// </summary>
            static internal bool SitechAltAzDeRotateVisible = false;
            static internal bool DerotateUsePwi4Direct = true;
            static internal bool MaintainPositionAngleWhileSlewing = false;
            static internal bool ResetTargetPaWhileSlewing = true;
            static internal double TargetPaForSlewDegs = 0.0;
            static internal bool OffsetPaBy180ForNorthernTargets = true;
            static internal string DerotationCustomAscomDriver = "SiTech.Telescope";
            static internal bool DerotationOnByDefault = true;
        }

        internal static class Temperature
        {
            static internal double AvgTimeSeconds = 40.0;
            /// <summary>
            /// GraphTimeSeconds and GraphNumberOfPoints are not saved in the configuration file.
            /// </summary>
            static internal double GraphTimeSeconds = 3600;
            static internal int GraphNumberOfPoints = 17280;
            /// <summary>
            /// On reading, only the exact value "1" sets Ambient; any other value restores Primary.
            /// </summary>
            static internal TemperatureSensor AscomTemperatureSensor = TemperatureSensor.Primary; //Default
            static internal bool ShowBothAmbients = false;
            static internal bool SingleTemperaturePreferDeltaT = true;
            
            /// <summary>
            /// Per-sensor offsets, each saved as Temperature,Offset_&lt;name&gt;.
            /// </summary>
            internal static class Offset //Default
            {
                static internal double Ambient=0.0;
                static internal double PrimaryMirror=0.0;
                static internal double SecondaryMirror=0.0;
                static internal double PrimaryBackplate=0.0;
            }
        }

        internal static class Scripts
        {
            /// <summary>
            /// Plate-solve capture settings. ExposureTime is saved with one decimal, and Bin must
            /// fit Convert.ToInt16 to reload.
            /// </summary>
            internal static class PlateSolve
            {
                static internal double ExposureTime = 5.0;
                static internal int Bin = 2;
                static internal double PlateScaleX = 30;
                static internal double PlateScaleY = 20;
            }

            /// <summary>
            /// Homing rates are not persisted and keep these initial values.
            /// </summary>
            internal static class HomingMount
            {
                static internal double PhiRateStart = Math.PI / 180.0 * 2;
                static internal double PhiRatePercentage = 1;
                static internal double PhiRateStop = 0.00000242406840554768;
                static internal double ThetaRateStart = Math.PI / 180.0 * 2;
                static internal double ThetaRatePercentage = 1;
                static internal double ThetaRateStop = 0.0000048481368110953598356378;
            }

            internal static class AutoMountModel
            {
                /// <summary>
                /// Copied from ThePrograms.PlatesolveString when AutoMountModel initializes. A
                /// later reload of that path does not change this field.
                /// </summary>
                static internal string File = Config.TelescopeSystem.ThePrograms.PlatesolveString;
                static internal double ExposureTimeSec = 5.0;
                static internal short ImageBin = 2;
                static internal double HeightArcmin = 18.0;
                static internal double WidthArcmin = 27.0;
                static internal int NumberOfPointsRequested = 40;
                static internal bool SaveAsDefault = true;
            }

            internal static class Hartmann
            {
                static internal bool StartWithOutside = false;
                static internal int ImageCount = 3;
                static internal string MirrorIDString = "";
                static internal double Angle = 0; //arcmin
                static internal double Exposure_Second = 0.5;
                static internal string FolderStringBase = PathUtil.CombinePaths(FileUtilities.DocumentsZenbeTroInstruments, "Images", "Hartmann");
                /// <summary>
                /// Starts equal to FolderStringBase. The two are separate fields afterwards, so
                /// changing the current folder leaves the base untouched.
                /// </summary>
                static internal string FolderStringCurrent = FolderStringBase;
            }

            /// <summary>
            /// Autofocus settings, saved only while the EFA controller is enabled. Exposure_Second
            /// keeps two decimals on save, and the short fields, together with Steps, RepeatCount
            /// and AutoClosePlateSolveAfterSeconds, must fit the 16-bit range to reload.
            /// </summary>
            internal static class AutoFocus
            {
                static internal double StepSize_Micron = 500.0;
                static internal int Steps = 5;
                static internal double Exposure_Second = 10;
                static internal int Bin = 1;
                static internal bool SubframeCentral_QuarterPixels = false;
                static internal bool SaveAllFiles = false;
                static internal int RepeatCount = 1; //Repeat Entire Auto Focus after completion
                static internal bool ChangeFilterBeforeImage = false;
                static internal short FilterIndexBeforeImageStartAtOne = 1;
                static internal string FolderString = PathUtil.CombinePaths(FileUtilities.DocumentsZenbeTroInstruments, "Images", "Focus");
                static internal bool AutoClosePlateSolve = true;
                static internal int AutoClosePlateSolveAfterSeconds = 180;
                static internal bool SimulateAutoFocus = false;
                /// <summary>
                /// Saved and reloaded as a 16-bit integer, so the default -1 round-trips as "-1".
                /// </summary>
                static internal short ReadoutMode = -1;
            }
            /// <summary>
            /// Starting autofocus values without the plate-solve, simulation and readout fields
            /// that AutoFocus has. Editing AutoFocus leaves these unchanged.
            /// </summary>
            internal static class AutoFocus_Default
            {
                static internal double StepSize_Micron = 500.0;
                static internal int Steps = 5;
                static internal double Exposure_Second = 10;
                static internal int Bin = 1;
                static internal bool SubframeCentral_QuarterPixels = false;
                static internal bool SaveAllFiles = false;
                static internal int RepeatCount = 1; //Repeat Entire Auto Focus after completion
                static internal bool ChangeFilterBeforeImage = false;
                static internal short FilterIndexBeforeImageStartAtOne = 1;
                static internal string FolderString = PathUtil.CombinePaths(FileUtilities.DocumentsZenbeTroInstruments, "Images", "Focus");
            }
        }


    }
}
