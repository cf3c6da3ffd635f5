/*
 * Runs the autofocus state machine, one step per call from the scripts service. ServiceAutoFocus
 * handles the stop and start request flags, then advances afStep, which holds the current step.
 * afStepStarted gives each step's timeout its starting time, and AutoFocusGoToStep is the only
 * place, apart from AutoFocusFail, that changes the step. A run first images every position, then
 * measures the images one at a time, fits the measured diameters, and finally moves the focuser to
 * the best position through the same wait-for-focuser step used while imaging. Any error or
 * timeout, and any exception thrown by a step, goes through AutoFocusFail. It can send the focuser
 * back to the start position, and it ends the run through AutoFocusEnd, which also releases a
 * camera the script connected itself.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using TalviRen;

namespace CALNONO
{
    /// <summary>
    /// The autofocus script: one image at each of Config.Scripts.AutoFocus.Steps focuser positions
    /// centred on the start, the star diameter of each measured by the plate-solve program, a
    /// parabola fitted to the squared diameter against position (a star's diameter grows like a
    /// hyperbola around focus), and the focuser moved to the fitted minimum. The plate-solve
    /// program is started as "program image" and writes image.diameter.txt with the lines
    /// stars=N and diameter_px=D (or error=text).
    /// </summary>
    partial class ScriptsClass
    {
        /// <summary>
        /// The current step. AutoFocusGoToStep changes it and resets afStepStarted, the start time
        /// used by each timeout.
        /// </summary>
        private AutoFocusStep afStep = AutoFocusStep.WaitForValidPosition;
        /// <summary>
        /// The step to enter once WaitForFocuser sees the focuser at its target: WaitForMount while
        /// imaging, CheckIfNeedToRepeat after the final move.
        /// </summary>
        private AutoFocusStep afStepAfterFocuser;
        private DateTime afStepStarted;
        /// <summary>
        /// Runs completed in this activation, compared with Config RepeatCount.
        /// </summary>
        private int afRepeatsDone;
        private int afImageIndex;
        /// <summary>
        /// Set once any move is requested, so a failure sends the focuser back to afStartMicron
        /// only if it has actually moved.
        /// </summary>
        private bool afFocuserMoved;
        /// <summary>
        /// True only when this script asked the camera to connect, so AutoFocusEnd releases only
        /// such a camera.
        /// </summary>
        private bool afCameraConnectedByScript;
        private double afStartMicron;
        private double afTargetMicron;
        private double afExposureSeconds;
        private double[] afPositions;
        private string[] afImageFiles;
        /// <summary>
        /// Positions and squared-diameter inputs of the images that gave a usable star measurement;
        /// the two lists always grow together.
        /// </summary>
        private List<double> afFitPositions = new List<double>();
        private List<double> afFitDiameters = new List<double>();
        private Process afPlateSolve;

        partial void ServiceAutoFocus()
        {
            // A stop request wins over a start request in the same pass and clears both flags; an
            // inactive script only has its flags cleared.
            if (Request.Scripts.AutoFocusStop_Flag)
            {
                Request.Scripts.AutoFocusStop_Flag = false;
                Request.Scripts.AutoFocusStart_Flag = false;
                if (Status.Scripts.AutoFocus.State != (int)enumAutoFocusState.NotActive)
                {
                    AutoFocusFail("Stopped by request", false);
                }
                return;
            }

            if (Request.Scripts.AutoFocusStart_Flag)
            {
                Request.Scripts.AutoFocusStart_Flag = false;
                // A start request made while a run is active is dropped.
                if (Status.Scripts.AutoFocus.State == (int)enumAutoFocusState.NotActive)
                {
                    Status.Scripts.AutoFocus.SetActiveFocusClientId(Request.Scripts.AutoFocusClientId);
                    Status.Scripts.AutoFocus.State = (int)enumAutoFocusState.Active;
                    afRepeatsDone = 0;
                    afCameraConnectedByScript = false;
                    AutoFocusLog("AutoFocus started");
                    AutoFocusGoToStep(AutoFocusStep.WaitForValidPosition);
                }
            }

            if (Status.Scripts.AutoFocus.State == (int)enumAutoFocusState.NotActive)
            {
                return;
            }

            // Any exception from a step ends the run as a failure, with a return to the start
            // position.
            try
            {
                ServiceAutoFocusStep((DateTime.Now - afStepStarted).TotalSeconds);
            }
            catch (Exception e)
            {
                AutoFocusFail(e.Message, true);
            }
        }

        private void ServiceAutoFocusStep(double secondsInStep)
        {
            switch (afStep)
            {
                case AutoFocusStep.WaitForValidPosition:
                    // Waits for a focuser position that arrived after this step began, so the
                    // start position is current and not left over from before.
                    if (!Status.IsConnectedDevice(Status.Focuser.ID))
                    {
                        AutoFocusFail("Focuser not connected", false);
                    }
                    else if (Config.Scripts.AutoFocus.Steps < 3)
                    {
                        AutoFocusFail("Too few steps to fit: " + Config.Scripts.AutoFocus.Steps, false);
                    }
                    else if (Status.Focuser.LastPositionUpdate > afStepStarted)
                    {
                        afStartMicron = Status.Focuser.PositionMicron;
                        int steps = Config.Scripts.AutoFocus.Steps;
                        afPositions = new double[steps];
                        afImageFiles = new string[steps];
                        for (int i = 0; i < steps; i++)
                        {
                            // The positions are centred on the start. For example, with 5 steps of
                            // 100 from 10000, i - 2 runs from -2 to 2, giving 9800, 9900, 10000,
                            // 10100 and 10200. With 4 steps the offsets are -1.5 to 1.5, giving
                            // 9850, 9950, 10050 and 10150.
                            afPositions[i] = afStartMicron + (i - (steps - 1) / 2.0) * Config.Scripts.AutoFocus.StepSize_Micron;
                        }
                        afImageIndex = 0;
                        afFocuserMoved = false;
                        afFitPositions.Clear();
                        afFitDiameters.Clear();
                        AutoFocusLog(string.Format("Start position {0:0} microns, {1} steps of {2:0} microns", afStartMicron, steps, Config.Scripts.AutoFocus.StepSize_Micron));
                        AutoFocusGoToStep(AutoFocusStep.ConnectToCamera);
                    }
                    else if (secondsInStep > 10)
                    {
                        AutoFocusFail("No focuser position received", false);
                    }
                    break;

                case AutoFocusStep.ConnectToCamera:
                    // A camera that is already connected is used as it is and is not released at
                    // the end.
                    if (!Status.Maxim.IsConnected)
                    {
                        AutoFocusLog("Connecting to the camera");
                        Request.Maxim.Connect();
                        afCameraConnectedByScript = true;
                    }
                    AutoFocusGoToStep(AutoFocusStep.CheckCameraConnection);
                    break;

                case AutoFocusStep.CheckCameraConnection:
                    if (Status.Maxim.IsConnected)
                    {
                        AutoFocusGoToStep(AutoFocusStep.MoveFocuserToNextStep);
                    }
                    else if (!Status.Maxim.TryingToConnect || secondsInStep > 60)
                    {
                        AutoFocusFail("Cannot connect to the camera", false);
                    }
                    break;

                case AutoFocusStep.MoveFocuserToNextStep:
                    Status.Scripts.AutoFocus.LatestResultString = string.Format("AutoFocus image {0} of {1}", afImageIndex + 1, afPositions.Length);
                    // The next image's position comes from afImageIndex. After the move,
                    // WaitForMount is entered and then TakeImage.
                    AutoFocusMoveFocuser(afPositions[afImageIndex], AutoFocusStep.WaitForMount);
                    break;

                case AutoFocusStep.WaitForFocuser:
                    // The focuser counts as arrived when no goto is pending, it is not moving, and
                    // it is within 5 microns of the target; it has 120 seconds to get there.
                    if (!Status.Focuser.IsGotoStartedOrInProgress && !Status.Focuser.IsMoving
                        && Math.Abs(Status.Focuser.PositionMicron - afTargetMicron) <= 5)
                    {
                        AutoFocusGoToStep(afStepAfterFocuser);
                    }
                    else if (secondsInStep > 120)
                    {
                        AutoFocusFail(string.Format("Focuser did not reach {0:0} microns", afTargetMicron), true);
                    }
                    break;

                case AutoFocusStep.WaitForMount:
                    // Continues at once when the mount is not connected; otherwise it waits, with
                    // no time limit, for the mount to stop slewing.
                    if (!(Status.IsConnectedDevice(Status.Mount.ID) && Status.Mount.IsSlewing))
                    {
                        AutoFocusGoToStep(AutoFocusStep.TakeImage);
                    }
                    break;

                case AutoFocusStep.TakeImage:
                    // A positive exposure given with the request overrides the configured exposure
                    // for every image of the run.
                    afExposureSeconds = Request.Scripts.AutoFocusExposureLengthSeconds > 0
                        ? Request.Scripts.AutoFocusExposureLengthSeconds : Config.Scripts.AutoFocus.Exposure_Second;
                    // -1 is passed when no filter change is wanted or allowed.
                    int filter = (Config.Scripts.AutoFocus.ChangeFilterBeforeImage && Request.Scripts.AutoFocusAllowFilterChange)
                        ? Config.Scripts.AutoFocus.FilterIndexBeforeImageStartAtOne : -1;
                    // The central subframe holds a quarter of the pixels: half the width and half
                    // the height.
                    double start = Config.Scripts.AutoFocus.SubframeCentral_QuarterPixels ? 0.25 : 0;
                    double size = Config.Scripts.AutoFocus.SubframeCentral_QuarterPixels ? 0.5 : 1;
                    AutoFocusLog(string.Format("Taking a {0:0.00} s image at {1:0} microns", afExposureSeconds, Status.Focuser.PositionMicron));
                    Request.Maxim.Image(afExposureSeconds, Config.Scripts.AutoFocus.Bin, filter, start, start, size, size, Config.Scripts.AutoFocus.ReadoutMode);
                    AutoFocusGoToStep(AutoFocusStep.WaitForImageToDownload);
                    break;

                case AutoFocusStep.WaitForImageToDownload:
                    if (!Status.Maxim.IsConnected)
                    {
                        AutoFocusFail("Camera disconnected", true);
                    }
                    else if (Status.Maxim.ImageReady && !Request.Maxim.FlagImage)
                    {
                        Directory.CreateDirectory(Config.Scripts.AutoFocus.FolderString);
                        // The file name holds a timestamp and the 1-based image number, so images
                        // from different runs do not overwrite each other.
                        afImageFiles[afImageIndex] = Path.Combine(Config.Scripts.AutoFocus.FolderString,
                            string.Format("AutoFocus_{0:yyyyMMdd_HHmmss}_{1}.fits", DateTime.Now, afImageIndex + 1));
                        Request.Maxim.Save(afImageFiles[afImageIndex]);
                        AutoFocusGoToStep(AutoFocusStep.WaitForImageToSave);
                    }
                    else if (secondsInStep > afExposureSeconds + 120)
                    {
                        AutoFocusFail("No image from the camera", true);
                    }
                    break;

                case AutoFocusStep.WaitForImageToSave:
                    if (Status.Maxim.ImageSaved)
                    {
                        AutoFocusLog("Saved " + afImageFiles[afImageIndex]);
                        AutoFocusGoToStep(AutoFocusStep.CheckIfHaveAllImages);
                    }
                    else if (!Status.Maxim.IsConnected || secondsInStep > 60)
                    {
                        AutoFocusFail("Camera did not save the image", true);
                    }
                    break;

                case AutoFocusStep.CheckIfHaveAllImages:
                    // After the last image, afImageIndex is reset to 0 for the measuring pass,
                    // which reuses it.
                    afImageIndex++;
                    if (afImageIndex < afPositions.Length)
                    {
                        AutoFocusGoToStep(AutoFocusStep.MoveFocuserToNextStep);
                    }
                    else
                    {
                        afImageIndex = 0;
                        AutoFocusGoToStep(AutoFocusStep.RunPlateSolve);
                    }
                    break;

                case AutoFocusStep.RunPlateSolve:
                    string program = Config.TelescopeSystem.ThePrograms.PlatesolveString;
                    // The program path is checked before each image is measured, not once for the
                    // run.
                    if (!File.Exists(program))
                    {
                        AutoFocusFail("Plate-solve program not found: " + program, true);
                        break;
                    }
                    // Deletes any earlier result file first, so that a diameter left over from
                    // before cannot be read as this image's result.
                    File.Delete(AutoFocusResultFile(afImageIndex));
                    Status.Scripts.AutoFocus.LatestResultString = string.Format("AutoFocus measuring image {0} of {1}", afImageIndex + 1, afPositions.Length);
                    // The image path is quoted so that a folder name with spaces reaches the
                    // program as one argument.
                    var startInfo = new ProcessStartInfo(program, "\"" + afImageFiles[afImageIndex] + "\"");
                    startInfo.UseShellExecute = false;
                    afPlateSolve = Process.Start(startInfo);
                    AutoFocusGoToStep(AutoFocusStep.WaitForPlateSolve);
                    break;

                case AutoFocusStep.WaitForPlateSolve:
                    // Waits for the program to exit. When auto-close is on, the program is killed
                    // after the configured number of seconds, and its result file is read in
                    // either case.
                    if (afPlateSolve.HasExited || (Config.Scripts.AutoFocus.AutoClosePlateSolve
                        && secondsInStep > Config.Scripts.AutoFocus.AutoClosePlateSolveAfterSeconds))
                    {
                        if (!afPlateSolve.HasExited)
                        {
                            afPlateSolve.Kill();
                            AutoFocusLog("Plate-solve program closed after " + Config.Scripts.AutoFocus.AutoClosePlateSolveAfterSeconds + " s");
                        }
                        afPlateSolve.Dispose();
                        afPlateSolve = null;
                        AutoFocusReadDiameter(afImageIndex);
                        // Image and result files are kept only when SaveAllFiles is set.
                        if (!Config.Scripts.AutoFocus.SaveAllFiles)
                        {
                            File.Delete(afImageFiles[afImageIndex]);
                            File.Delete(AutoFocusResultFile(afImageIndex));
                        }
                        afImageIndex++;
                        // Measures the next image, or fits the results once every image has been
                        // measured.
                        AutoFocusGoToStep(afImageIndex < afPositions.Length ? AutoFocusStep.RunPlateSolve : AutoFocusStep.MoveToFinalPosition);
                    }
                    break;

                case AutoFocusStep.MoveToFinalPosition:
                    AutoFocusFitAndMove();
                    break;

                case AutoFocusStep.CheckIfNeedToRepeat:
                    // Reached only after the focuser has arrived at the fitted best position.
                    Status.Scripts.AutoFocus.LatestResult_Success = true;
                    Status.Scripts.AutoFocus.LatestResult_DateTime = DateTime.Now;
                    Status.Scripts.AutoFocus.LatestResult_PositionMicron = afTargetMicron;
                    Status.Scripts.AutoFocus.LatestResultString = string.Format("AutoFocus done: {0:0} microns, {1:0.0} px, tolerance {2:0} microns",
                        afTargetMicron, Status.Scripts.AutoFocus.LatestResult_DiameterPx, Status.Scripts.AutoFocus.LatestResult_TolerMicrons);
                    AutoFocusLog(Status.Scripts.AutoFocus.LatestResultString);
                    afRepeatsDone++;
                    // For example, with RepeatCount 3 the run goes back to WaitForValidPosition
                    // twice. Each repeat centres its positions on the position just reached and
                    // clears the earlier fit points.
                    AutoFocusGoToStep(afRepeatsDone < Config.Scripts.AutoFocus.RepeatCount ? AutoFocusStep.WaitForValidPosition : AutoFocusStep.AutoFocusFinished);
                    break;

                case AutoFocusStep.AutoFocusFinished:
                    AutoFocusLog("AutoFocus finished");
                    AutoFocusEnd();
                    break;
            }
        }

        /// <summary>
        /// Every step change also restarts the step's timeout clock.
        /// </summary>
        private void AutoFocusGoToStep(AutoFocusStep step)
        {
            afStep = step;
            afStepStarted = DateTime.Now;
        }

        /// <summary>
        /// Records the target and the step to enter afterwards, requests the move, and waits in
        /// WaitForFocuser.
        /// </summary>
        private void AutoFocusMoveFocuser(double micron, AutoFocusStep next)
        {
            afTargetMicron = micron;
            afStepAfterFocuser = next;
            afFocuserMoved = true;
            Request.Focuser.NewTarget_Microns(micron);
            AutoFocusGoToStep(AutoFocusStep.WaitForFocuser);
        }

        private string AutoFocusResultFile(int index)
        {
            // For example, ".../AutoFocus_x_3.fits" becomes ".../AutoFocus_x_3.diameter.txt".
            return Path.ChangeExtension(afImageFiles[index], ".diameter.txt");
        }

        /// <summary>
        /// Adds the image's position and star diameter to the fit; an image without a star or
        /// without a result is left out.
        /// </summary>
        private void AutoFocusReadDiameter(int index)
        {
            string file = AutoFocusResultFile(index);
            var values = new Dictionary<string, string>();
            if (File.Exists(file))
            {
                foreach (string line in File.ReadAllLines(file))
                {
                    // Lines without '=', or starting with it, are skipped. Keys and values are
                    // trimmed, and a repeated key keeps its last value.
                    int equals = line.IndexOf('=');
                    if (equals > 0)
                        values[line.Substring(0, equals).Trim()] = line.Substring(equals + 1).Trim();
                }
            }

            double diameter;
            // An image counts only if stars is present and not "0" and diameter_px parses with
            // invariant culture, so "2.5" is read the same way on every computer.
            if (values.ContainsKey("stars") && values["stars"] != "0" && values.ContainsKey("diameter_px")
                && double.TryParse(values["diameter_px"], NumberStyles.Float, CultureInfo.InvariantCulture, out diameter))
            {
                afFitPositions.Add(afPositions[index]);
                afFitDiameters.Add(diameter);
                AutoFocusLog(string.Format("Image {0}: {1:0} microns, diameter {2:0.00} px", index + 1, afPositions[index], diameter));
            }
            else
            {
                AutoFocusLog(string.Format("Image {0}: no star measured{1}", index + 1,
                    values.ContainsKey("error") ? " (" + values["error"] + ")" : ""));
            }
        }

        /// <summary>
        /// Least-squares parabola d^2 = a x^2 + b x + c over the measured points (x relative to the
        /// start); the best position is its minimum, and the tolerance the distance from it at which
        /// the fitted diameter is 10% larger.
        /// </summary>
        private void AutoFocusFitAndMove()
        {
            // Only images with a usable measurement count, so n can be below the configured step
            // count.
            int n = afFitPositions.Count;
            if (n == 0)
            {
                AutoFocusFail("No stars found in the images", true);
                return;
            }
            if (n < 3)
            {
                AutoFocusFail("Too few points to fit: " + n, true);
                return;
            }

            // The 3 x 4 augmented normal equations of the least-squares fit, with the unknowns a,
            // b and c and the squared diameters on the right-hand side.
            var m = new double[3, 4];
            for (int i = 0; i < n; i++)
            {
                // Taking x relative to the start keeps x squared small next to the absolute
                // positions.
                double x = afFitPositions[i] - afStartMicron;
                double[] row = { x * x, x, 1 };
                for (int r = 0; r < 3; r++)
                {
                    for (int c = 0; c < 3; c++)
                        m[r, c] += row[r] * row[c];
                    m[r, 3] += row[r] * afFitDiameters[i] * afFitDiameters[i];
                }
            }
            // Gauss-Jordan elimination: each pivot column is cleared from the other two rows,
            // which leaves a diagonal system.
            for (int p = 0; p < 3; p++)
            {
                for (int r = 0; r < 3; r++)
                {
                    if (r == p) continue;
                    double f = m[r, p] / m[p, p];
                    for (int c = 0; c < 4; c++)
                        m[r, c] -= f * m[p, c];
                }
            }
            // With the matrix diagonal, each unknown is its right-hand side divided by its
            // diagonal entry.
            double a = m[0, 3] / m[0, 0], b = m[1, 3] / m[1, 1], cc = m[2, 3] / m[2, 2];
            // The vertex of the parabola: xBest = -b / 2a, and its value there is c - b squared /
            // 4a, the smallest squared diameter.
            double xBest = -b / (2 * a);
            double minSquared = cc - b * b / (4 * a);
            double best = afStartMicron + xBest;
            // Rejects a parabola that opens downward, a minimum that is not positive, and a best
            // position outside the imaged positions.
            if (!(a > 0) || minSquared <= 0 || best < afPositions[0] || best > afPositions[afPositions.Length - 1])
            {
                AutoFocusFail("No focus minimum within the measured range", true);
                return;
            }

            Status.Scripts.AutoFocus.LatestResult_DiameterPx = Math.Sqrt(minSquared);
            // The fitted d squared at distance t from the best position is minSquared + a t
            // squared. A diameter 10% larger means d squared = 1.21 minSquared, so t = sqrt(0.21
            // minSquared / a). For example, with minSquared 9 (3 px) and a = 0.0004, t is about
            // 68.7 microns.
            Status.Scripts.AutoFocus.LatestResult_TolerMicrons = Math.Sqrt(0.21 * minSquared / a);
            AutoFocusLog(string.Format("Best focus {0:0} microns, diameter {1:0.00} px", best, Math.Sqrt(minSquared)));
            // The final move goes through WaitForFocuser like the imaging moves, and then on to
            // CheckIfNeedToRepeat.
            AutoFocusMoveFocuser(best, AutoFocusStep.CheckIfNeedToRepeat);
        }

        private void AutoFocusFail(string reason, bool returnToStart)
        {
            // A plate-solve program still running is killed, so it does not go on after the run
            // has ended.
            if (afStep == AutoFocusStep.WaitForPlateSolve && afPlateSolve != null && !afPlateSolve.HasExited)
                afPlateSolve.Kill();
            afStep = AutoFocusStep.AutoFocusFailed;
            // The focuser goes back only when asked to and only if this run moved it.
            if (returnToStart && afFocuserMoved)
                Request.Focuser.NewTarget_Microns(afStartMicron);
            Status.Scripts.AutoFocus.LatestResult_Success = false;
            Status.Scripts.AutoFocus.LatestResultString = "AutoFocus failed: " + reason;
            AutoFocusLog(Status.Scripts.AutoFocus.LatestResultString);
            AutoFocusEnd();
        }

        private void AutoFocusEnd()
        {
            // The camera is released only if this script connected it; a camera that was already
            // connected stays connected.
            if (afCameraConnectedByScript)
                Request.Maxim.Release(true);
            // With the state set to NotActive, the next call of ServiceAutoFocus returns before
            // stepping.
            Status.Scripts.AutoFocus.State = (int)enumAutoFocusState.NotActive;
            Status.Scripts.AutoFocus.StartNextCountdown();
        }

        private static void AutoFocusLog(string text)
        {
            // Each message goes both to the program log, with a prefix, and to the autofocus
            // status log.
            Log.WriteString("AutoFocus, " + text);
            Status.Scripts.AutoFocus.Log(text);
        }
    }
}
