// The idea is that whenever an app wants to snooze the scope power, or ask for a target, it sets a FLAG, which is then read by the driver and serial functions as required

using System;

namespace CALNONO
{
    /// <summary>
    /// Each nested class pairs a request value with a bool flag. The setters write the values and
    /// then raise the flag, and clearing the flag is left to the reader. Within this class, flags
    /// are cleared only by Rotator.Stop, Maxim.SetAllRequestToFalse and EFADriver.Goto_Encoder.
    /// </summary>
    static class Request
    {
        /// <summary>
        /// Maps an enumAddress value to that device's disconnect flag. Only Mount, Focuser,
        /// Rotator, Fans and the two heaters are handled; any other id falls through the switch and
        /// nothing happens.
        /// </summary>
        internal static void DisconnectDevice(int deviceID)
        {
            switch (deviceID)
            {
                case (int)enumAddress.Mount:
                    Mount.Flag_Disconnect = true;
                    break;
                case (int)enumAddress.Focuser:
                    Focuser.Flag_Disconnect = true;
                    break;
                case (int)enumAddress.Rotator:
                    Rotator.Flag_Disconnect = true;
                    break;
                case (int)enumAddress.Fans:
                    Fans.Flag_Disconnect = true;
                    break;
                // The two heater addresses select index 0 and 1 of the shared Heater arrays.
                case (int)enumAddress.Heater0:
                    Heater.Flag_Disconnect[0] = true;
                    break;
                case (int)enumAddress.Heater1:
                    Heater.Flag_Disconnect[1] = true;
                    break;
            }
        }

        /// <summary>
        /// Mirror of DisconnectDevice for connect flags, with the same address-to-flag mapping, so
        /// an unlisted id is ignored here too.
        /// </summary>
        internal static void ConnectDevice(int deviceID)
        {
            switch (deviceID)
            {
                case (int)enumAddress.Mount:
                    Mount.Flag_Connect = true;
                    break;
                case (int)enumAddress.Focuser:
                    Focuser.Flag_Connect = true;
                    break;
                case (int)enumAddress.Rotator:
                    Rotator.Flag_Connect = true;
                    break;
                case (int)enumAddress.Fans:
                    Fans.Flag_Connect = true;
                    break;
                case (int)enumAddress.Heater0:
                    Heater.Flag_Connect[0] = true;
                    break;
                case (int)enumAddress.Heater1:
                    Heater.Flag_Connect[1] = true;
                    break;
            }
        }

        /// <summary>
        /// Two-element flag arrays: index 0 belongs to Heater0 and index 1 to Heater1, as chosen by
        /// the switches above.
        /// </summary>
        internal static class Heater
        {
            internal static bool[] Flag_Connect = new bool[2];
            internal static bool[] Flag_Disconnect = new bool[2];
        }

        internal static class Fans
        {
            /// <summary>
            /// Writes the request time first and then raises the flag.
            /// </summary>
            internal static void On()
            {
                DateTimeRequestedOn = DateTime.Now;
                NewOnRequested_Flag = true;
            }

            /// <summary>
            /// Off uses its own flag and timestamp, so a pending On request is left in place when
            /// Off is called.
            /// </summary>
            internal static void Off()
            {
                DateTimeRequestedOff = DateTime.Now;
                NewOffRequested_Flag = true;
            }

            internal static bool Flag_Connect = false; //Connect flag
            internal static bool Flag_Disconnect = false;  //Disconnect flag

            /// <summary>
            /// Both request times start 10000 s before load, so an age computed from them before
            /// any request is already large instead of zero.
            /// </summary>
            internal static DateTime DateTimeRequestedOn = DateTime.Now.AddSeconds(-10000);
            internal static bool NewOnRequested_Flag = false;

            internal static DateTime DateTimeRequestedOff = DateTime.Now.AddSeconds(-10000);
            internal static bool NewOffRequested_Flag = false;

        }

