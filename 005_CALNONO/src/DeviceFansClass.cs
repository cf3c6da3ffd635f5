using System;
using TalviRen;

namespace CALNONO
{
    class DeviceFansClass
    {
        internal int ID;
        internal int DriverID;

        DateTime dtLastRequested = DateTime.Now.AddSeconds(-10000);

        internal DeviceFansClass(int newDeviceID, int newDriverID)
        {
            ID = newDeviceID;
            DriverID = newDriverID;
        }

        /// <summary>
        /// While connected, the fans are switched each pass, at most every 2 s, when they are not
        /// as the configured state (or the server's off) wants them. Each request flag is cleared
        /// after one send, so a command goes to the driver once. If both flags are set in one
        /// cycle, off is sent last.
        /// </summary>
        internal void ServiceWriteToDriver()
        {
            bool? wantOn = WantFansOn();
            if (Status.IsConnectedDevice(ID) && wantOn.HasValue && wantOn.Value != Status.Fans.IsOn
                && (DateTime.Now - dtLastRequested).TotalSeconds > 2)
            {
                dtLastRequested = DateTime.Now;
                if (wantOn.Value)
                    Request.Fans.On();
                else
                    Request.Fans.Off();
            }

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

        /// <summary>
        /// Null leaves the fans as they are: inside the dead zone below a threshold. A temperature
        /// that has no reading (below -200) wants them off.
        /// </summary>
        static bool? WantFansOn()
        {
            if (Status.Fans.IgnoreConfig_SetFansOff || Status.Fans.IgnoreConfig_SetFansOff_ForDisconnect)
                return false;

            double primary = Status.Temperature.CelciusPrimary;
            double ambient = Status.Temperature.CelciusAmbient;
            switch ((enumFansState)Config.Fans.State)
            {
                case enumFansState.On:
                    return true;
                case enumFansState.PrimaryAbove:
                    return primary > -200 ? Above(primary, Config.Fans.PrimaryTemperatureAboveCelcius) : false;
                case enumFansState.PrimaryMinusAmbient:
                    return primary > -200 && ambient > -200 ? Above(primary - ambient, Config.Fans.PrimaryMinusAmbientTemperatureAboveCelcius) : false;
                default:
                    return false;
            }
        }

        static bool? Above(double value, double threshold)
        {
            if (value > threshold)
                return true;
            if (value < threshold - Config.Fans.DeadZoneCelcius)
                return false;
            return null;
        }
    }
}
