/*
 * Decides on each write pass whether one of the two DeltaT heater outputs should be powered, and
 * at what duty, then issues PowerOn or PowerOff requests. The read pass mirrors the driver's
 * output state and duty into Status.Heater, which the write pass then compares against. The write
 * pass checks conditions in priority order: shutdown on disconnect, a configured disabled time
 * window, a forced-off flag, and finally the configured mode (delta-T control, on below an ambient
 * temperature, always on, or off). Per-instance timestamps keep each kind of request from
 * repeating faster than every 2 or 3 seconds.
 */
using TalviRen;
using System;

namespace CALNONO
{
    class DeviceHeaterClass
    {
        internal int ID;
        internal int DriverID;


        /// <summary>
        /// All timestamps start 100 s in the past, so every rate-limited action can fire on the
        /// first pass.
        /// </summary>
        DateTime dtLastControlledHeater = DateTime.Now.AddSeconds(-100);
        DateTime dtLastTurnedHeaterOnManual = DateTime.Now.AddSeconds(-100);
        DateTime dtLastTurnedHeaterOnWhenLessThanAmbient = DateTime.Now.AddSeconds(-100);
        DateTime dtLastturnedHeaterOffForShutdown = DateTime.Now.AddSeconds(-100);
        DateTime dtLastturnedHeaterOff = DateTime.Now.AddSeconds(-100);
        DateTime dtLastIgnoreConfig = DateTime.Now.AddSeconds(-100);
        /// <summary>
        /// These are two-slot arrays indexed by heater index, and an instance only touches its own
        /// slot. The start values of -1 for lastHeaterState and -200 for lastControlTemp match no
        /// real state or setpoint, so the first control pass always logs.
        /// </summary>
        int[] lastHeaterState = new int[2] { -1, -1 };
        double[] lastControlTemp = new double[2] { -200, -200 };
        double[] lastDutyCycle_whenOn = new double[2] { -1, -1 };
        


