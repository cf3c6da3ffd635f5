/*
 * Collects readings from six temperature sensors, indexed by enumTemperature, and derives single
 * temperatures for the primary, secondary, backplate and ambient, choosing between the EFA and
 * DeltaT sensors by freshness or configuration. UpdatePlotArrays appends one sample of each
 * derived temperature to six ring buffers sharing one time, resets the buffers first when
 * Request_InitializePlotArrays is set, and then writes four of the series to a text file through
 * DumpData. The value -273 marks a slot with no reading, and checks against -200 separate real
 * readings from it.
 */
using System;

namespace CALNONO
{
    internal static partial class Status
    {
        internal static class Temperature
        {
            internal static int ID = 0;

            #region Class AllSensors

            /// <summary>
            /// Six sensors in each array, indexed by enumTemperature; the matrices keep 120 history
            /// columns per sensor.
            /// </summary>
            internal static class AllSensors
            {
                /// <summary>
                /// -273 fills every slot at start and marks a sensor with no real reading; the
                /// derived properties treat any value at or below -200 as missing.
                /// </summary>
                internal static double[] Temperature_Celcius_NoAverage_NoOffset_Array = new double[6] { -273, -273, -273, -273, -273, -273 };
                internal static double[] Temperature_Celcius_Averaged_PlusOffset_Array = new double[6] { -273, -273, -273, -273, -273, -273 };
                internal static DateTime[] DateTimeUpdated = new DateTime[6];
                internal static double[,] Temperature_Celcius_PlusOffset_Matrix = new double[6, 120];
                internal static double[,] Temperature_Celcius_PlusOffset_Averaged_Matrix = new double[6, 120];
                internal static DateTime[] DateTimeUpdated_Array = new DateTime[120];

                /// <summary>
                /// Starts at -1, meaning no history column written yet.
                /// </summary>
                internal static int index = -1;
            }
            #endregion

            #region Temperature Plot Arrays
            internal static void Initialize()
            {
               InitializeArrays();
            }

            /// <summary>
            /// Puts every sensor and history slot back to -273 and the update times 1000000 seconds
            /// in the past, so CelciusAmbient sees both ambient sensors as stale until new readings
            /// arrive. The inner loop also rewrites the shared 120-entry time array on each of the
            /// six sensor passes, giving the same result each time. Ends by resetting the plot
            /// buffers.
            /// </summary>
            internal static void InitializeArrays()
            {
                AllSensors.index = -1;
                for (int i = 0; i < 6; i++)
                {
                    AllSensors.Temperature_Celcius_NoAverage_NoOffset_Array[i] = -273;
                    AllSensors.Temperature_Celcius_Averaged_PlusOffset_Array[i] = -273;
                    AllSensors.DateTimeUpdated[i] = DateTime.Now.AddSeconds(-1000000);
                    for (int j = 0; j < AllSensors.DateTimeUpdated_Array.Length; j++)
                    {
                        AllSensors.Temperature_Celcius_PlusOffset_Matrix[i, j] = -273;
                        AllSensors.Temperature_Celcius_PlusOffset_Averaged_Matrix[i, j] = -273;
                        AllSensors.DateTimeUpdated_Array[j] = DateTime.Now.AddSeconds(-1000000);
                    }
                }
                InitializePlotArrays();
            }

            /// <summary>
            /// Resets the ambient, primary, secondary and backplate series only; the separate EFA
            /// and DeltaT ambient series, and entries 4 and 5 of the full and oldest arrays, keep
            /// their data. The loop uses one array's length because every series is sized by
            /// GraphNumberOfPoints.
            /// </summary>
            internal static void InitializePlotArrays()
            {
                for (int i = 0; i < TemperatureCelciusPlotArray_PrimaryMirror.Length; i++)
                {
                    TemperatureCelciusPlotArray_PrimaryMirror[i] = -273;
                    TemperatureCelciusPlotArray_Ambient[i] = -273;
                    TemperatureCelciusPlotArray_SecondaryMirror[i] = -273;
                    TemperatureCelciusPlotArray_PrimaryBackplate[i] = -273;
                    DateTimePlotArray_Ambient[i] = DateTime.Now.AddSeconds(-10000);
                    DateTimePlotArray_PrimaryMirror[i] = DateTime.Now.AddSeconds(-10000);
                    DateTimePlotArray_SecondaryMirror[i] = DateTime.Now.AddSeconds(-10000);
                    DateTimePlotArray_PrimaryBackplate[i] = DateTime.Now.AddSeconds(-10000);
                }
                IndexPlotArray_Ambient = -1;
                IndexPlotArray_PrimaryMirror = -1;
                IndexPlotArray_SecondaryMirror = -1;
                IndexPlotArray_PrimaryBackplate = -1;
                for (int i = 0; i < 4; i++)
                {
                    // The four series cleared above start again empty.
                    plotArrayFull[i] = false;
                    oldestPlotIndex[i] = 0;
                }
            }

