/*
 * Keeps a rolling history for six temperature channels, three from the EFA driver and three from
 * the DeltaT heater driver. It publishes time-averaged, offset-corrected values in
 * Status.Temperature.AllSensors. At most once per second, a read pass advances one shared slot
 * index in a 120-slot ring and stores each channel's offset reading there. It then stamps the slot
 * with the pass time and averages backward from that slot while samples stay valid and inside the
 * configured averaging window.
 */
using TalviRen;
using System;
using System.Windows.Forms;

namespace CALNONO
{
    class DeviceTemperatureClass
    {
        DateTime    dtLastGetService = System.DateTime.Now.AddSeconds(-10000);


        internal DeviceTemperatureClass()
        {
            // Every slot is filled with -273 to mean no value. That is below the -200 validity
            // test in the averaging loop, so an empty history averages nothing.
            for(int ch = 0; ch< 6; ch++)
                for (int j = 0; j < 120; j++)
                {
                    Status.Temperature.AllSensors.Temperature_Celcius_PlusOffset_Matrix[ch, j] = -273;
                }
        }

        internal void ServiceGetStatusFromDriver()
        {
            DateTime dtNow = System.DateTime.Now;

            TimeSpan tsServiceRead = (dtNow - dtLastGetService);
            // Calls less than 1 s apart return early, so each ring slot covers about one second.
            if (tsServiceRead.TotalSeconds < 1)
            {

                return;// do this only every second.
            }

            dtLastGetService = dtNow;

            double[] sensorCelsius= new  double[6];
            sensorCelsius[0] = Status.EFADriver.CelsiusArray[0];
            sensorCelsius[1] = Status.EFADriver.CelsiusArray[1];
            sensorCelsius[2] = Status.EFADriver.CelsiusArray[2];
            sensorCelsius[3] = Status.DeltaTHeaterDriver.CelciusArray[0];
            sensorCelsius[4] = Status.DeltaTHeaterDriver.CelciusArray[1];
            sensorCelsius[5] = Status.DeltaTHeaterDriver.CelciusArray[2];

            DateTime[] sensorTime = new DateTime[6];
            sensorTime[0] = Status.EFADriver.DateTimeArray[0];
            sensorTime[1] = Status.EFADriver.DateTimeArray[1];
            sensorTime[2] = Status.EFADriver.DateTimeArray[2];
            sensorTime[3] = Status.DeltaTHeaterDriver.DateTimeArray[0];
            sensorTime[4] = Status.DeltaTHeaterDriver.DateTimeArray[1];
            sensorTime[5] = Status.DeltaTHeaterDriver.DateTimeArray[2];

            Status.Temperature.AllSensors.index++;


            // The index wraps at the matrix's second dimension of 120 slots, so history older than
            // about 120 passes is overwritten.
            if (Status.Temperature.AllSensors.index >= Status.Temperature.AllSensors.Temperature_Celcius_PlusOffset_Matrix.GetLength(1))
            {
                Status.Temperature.AllSensors.index = 0;
            }

            for (int ch = 0; ch < 6; ch++)
            {
                // Readings below -200 mean no reading; that channel's slot is marked empty for this
                // pass.
                if (sensorCelsius[ch] < -200)// No reading
                {
                    Status.Temperature.AllSensors.Temperature_Celcius_PlusOffset_Matrix[ch, Status.Temperature.AllSensors.index] = -273;
                    continue;
                }

                

                // Get temp offset
                double tempOffset = 0;
                // Channels with no matching enumTemperature entry keep an offset of 0. Both
                // ambient sensors share one offset, as do both secondary sensors.
                if(ch == (int)enumTemperature.Primary_EFA)
                    tempOffset = Config.Temperature.Offset.PrimaryMirror;
                if (ch == (int)enumTemperature.Ambient_EFA)
                    tempOffset = Config.Temperature.Offset.Ambient;
                if (ch == (int)enumTemperature.Secondary_EFA)
                    tempOffset = Config.Temperature.Offset.SecondaryMirror;
                if (ch == (int)enumTemperature.Ambient_DeltaT)
                    tempOffset = Config.Temperature.Offset.Ambient;
                if (ch == (int)enumTemperature.Secondary_DeltaT)
                    tempOffset = Config.Temperature.Offset.SecondaryMirror;
                if (ch == (int)enumTemperature.PrimaryBackPlate_DeltaT)
                    tempOffset = Config.Temperature.Offset.PrimaryBackplate;


                Status.Temperature.AllSensors.Temperature_Celcius_NoAverage_NoOffset_Array[ch] = sensorCelsius[ch];
                Status.Temperature.AllSensors.DateTimeUpdated[ch] = sensorTime[ch];



                // The timestamp array is shared by all channels and is written only by channels
                // that had a reading. A pass in which every channel was empty leaves the slot's
                // old timestamp in place.
                Status.Temperature.AllSensors.DateTimeUpdated_Array[Status.Temperature.AllSensors.index] = dtNow;
                Status.Temperature.AllSensors.Temperature_Celcius_PlusOffset_Matrix[ch, Status.Temperature.AllSensors.index]
                    = (Status.Temperature.AllSensors.Temperature_Celcius_NoAverage_NoOffset_Array[ch] + tempOffset);

                // Go through arrays and get average
                int tempIndex = Status.Temperature.AllSensors.index;
                bool keepReading = true;
                double total = 0;
                int n = 0;
                while(keepReading)
                {
                    if (n < Status.Temperature.AllSensors.Temperature_Celcius_PlusOffset_Matrix.GetLength(1)
                        && (dtNow - Status.Temperature.AllSensors.DateTimeUpdated_Array[tempIndex]).TotalSeconds
                        < Config.Temperature.AvgTimeSeconds && Status.Temperature.AllSensors.Temperature_Celcius_PlusOffset_Matrix[ch, tempIndex] > -200)
                    {
                        total+= Status.Temperature.AllSensors.Temperature_Celcius_PlusOffset_Matrix[ch, tempIndex];
                        n++;
                        tempIndex--;
                        if(tempIndex < 0)
                        {
                            tempIndex = 119;
                        }
                    }
                    else keepReading = false;
                }

                // Set the avg
                if (n > 0)
                {
                    // The average is also stored in the averaged matrix at the current slot, which
                    // builds an averaged history alongside the raw one.
                    Status.Temperature.AllSensors.Temperature_Celcius_Averaged_PlusOffset_Array[ch] = total / n;

                    Status.Temperature.AllSensors.Temperature_Celcius_PlusOffset_Averaged_Matrix[ch, Status.Temperature.AllSensors.index] = Status.Temperature.AllSensors.Temperature_Celcius_Averaged_PlusOffset_Array[ch];
                }
                else
                {
                    // n is 0 only when the newest slot itself failed the test, for example when
                    // AvgTimeSeconds is 0 or less. The channel then reads -273 and its current
                    // slot is marked empty.
                    Status.Temperature.AllSensors.Temperature_Celcius_Averaged_PlusOffset_Array[ch] = -273;

                    Status.Temperature.AllSensors.Temperature_Celcius_PlusOffset_Matrix[ch, Status.Temperature.AllSensors.index] = -273;
                }
            }
        }
    }
}