        internal static class Focuser
        {
            /// <summary>
            /// Rate and target have separate flags, so setting a rate leaves a pending target
            /// request standing, and setting a target leaves a pending rate standing.
            /// </summary>
            internal static void RateMicronsPerSec(double rate)
            {
                NewRate_MicronsPerSec = rate;
                NewRate_Flag = true;
            }

            internal static void NewTarget_Microns(double theNewTargetMicron)
            {
                NewTarget_Micron = theNewTargetMicron;
                NewTarget_Flag = true;
            }

            internal static bool Flag_Connect; //Connect flag
            internal static bool Flag_Disconnect; //Disconnect flag

            internal static bool NewRate_Flag; //Do not set true in constructor, preserve fromm last time
            internal static double NewRate_MicronsPerSec;

            internal static bool NewTarget_Flag; //Do not set true in constructor, preserve fromm last time
            internal static double NewTarget_Micron;

        }

        internal static class Mount
        {
            /// <summary>
            /// Each mount axis gets its own manual-rate holder; Stop below zeroes both of them.
            /// </summary>
            internal static Request_Mount_Axis Phi = new Request_Mount_Axis(isPhi: true);
            internal static Request_Mount_Axis Theta = new Request_Mount_Axis(isPhi: false);

            internal static bool Flag_Connect = false;
            internal static bool Flag_Disconnect = false;
            internal static bool Flag_ResetPxp = false;

            internal static bool RemoveAllCalpoints = false;

            internal static bool HomeStartFlag = false;
            internal static bool HomeStopFlag = false;

            /// <summary>
            /// Payload filled by AddCalPoint: the encoder reading of each axis, the solved J2000
            /// RA/Dec, LST, the Julian date of the solve, and time and date strings.
            /// </summary>
            internal static bool AddCalPoint_Flag = false;
            internal static double AddCalPhiEnc = 0;
            internal static double AddCalThetaEnc = 0;
            internal static double AddCalRa2000Solved = 0;
            internal static double AddCalDec2000Solved = 0;
            internal static double AddCalLst = 0;
            internal static double AddCalPlateSolveJD = 0;
            internal static string AddCalTimeString;
            internal static string AddCalDatestring;

            /// <summary>
            /// Only this bool is the request flag; the four Flag_NewTarget fields after it hold the
            /// target values, with tsign being the ±1 side value described at AltAz2RaDecTsign.
            /// </summary>
            internal static bool Flag_NewTargetRaDec = false;
            internal static double Flag_NewTargetRaRad = 0;
            internal static double Flag_NewTargetDecRad = 0;
            internal static bool Flag_NewTargetJ2000 = false;
            internal static short Flag_NewTargetTsign;

            /// <summary>
            /// One flag per axis, each with the time it was raised, set by
            /// WaitThenTrackAfterDeceleration.
            /// </summary>
            internal static bool Flag_WaitThenTrackAfterDeceleration_Phi = false;
            internal static DateTime Flag_WaitThenTrackAfterDeceleration_Phi_DateTime = DateTime.Now;
            internal static bool Flag_WaitThenTrackAfterDeceleration_Theta = false;
            internal static DateTime Flag_WaitThenTrackAfterDeceleration_Theta_DateTime = DateTime.Now;

            internal static bool openPxpFlag = false;
            internal static bool saveCurrentModelAsDefaultFlag = false;

            internal static void ResetPxp()
            {
                Flag_ResetPxp = true;
            }

            /// <summary>
            /// Start and stop use separate flags, so calling Home(false) leaves an earlier start
            /// flag raised and both can be pending at once.
            /// </summary>
            internal static void Home(bool start)
            {
                if (start) HomeStartFlag = true; else HomeStopFlag = true;
            }

