/*
 * Drives a field rotator through the EFA driver's axis index 1, either as a plain position/rate
 * device or as an Alt-Az derotator. ServiceWriteToDriver handles mount connection, stop and goto
 * requests, and derotation rate updates. For derotation it reads the mount's field angle and rate,
 * over pwi4Comm or by computing the parallactic angle from alt/az and latitude.
 * ServiceGetStatusFromDriver copies encoder position, target and motion into Status.Rotator.
 * Derotation waits for each new position sample: LastPositionUpdate moves LastFieldAngleUpdate,
 * which gates the next rate command. A background thread polls pwi4Comm and raises MountChanged so
 * a failed mount connection is retried.
 */
using TalviRen;
using TalviRen.ComWrappers.ASCOM;
using TalviRen.SDK;
using TalviRen.Astro;
using TalviRen.Maths;
using System;
using System.IO;
using System.Threading;
using System.Collections.Concurrent;
using System.Diagnostics;

namespace CALNONO
{
    class DeviceRotatorClass
    {
        internal int ID;
        internal int DriverID;  // driver ID will be for DRIVER_EFA
        internal Stopwatch RunningTime = Stopwatch.StartNew();

        /// <summary>
        /// Set while derotation rates are being sent, so the stop branch sends a zero rate once
        /// when derotation ends rather than on every pass.
        /// </summary>
        private bool wasDerotating = false;
        /// <summary>
        /// Slew state from the previous pass, used to detect slew start and end edges; it is set
        /// true while slewing and cleared only on the end edge.
        /// </summary>
        private bool wasSlewing = false;
        /// <summary>
        /// Starts at MinValue so the first field-angle update always passes the comparison in the
        /// derotation branch.
        /// </summary>
        private DateTime lastDerotationUpdateSent = DateTime.MinValue;

        private TalviRen.SimpleLogger _derotationLogger;

        private TalviRen.SDK.Pwi4Comm pwi4Comm = new Pwi4Comm();

        /// <summary>
        /// Null when no mount is connected; rebuilt by ServiceWriteToDriver when null and
        /// mountFailed is false.
        /// </summary>
        private IAscomTelescope mount = null;
        /// <summary>
        /// Blocks reconnect attempts until cleared by DerotationClearMountError, MountChanged or
        /// hiding the derotation option.
        /// </summary>
        private bool mountFailed = false;

        // time measurement
        private double previousPosition = 0;
        /// <summary>
        /// Together with previousPosition, the last sample used to compute the measured rate; the
        /// first computation uses position 0 and the construction time.
        /// </summary>
        private DateTime dtPreviousPosition = DateTime.Now;

        internal DeviceRotatorClass(int newDeviceID, int newDriverID)
        {
            ID = newDeviceID;
            DriverID = newDriverID;
            // The request is seeded from configuration, so derotation starts on or off as
            // configured.
            Request.Rotator.SitechAltAzDeRotateActive = Config.TelescopeSystem.DerotationOnByDefault;
            SetupDerotationLog();

            // Short timeout so pwi4Comm calls from the service pass and the polling thread do not
            // stall for long when the server is down.
            pwi4Comm.ServerTimeoutMsec = 500;

            // check status of pwi4 connection every so often
            // this can detect if PWI4 is closed, and also can detect if we previously detected it was closed but then the user opened it
            // this is kind of a message-pump-in-the-place-of-events kind of thing
            var x = new System.Threading.Thread(CheckPwi4ConnectionThread);
            // Background so the endless polling loop does not keep the process alive.
            x.IsBackground = true;
            x.Start();
        }

        /// <summary>
        /// Runs forever at one-second intervals. It only probes while derotation is visible, direct
        /// mode is on and the mount has failed, so a healthy connection is not polled here. A
        /// status reply containing the version key sets MountChanged. The next ServiceWriteToDriver
        /// then clears mountFailed and reconnects. Any exception is swallowed and the probe repeats
        /// next second.
        /// </summary>
        private void CheckPwi4ConnectionThread()
        {
            while (true)
            {
                if (Config.TelescopeSystem.SitechAltAzDeRotateVisible && Config.TelescopeSystem.DerotateUsePwi4Direct)
                {
                    if (mountFailed)
                    {
                        // test connection to pwi4
                        try
                        {
                            var txt = pwi4Comm.GetStatusText();
                            if (txt.Contains("pwi4.version"))
                            {
                                Request.Rotator.MountChanged = true;  // this will reset mountFailed
                            }
                        }
                        catch
                        {
                        }
                    }
                }
                Thread.Sleep(1000);
            }
        }