            /// <summary>
            /// Setting this defers the reset to the next UpdatePlotArrays call, which clears the
            /// flag after resetting.
            /// </summary>
            internal static bool Request_InitializePlotArrays = false;

            /// <summary>
            /// Each series is a ring buffer of GraphNumberOfPoints slots; its Index is the last
            /// written slot, and -1 means nothing written yet.
            /// </summary>
            internal static double[] TemperatureCelciusPlotArray_Ambient = new double[Config.Temperature.GraphNumberOfPoints];
            internal static DateTime[] DateTimePlotArray_Ambient = new DateTime[Config.Temperature.GraphNumberOfPoints];
            internal static int IndexPlotArray_Ambient = -1;

            internal static double[] TemperatureCelciusPlotArray_Ambient_EFA = new double[Config.Temperature.GraphNumberOfPoints];
            internal static DateTime[] DateTimePlotArray_Ambient_EFA = new DateTime[Config.Temperature.GraphNumberOfPoints];
            internal static int IndexPlotArray_Ambient_EFA = -1;

            internal static double[] TemperatureCelciusPlotArray_Ambient_DeltaT = new double[Config.Temperature.GraphNumberOfPoints];
            internal static DateTime[] DateTimePlotArray_Ambient_DeltaT = new DateTime[Config.Temperature.GraphNumberOfPoints];
            internal static int IndexPlotArray_Ambient_DeltaT= -1;

            internal static double[] TemperatureCelciusPlotArray_PrimaryMirror = new double[Config.Temperature.GraphNumberOfPoints];
            internal static DateTime[] DateTimePlotArray_PrimaryMirror = new DateTime[Config.Temperature.GraphNumberOfPoints];
            internal static int IndexPlotArray_PrimaryMirror = -1;

            internal static double[] TemperatureCelciusPlotArray_SecondaryMirror = new double[Config.Temperature.GraphNumberOfPoints];
            internal static DateTime[] DateTimePlotArray_SecondaryMirror = new DateTime[Config.Temperature.GraphNumberOfPoints];
            internal static int IndexPlotArray_SecondaryMirror = -1;

            internal static double[] TemperatureCelciusPlotArray_PrimaryBackplate = new double[Config.Temperature.GraphNumberOfPoints];
            internal static DateTime[] DateTimePlotArray_PrimaryBackplate = new DateTime[Config.Temperature.GraphNumberOfPoints];
            internal static int IndexPlotArray_PrimaryBackplate = -1;

            /// <summary>
            /// Per-series state in the order ambient, primary, secondary, backplate, ambient EFA,
            /// ambient DeltaT: whether the buffer has wrapped and which slot holds the oldest
            /// sample.
            /// </summary>
            internal static int[] oldestPlotIndex = new int[6];
            internal static bool[] plotArrayFull = new bool[6];

            #endregion
            /// <summary>
            /// Uses the averaged, offset primary reading from the EFA sensor only.
            /// </summary>
            internal static double CelciusPrimary
            {
                get
                {
                    return AllSensors.Temperature_Celcius_Averaged_PlusOffset_Array[(int)enumTemperature.Primary_EFA];
                }
            }

            /// <summary>
            /// A sensor counts as updating when its raw reading is above -200 and was updated less
            /// than 20 seconds ago. If DeltaT is not updating, the EFA value is returned even if it
            /// is stale too; if only EFA is not updating, DeltaT is returned; if both are updating,
            /// Config decides. For example, a DeltaT sensor last updated 30 seconds ago makes this
            /// return the EFA value.
            /// </summary>
            internal static double CelciusAmbient
            {
                get
                {
                    double deltaTTemp = AllSensors.Temperature_Celcius_Averaged_PlusOffset_Array[(int)enumTemperature.Ambient_DeltaT];
                    double deltaTTempNoAveraging = AllSensors.Temperature_Celcius_NoAverage_NoOffset_Array[(int)enumTemperature.Ambient_DeltaT];
                    double efaTemp = AllSensors.Temperature_Celcius_Averaged_PlusOffset_Array[(int)enumTemperature.Ambient_EFA];
                    double efaTempNoAveraging = AllSensors.Temperature_Celcius_NoAverage_NoOffset_Array[(int)enumTemperature.Ambient_EFA];
                    TimeSpan deltaTempTimeSpan = DateTime.Now - AllSensors.DateTimeUpdated[(int)enumTemperature.Ambient_DeltaT];
                    bool deltaTempIsUpdating = deltaTTempNoAveraging > -200 && deltaTempTimeSpan < TimeSpan.FromSeconds(20);
                    TimeSpan efaTempTimeSpan = DateTime.Now - AllSensors.DateTimeUpdated[(int)enumTemperature.Ambient_EFA];
                    bool efaTempIsUpdating = efaTempNoAveraging > -200 && efaTempTimeSpan < TimeSpan.FromSeconds(20);

                    if (!deltaTempIsUpdating) return efaTemp;
                    else if (!efaTempIsUpdating) return deltaTTemp;
                    else if (Config.Temperature.SingleTemperaturePreferDeltaT) return deltaTTemp;
                    else return efaTemp;
                }
            }