            /// <summary>
            /// The flag is raised after the values are copied, so a reader that sees it gets the
            /// whole calibration point.
            /// </summary>
            internal static void AddCalPoint(double phiEnc, double thetaEnc, double ra2000Solved, double dec2000Solved, double lst, double jd, string timeString, string datestring)
            {
                AddCalPhiEnc = phiEnc;
                AddCalThetaEnc = thetaEnc;
                AddCalRa2000Solved = ra2000Solved;
                AddCalDec2000Solved = dec2000Solved;
                AddCalLst = lst;
                AddCalPlateSolveJD = jd;
                AddCalTimeString = timeString;
                AddCalDatestring = datestring;

                AddCalPoint_Flag = true;
            }



            /// <summary>
            /// Zeroes the manual rate on both axes and marks the target inactive in Status; the
            /// new-target flag and its values are not touched.
            /// </summary>
            internal static void Stop()
            {
                Phi.Stop();
                Theta.Stop();
                Status.Mount.TargetIsActive = false;
            }

            /// <summary>
            /// azm and alt are in radians, because they go straight into Math.Sin/Cos. The target
            /// is then issued with J2000 false.
            /// </summary>
            internal static void SetTargetAzmAlt(double azm, double alt)
            {
                //Convert from azm, alt to ra, dec
                double outputRa = 0;
                // These initial values are placeholders; AltAz2RaDecTsign assigns all three
                // outputs on every path.
                double outputDec = 0;
                short outputTsign = 1;

                AltAz2RaDecTsign(azm, alt, ref outputRa, ref outputDec, ref outputTsign);

                Log.WriteString("Mount, Set Target Azm alt");


                RaDecNewTarget(outputRa, outputDec, false, outputTsign);

            }



            /// <summary>
            /// Wraps RA into [0, 2π) before storing it, for example -0.5 → 5.783 and 7.0 → 0.717.
            /// Dec and tsign are stored as given. Because this only overwrites values and re-raises
            /// the flag, calling it again before the flag is read replaces the earlier target.
            /// </summary>
            internal static void RaDecNewTarget(double ra, double dec, bool J2000, short tsign)  //Unlike some "Flag news" commands above and below, this command can be issued multiple times per pass
            {
                while (ra >= Constants.twoPi)
                    ra -= Constants.twoPi;
                while (ra < 0)
                    ra += Constants.twoPi;

                Log.WriteString("Mount, Target Requested, (RA, Dec, J2000, Tsign) = (" + utilDisplayNum.RadToHMS(ra, 3) + ", " + utilDisplayNum.RadToDMS_PlusMinus90(dec) + ", " + J2000 + ", " + tsign + ")");

                Flag_NewTargetRaRad = ra;
                Flag_NewTargetDecRad = dec;
                Flag_NewTargetJ2000 = J2000;
                Flag_NewTargetTsign = tsign;

                // Raised last, after all four target values have been written.
                Flag_NewTargetRaDec = true;
            }

            /// <summary>
            /// Converts horizontal to equatorial coordinates at the configured latitude. The hour
            /// angle H comes from atan2, RA is LST − H, and Dec is asin(sin φ sin alt + cos φ cos
            /// alt cos az). Example: az = π/2, alt = 0 gives H ≈ −π/2 (east of the meridian), so
            /// tsign = 1, RA ≈ LST + π/2 and Dec ≈ 0. A target west of the meridian (H ≥ 0) gets
            /// tsign = −1.
            /// </summary>
            static void AltAz2RaDecTsign(double azInput, double altInput, ref double raOutput, ref double decOutput, ref short tsignOutput)
            {
                double phi = Config.Location.LatitudeDegree * Constants.pi / 180.0;
                double hourAngle = Math.Atan2(-Math.Sin(azInput) * Math.Cos(altInput), -Math.Cos(azInput) * Math.Sin(phi) * Math.Cos(altInput) + Math.Sin(altInput) * Math.Cos(phi));

                if (hourAngle < 0)
                    tsignOutput = 1;
                else
                    tsignOutput = -1;

                // RA can fall outside [0, 2π) here; RaDecNewTarget wraps it afterward.
                raOutput = Status.Mount.LstRadController - hourAngle;

                double sinTemp = Math.Sin(phi) * Math.Sin(altInput) + Math.Cos(phi) * Math.Cos(altInput) * Math.Cos(azInput);
                decOutput = Math.Asin(sinTemp);
            }

