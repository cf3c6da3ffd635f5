/*
 * Runs a MaxIm DL camera from a polling loop that calls ServiceWrite and ServiceRead. ServiceWrite
 * takes requests from Request.Maxim: connect, then release, then either save or expose. It reports
 * results through Status.Maxim. ServiceRead polls for a finished exposure and puts the camera back
 * to full frame. The two methods share a throttle: each completed ServiceRead restarts a
 * stopwatch, ServiceWrite does nothing for 500 ms after that, and only a ServiceWrite that gets
 * past this check lets the next ServiceRead run. Each camera step is appended to a separate trace
 * file by MaximLog, and short status lines go to Log.
 */
using System.Diagnostics;
using System.Threading;

namespace CALNONO
{
    internal class MaximCam
    {
        /// <summary>
        /// Null until a connect request creates it. It is set back to null by a release or by a
        /// failure in ServiceWrite's operating block, and the next connect then builds a fresh
        /// instance.
        /// </summary>
        private MaxIm.CCDCamera Camera;
        /// <summary>
        /// Stays null until the first ServiceRead gets past its guards. While it is null,
        /// ServiceWrite is never throttled.
        /// </summary>
        private Stopwatch _timeSinceLastUpdate = null;
        /// <summary>
        /// Set by ServiceWrite and cleared at the end of ServiceRead, so at most one camera poll
        /// runs per ServiceWrite that passed the 500 ms check.
        /// </summary>
        private bool _allowServiceRead = false;

        /// <summary>
        /// Does nothing unless ServiceWrite has armed it and Status.Maxim says connected. It only
        /// talks to the camera while an exposure is awaited.
        /// </summary>
        internal void ServiceRead()
        {
            if (!_allowServiceRead)
                return;

            // This early return leaves _allowServiceRead set and does not restart the stopwatch,
            // so the throttle keeps timing from the last completed read.
            if (!Status.Maxim.IsConnected)
            {
                return;
            }

            try
            {
                if (Status.Maxim.IsWaitingOnImage)
                {
                    MaximLog("Get ImageReady");
                    bool imageReady = Camera.ImageReady;
                    MaximLog("  ImageReady = " + imageReady);

                    Status.Maxim.ImageReady = imageReady;

                    // Once an image is ready, the camera goes back to full frame: binning 1,
                    // offsets 0 and NumX/NumY set to the sensor size.
                    if (imageReady)
                    {
                        MaximLog("Set BinX = 1");
                        Camera.BinX = 1;
                        MaximLog("Set BinY = 1");
                        Camera.BinY = 1;
                        MaximLog("Set StartX = 0");
                        Camera.StartX = 0;
                        MaximLog("Set StartY = 0");
                        Camera.StartY = 0;

                        short xSize = Camera.CameraXSize;
                        MaximLog("Set NumX = " + xSize);
                        Camera.NumX = xSize;

                        short ySize = Camera.CameraYSize;
                        MaximLog("Set NumY = " + ySize);
                        Camera.NumY = ySize;

                        Status.Maxim.IsWaitingOnImage = false;
                    }
                }
            }
            catch (System.Exception e)
            {
                // Marks the link as down but keeps the Camera reference. A later connect request
                // reuses that instance, because a new one is only created when Camera is null.
                MaximLog("EXCEPTION: " + e.ToString());

                Log.WriteString("Maxim DL error: " + e.Message);
                Status.Maxim.IsConnected = false;
            }

            // only update every .5 seconds
            _allowServiceRead = false;
            // Restarting here is what makes ServiceWrite skip every call for the next 500 ms after
            // a completed poll.
            _timeSinceLastUpdate = Stopwatch.StartNew();
        }