            internal static double CelciusAmbientEfa
            {
                get
                {
                    return AllSensors.Temperature_Celcius_Averaged_PlusOffset_Array[(int)enumTemperature.Ambient_EFA];
                }
            }

            internal static double CelciusAmbientDeltaT
            {
                get
                {
                    return AllSensors.Temperature_Celcius_Averaged_PlusOffset_Array[(int)enumTemperature.Ambient_DeltaT];
                }
            }

            /// <summary>
            /// Uses the DeltaT secondary sensor whenever its raw reading is above -200, else the
            /// EFA one; unlike CelciusAmbient there is no age check.
            /// </summary>
            internal static double CelciusSecondary
            {
                get
                {
                    if(AllSensors.Temperature_Celcius_NoAverage_NoOffset_Array[(int)enumTemperature.Secondary_DeltaT] > -200)
						return AllSensors.Temperature_Celcius_Averaged_PlusOffset_Array[(int)enumTemperature.Secondary_DeltaT];
					else
						return AllSensors.Temperature_Celcius_Averaged_PlusOffset_Array[(int)enumTemperature.Secondary_EFA];
                }
            }

            internal static double CelciusBackplate
            {
                get
                {
                    return AllSensors.Temperature_Celcius_Averaged_PlusOffset_Array[(int)enumTemperature.PrimaryBackPlate_DeltaT];
                }
            }