            /// <summary>
            /// Stamps the time and then raises the flag for the chosen axis only; the other axis's
            /// flag and time are left alone.
            /// </summary>
            internal static void WaitThenTrackAfterDeceleration(bool isPhi)
            {
                if (isPhi)
                {
                    Flag_WaitThenTrackAfterDeceleration_Phi_DateTime = DateTime.Now;
                    Flag_WaitThenTrackAfterDeceleration_Phi = true;
                }
                else
                {
                    Flag_WaitThenTrackAfterDeceleration_Theta_DateTime = DateTime.Now;
                    Flag_WaitThenTrackAfterDeceleration_Theta = true;
                }

            }
            /// <summary>
            /// Re-targets the mount's current measured RA/Dec/tsign from Status, as a non-J2000
            /// target.
            /// </summary>
            internal static void RaDecTarget_AtCurrentPosition()
            {
                Log.WriteString("Mount, Request Target at current position");
                RaDecNewTarget(Status.Mount.Ra, Status.Mount.Dec, false, Status.Mount.Tsign);
            }

            /// <summary>
            /// Offsets the current measured position, not the last requested target. An RA step is
            /// an arc on the sky, so it is divided by cos(Dec) to become an RA angle. Example: 10″
            /// at Dec 60° (cos = 0.5) becomes 20″ of RA.
            /// </summary>
            internal static void RaDecIncrementArcsecond(bool isRa, double incrementArcsecond)
            {

                string description = "Increment Dec,";
                if (isRa) description = "Increment RA,";
                double incrementRad = incrementArcsecond * Constants.secondArcRad;
                Log.WriteString(description + utilDisplayNum.FixedWidth_RadToDMS_PlusMinus90(incrementRad));

                double raRad = Status.Mount.Ra;
                double decRad = Status.Mount.Dec;
                if (isRa)
                {
                    double cosDec = Math.Cos(decRad);
                    // Near the poles cos(Dec) would make the RA step very large, so it is floored
                    // at 0.2, capping the scale at 5×. At Dec 85° (cos ≈ 0.087) a 10″ step becomes
                    // 50″ instead of about 115″. Cos is even, so southern declinations are treated
                    // the same.
                    if (cosDec < 0.2)
                        cosDec = 0.2;

                    raRad += incrementRad / cosDec;
                }
                else
                {
                    decRad += incrementRad;
                }

                // Goes through RaDecNewTarget, so an RA pushed past 2π wraps back into range.
                RaDecNewTarget(raRad, decRad, false, Status.Mount.Tsign);
            }


            internal static void OpenPxp()
            {
                openPxpFlag = true;
            }

            internal static void SaveCurrentModelAsDefault()
            {
                saveCurrentModelAsDefaultFlag = true;
            }
        }

        internal static class Rotator
        {
            internal static bool Flag_Connect;  //Connect flag
            internal static bool Flag_Disconnect;  //Disconnect flag
            internal static bool Flag_Stop;
            internal static bool NewRate_Flag; //Do not set true in constructor, preserve from last time
            internal static double NewRate_DegreePerSec;
            internal static bool NewTarget_Flag; //Do not set true in constructor, preserve from last time
            internal static double NewTarget_Degree;
            internal static bool DerotationClearMountError;
            internal static bool MountChanged;

            /// <summary>
            /// Clears any pending rate and target requests before raising Flag_Stop, so that only
            /// the stop is left outstanding.
            /// </summary>
            internal static void Stop()
            {
                NewRate_Flag = false;
                NewTarget_Flag = false;
                Flag_Stop = true;
            }