        internal DeviceHeaterClass(int newDeviceID, int newDriverID)
        {
            ID = newDeviceID;
            DriverID = newDriverID;
        }
        internal void ServiceWriteToDriver()
        {
            if( Status.IsConnectedDevice(ID) )
            {
                // Did we tell it to heat the secondary?
                int  index = ID - (int)enumAddress.Heater0;
                // index is 0 or 1 and selects this heater's slot in the driver and Status arrays.
                // The branches below treat 0 as the primary backplate heater and 1 as the
                // secondary heater.
                String x = "";
                // Shutdown takes precedence over everything else. While the driver disconnects and
                // power-off on exit is configured, PowerOff goes out at most every 2 s and the
                // disconnect ignore flag is raised.
                if (Status.DeltaTHeaterDriver.IsBusyDisconnecting && Config.DeltaTHeaterDriver.PowerOffUponSoftwareExit)
                {
                    if ((DateTime.Now - dtLastturnedHeaterOffForShutdown).TotalSeconds > 2)
                    {
                        dtLastturnedHeaterOffForShutdown = DateTime.Now;
                        Status.DeltaTHeaterDriver.IgnoreConfig_SetHeatersOff_ForDisconnect = true;
                        Request.DeltaTHeaterDriver.PowerOff(index);
                    }
                }
                else if (Config.DeltaTHeaterDriver.DisableHeatersBetweenTimes
                    && IsBetweenTimes(DateTime.Now.TimeOfDay, Config.DeltaTHeaterDriver.DisableHeatersBetweenTimesBegin, Config.DeltaTHeaterDriver.DisableHeatersBetweenTimesEnd))
                {
                    // Inside the disabled window the heater is only switched off. This happens
                    // only when the driver reports its output on, at most every 3 s, and no mode
                    // below runs.
                    if(Status.DeltaTHeaterDriver.OutputIsOn[index])
                        if((DateTime.Now - dtLastIgnoreConfig).TotalSeconds > 3)
                        {
                            dtLastIgnoreConfig = DateTime.Now;
                            Request.DeltaTHeaterDriver.PowerOff(index);
                        }
                }

                // If the device should be turned off
                else if(Status.Heater.IgnoreConfig_SetHeaterOff[index] == true)
                {
                    // The forced-off branch uses the same 3 s timestamp as the disabled window, so
                    // moving between these two branches does not reset the gate.
                    if(Status.DeltaTHeaterDriver.OutputIsOn[index])
                        if((DateTime.Now - dtLastIgnoreConfig).TotalSeconds > 3)
                        {
                            dtLastIgnoreConfig = DateTime.Now;
                            Request.DeltaTHeaterDriver.PowerOff(index);
                        }
                    
                }
               
                // Control according to the configured heater state
                else
                {
                    bool okTemp = true;

                    // Each case ends with break, but the CONTROL case can also return from the
                    // whole method when a needed temperature is missing.
                    switch (Config.Heater.State[index])
                    {
                        // Delta T control
                        case (int)EnumHeater_ConfigStates.CONTROL:
                            // Do not run heater control loop unless temp is present,
                            if (index == 0)
                            {
                                // A reading below -200 means no sensor value. With either
                                // temperature missing, the control loop is skipped and a running
                                // heater is switched off at most every 2 s.
                                if (Status.Temperature.CelciusBackplate < -200 || Status.Temperature.CelciusAmbient < -200)
                                {
                                    okTemp = false;

                                    // Shut off heater if on.
                                    if (Status.Heater.PowerIsOn[index] && (DateTime.Now - dtLastturnedHeaterOff).TotalSeconds > 2)
                                    {
                                        dtLastturnedHeaterOff = DateTime.Now;
                                        dtLastControlledHeater = DateTime.Now;
                                        Request.DeltaTHeaterDriver.PowerOff(index);
                                    }
                                }
                            }
                            else if (index == 1)
                            {
                                if (Status.Temperature.CelciusSecondary < -200 || Status.Temperature.CelciusAmbient < -200)
                                {
                                    okTemp = false;

                                    if (Status.Heater.PowerIsOn[index] && (DateTime.Now - dtLastturnedHeaterOff).TotalSeconds > 2)
                                    {
                                        dtLastturnedHeaterOff = DateTime.Now;
                                        dtLastControlledHeater = DateTime.Now;
                                        Request.DeltaTHeaterDriver.PowerOff(index);
                                    }
                                }
                            }

                            // This returns from the whole method, not just the switch.
                            if ( ! okTemp)
                                return;

                            // controlTemp is the wanted temperature rise above ambient. The
                            // primary heater swaps in the high-power setpoint inside the
                            // configured daily window.
                            double controlTemp;
                            
                            // Check for the plate turn-on switch
                            if(index == 0 && Config.DeltaTHeaterDriver.HighPowerBasedOnTimes 
                                && IsBetweenTimes(DateTime.Now.TimeOfDay, Config.DeltaTHeaterDriver.HighPowerBegin, Config.DeltaTHeaterDriver.HighPowerEnd) )
                            {
                                controlTemp = Config.Heater.ControlDeltaT_Celcius_HighPower;
                            }
                            else
                            {
                                controlTemp = Config.Heater.ControlDeltaT_Celcius[index];
                            }


                            // The loop acts when the setpoint has changed or more than 3 s have
                            // passed, so a new setpoint takes effect on the very next pass.
                            if (lastControlTemp[index] != controlTemp || (DateTime.Now - dtLastControlledHeater).TotalSeconds > 3)
                            {
                                // Logs only on entering CONTROL from another mode or on a setpoint
                                // change, not on every 3 s tick.
                                if (lastHeaterState[index] != (int)EnumHeater_ConfigStates.CONTROL || lastControlTemp[index] != controlTemp)
                                {
                                    x = "Primary Heater Control Temperature (Backplate - Ambient) = ";
                                    if (index == 1)
                                        x = "Secondary Heater Control Temperature (Secondary - Ambient) = ";
                                    x += controlTemp.ToString("0.0") + " C";

                                    Log.WriteString(x);
                                }

                                lastControlTemp[index] = controlTemp;

                                dtLastControlledHeater = DateTime.Now;
                                lastHeaterState[index] = (int)EnumHeater_ConfigStates.CONTROL;

                                // deltaT is the measured rise above ambient: backplate minus
                                // ambient for the primary heater, and secondary minus ambient for
                                // the secondary heater.
                                double deltaT;
                                if (index == 0)
                                {
                                    deltaT = Status.Temperature.CelciusBackplate - Status.Temperature.CelciusAmbient;
                                }
                                else
                                {
                                    deltaT = Status.Temperature.CelciusSecondary - Status.Temperature.CelciusAmbient;
                                }

                                // Note note: This is control by error, not control by slope!
                                double duty = -200 * (deltaT - controlTemp);
                                // The duty is proportional at 200 % per degree of shortfall.
                                // Example with a setpoint of 1.0 °C: deltaT 0.8 gives -200 * (0.8
                                // - 1.0) = 40 %; deltaT 0.4 gives 120, clipped to 100; deltaT at
                                // or above 1.0 gives zero or less, which turns the heater off.
                                if (duty > 0)
                                {
                                    if (duty > 100)
                                        duty = 100;
                                    // Make sure it is on
                                    if ((!Status.DeltaTHeaterDriver.OutputIsOn[index]) || Status.Heater.DutyCyclePercent[index] != duty)
                                    {
                                        // PowerOn is sent only when the output is off or the
                                        // reported duty differs from the computed one by exact
                                        // comparison. A steady duty therefore sends nothing.
                                        Request.DeltaTHeaterDriver.PowerOn(index, duty);
                                    }
                                }
                                else
                                {
                                    // Off is requested only when both the driver output and the
                                    // mirrored Status flag say on.
                                    if (Status.DeltaTHeaterDriver.OutputIsOn[index])
                                        if (Status.Heater.PowerIsOn[index])
                                            Request.DeltaTHeaterDriver.PowerOff(index);
                                }
                            }
                            break;

                        // On when ambient is less than the configured temperature
                        case (int)EnumHeater_ConfigStates.ON_WHEN:
                            // Make sure it is on
                            if ((DateTime.Now - dtLastTurnedHeaterOnWhenLessThanAmbient).TotalSeconds > 2)
                            {
                                // ON_WHEN runs its check at most every 2 s. A missing ambient
                                // reading (-200 or below) switches a running heater off.
                                if (Status.Temperature.CelciusAmbient > -200)
                                {
                                    // When nothing is sent, the timestamp is not touched, so the
                                    // check runs again on the next pass rather than after 2 s.
                                    if (Status.Temperature.CelciusAmbient < Config.Heater.WhenAmbientLessThan_Celcius[index])
                                    {
                                        // PowerOn is re-sent only when the heater is off or its
                                        // reported duty differs from the configured percent. Only
                                        // then does it log and restart the 2 s gate.
                                        if ( ! Status.Heater.PowerIsOn[index] || Status.Heater.DutyCyclePercent[index] != Config.Heater.PowerPercent_WhenAmbientLessThan[index])
                                        {
                                            dtLastTurnedHeaterOnWhenLessThanAmbient = DateTime.Now;
                                            lastHeaterState[index] = (int)EnumHeater_ConfigStates.ON_WHEN;
                                            lastDutyCycle_whenOn[index] = Config.Heater.PowerPercent_WhenAmbientLessThan[index];

                                            x = "Primary Heater, ON ";
                                            if (index == 1)
                                                x = "Secondary Heater, ON ";
                                            x += Config.Heater.PowerPercent_WhenAmbientLessThan[index].ToString("0") + " %";
                                               
                                            Log.WriteString(x);

                                            Request.DeltaTHeaterDriver.PowerOn(index, lastDutyCycle_whenOn[index]);
                                        }
                                    }
                                    else
                                    {
                                        if (Status.Heater.PowerIsOn[index])
                                        {
                                            dtLastTurnedHeaterOnWhenLessThanAmbient = DateTime.Now;
                                            lastHeaterState[index] = (int)EnumHeater_ConfigStates.ON_WHEN;
                                            lastDutyCycle_whenOn[index] = Config.Heater.PowerPercent_WhenAmbientLessThan[index];

                                            x = "Primary Heater, OFF ";
                                            if (index == 1)
                                                x = "Secondary Heater, OFF ";

                                            Log.WriteString(x);

                                            Request.DeltaTHeaterDriver.PowerOff(index);
                                        }
                                    }
                                }
                                else
                                if (Status.Heater.PowerIsOn[index])
                                    Request.DeltaTHeaterDriver.PowerOff(index);
                            }


                            break;

                        // Manual on
                        case (int)EnumHeater_ConfigStates.ALWAYS_ON:
                            // Always-on re-sends PowerOn with the configured percent every 2 s,
                            // whether or not the heater is already on. It logs only when the
                            // mirrored status says off.
                            if ((DateTime.Now - dtLastTurnedHeaterOnManual).TotalSeconds > 2)
                            {
                                lastHeaterState[index] = (int)EnumHeater_ConfigStates.ALWAYS_ON;
                                lastDutyCycle_whenOn[index] = Config.Heater.PowerPercent_WhenOn[index];

                                dtLastTurnedHeaterOnManual = DateTime.Now;
                                Request.DeltaTHeaterDriver.PowerOn(index, lastDutyCycle_whenOn[index]);

                                if(! Status.Heater.PowerIsOn[index])
                                {
                                    x = "Primary Heater, ON ";
                                    if (index == 1)
                                        x = "Secondary Heater, ON ";
                                    x += Config.Heater.PowerPercent_WhenOn[index].ToString("0") + " %";

                                    Log.WriteString(x);
                                }
                            }
                            break;
                        default:
                            // turn it off. 
                            if (Status.Heater.PowerIsOn[index] && (DateTime.Now - dtLastturnedHeaterOff).TotalSeconds > 2)
                            {
                                // Any other configured state counts as off: a running heater gets
                                // PowerOff at most every 2 s. lastHeaterState becomes OFF, so a
                                // later switch to CONTROL logs its setpoint.
                                dtLastturnedHeaterOff = DateTime.Now;
                                lastHeaterState[index] = (int)EnumHeater_ConfigStates.OFF;

                                x = "Primary Heater, OFF";
                                if (index == 1)
                                    x = "Secondary Heater, OFF";

                                Log.WriteString(x);

                                Request.DeltaTHeaterDriver.PowerOff(index);
                            }
                            break;
                        
                    }
                }

            }
        }
        internal void ServiceGetStatusFromDriver()
        {
            if( Status.IsConnectedDevice(ID) )
            {
                // Copies the driver's output flag and duty into Status.Heater, which the write
                // pass compares against. Nothing is copied while the heater is not connected, so
                // the last values remain.
                int index = ID - (int)enumAddress.Heater0;

                // Get status
                Status.Heater.PowerIsOn[index] = Status.DeltaTHeaterDriver.OutputIsOn[index];
                Status.Heater.DutyCyclePercent[index] = Status.DeltaTHeaterDriver.DutyCyclePercent[index];



            }
        }
        /// <summary>
        /// When minTime is before maxTime, the window includes both ends; for example, 08:00 to
        /// 17:00 contains 12:00. Otherwise the window is read as crossing midnight, so 22:00 to
        /// 06:00 contains 23:00 and 05:00 but not 12:00. Equal bounds take the midnight branch,
        /// where every time matches.
        /// </summary>
        private bool IsBetweenTimes(TimeSpan timeToExamine, TimeSpan minTime, TimeSpan maxTime)
        {
            if (minTime < maxTime)
            {
                return timeToExamine >= minTime && timeToExamine <= maxTime;
            }
            else
            {
                // crosses midnight
                return timeToExamine >= minTime || timeToExamine <= maxTime;
            }
        }
    }
}