        /// <summary>
        /// Each pass handles a pending connect first, then a pending release, then at most one of
        /// save or expose. Because release runs before the IsConnected check, a connect and a
        /// release flagged together connect and then disconnect in the same pass.
        /// </summary>
        internal void ServiceWrite()
        {
            // if the function is called more often than 500ms, quit to avoid freezing the app
            if (_timeSinceLastUpdate != null && _timeSinceLastUpdate.ElapsedMilliseconds < 500)
            {
                return;
            }
            // enable the next ServiceRead() (can't enable in ServiceRead() since ServiceRead() is entering multiple
            // times and executing more than once before the 500 millisecond _timeSinceLastUpdate is restarted)
            _allowServiceRead = true;

            // see if we need to connect
            if (Request.Maxim.FlagConnect)
            {
                // clear
                Request.Maxim.FlagConnect = false;

                // try to connect
                try
                {
                    Log.WriteString("Maxim, Try to connect");

                    if (Camera == null)
                    {
                        MaximLog("Creating new instance of MaxIm.CCDCamera");
                        Camera = CreateMaximCamera();
                    }

                    bool isLinkEnabled;
                    // If enabling the link on the existing instance throws, a new instance is
                    // created and tried once more. A second failure falls through to the outer
                    // catch, which reports that the connect failed.
                    try
                    {
                        MaximLog("Set Camera.LinkEnabled = true");
                        Camera.LinkEnabled = true;
                    }
                    catch (System.Exception e)
                    {
                        MaximLog("EXCEPTION: " + e);

                        MaximLog("Trying to create new instance of MaxIm.CCDCamera");

                        Camera = CreateMaximCamera();

                        MaximLog("Set Camera.LinkEnabled = true");
                        Camera.LinkEnabled = true;
                    }

                    MaximLog("Get LinkEnabled");
                    isLinkEnabled = Camera.LinkEnabled;
                    MaximLog("  LinkEnabled = " + isLinkEnabled);

                    if (isLinkEnabled)
                    {
                        Log.WriteString("Maxim, Connected");

                        // if it works, read the readoutmodes
                        MaximLog("Get ReadoutModes");
                        try
                        {
                            // If the returned value is not an object array, the cast throws and is
                            // caught below. Status.Maxim.ReadoutModes then keeps whatever it held
                            // before.
                            Status.Maxim.ReadoutModes = (object[])Camera.ReadoutModes;
                            if (Status.Maxim.ReadoutModes.Length == 0)
                            {
                                MaximLog("No alternate ReadoutModes available");
                                // -1 means there is no readout mode to restore; the release step
                                // checks for it before setting ReadoutMode.
                                Status.Maxim.OriginalReadoutMode = -1;
                            }
                            else
                            {
                                foreach (var readoutMode in Status.Maxim.ReadoutModes)
                                {
                                    MaximLog("  " + readoutMode);
                                }

                                MaximLog("Get ReadoutMode");
                                try
                                {
                                    Status.Maxim.OriginalReadoutMode = Camera.ReadoutMode;
                                    MaximLog("  ReadoutMode = " + Status.Maxim.OriginalReadoutMode);
                                }
                                catch (System.Exception e)
                                {
                                    MaximLog("Error getting ReadoutMode: " + e);
                                    Status.Maxim.OriginalReadoutMode = -1;
                                }
                            }
                        }
                        catch (System.Exception e)
                        {
                            MaximLog("Error getting ReadoutModes: " + e);
                            Status.Maxim.OriginalReadoutMode = -1;
                        }

                        // success
                        Status.Maxim.IsConnected = true;
                        Status.Maxim.TryingToConnect = false;
                        Status.Maxim.IsWaitingOnImage = false;
                    }
                    else
                    {
                        MaximLog("Cannot connect to Maxim");

                        // fail
                        Log.WriteString("Maxim, Cannot Connect");
                        Status.Maxim.TryingToConnect = false;
                    }
                }
                catch (System.Exception e)
                {
                    MaximLog("EXCEPTION connecting to Maxim: " + e);

                    // fail
                    Log.WriteString("Maxim, Cannot Connect: " + e.Message);
                    Status.Maxim.TryingToConnect = false;
                    Request.Maxim.SetAllRequestToFalse();
                }
            }
            // see if we need to release
            if (Request.Maxim.FlagRelease)
            {
                // clear
                Request.Maxim.FlagRelease = false;

                // release the parent object
                if (Camera != null)
                {
                    // if requested, abort any exposure, then set back to original image settings
                    if (Request.Maxim.FlagAbortExposureBeforeRelease)
                    {
                        MaximLog("Will attempt to abort exposure if needed");
                        try
                        {
                            // The camera status is read only for the trace log. Whether to abort
                            // depends solely on IsWaitingOnImage.
                            var cameraStatus = Camera.CameraStatus;
                            MaximLog("Camera status: " + cameraStatus);
                            if (Status.Maxim.IsWaitingOnImage)
                            {
                                MaximLog("Aborting exposure");
                                Camera.AbortExposure();
                            }
                            else
                            {
                                MaximLog("Not aborting exposure");
                            }
                        }
                        catch (System.Exception e)
                        {
                            MaximLog("Error aborting exposure: " + e);
                        }
                    }

                    // Restores the readout mode captured at connect time, undoing any per-image
                    // mode set in the expose step.
                    if (Status.Maxim.OriginalReadoutMode != -1)
                    {
                        MaximLog("Set ReadoutMode = " + Status.Maxim.OriginalReadoutMode);
                        try
                        {
                            Camera.ReadoutMode = Status.Maxim.OriginalReadoutMode;
                        }
                        catch (System.Exception e)
                        {
                            MaximLog("Error setting ReadoutMode: " + e);
                        }
                    }

                    MaximLog("Releasing reference to Maxim");

                    Camera = null;
                    // Forces a collection so the dropped camera object can be reclaimed at once
                    // rather than at some later collection.
                    System.GC.Collect();
                }

                // set values
                Status.Maxim.IsConnected = false;
                // These flags are reset even when Camera was already null, so a release request
                // always leaves the status disconnected.
                Status.Maxim.TryingToConnect = false;
                Status.Maxim.IsWaitingOnImage = false;
            }

            // other functions can be executed only if not disconnecting and we are connected
            if (Status.Maxim.IsConnected)
            {
                // do an expose, if there's a request
                try
                {
                    // Saving takes precedence over a new exposure, and only one of the two runs
                    // per pass. ImageReady comes from ServiceRead, so a save waits until a poll
                    // has seen the finished image.
                    if (Request.Maxim.FlagSave && Status.Maxim.ImageReady)
                    {
                        MaximLog("SaveImage(" + Request.Maxim.FlagSaveFileString + ")");

                        // save the image
                        Camera.SaveImage(Request.Maxim.FlagSaveFileString);

                        MaximLog("Image saved");

                        // clear the flag
                        Request.Maxim.FlagSave = false;
                        Status.Maxim.ImageSaved = true;
                    }
                    else if (Request.Maxim.FlagImage)
                    {
                        // The per-image readout mode is applied only if it is a valid index into
                        // the modes read at connect; otherwise the camera keeps its current mode.
                        // Example: with three modes, a request of 3 or -1 is ignored.
                        MaximLog("Requested ReadoutMode: " + Request.Maxim.FlagImageReadoutMode);

                        // Set image-specific readoutmode, if possible
                        if (Request.Maxim.FlagImageReadoutMode >= 0 && Status.Maxim.ReadoutModes != null &&
                            Request.Maxim.FlagImageReadoutMode < Status.Maxim.ReadoutModes.Length)
                        {
                            try
                            {
                                MaximLog("Set ReadoutMode = " + Request.Maxim.FlagImageReadoutMode);
                                Camera.ReadoutMode = Request.Maxim.FlagImageReadoutMode;
                            }
                            catch (System.Exception e)
                            {
                                MaximLog("Error setting ReadoutMode: " + e);
                            }
                        }

                        MaximLog("Set BinX = " + Request.Maxim.FlagImageBinning);
                        Camera.BinX = (short)Request.Maxim.FlagImageBinning;

                        MaximLog("Set BinY = " + Request.Maxim.FlagImageBinning);
                        Camera.BinY = (short)Request.Maxim.FlagImageBinning;

                        // Each request value is multiplied by the sensor size and divided by the
                        // binning read back from the camera. Example: with CameraXSize 4096 and
                        // BinX 2, a FlagImageWidth of 0.5 gives 0.5*4096/2 = 1024 binned columns.
                        short startX = (short)(Request.Maxim.FlagImageStartX * Camera.CameraXSize / Camera.BinX);
                        short startY = (short)(Request.Maxim.FlagImageStartY * Camera.CameraYSize / Camera.BinY);
                        short width = (short)(Request.Maxim.FlagImageWidth * Camera.CameraXSize / Camera.BinX);
                        short height = (short)(Request.Maxim.FlagImageHeight * Camera.CameraYSize / Camera.BinY);

                        MaximLog("Set StartX = " + startX);
                        Camera.StartX = startX;

                        MaximLog("Set StartY = " + startY);
                        Camera.StartY = startY;

                        MaximLog("Set NumX = " + width);
                        Camera.NumX = width;

                        MaximLog("Set NumY = " + height);
                        Camera.NumY = height;

                        // The request counts filters from one and the camera from zero, so a
                        // request of 3 sets Filter 2. A value of 0 or less leaves the current
                        // filter in place.
                        if (Request.Maxim.FlagImageFilterStartingAtOne > 0)
                        {
                            short filter = (short)(Request.Maxim.FlagImageFilterStartingAtOne - 1);
                            MaximLog("Set Filter = " + filter);
                            Camera.Filter = filter;
                        }

                        MaximLog("Expose(" + Request.Maxim.FlagImageExposure + ")");

                        // The flag is cleared, and the image awaited, only if Expose accepts the
                        // exposure; otherwise the request stays set and is tried again on the next
                        // pass.
                        if (Camera.Expose(Request.Maxim.FlagImageExposure, 1, -1))
                        {
                            Request.Maxim.FlagImage = false;
                            Log.WriteString("Maxim, Taking " + Request.Maxim.FlagImageExposure + " second exposure");
                            // Clearing ImageReady stops the save branch from saving the previous
                            // frame before ServiceRead reports the new one.
                            Status.Maxim.ImageReady = false;
                            Status.Maxim.IsWaitingOnImage = true;
                        }

                    }
                }
                catch (System.Exception e)
                {
                    // Unlike a failure in ServiceRead, this path also drops all requests and the
                    // camera reference, so operation resumes only after a new connect request.
                    MaximLog("EXCEPTION while operating Maxim: " + e);

                    Log.WriteString("Maxim DL Error: " + e.Message);

                    Status.Maxim.IsConnected = false;
                    Request.Maxim.SetAllRequestToFalse();

                    Camera = null;
                }
            }
        }

