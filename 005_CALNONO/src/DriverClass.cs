/*
 * Holds the heater, Sitech and EFA driver objects and routes connect, disconnect and status
 * queries by numeric ID from enumAddress. Connect and disconnect for EFA and the heater go through
 * Request objects, while Sitech is called directly. ServiceRead and ServiceWrite are meant to be
 * called repeatedly. They throttle heater and EFA reads to 0.3 s using timestamps that start 10000
 * s in the past, so the first call is never skipped.
 */
using System;
using TalviRen;


namespace CALNONO
{
    class DriverClass
    {
        internal DriverDeltaTHeater DeltaTHeater;
        internal DriverSitech Sitech;
        internal DriverEFA EFA;


        internal DriverClass()
        {
            DeltaTHeater = new DriverDeltaTHeater(); // setup DeltaT heaters 
            Sitech = new DriverSitech(); // setup the Sitech driver
            EFA = new DriverEFA(); // setup the EFA driver
        }

        /// <summary>
        /// Unknown IDs return false.
        /// </summary>
        internal bool IsConnected(int theDriverID)
        {
            bool returnValue = false;

            switch (theDriverID)
            {
                case (int)enumAddress.EFA:
                    returnValue = Status.EFADriver.IsConnected;
                    break;
                case (int)enumAddress.Sitech:
                    returnValue = Status.SitechDriver.IsConnected;
                    break;
                case (int)enumAddress.DeltaTHeaterDriver:
                    returnValue = Status.DeltaTHeaterDriver.IsConnected;
                    break;
            }

            return returnValue;
        }

        internal void ConnectDriver(int driverID)
        {
            switch (driverID)
            {
                case (int)enumAddress.EFA:
                    // connect via main thread
                    Request.EFADriver.Connect();
                    break;
                case (int)enumAddress.Sitech:
                    Sitech.Connect();
                    break;
                case (int)enumAddress.DeltaTHeaterDriver:
                    // connect via main thread
                    Request.DeltaTHeaterDriver.Connect();
                    break;
                default:
                    break;
            }
        }

        internal void DisconnectDriver(int driverID)
        {
            switch (driverID)
            {
                case (int)enumAddress.EFA:
                    // Disconnect is requested only when the status reports a connection, so
                    // repeated calls on a disconnected driver do nothing.
                    if (Status.EFADriver.IsConnected)
                        Request.EFADriver.Disconnect();
                    break;
                case (int)enumAddress.DeltaTHeaterDriver:
                    if (Status.DeltaTHeaterDriver.IsConnected)
                        Request.DeltaTHeaterDriver.Disconnect();
                    break;
                case (int)enumAddress.Sitech:
                    if (Status.SitechDriver.IsConnected)
                        Sitech.Disconnect();
                    break;
                default:
                    break;
            }
        }

        DateTime dtLastServiceReadSitech = DateTime.Now.AddSeconds(-10000);
        DateTime dtLastServiceReadDeltaTHeaterDriver = DateTime.Now.AddSeconds(-10000);
        DateTime dtLastServiceReadEFA = DateTime.Now.AddSeconds(-10000);
        internal void ServiceRead()
        {
            // *********************************
            // *** Get Sitech state variables ***
            // *********************************
            if (IsConnected((int)enumAddress.Sitech))
            {
                DateTime dtNow = DateTime.Now;

                Sitech.ServiceRead();
                dtLastServiceReadSitech = dtNow;
            }

            // ********************************
            // *** Get DeltaT state variable ***
            // ********************************
            // get the status from the driver
            // service every 0.3 seconds
            if ((Status.DeltaTHeaterDriver.IsBusyConnecting) || (IsConnected((int)enumAddress.DeltaTHeaterDriver)))
            {
                DateTime dtNow = DateTime.Now;

                if ((dtNow - dtLastServiceReadDeltaTHeaterDriver).TotalSeconds > 0.3)
                {
                    DeltaTHeater.ServiceRead();
                    dtLastServiceReadDeltaTHeaterDriver = dtNow;
                }
            }

            // ********************************
            // *** Get EFA state variable ***
            // ********************************
            // get the status from the driver
            // service every 0.3 seconds
            if ((Status.EFADriver.IsConnected) || (Status.EFADriver.IsBusyConnecting) || (Status.EFADriver.IsBusyDisconnecting))
            {
                DateTime dtNow = DateTime.Now;

                if ((dtNow - dtLastServiceReadEFA).TotalSeconds > 0.3)
                {
                    var result = EFA.ServiceRead();
                    // The timestamp advances only on success, so a failed read is retried on the
                    // next call instead of waiting 0.3 s.
                    if (result == true)
                    {
                        dtLastServiceReadEFA = dtNow;
                    }
                }
            }
        }

        DateTime dtLastServiceWriteSitech = DateTime.Now.AddSeconds(-10000);
        DateTime dtLastServiceWriteDeltaTHeaterDriver = DateTime.Now.AddSeconds(-10000);
        internal void ServiceWrite()
        {
            // *********************************
            // *** Write Sitech commands **
            // *********************************
            if (IsConnected((int)enumAddress.Sitech))
            {
                DateTime dtNow = DateTime.Now;

                // Any elapsed time passes this check, so Sitech is written on every call.
                if ((dtNow - dtLastServiceWriteSitech).TotalSeconds > 0.0)
                {
                    Sitech.ServiceWrite();
                    dtLastServiceWriteSitech = dtNow;
                }
            }

            // ********************************
            // *** Write DeltaT commands ***
            // ********************************
            if ((Status.DeltaTHeaterDriver.IsBusyConnecting) || (IsConnected((int)enumAddress.DeltaTHeaterDriver)))
            {
                DeltaTHeater.ServiceWriteIfNeeded();
            }
        }
    }
}