            internal static void Rate(double newRateDegreePerSec)
            {
                NewRate_DegreePerSec = newRateDegreePerSec;
                NewRate_Flag = true;
            }

            internal static void NewTarget(double theNewTargetDegree)
            {
                NewTarget_Degree = theNewTargetDegree;
                NewTarget_Flag = true;
            }

            /// <summary>
            /// Write-only switch. Setting it true makes the target field angle equal to the current
            /// effective angle, so derotation starts by holding the present field orientation.
            /// Setting it false zeroes the derotation rate, clears the active status and calls
            /// Stop. In both cases the log line is written only when the config marks derotation as
            /// visible.
            /// </summary>
            internal static bool SitechAltAzDeRotateActive
            {
                set
                {
                    if (value)
                    {
                        if (Config.TelescopeSystem.SitechAltAzDeRotateVisible)
                        {
                            Log.WriteString("Rotator, De-Rotate Started");
                        }
                        Status.Rotator.SitechAltAzDeRotateActive = true;
                        Status.Rotator.TargetFieldAngleDegree = Status.Rotator.EffectiveFieldAngleDegree;

                    }
                    else
                    {
                        if (Config.TelescopeSystem.SitechAltAzDeRotateVisible)
                        {
                            Log.WriteString("Rotator, De-Rotate Stopped");
                        }
                        Status.Rotator.SitechAltAzDeRotateRate_ArcsecPerSec = 0;
                        Status.Rotator.SitechAltAzDeRotateActive = false;
                        Stop();
                    }
                }
            }
        }

        internal static class DeltaTHeaterDriver
        {
            internal static bool Flag_Connect = false;
            internal static bool Flag_Disconnect = false;
            /// <summary>
            /// Per-channel arrays for two outputs. The duty cycle starts at 100 for each channel
            /// and is overwritten by PowerOn.
            /// </summary>
            internal static bool[] Flag_OutputOn = new bool[2];
            internal static double[] DutyCyclePercent = new double[2] { 100, 100 };
            internal static bool[] Flag_OutputOff = new bool[2];

            /// <summary>
            /// Raises the flag only when the driver is neither connected nor already connecting. It
            /// marks the driver as busy at once, so a second call before the driver answers is
            /// ignored.
            /// </summary>
            internal static void Connect()
            {
                if (!Status.DeltaTHeaterDriver.IsConnected && !Status.DeltaTHeaterDriver.IsBusyConnecting)
                {
                    Flag_Connect = true;
                    Status.DeltaTHeaterDriver.IsBusyConnecting = true;
                }
            }

            internal static void Disconnect()
            {
                Flag_Disconnect = true;
            }

            /// <summary>
            /// channel must be 0 or 1, the array length, or indexing throws.
            /// </summary>
            internal static void PowerOn(int channel, double theDutyCycle)
            {
                Flag_OutputOn[channel] = true;
                DutyCyclePercent[channel] = theDutyCycle;
            }

            internal static void PowerOff(int channel)
            {
                Flag_OutputOff[channel] = true;
            }
        }

        internal static class EFADriver
        {
            /// <summary>
            /// Guards Goto_Encoder and RateEncoderPerSec so that their flag/value pairs change
            /// together with respect to each other.
            /// </summary>
            internal static object _locker = new object();
            internal static bool[] Flag_SetStopDetect_True = new bool[2];
            internal static bool[] Flag_SetStopDetect_False = new bool[2];
            internal static bool[] Flag_TurnOffRangeLimitMax = new bool[2];
            internal static bool[] Flag_TurnOffRangeLimitMin = new bool[2];

            /// <summary>
            /// On and off use separate per-channel flags, so requesting one leaves the other's
            /// pending flag unchanged.
            /// </summary>
            internal static void SetStopDetect(int channel, bool OnOff)
            {
                if (OnOff)
                    Flag_SetStopDetect_True[channel] = true;
                else
                    Flag_SetStopDetect_False[channel] = true;
            }

