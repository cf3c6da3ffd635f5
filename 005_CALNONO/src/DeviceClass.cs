/*
 * Owns one controller object per accessory (focuser, rotator, two heaters, fans, temperature) and
 * drives them from Service. Each Service call reads driver status into the shared Status holder,
 * refreshes the status string, examines requests, and then writes pending commands back to the
 * drivers. The devices share no fields with each other; they exchange data only through the static
 * Status, Request and Config holders. The read step therefore has to run before the write step, so
 * that heater and fan decisions see fresh readings.
 */
using System;
using TalviRen;
using System.Windows.Forms;

namespace CALNONO
{
    class DeviceClass
    {
        internal DeviceFocuserClass Focuser;
        internal DeviceRotatorClass Rotator;
        internal DeviceHeaterClass Heater0;
        internal DeviceHeaterClass Heater1;
        internal DeviceFansClass Fans;
        internal DeviceTemperatureClass Temperature;

        DateTime dtServiceLastServiced_Read = System.DateTime.Now;
        /// <summary>
        /// Starts 1000 s in the past, so the first read pass already refreshes the plot arrays.
        /// </summary>
        DateTime dtLastUpdatePlotArrays = System.DateTime.Now.AddSeconds(-1000);


        internal DeviceClass()
        {
            // Each device gets two addresses: its own, which is used for connection checks, and
            // the address of the driver it is reached through. The focuser, rotator and fans go
            // through the EFA driver; both heaters go through the DeltaT heater driver.
            Focuser = new DeviceFocuserClass((int)enumAddress.Focuser, (int)enumAddress.EFA);
            Rotator = new DeviceRotatorClass((int)enumAddress.Rotator, (int)enumAddress.EFA);
            Heater0 = new DeviceHeaterClass((int)enumAddress.Heater0, (int)enumAddress.DeltaTHeaterDriver);
            Heater1 = new DeviceHeaterClass((int)enumAddress.Heater1, (int)enumAddress.DeltaTHeaterDriver);
            Fans = new DeviceFansClass((int)enumAddress.Fans, (int)enumAddress.EFA);
            Temperature = new DeviceTemperatureClass();

            Status.Temperature.Initialize();
        }
        
        
        internal void Service()
        {

            ServiceGetStatusFromDriver();
            Status.Service_UpdateStatusStringAndColor();
            ServiceExamineRequestsAndPassRequestsToDriver();
            ServiceWriteToDriver();
        }
        private void ServiceExamineRequestsAndPassRequestsToDriver()
        {
            if (Status.IsConnectedDevice((int)enumAddress.Mount))
            {

            }

        }
        
        void ServiceGetStatusFromDriver()
        {
            // Temperature is read whatever the connection state, and its own one-second gate
            // limits the work. The heater and fan decisions later read its averages.
            Temperature.ServiceGetStatusFromDriver();

            if (Status.IsConnectedDevice((int)enumAddress.Mount))
            {

            }
            if (Status.IsConnectedDevice((int)enumAddress.Focuser))
            {
                Focuser.ServiceGetStatusFromDriver();
            }
            if (Status.IsConnectedDevice((int)enumAddress.Rotator))
            {
                Rotator.ServiceGetStatusFromDriver();
            }
            if (Status.IsConnectedDevice((int)enumAddress.Fans))
            {
                Fans.ServiceGetStatusFromDriver();
            }
            if (Status.IsConnectedDevice((int)enumAddress.Heater0))
            {
                Heater0.ServiceGetStatusFromDriver();
            }
            if (Status.IsConnectedDevice((int)enumAddress.Heater1))
            {
                Heater1.ServiceGetStatusFromDriver();
            }

            // The plot arrays update at most once every 5 s, however often Service runs.
            TimeSpan tsx = (System.DateTime.Now - dtLastUpdatePlotArrays);
            if (tsx.TotalSeconds > 5)
            {
                Status.Temperature.UpdatePlotArrays();
                dtLastUpdatePlotArrays = System.DateTime.Now;
            }
          

            dtServiceLastServiced_Read = System.DateTime.Now;

            
        }

        internal void ServiceWriteToDriver()
        {
            // Heaters are written first, and each device decides inside its own method whether
            // anything needs sending.
            Heater0.ServiceWriteToDriver();
            Heater1.ServiceWriteToDriver();
            Focuser.ServiceWriteToDriver();
            Rotator.ServiceWriteToDriver();
            Fans.ServiceWriteToDriver();
        }
    }
}