        /// <summary>
        /// Builds a camera instance with automatic shutdown disabled. It also sets LockApp on a
        /// separately created Application object before returning the camera.
        /// </summary>
        private MaxIm.CCDCamera CreateMaximCamera()
        {
            var camera = new MaxIm.CCDCamera();

            MaximLog("Set DisableAutoShutdown = true");
            camera.DisableAutoShutdown = true;

            MaximLog("Set LockApp = true");
            var app = new MaxIm.Application();
            app.LockApp = true;

            return camera;
        }

        /// <summary>
        /// Formats the text only when arguments are given, so braces in text passed without
        /// arguments are written as they stand. Each call appends one line, stamped with local time
        /// to the millisecond and the managed thread id, to CALNONO_MaximDL.txt under
        /// DocumentsCalnonoLogs. Write errors are swallowed so that tracing can never interrupt
        /// camera control.
        /// </summary>
        private static void MaximLog(string text, params object[] args)
        {
            if (args.Length != 0)
            {
                text = string.Format(text, args);
            }

            var now = System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff");
            var threadId = System.Threading.Thread.CurrentThread.ManagedThreadId;

            text = now + " (thread=" + threadId + "): " + text + System.Environment.NewLine;
            try
            {
                var path = System.IO.Path.Combine(FileUtilities.DocumentsCalnonoLogs, "CALNONO_MaximDL.txt");
                System.IO.File.AppendAllText(path, text);
            }
            catch { /* do nothing */ }
        }
    }
}