        internal void ServiceWriteToDriver()
        {
            // Clearing the error only lifts the block; the actual reconnect happens further down
            // in this same pass.
            if (Request.Rotator.DerotationClearMountError)
            {
                Request.Rotator.DerotationClearMountError = false;
                mountFailed = false;
                Status.Rotator.DerotationMountLastError = null;
            }

            // A mount change drops the current connection; because mount becomes null and
            // mountFailed false, the connect block below builds a new one in this same pass.
            if (Request.Rotator.MountChanged)
            {
                Status.Rotator.DerotationMountLastError = null;
                mountFailed = false;
                if (mount != null)
                {
                    try
                    {
                        mount.Connected = false;
                    }
                    catch
                    {
                    }

                    mount = null;
                }

                Request.Rotator.MountChanged = false;
            }

            //
            // mount: create object and connect
            //
            if (Config.TelescopeSystem.SitechAltAzDeRotateVisible)
            {
                // Connects at most once per failure. On any exception mountFailed is set and the
                // error is published, so no further attempts are made until a flag clears it.
                if (mount == null && mountFailed == false)
                {
                    try
                    {
                        string mountDriverName = Config.TelescopeSystem.DerotationCustomAscomDriver;
                        // In direct mode the configured custom driver name is replaced, and the
                        // server must answer with a version key or the connect attempt fails with
                        // a message.
                        if (Config.TelescopeSystem.DerotateUsePwi4Direct)
                        {
                            mountDriverName = "ASCOM.PWI4.Telescope";

                            // first make sure WPI4 is running and is a new enough version
                            var txt = pwi4Comm.GetStatusText();
                            if (txt.Contains("pwi4.version=") == false)
                            {
                                throw new Exception("This version of CALNONO requires PWI4 version 4.0.5 or later for derotation support");
                            }
                        }

                        mount = AscomTelescope.Create(mountDriverName);

                        mount.Connected = true;
                    }
                    catch (Exception ex)
                    {
                        mountFailed = true;
                        mount = null;
                        Status.Rotator.DerotationMountLastError = ex.Message;
                        Log.WriteString("Error connecting to mount driver for Alt-Az field rotation: " + ex.Message);
                    }
                }
            }
            else
            {
                // Hiding derotation disconnects the mount and also clears mountFailed, so showing
                // it again starts a fresh attempt.
                if (mount != null)
                {
                    try
                    {
                        mount.Connected = false;
                    }
                    catch
                    {
                    }

                    mount = null;
                    mountFailed = false;
                }
            }


            // rotator stop
            if (Request.Rotator.Flag_Stop == true)
            {
                // Zero rate on axis 1 halts the rotator; copying the effective angle into the
                // target makes derotation, if active, hold the present angle instead of driving
                // back.
                Request.EFADriver.RateEncoderPerSec(1, 0);
                Request.Rotator.Flag_Stop = false;

                Status.Rotator.TargetFieldAngleDegree = Status.Rotator.EffectiveFieldAngleDegree;

                Log.WriteString("Rotator, Stopping");
            }


            // rotator goto
            if (Request.Rotator.NewTarget_Flag == true)
            {
                // With derotation visible the requested value is a field angle and is converted to
                // a mechanical position, e.g. target 90 with telescope field angle 30 gives 60;
                // otherwise it is used as mechanical degrees directly.
                double targetPositionMech = Request.Rotator.NewTarget_Degree;
                if (Config.TelescopeSystem.SitechAltAzDeRotateVisible)
                {
                    Status.Rotator.TargetFieldAngleDegree = targetPositionMech;
                    targetPositionMech = GetMechPositionForFieldAngle(Request.Rotator.NewTarget_Degree);
                }

                Request.EFADriver.Goto_Encoder(1, Config.Rotator.ConvertUnitToEncoder(targetPositionMech));
                Request.Rotator.NewTarget_Flag = false;

                Log.WriteString($"Rotator, Goto {targetPositionMech:0.000} degrees");
            }



            //
            // derotate
            //
            Angle observatoryAltitude = Angle.Zero;
            Angle observatoryAzimuth = Angle.Zero;
            Angle observatoryLatitude = Angle.Zero;
            bool isSlewing = false;
            bool isTracking = false;
            bool isDriverConnected = false;
            Angle teleFieldAngle = Angle.Zero;
            Angle teleFieldRate = Angle.Zero;
            bool gotFieldAngleRateFromPwi4 = false;
            TalviRen.SDK.Pwi4Status pwi4Status = null;

            // Reads mount state once per pass. Any exception in this block marks the mount failed,
            // disconnects it, zeroes the rotator rate and logs the error. isDriverConnected then
            // stays false, which later forces the derotation stop branch.
            if (Config.TelescopeSystem.SitechAltAzDeRotateVisible && mount != null && mountFailed == false)
            {
                try
                {
                    if (Config.TelescopeSystem.DerotateUsePwi4Direct)
                    {
                        // get field angle and field rate at target position
                        var sFieldAngle = mount.CommandString("mount.field_angle_degs");
                        var sFieldRate = mount.CommandString("mount.field_angle_rate_degs_per_sec");
                        // The flag is set only when both strings are non-empty; otherwise the
                        // field angle is computed locally further down.
                        if ((sFieldAngle != "") && (sFieldRate != ""))
                        {
                            teleFieldAngle = Angle.FromDegs(StringUtil.ParseDoubleStrict(sFieldAngle));
                            teleFieldRate = Angle.FromDegs(StringUtil.ParseDoubleStrict(sFieldRate));
                            gotFieldAngleRateFromPwi4 = true;
                        }

                        // Reports readiness to the server as the inverse of the settle wait, so
                        // the mount side can hold off observing until the derotator settles.
                        var isReadyToObserve = ! Status.Rotator.IsWaitingForDerotatorToSettle;

                        // get status to determine if on target or not
                        pwi4Status = pwi4Comm.RequestAndGetStatus(String.Format("/external_devices/update?name=rotator&is_ready_to_observe={0}", isReadyToObserve.ToString()));
                        // While tracking, the field angle at the target is used so the rotator
                        // anticipates the tracked position; otherwise the angle at the current
                        // pointing is used.
                        if (pwi4Status.Mount.IsTracking)
                        {
                            teleFieldAngle = Angle.FromDegs(pwi4Status.Mount.FieldAngleAtTargetDegs);
                        }
                        else
                        {
                            // use actual Field Angle
                            teleFieldAngle = Angle.FromDegs(pwi4Status.Mount.FieldAngleHereDegs);
                        }
                        teleFieldRate = Angle.FromDegs(pwi4Status.Mount.FieldAngleRateAtTargetDegsPerSec);

                        isSlewing = pwi4Status.Mount.IsSlewing;
                    }
                    else
                    {
                        isSlewing = mount.Slewing;
                    }

                    observatoryAltitude = Angle.FromDegs(mount.Altitude);
                    observatoryAzimuth = Angle.FromDegs(mount.Azimuth);
                    observatoryLatitude = Angle.FromDegs(mount.SiteLatitude);

                    isTracking = mount.Tracking;
                    // Slewing takes precedence over tracking in the reported status.
                    if (isSlewing)
                    {
                        Status.Rotator.DerotationMountStatus = "Slewing";
                    }
                    else if (isTracking)
                    {
                        Status.Rotator.DerotationMountStatus = "Tracking";
                    }
                    else
                    {
                        Status.Rotator.DerotationMountStatus = "Stopped";
                    }

                    isDriverConnected = true;
                }
                catch (Exception ex)
                {
                    mountFailed = true;
                    try
                    {
                        mount.Connected = false;
                    }
                    catch
                    {
                    }

                    mount = null;

                    Request.Rotator.Rate(0);  //stop the rotator, too

                    Status.Rotator.DerotationMountLastError = ex.Message;
                    Log.WriteString("Alt-Az derotation error: " + ex.Message);
                    LogDerotation("Alt-Az derotation error: " + ex);
                }
            }


            bool wasSlewingGoingToStart = false;
            bool wasSlewingGoingToEnd = false;
            if (isDriverConnected)
            {
                // if just changed from stopped to slewing, log it
                wasSlewingGoingToStart = ((wasSlewing == false) && (isSlewing == true));

                // if just changed from slewing to stopped, log it
                wasSlewingGoingToEnd = ((wasSlewing == true) && (isSlewing == false));

                // if slewing currently, track that
                if (isSlewing == true)
                {
                    wasSlewing = true;
                }

                if (gotFieldAngleRateFromPwi4)
                {
                    // we got field angle straight from PWI4
                    // we may have asked for data about where we are going, above
                    Status.Rotator.TelescopeFieldAngleDegree = teleFieldAngle.Degs;

                }
                else
                {
                    // we are doing it ourselves
                    // anyway we may be doing this ourselves
                    AltAz teleAltAz = new AltAz(observatoryAltitude, observatoryAzimuth);
                    // Local fallback: converts the mount's alt/az to hour angle and declination
                    // for the site latitude, then uses the parallactic angle as the telescope
                    // field angle.
                    HaDec teleHaDec = teleAltAz.ToHaDec(observatoryLatitude);
                    teleFieldAngle = teleHaDec.ParallacticAngle(observatoryLatitude);
                    Status.Rotator.TelescopeFieldAngleDegree = teleFieldAngle.Degs;
                }

                // Runs only when a newer encoder position timestamp has arrived, so each position
                // sample updates the effective angle once. It also advances LastFieldAngleUpdate,
                // which triggers the next rate command.
                if (Status.Rotator.LastFieldAngleUpdate < Status.Rotator.LastPositionUpdate)
                {
                    // time to update EffectiveFieldAngle
                    // only update this if new Rotator position info has come in, not repeatedly
                    var efaFieldAngle = teleFieldAngle + Angle.FromDegs(Status.Rotator.PositionDegree);
                    efaFieldAngle = efaFieldAngle.RerangeDegs(0, 360);
                    Status.Rotator.EffectiveFieldAngleDegree = efaFieldAngle.Degs;
                    Status.Rotator.LastFieldAngleUpdate = Status.Rotator.LastPositionUpdate;

                    LogDerotationRateLimited("fieldangles", 1000, $"teleFieldAngle = {teleFieldAngle.Degs:0.0000} degs, EffectiveFieldAngle = {Status.Rotator.EffectiveFieldAngleDegree:0.0000} degs, TargetFieldAngle = {Status.Rotator.TargetFieldAngleDegree} degs, RotatorPos = {Status.Rotator.PositionDegree:0.0000} degs");
                }

            }


            bool maintainPa = Config.TelescopeSystem.MaintainPositionAngleWhileSlewing;
            if (wasSlewingGoingToStart == true)
            {
                Log.WriteString($"Rotator, telescope slew detected");
                // On slew start with both options on, the target angle is reset to the configured
                // slew angle. It gets an extra 180 degrees when the target declination exceeds the
                // site latitude. pwi4Status is set only in direct mode, so otherwise the target is
                // never treated as northern.
                if (maintainPa && Config.TelescopeSystem.ResetTargetPaWhileSlewing)
                {
                    // set target PA to the default for slews
                    var targetFieldAngle = Config.TelescopeSystem.TargetPaForSlewDegs;
                    Log.WriteString($"Rotator, normal target PA: {targetFieldAngle}");

                    bool isNorthernTarget = false;
                    if (pwi4Status == null)
                    {
                        Log.WriteString("Rotator, PWI4Status is null");
                    }
                    else
                    {
                        Log.WriteString($"Rotator, target Dec: {pwi4Status.Mount.TargetDecApparentDegs:0.0000}, latitude {pwi4Status.Site.LatitudeDegs}");
                    }
                    if ((pwi4Status != null) && (pwi4Status.Mount.TargetDecApparentDegs > pwi4Status.Site.LatitudeDegs))
                    {
                        isNorthernTarget = true;
                        Log.WriteString("Rotator, Northern Target = true");
                    }

                    if (Config.TelescopeSystem.OffsetPaBy180ForNorthernTargets && isNorthernTarget)
                    {
                        // Example: a slew angle of 270 becomes 450, reranged to 90.
                        targetFieldAngle = MathUtil.Rerange(targetFieldAngle + 180.0, 0, 360.0);
                        Log.WriteString($"Rotator, adjusted target PA = {targetFieldAngle}");
                    }
                    Status.Rotator.TargetFieldAngleDegree = targetFieldAngle;
                }
            }

            // mount has stopped - reset target field angle
            // but ONLY if not maintaining PA
            if (wasSlewingGoingToEnd == true)
            {
                if (maintainPa == false)
                {
                    // Without PA maintenance the rotator adopts whatever angle it ended at rather
                    // than driving back to the earlier target.
                    Status.Rotator.TargetFieldAngleDegree = Status.Rotator.EffectiveFieldAngleDegree;
                }
                wasSlewing = false;
            }

            // Derotation needs a connected mount, the active flag and tracking. A slew disables it
            // unless PA maintenance is on.
            bool shouldBeDerotating = isDriverConnected && Status.Rotator.SitechAltAzDeRotateActive && isTracking;
            if (isSlewing && (maintainPa == false))
            {
                shouldBeDerotating = false;
            }

            if (shouldBeDerotating)
            {
                // Sends at most one rate per new field-angle update, i.e. per fresh rotator
                // position sample.
                if (lastDerotationUpdateSent < Status.Rotator.LastFieldAngleUpdate)
                {
                    // time to do an update!
                    lastDerotationUpdateSent = Status.Rotator.LastFieldAngleUpdate;
                    Status.Rotator.IsDerotating = true;

                    double degreesPerSec;

                    if (gotFieldAngleRateFromPwi4)
                    {
                        // we already have field angle advance rate from above
                        degreesPerSec = teleFieldRate.Degs;
                    }
                    else
                    {
                        // we are doing it ourselves
                        double earthRate = -0.262516;   // radians per hour
                        double az = observatoryAzimuth.Rads;
                        double alt = observatoryAltitude.Rads;
                        double geo_lat = observatoryLatitude.Rads;
                        // Converts the radians-per-hour factor to degrees per second and scales it
                        // by cos(latitude)·cos(azimuth)/cos(altitude). The rate grows steeply as
                        // altitude approaches 90 degrees.
                        degreesPerSec = 360.0 / (2.0 * Math.PI) / 3600.0 * earthRate * Math.Cos(geo_lat) * Math.Cos(az) / Math.Cos(alt);

                    }

                    // derotation is on, send update to move at computed speed
                    var mechPosition = GetMechPositionForFieldAngle(Status.Rotator.TargetFieldAngleDegree);
                    var target = Config.Rotator.ConvertUnitToEncoder(mechPosition);
                    var current = Status.EFADriver.PositionEncoder[1];
                    // Position error in encoder counts on axis 1, converted to degrees; under
                    // 0.025 degrees counts as on target.
                    var posError = target - current;
                    var posErrorDegree = posError / Config.Rotator.EncoderCountsPerUnit;
                    if (Math.Abs(posErrorDegree) < 0.025)
                    {
                        Status.Rotator.IsDerotationOnTarget = true;
                    }
                    else
                    {
                        Status.Rotator.IsDerotationOnTarget = false;
                    }

                    var driftSeconds = 1.0; // target being 15 seconds old causes a lot of ringing!
                    // Adds the whole error as a correction rate, clamped to ±2 degrees/s. E.g. an
                    // error of 0.5 degrees adds 0.5 degrees/s, while an error of 3 degrees adds
                    // only 2.
                    var driftCorrectionDegree = posErrorDegree / driftSeconds;

                    // if it's big, then something is wrong
                    var maxCorrectionDegrees = 2.0;
                    if (driftCorrectionDegree > maxCorrectionDegrees)
                    {
                        driftCorrectionDegree = maxCorrectionDegrees;
                    }
                    if (driftCorrectionDegree < -maxCorrectionDegrees)
                    {
                        driftCorrectionDegree = -maxCorrectionDegrees;
                    }

                    // The feed-forward field rate is negated unless the rotator's positive
                    // direction is configured reversed; the drift correction is added afterward
                    // without negation.
                    if (Config.Rotator.ReversePositiveDirection == false)
                    {
                        degreesPerSec = -degreesPerSec;
                    }
                    degreesPerSec += driftCorrectionDegree;

                    // Published in arcsec/s, e.g. 0.001 degrees/s shows as 3.6.
                    Status.Rotator.SitechAltAzDeRotateRate_ArcsecPerSec = degreesPerSec * 3600.0;
                    Request.Rotator.Rate(degreesPerSec);
                    LogDerotationRateLimited("efainfo", 1000, $"targetEnc={target}, currentEnc={current}, posErrorEnc={posError}, sendRate={Status.Rotator.SitechAltAzDeRotateRate_ArcsecPerSec} arcsec per sec");

                    wasDerotating = true;
                }
            }
            else
            {
                // stop
                if (wasDerotating == true)
                {
                    LogDerotation("Stopping derotation");
                    Log.WriteString("Rotator, stopping derotation");
                    Status.Rotator.SitechAltAzDeRotateRate_ArcsecPerSec = 0;
                    Request.Rotator.Rate(0);
                    wasDerotating = false;
                }
                Status.Rotator.IsDerotating = false;
            }

            // if a new rate has been requested, send it to the EFA
            if (Request.Rotator.NewRate_Flag == true)
            {
                // Degrees per second times encoder counts per degree gives the encoder rate sent
                // to axis 1.
                var speedInEncoderCountsPerSec = Request.Rotator.NewRate_DegreePerSec * Config.Rotator.EncoderCountsPerUnit;
                Request.EFADriver.RateEncoderPerSec(1, speedInEncoderCountsPerSec);

                Request.Rotator.NewRate_Flag = false;
            }
        }


