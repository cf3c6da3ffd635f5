using TalviRen;

namespace CALNONO
{
    class DeviceFansClass
    {
        internal int ID;
        internal int DriverID;


        internal DeviceFansClass(int newDeviceID, int newDriverID)
        {
            ID = newDeviceID;
            DriverID = newDriverID;
        }
        /// <summary>
        /// Each request flag is cleared after one send, so a command goes to the driver once. If
        /// both flags are set in one cycle, off is sent last.
        /// </summary>
        internal void ServiceWriteToDriver()
        {
 
            if (Request.Fans.NewOnRequested_Flag)
            {
                Request.EFADriver.FansOn();
                Request.Fans.NewOnRequested_Flag = false;
            }
            if (Request.Fans.NewOffRequested_Flag)
            {
                Request.EFADriver.FansOff();
                Request.Fans.NewOffRequested_Flag = false;
            }
        }
        internal void ServiceGetStatusFromDriver()
        {
            Status.Fans.IsOn = Status.EFADriver.FansAreOn;
        }
    }
}