            /// <summary>
            /// Each call writes one sample to each of the six series, all stamped with one time.
            /// With 3 slots, calls one to three fill slots 0, 1 and 2; the fourth wraps to slot 0,
            /// marks the buffer full and moves the oldest index to 1; by the sixth call the oldest
            /// index wraps back to 0, always one slot past the newest. The pending reset runs first
            /// so the new sample lands in a cleared buffer.
            /// </summary>
            internal static void UpdatePlotArrays()
            {
                if (Request_InitializePlotArrays)
                {
                    InitializePlotArrays();
                    Request_InitializePlotArrays = false;
                }

                DateTime dateTimeNow = DateTime.Now;
                {
                    IndexPlotArray_Ambient++;
                    if (IndexPlotArray_Ambient >= TemperatureCelciusPlotArray_Ambient.Length)
                    {
                        IndexPlotArray_Ambient = 0;
                        plotArrayFull[0] = true;
                    }
                    TemperatureCelciusPlotArray_Ambient[IndexPlotArray_Ambient] = CelciusAmbient;
                    DateTimePlotArray_Ambient[IndexPlotArray_Ambient] = dateTimeNow;

                    if (plotArrayFull[0]) oldestPlotIndex[0]++;
                    if (oldestPlotIndex[0] >= TemperatureCelciusPlotArray_Ambient.Length) oldestPlotIndex[0] = 0;


                }
                {
                    IndexPlotArray_PrimaryMirror++;
                    if (IndexPlotArray_PrimaryMirror >= TemperatureCelciusPlotArray_PrimaryMirror.Length)
                    {
                        IndexPlotArray_PrimaryMirror = 0;
                        plotArrayFull[1] = true;
                    }
                    TemperatureCelciusPlotArray_PrimaryMirror[IndexPlotArray_PrimaryMirror] = CelciusPrimary;
                    DateTimePlotArray_PrimaryMirror[IndexPlotArray_PrimaryMirror] = dateTimeNow;

                    if (plotArrayFull[1]) oldestPlotIndex[1]++;
                    // Bounded by the ambient array's length, which equals this series' length
                    // since all use GraphNumberOfPoints.
                    if (oldestPlotIndex[1] >= TemperatureCelciusPlotArray_Ambient.Length) oldestPlotIndex[1] = 0;

                }
                {
                    IndexPlotArray_SecondaryMirror++;
                    if (IndexPlotArray_SecondaryMirror >= TemperatureCelciusPlotArray_SecondaryMirror.Length)
                    {
                        IndexPlotArray_SecondaryMirror = 0;
                        plotArrayFull[2] = true;
                    }
                    TemperatureCelciusPlotArray_SecondaryMirror[IndexPlotArray_SecondaryMirror] = CelciusSecondary;
                    DateTimePlotArray_SecondaryMirror[IndexPlotArray_SecondaryMirror] = dateTimeNow;

                    if (plotArrayFull[2]) oldestPlotIndex[2]++;
                    if (oldestPlotIndex[2] >= TemperatureCelciusPlotArray_Ambient.Length) oldestPlotIndex[2] = 0;

                }
                {
                    IndexPlotArray_PrimaryBackplate++;
                    if (IndexPlotArray_PrimaryBackplate >= TemperatureCelciusPlotArray_PrimaryBackplate.Length)
                    {
                        IndexPlotArray_PrimaryBackplate = 0;
                        plotArrayFull[3] = true;
                    }
                    TemperatureCelciusPlotArray_PrimaryBackplate[IndexPlotArray_PrimaryBackplate] = CelciusBackplate;
                    DateTimePlotArray_PrimaryBackplate[IndexPlotArray_PrimaryBackplate] = dateTimeNow;

                    if (plotArrayFull[3]) oldestPlotIndex[3]++;
                    if (oldestPlotIndex[3] >= TemperatureCelciusPlotArray_Ambient.Length) oldestPlotIndex[3] = 0;
                }

                IndexPlotArray_Ambient_EFA++;
                if (IndexPlotArray_Ambient_EFA >= TemperatureCelciusPlotArray_Ambient_EFA.Length)
                {
                    IndexPlotArray_Ambient_EFA = 0;
                    plotArrayFull[4] = true;
                }
                TemperatureCelciusPlotArray_Ambient_EFA[IndexPlotArray_Ambient_EFA] = CelciusAmbientEfa;
                DateTimePlotArray_Ambient_EFA[IndexPlotArray_Ambient_EFA] = dateTimeNow;

                if (plotArrayFull[4]) oldestPlotIndex[4]++;
                if (oldestPlotIndex[4] >= TemperatureCelciusPlotArray_Ambient_EFA.Length) oldestPlotIndex[4] = 0;

                IndexPlotArray_Ambient_DeltaT++;
                if (IndexPlotArray_Ambient_DeltaT >= TemperatureCelciusPlotArray_Ambient_DeltaT.Length)
                {
                    IndexPlotArray_Ambient_DeltaT = 0;
                    plotArrayFull[5] = true;
                }
                TemperatureCelciusPlotArray_Ambient_DeltaT[IndexPlotArray_Ambient_DeltaT] = CelciusAmbientDeltaT;
                DateTimePlotArray_Ambient_DeltaT[IndexPlotArray_Ambient_DeltaT] = dateTimeNow;

                if (plotArrayFull[5]) oldestPlotIndex[5]++;
                if (oldestPlotIndex[5] >= TemperatureCelciusPlotArray_Ambient_DeltaT.Length) oldestPlotIndex[5] = 0;

                // The file is rewritten on every update, so it always reflects the current
                // buffers.
                DumpData();
            }

            /// <summary>
            /// Writes one line per slot in storage order, not time order, with the slot number and
            /// the ambient, primary, backplate and secondary values and times; the EFA and DeltaT
            /// ambient series are not written. The file is replaced each time, and any failure
            /// while writing is ignored so the update carries on.
            /// </summary>
            public static void DumpData()
            {
                string strFileName = System.IO.Path.Combine(FileUtilities.DocumentsConfig, "RecentTemperatureData.txt");
                System.IO.StringWriter sw = new System.IO.StringWriter();

                for (int i = 0; i < TemperatureCelciusPlotArray_Ambient.Length; i++)
                {
                    sw.WriteLine("{0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}",
                        i,
                        TemperatureCelciusPlotArray_Ambient[i], DateTimePlotArray_Ambient[i],
                        TemperatureCelciusPlotArray_PrimaryMirror[i], DateTimePlotArray_PrimaryMirror[i],
                        TemperatureCelciusPlotArray_PrimaryBackplate[i], DateTimePlotArray_PrimaryBackplate[i],
                        TemperatureCelciusPlotArray_SecondaryMirror[i], DateTimePlotArray_SecondaryMirror[i]);
                }

                // Sometimes file writing fails, which is really unfortunate since it's just a
                // debug file.
                try
                {
                    // Creates the folder before writing if it does not exist yet.
                    FileUtilities.parseDirectoryAndCreateIfNotExisting(strFileName);
                    System.IO.File.WriteAllText(strFileName, sw.ToString());
                }
                catch
                {
                }
            }
        }
    }
}