            internal static void TurnOffRangeLimitMax(int channel)
            {
                Flag_TurnOffRangeLimitMax[channel] = true;
            }

            internal static void TurnOffRangeLimitMin(int channel)
            {
                Flag_TurnOffRangeLimitMin[channel] = true;
            }

            internal static bool Flag_Connect = false;
            internal static bool Flag_Disconnect = false;
            internal static bool NewFanOn = false;
            internal static bool NewFanOff = false;
            internal static bool[] ResetEncoder_Flag = new bool[2];
            /// <summary>
            /// Holds the encoder value to reset to, copied from the config home encoder by
            /// ResetEncoder, not a flag.
            /// </summary>
            internal static double[] ResetEncoder_EncoderValue_Flag = new double[2];
            internal static bool[] NewGoto_Flag = new bool[2]; //defaults to false
            internal static double[] NewGoto_Encoder = new double[2];
            internal static bool[] NewRateRequested_Flag = new bool[2];
            internal static double[] NewRateRequested_EncoderPerSec = new double[2];


            /// <summary>
            /// Same guard as DeltaTHeaterDriver.Connect: connected or busy-connecting states
            /// suppress the request.
            /// </summary>
            internal static void Connect()
            {
                if (!Status.EFADriver.IsConnected && !Status.EFADriver.IsBusyConnecting)
                {
                    Flag_Connect = true;
                    Status.EFADriver.IsBusyConnecting = true;
                }
            }

            /// <summary>
            /// Unlike Connect, this has no guard; it always raises the flag and marks the driver
            /// busy disconnecting.
            /// </summary>
            internal static void Disconnect()
            {
                Flag_Disconnect = true;
                Status.EFADriver.IsBusyDisconnecting = true;
            }

            internal static void FansOn()
            {
                NewFanOn = true;
            }

            internal static void FansOff()
            {
                NewFanOff = true;
            }

            /// <summary>
            /// The ack is cleared before the request is raised, so a status check right after this
            /// call sees false until something sets it again. The reset value is the configured
            /// home encoder for that channel.
            /// </summary>
            internal static void ResetEncoder(int channel)
            {
                Status.EFADriver.EncoderResetAcked[channel] = false;
                ResetEncoder_EncoderValue_Flag[channel] = Config.EFA.HomeEncoder[channel];
                ResetEncoder_Flag[channel] = true;
            }

            //Unlike Set commands above, can be called repeatedly by Focuser Goto, and Far Off profiler, during operation
            internal static void Goto_Encoder(int channel, double positionEncoder)
            {
                // A goto cancels a pending rate request on the same channel. A rate request, by
                // contrast, does not cancel a pending goto.
                lock (_locker)
                {
                    NewRateRequested_Flag[channel] = false;
                    NewGoto_Encoder[channel] = positionEncoder;
                    NewGoto_Flag[channel] = true;
                }
            }

            //Unlike Set commands above, can be called repeatedly by Focuser Goto, and Far Off profiler, during operation
            internal static void RateEncoderPerSec(int channel, double rateEncoderPerSec)
            {
                lock (_locker)
                {
                    NewRateRequested_EncoderPerSec[channel] = rateEncoderPerSec;
                    NewRateRequested_Flag[channel] = true;
                }
            }
        }

        internal static class SitechDriver
        {
            /// <summary>
            /// One request holder per SiTech axis, told apart by the IsPhi field set at
            /// construction.
            /// </summary>
            internal static Request_Sitech_Axis Phi = new Request_Sitech_Axis(isPhi: true);
            internal static Request_Sitech_Axis Theta = new Request_Sitech_Axis(isPhi: false);
            internal static bool Flag_Connect = false;
            internal static bool Flag_Disconnect = false;
            internal static bool Flag_EnterACS = false;
            /// <summary>
            /// ACS request times start 1000 s in the past, so their age is already large before the
            /// first request.
            /// </summary>
            internal static DateTime Flag_EnterACS_DateTime = DateTime.Now.AddSeconds(-1000);
            internal static bool Flag_LeaveACS = false;
            internal static DateTime Flag_LeaveACS_DateTime = DateTime.Now.AddSeconds(-1000);