        // read from the driver to the status variables
        internal void ServiceGetStatusFromDriver()
        {
            DateTime dtNow = DateTime.Now;
            // get position
            Status.Rotator.PositionDegree = Config.Rotator.ConvertEncoderToUnit(Status.EFADriver.PositionEncoder[1]);
            // The encoder timestamp, not the local clock, feeds the comparison that gates
            // field-angle and derotation updates.
            Status.Rotator.LastPositionUpdate = Status.EFADriver.PositionEncoder_DateTime[1];

            // get target
            Status.Rotator.TargetDegree = Config.Rotator.ConvertEncoderToUnit(Status.EFADriver.EncoderTargetFinalGoto[1]);

            // is moving
            Status.Rotator.IsMoving = Status.EFADriver.IsMoving[1];
            Status.Rotator.IsMovingGoto = Status.EFADriver.IsMovingGoto[1];

            // calculate speed used
            Status.Rotator.RateMeasuredDegreePerSec = (Status.Rotator.PositionDegree - previousPosition) / (dtNow - dtPreviousPosition).TotalSeconds;
            previousPosition = Status.Rotator.PositionDegree;
            dtPreviousPosition = dtNow;
        }


        // from here we should never refer to "this." but rather Status. or Request. or Config.

        private double GetMechPositionForFieldAngle(double targetFieldAngleDegs)
        {
            // Mechanical position is target field angle minus telescope field angle, wrapped by
            // RerangeDegs; e.g. target 90 with telescope angle 30 gives 60.
            var laserFAdegs = targetFieldAngleDegs - Status.Rotator.TelescopeFieldAngleDegree;
            laserFAdegs = MathUtil.RerangeDegs(laserFAdegs, 0);

            return laserFAdegs;
        }

        private void SetupDerotationLog()
        {
            var path = PathUtil.CombinePaths(Config.Log.FolderString, "DerotationLog.txt");
            _derotationLogger = new TalviRen.SimpleLogger(path);
            // Whether lines are written is checked through Config.Log.LogDerotationInfo.
            _derotationLogger.SetLogEnabledChecker(() => Config.Log.LogDerotationInfo);
        }

        private void LogDerotation(string line)
        {
            _derotationLogger.Write(line);
        }

        private void LogDerotationRateLimited(string logEntryId, int minIntervalMsec, string line)
        {
            // Entries sharing an id are limited to one per minIntervalMsec, so the per-pass
            // field-angle and encoder logs stay sparse.
            _derotationLogger.WriteRateLimited(logEntryId, minIntervalMsec, line);
        }
    }
}