            internal static void EnterACS()
            {
                Flag_EnterACS_DateTime = DateTime.Now;
                Flag_EnterACS = true;
            }

            internal static void LeaveACS()
            {
                Flag_LeaveACS_DateTime = DateTime.Now;
                Flag_LeaveACS = true;
            }

        }

        internal static class Maxim
        {
            internal static bool FlagConnect = false;
            internal static bool FlagRelease = false;
            internal static bool FlagAbortExposureBeforeRelease = false;

            /// <summary>
            /// Window values are fractions of the frame; the defaults (0, 0, 1, 1) cover the whole
            /// frame.
            /// </summary>
            internal static double FlagImageStartX = 0.0;
            internal static double FlagImageStartY = 0.0;
            internal static double FlagImageWidth = 1.0;
            internal static double FlagImageHeight = 1.0;

            internal static bool FlagImage = false;
            internal static double FlagImageExposure = 0;
            internal static int FlagImageBinning = 1;
            internal static int FlagImageFilterStartingAtOne = -1;
            internal static short FlagImageReadoutMode = -1;

            internal static bool FlagSave = false;
            internal static string FlagSaveFileString;

            /// <summary>
            /// Clears the image, save, connect and release requests, but not
            /// FlagAbortExposureBeforeRelease, which Release sets on its own.
            /// </summary>
            internal static void SetAllRequestToFalse()
            {
                FlagImage = false;
                FlagSave = false;
                FlagConnect = false;
                FlagRelease = false;
            }

            /// <summary>
            /// Drops any other pending request, raises connect, and resets Maxim status to not
            /// connected and trying to connect, so status checks see a fresh attempt.
            /// </summary>
            internal static void Connect()
            {
                SetAllRequestToFalse();
                FlagConnect = true;
                Status.Maxim.ResetStatus();
                Status.Maxim.IsConnected = false;
                Status.Maxim.TryingToConnect = true;
            }

            /// <summary>
            /// Clears a pending connect, image or save request, so release is the only outstanding
            /// one, then records whether to abort an exposure first.
            /// </summary>
            internal static void Release(bool abortExposureBeforeRelease)
            {
                SetAllRequestToFalse();
                FlagAbortExposureBeforeRelease = abortExposureBeforeRelease;
                FlagRelease = true;
            }

            /// <summary>
            /// All exposure parameters are written before FlagImage is raised, and ImageReady is
            /// cleared so a caller polling it waits for this new image.
            /// </summary>
            internal static void Image(double exposure, int binning, int filterIndexStartingAtOne, double startXFrac, double startYFrac, double widthFrac, double heightFrac, short readoutMode)
            {

                FlagImageExposure = exposure;
                FlagImageBinning = binning;
                FlagImageFilterStartingAtOne = filterIndexStartingAtOne;
                FlagImageStartX = startXFrac;
                FlagImageStartY = startYFrac;
                FlagImageWidth = widthFrac;
                FlagImageHeight = heightFrac;
                FlagImageReadoutMode = readoutMode;

                FlagImage = true;
                Status.Maxim.ImageReady = false;
            }

            /// <summary>
            /// ImageSaved is cleared so a caller polling it waits for this save instead of seeing
            /// an earlier result.
            /// </summary>
            internal static void Save(string fileString)
            {
                FlagSaveFileString = fileString;
                FlagSave = true;
                Status.Maxim.ImageSaved = false;
            }
        }

        internal static class Scripts
        {
            /// <summary>
            /// Per-channel homing flags for two channels, set by Homing.
            /// </summary>
            internal static bool[] HomingStart_Flag = new bool[2];
            internal static bool[] HomingStop_Flag = new bool[2];

            internal static bool AutoFocusStart_Flag_IsRepeat = true;
            internal static bool AutoFocusStart_Flag = false;
            internal static bool AutoFocusStop_Flag = false;
            internal static string AutoFocusClientId = "";
            internal static double AutoFocusExposureLengthSeconds = 0.0;
            internal static bool AutoFocusAllowFilterChange = true;

            internal static bool HartmannStop_Flag = false;
            internal static bool HartmannStart_Flag = false;

            internal static bool GetImageAndAddCalpointFlag = false;

            internal static int modelIndex = 0;

            /// <summary>
            /// A stop request also directly zeroes that channel's EFA rate, in addition to raising
            /// the stop flag.
            /// </summary>
            internal static void Homing(int channel, bool OnOff)
            {
                if (OnOff)
                    HomingStart_Flag[channel] = true;
                else
                {
                    HomingStop_Flag[channel] = true;
                    Request.EFADriver.RateEncoderPerSec(channel, 0);
                }
            }

            /// <summary>
            /// Client id, exposure and filter choice are stored for both start and stop calls. A
            /// stop also zeroes the EFA rate on channel 0 only.
            /// </summary>
            internal static void AutoFocus(bool OnOff, bool thisIsRepeat, string clientId, double exposureLengthSec, bool allowFilterChange)
            {
                if (OnOff)
                {
                    AutoFocusStart_Flag = true;
                    if (thisIsRepeat)
                        AutoFocusStart_Flag_IsRepeat = true;
                    else
                        AutoFocusStart_Flag_IsRepeat = false;
                }
                else
                {
                    AutoFocusStop_Flag = true;

                    Request.EFADriver.RateEncoderPerSec(0, 0);
                }

                AutoFocusClientId = clientId;
                AutoFocusExposureLengthSeconds = exposureLengthSec;
                AutoFocusAllowFilterChange = allowFilterChange;
            }

            /// <summary>
            /// Uses an exposure of 0 and allows filter changes.
            /// </summary>
            internal static void AutoFocus(bool OnOff, bool thisIsRepeat, string clientId)
            {
                AutoFocus(OnOff, thisIsRepeat, clientId, 0, true);
            }

            /// <summary>
            /// Reuses the last stored client id, so the next request keeps whichever client set it
            /// before.
            /// </summary>
            internal static void AutoFocus(bool OnOff, bool thisIsRepeat)
            {
                AutoFocus(OnOff, thisIsRepeat, AutoFocusClientId);
            }

            internal static void Hartmann(bool OnOff)
            {
                if (OnOff)
                {
                    HartmannStart_Flag = true;
                }
                else
                {
                    HartmannStop_Flag = true;
                }
            }

            internal static void GetImageAndAddCalpoint()
            {
                GetImageAndAddCalpointFlag = true;
            }

            /// <summary>
            /// Raises no flag; it writes the point count and save option into Config and moves the
            /// script state to CalpointsHasNotBeenOpened, and that state change is the request.
            /// </summary>
            internal static void ModelScriptStart(int numberOfPoints, bool saveasdefault)
            {
                Config.Scripts.AutoMountModel.NumberOfPointsRequested = numberOfPoints;
                Config.Scripts.AutoMountModel.SaveAsDefault = saveasdefault;
                Status.Scripts.AutoMountModel.State = (int)enumAutoMountModelState.CalpointsHasNotBeenOpened;
            }

            /// <summary>
            /// Stops the mount through Request.Mount.Stop, which zeroes both axis rates and clears
            /// the active target, before returning the script state to NotActive.
            /// </summary>
            internal static void ModelScriptStop()
            {
                Log.WriteString("Scripts, Auto Mount Model, Stop");
                Request.Mount.Stop();
                Status.Scripts.AutoMountModel.State = (int)enumAutoMountModelState.NotActive;
            }

        }
    }
}
