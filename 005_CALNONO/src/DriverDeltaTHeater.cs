/*
 * Drives a serial heater controller through two entry points, ServiceWriteIfNeeded and
 * ServiceRead, with shared Request and Status objects carrying commands in and results out.
 * ServiceWrite runs a connect and disconnect sequence from those flags, and otherwise sends at
 * most one output command or one poll per call, cycling heater 0, heater 1 and one temperature
 * sensor. Each outgoing frame is built by sendMessage. processRcvMessages drains the port into a
 * 1024-byte ring buffer, finds frames of the same layout, checks their checksums, and updates
 * Status with version, output, duty-cycle and temperature data. Replies carry no channel or sensor
 * number that the parser uses, so they are credited to whichever index ServiceWrite last
 * requested.
 */
using System;
using System.Text;
using System.IO.Ports;
using TalviRen.Serial;
using TalviRen;

namespace CALNONO
{
    class DriverDeltaTHeater
    {
        /// <summary>
        /// Created anew by InitializeComPort on each connect attempt and null before the first one,
        /// which processRcvMessages checks before reading.
        /// </summary>
        System.IO.Ports.SerialPort serialPort;

        SimpleLogger _commLogger;
        SimpleLogger _tempLogger;

        /// <summary>
        /// Set when Connect starts; ServiceWrite abandons the attempt if no version reply has
        /// completed it within 6 seconds of this time.
        /// </summary>
        DateTime dtRequestedConnect;
        DateTime dtLastServiceRead;

        internal int ID = (int)enumAddress.DeltaTHeaterDriver;
        private System.Timers.Timer TimerMessages = null;

        /// <summary>
        /// Previous decoded reading per sensor, used as a spike filter. Starting at 10000 means a
        /// sensor's first reading is always more than 3 away, so it is rejected but stored, and the
        /// second reading can then pass.
        /// </summary>
        double[] lastTemp = new double[3] { 10000, 10000, 10000 };

        /// <summary>
        /// MinValue lets the first throttled call through at once; kept in UTC so local clock
        /// shifts do not affect the 0.5 s spacing.
        /// </summary>
        DateTime dtUtcLastServiceWriteDeltaTHeaterDriver = DateTime.MinValue;

        /// <summary>
        /// Guards against ServiceWriteIfNeeded being entered again while a ServiceWrite is still
        /// running.
        /// </summary>
        Boolean inServiceWriteIfNeeded = false;

        /// <summary>
        /// Start of a pending disconnect; bounds the wait for both heaters to report off to 3
        /// seconds.
        /// </summary>
        DateTime dtDisconnectStart = DateTime.Now;

        /// <summary>
        /// Set far in the past so the first version request is not held back by the 0.5 s spacing.
        /// </summary>
        DateTime dtAskedForVersion = DateTime.Now.AddSeconds(-10000);

        /// <summary>
        /// Cycles 0, 1, 2 to choose heater 0 report, heater 1 report or a temperature poll; -1
        /// makes the first increment give 0.
        /// </summary>
        int indexStatusLastRequested = -1;
        /// <summary>
        /// Sensor index of the last temperature request; -1 makes the first poll ask for index 0. A
        /// parsed temperature reply is stored under this index.
        /// </summary>
        int indexDriverTempSensor_LastRequested = -1;

        /// <summary>
        /// Heater channel of the last COH_REPORT request; a parsed report's output state and duty
        /// cycle are written to this channel.
        /// </summary>
        int indexStatus_HeaterLastRequested = 0;

        /// <summary>
        /// Set far in the past so the first status poll goes out without waiting a full interval.
        /// </summary>
        DateTime dtLastAskedForStatus = DateTime.Now.AddSeconds(-10000);

        /// <summary>
        /// Ring buffer: rcvArrayIndex is where the next received byte goes and
        /// rcvArrayIndexUnprocessed is where parsing resumes; both wrap from 1023 back to 0.
        /// </summary>
        byte[] rcvArray = new byte[1024];
        int rcvArrayIndex = 0;
        int rcvArrayIndexUnprocessed = 0;

        internal DriverDeltaTHeater()
        {
            // Both logs go to the same folder and are switched by the same LogDeltaTCommunication
            // setting.
            _commLogger = new SimpleLogger(PathUtil.CombinePaths(Config.Log.FolderString, "Delta-T Logs", "DeltaTCommLog.txt"));
            _commLogger.SetLogEnabledChecker(() => Config.Log.LogDeltaTCommunication);

            _tempLogger = new SimpleLogger(PathUtil.CombinePaths(Config.Log.FolderString, "Delta-T Logs", "DeltaTTempLog.txt"));
            _tempLogger.SetLogEnabledChecker(() => Config.Log.LogDeltaTCommunication);

            Status.DeltaTHeaterDriver.Initialize();

            TimerMessages = new System.Timers.Timer(Config.DeltaTHeaterDriver.timerSend_ms);
            TimerMessages.Elapsed += new System.Timers.ElapsedEventHandler(TimerMessages_Elapsed);
            TimerMessages.Enabled = true;
        }

        void TimerMessages_Elapsed(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Runs ServiceWrite only while connected, connecting or disconnecting, and at most once
        /// per 0.5 s. A Flag_Connect request therefore only takes effect once
        /// Status.IsBusyConnecting has been set.
        /// </summary>
        internal void ServiceWriteIfNeeded()
        {
            if (inServiceWriteIfNeeded)
                return;

            inServiceWriteIfNeeded = true;

            if ((Status.DeltaTHeaterDriver.IsConnected == true) || (Status.DeltaTHeaterDriver.IsBusyConnecting == true) || (Status.DeltaTHeaterDriver.IsBusyDisconnecting == true))
            {
                if ((DateTime.UtcNow - dtUtcLastServiceWriteDeltaTHeaterDriver).TotalSeconds > 0.5)
                {
                    ServiceWrite();
                    // Stamped after ServiceWrite returns, so the 0.5 s gap is measured from the
                    // end of the previous pass.
                    dtUtcLastServiceWriteDeltaTHeaterDriver = DateTime.UtcNow;
                }
            }
            inServiceWriteIfNeeded = false;
        }

        /// <summary>
        /// Returns true once the port opens; it does not set IsConnected, which only happens when a
        /// GET_VERSION reply is parsed. Clearing VersionString here makes ServiceWrite resume
        /// sending version requests.
        /// </summary>
        bool Connect()
        {
            Log.WriteString("Delta T Heater, Connecting");
            dtRequestedConnect = DateTime.Now;
            Status.DeltaTHeaterDriver.VersionString = "";

            try
            {
                // check for the port
                string[] ports = SerialPort.GetPortNames();
                PortNameUtil.StripGarbageFromEndOfPortNames(ports); // on OS X port names like "tty.geeksys" have garbage chars appended to them and need to be removed before they can be used.
                Boolean foundIt = false;
                // Exact, case-sensitive match of the configured name against the cleaned system
                // port names.
                for (int i = 0; i <= ports.Length - 1; i++)
                {
                    if (ports[i] == Config.DeltaTHeaterDriver.ComPortString)
                    {
                        foundIt = true;
                        break;
                    }
                }

                if (foundIt == false)
                {
                    // IsBusyConnecting is cleared here and in the failure branches so
                    // ServiceWriteIfNeeded stops calling ServiceWrite for this attempt.
                    Log.WriteString("Delta T Heater, Cannot Connect, " + Config.DeltaTHeaterDriver.ComPortString + " does not exist");
                    Status.DeltaTHeaterDriver.IsBusyConnecting = false;
                }
                else
                {
                    // Settings are applied to a new port object each attempt, so a changed
                    // configured port name is picked up on reconnect.
                    InitializeComPort();

                    //show we are waiting
                    System.Threading.Thread.Sleep(200);

                    if (serialPort.IsOpen == true)
                        serialPort.Close();
                    try
                    {
                        serialPort.Open();

                        dtLastServiceRead = DateTime.Now;

                        return true;
                    }
                    catch
                    {
                        Log.WriteString("Delta T Heater, Problem opening port, " + Config.DeltaTHeaterDriver.ComPortString);
                        Status.DeltaTHeaterDriver.IsBusyConnecting = false;
                    }
                }
            }
            catch
            {
                Log.WriteString("Delta T Heater, Problem opening port, " + Config.DeltaTHeaterDriver.ComPortString);
            }

            return false;
        }

        /// <summary>
        /// Precedence per call is: finish a pending disconnect, then a connect request, then the
        /// connect timeout, then a disconnect request, then one output command or one poll. The
        /// version request at the end runs on every call that does not return early, so one call
        /// may send two frames.
        /// </summary>
        internal void ServiceWrite()
        {
            DateTime now = DateTime.Now;

            bool sentSomething = false;

            // A disconnect only closes the port on a later call. With
            // IgnoreConfig_SetHeatersOff_ForDisconnect set, polls keep running through the else
            // branch below so OutputIsOn stays current, and the close waits for channels 0 and 1
            // to read off or for 3 seconds to pass.
            if (Status.DeltaTHeaterDriver.IsBusyDisconnecting == true)
            {
                bool shouldDisconnectNow = false;

                if (Status.DeltaTHeaterDriver.IgnoreConfig_SetHeatersOff_ForDisconnect == true)
                {
                    if ((Status.DeltaTHeaterDriver.OutputIsOn[0] == false && Status.DeltaTHeaterDriver.OutputIsOn[1] == false) || ((DateTime.Now - dtDisconnectStart).TotalSeconds > 3))
                    {
                        Status.DeltaTHeaterDriver.IgnoreConfig_SetHeatersOff_ForDisconnect = false;
                        shouldDisconnectNow = true;
                    }
                }
                else 
                    shouldDisconnectNow = true;

                if (shouldDisconnectNow)
                {
                    CloseConnection();
                    return;
                }
            }

            // -----> CONNECT
            if (Request.DeltaTHeaterDriver.Flag_Connect == true)
            {
                Request.DeltaTHeaterDriver.Flag_Connect = false;

                // On success, control falls through to the version request, so GET_VERSION can go
                // out in the same call that opened the port.
                Boolean ret = Connect();

                if (ret == false)
                {
                    Status.DeltaTHeaterDriver.IsBusyConnecting = false;
                    return;
                }
            }
            else if (Status.DeltaTHeaterDriver.IsBusyConnecting == true)
            {
                // Timeout counted from Connect's start; the attempt only ends early when a version
                // reply sets IsConnected and clears IsBusyConnecting.
                if ((DateTime.Now - dtRequestedConnect).TotalSeconds > 6)
                {
                    Log.WriteString("Delta T Heater, Could not CONNECT");
                    Status.DeltaTHeaterDriver.IsConnected = false;
                    Status.DeltaTHeaterDriver.IsBusyConnecting = false;
                    try
                    {
                        serialPort.Close();
                    }
                    catch
                    {
                    }
                    return;
                }
            }

            // -----> DISCONNECT
            else if (Request.DeltaTHeaterDriver.Flag_Disconnect == true)
            {
                // Only records the request here; because this is an else-if after the connect
                // checks, a disconnect request waits while a connect is in progress.
                dtDisconnectStart = DateTime.Now;
                Status.DeltaTHeaterDriver.IsBusyDisconnecting = true;

                Request.DeltaTHeaterDriver.Flag_Disconnect = false;
            }
            else
            {
                // check output on/off
                for (int i = 0; i < Request.DeltaTHeaterDriver.Flag_OutputOn.Length; i++)
                {
                    if (Request.DeltaTHeaterDriver.Flag_OutputOff[i] == true)
                    {
                        // An off request sends 0xB4 followed by the channel number.
                        byte[] sendBytes = { 0xB4, Convert.ToByte( i ) };
                        sendMessage(sendBytes);
                        Request.DeltaTHeaterDriver.Flag_OutputOff[i] = false;
                        sentSomething = true;
                        break;
                    }
                    else if (Request.DeltaTHeaterDriver.Flag_OutputOn[i] == true)
                    {
                        // want: 0x00 to 0x64 (0 to 100 duty cycle percent)
                        byte[] sendBytes = { 0xB1, Convert.ToByte(i), 100, 0, Convert.ToByte(Math.Round(Request.DeltaTHeaterDriver.DutyCyclePercent[i])) };
                        // Math.Round rounds halves to even, so 37.6 gives 38 and 50.5 gives 50;
                        // Convert.ToByte throws for a value below 0 or above 255.
                        sendMessage(sendBytes);
                        Request.DeltaTHeaterDriver.Flag_OutputOn[i] = false;
                        sentSomething = true;
                        break;
                    }
                }

                // -----> REQUEST SOMETHING
                if (!sentSomething)
                {
                    // Each elapsed interval sends exactly one request. With 3 sensors and a 1 s
                    // interval, each heater is reported every 3 s and each sensor every 9 s.
                    if ((DateTime.Now - dtLastAskedForStatus).TotalSeconds > Config.DeltaTHeaterDriver.AutoRequestData_Seconds)
                    {
                        dtLastAskedForStatus = DateTime.Now;

                        indexStatusLastRequested++;
                        if (indexStatusLastRequested > 2)
                            indexStatusLastRequested = 0;

                        switch (indexStatusLastRequested)
                        {
                            case 0:
                                {
                                    // ask heater
                                    byte[] sendBytes = { (byte)EnumCmdsDeltaT.COH_REPORT, 0 };
                                    sendMessage(sendBytes);
                                    indexStatus_HeaterLastRequested = 0;
                                }
                                break;
                            case 1:
                                {
                                    // ask heater
                                    byte[] sendBytes = { (byte)EnumCmdsDeltaT.COH_REPORT, 1 };
                                    sendMessage(sendBytes);
                                    indexStatus_HeaterLastRequested = 1;
                                }
                                break;
                            case 2:
                                {
                                    // Advances round-robin to the next sensor, wrapping at
                                    // CelciusArray.Length; since loopTemps is cleared before the
                                    // request is sent, the loop body runs once per call.
                                    bool loopTemps = true;

                                    int index = indexDriverTempSensor_LastRequested;
                                    int loopCount = 0;
                                    while (loopTemps)
                                    {
                                        index++;
                                        if (index >= Status.DeltaTHeaterDriver.CelciusArray.Length)
                                            index = 0;

                                        loopTemps = false;
                                        // Stored before sending so the reply, parsed in a later
                                        // ServiceRead, is credited to this sensor; SensorID_Array
                                        // maps the index to the ID put on the wire.
                                        indexDriverTempSensor_LastRequested = index;
                                        // ask temp
                                        byte[] sendBytes = { (byte)EnumCmdsDeltaT.TEMP_SENSOR, Convert.ToByte(Config.DeltaTHeaterDriver.SensorID_Array[index])};
                                        sendMessage(sendBytes);

                                        loopCount++;
                                        if (loopCount >= Status.DeltaTHeaterDriver.CelciusArray.Length)
                                            loopTemps = false;
                                    }
                                }
                                break;

                        }
                    }
                }
            }



            // -----> REQUEST VERSION
            if (Status.DeltaTHeaterDriver.VersionString == "")
            {
                // VersionString stays empty until a GET_VERSION reply is parsed, so the request is
                // repeated at most every 0.5 s until the device answers.
                if ((DateTime.Now - dtAskedForVersion).TotalSeconds > 0.5)
                {
                    dtAskedForVersion = DateTime.Now;

                    byte[] sendBytes = new byte[1];
                    sendBytes[0] = (byte)EnumEfaCmds.GET_VERSION;
                    sendMessage(sendBytes);
                }
            }

        }

        /// <summary>
        /// Clears all three connection flags before closing, so ServiceWriteIfNeeded stops calling
        /// ServiceWrite; any exception from Close, including on a port never created, is swallowed.
        /// </summary>
        void CloseConnection()
        {
            Status.DeltaTHeaterDriver.IsConnected = false;
            Status.DeltaTHeaterDriver.IsBusyConnecting = false;
            Status.DeltaTHeaterDriver.IsBusyDisconnecting = false;
            try
            {
                serialPort.Close();
            }
            catch
            {
            }

            Log.WriteString("Delta T Heater, Disconnected");
        }

        /// <summary>
        /// Frame layout is 0x3B, length, PC address, COH_ChannelA address, payload, checksum, where
        /// length counts the two addresses plus the payload; a 2-byte payload gives a length byte
        /// of 4 and a 7-byte frame.
        /// </summary>
        void sendMessage(Byte[] inputArray)
        {
            Byte[] outArray = new byte[inputArray.Length + 5];

            outArray[0] = 0x3B;
            outArray[1] = Convert.ToByte(inputArray.Length + 2);
            outArray[2] = (byte)EnumEfaAddress.PC;
            outArray[3] = (byte)EnumEfaAddress.COH_ChannelA;

            for (int i = 0; i < inputArray.Length; i++)
            {
                outArray[4 + i] = inputArray[i];
            }

            byte chksum = 0x00;
            // Sums from the length byte through the last payload byte, skipping the 0x3B start
            // byte and the checksum slot.
            for (int i = 1; i < outArray.Length - 1; i++)
            {
                chksum = unchecked((byte)(chksum + outArray[i]));
            }

            // Negating the byte sum makes all bytes after the start byte, checksum included, add
            // to 0 mod 256; if they sum to 0x1C5, the low byte 0xC5 gives a checksum of 0x3B.
            chksum = (byte)(0 - chksum);

            outArray[outArray.Length - 1] = chksum;

            try
            {
                serialPort.Write(outArray, 0, outArray.Length);

                string line = "SEND: " + StringUtil.ToHexString(outArray);
                LogComm(line);
            }
            catch
            {
                // Write errors during a connect attempt are not logged, so a failing port does not
                // fill the log while connecting.
                if (!Status.DeltaTHeaterDriver.IsBusyConnecting)
                    Log.WriteString("Heater, Could not write to port");
            }
        }

        internal void ServiceRead()
        {
            processRcvMessages();
        }

        void processRcvMessages()
        {
            // Returns before parsing while the port is closed; indexes are not reset, so bytes
            // already buffered are parsed after a later open.
            if (serialPort == null || !serialPort.IsOpen)
                return;

            try
            {
                // Reads one byte at a time until the port reports none left; a failure on a single
                // byte is logged and the loop continues.
                while (serialPort.BytesToRead > 0)
                {
                    try
                    {
                        rcvArray[rcvArrayIndex] = (Byte)serialPort.ReadByte();
                        string line = String.Format("RECV: {0:X2}", rcvArray[rcvArrayIndex]);
                        LogComm(line);

                        rcvArrayIndex++;
                        if (rcvArrayIndex > rcvArray.Length - 1)
                            rcvArrayIndex = 0;
                    }
                    catch (Exception ex)
                    {
                        Log.WriteString("Heater, No Port Found: " + ex.ToString());
                    }
                }
            }
            catch (System.IO.IOException ex)
            {
                // An IOException reaching here comes from BytesToRead, since the inner catch takes
                // read errors; it closes the connection.
                Log.WriteString("Heater, No Port Found: " + ex.ToString());
                Log.WriteString("Heater, Disconnecting");
                CloseConnection();
            }
            catch (Exception ex)
            {
                Log.WriteString("Heater, Error: " + ex.ToString());
            }

            // Snapshot of the write position; parsing stops at it even if more bytes arrive. With
            // write index 10 and unprocessed index 1020, the count is 10 - 1020 + 1024 = 14.
            int receiveArrayIndex = rcvArrayIndex;
            int unprocessedByteCount = receiveArrayIndex - rcvArrayIndexUnprocessed;
            if (unprocessedByteCount < 0)
                unprocessedByteCount += rcvArray.Length;

            // check for msgs
            bool processingRcvMessages = true;
            // Waits for at least 6 unparsed bytes, the size of a frame with a one-byte payload.
            while (processingRcvMessages == true && unprocessedByteCount > 5)
            {
                // Any byte other than the 0x3B start byte is dropped one at a time until a frame
                // start is found.
                if (rcvArray[rcvArrayIndexUnprocessed] != 0x3B)
                {
                    rcvArrayIndexUnprocessed++;
                    if (rcvArrayIndexUnprocessed > rcvArray.Length - 1)
                        rcvArrayIndexUnprocessed = 0;
                }
                else
                {
                    int byteCountIndex = rcvArrayIndexUnprocessed + 1;
                    if (byteCountIndex > rcvArray.Length - 1)
                        byteCountIndex -= rcvArray.Length;

                    // A length byte above 0x13 (19) is taken as a false start, and both it and the
                    // 0x3B are skipped.
                    if (rcvArray[byteCountIndex] > 0x13)
                    {
                        rcvArrayIndexUnprocessed += 2;
                        if (rcvArrayIndexUnprocessed > rcvArray.Length - 1)
                            rcvArrayIndexUnprocessed -= rcvArray.Length;
                    }
                    else
                    {
                        // found valid header
                        
                            if (unprocessedByteCount > rcvArray[byteCountIndex] + 2)
                            {
                                // check crc

                                int chksumIndex = rcvArrayIndexUnprocessed + rcvArray[byteCountIndex] + 2;
                                if (chksumIndex > rcvArray.Length - 1)
                                    chksumIndex -= rcvArray.Length;

                                Byte chksum = 0;
                                int chksumByteIndex = rcvArrayIndexUnprocessed + 1;
                                // Wraps to 0 when the frame starts at 1023, so the length byte is
                                // read from the buffer's first slot.
                                if (chksumByteIndex > rcvArray.Length - 1)
                                    chksumByteIndex = 0;
                                while (chksumByteIndex != chksumIndex)
                                {
                                    chksum = unchecked((byte)(chksum + rcvArray[chksumByteIndex]));
                                    chksumByteIndex++;
                                    if (chksumByteIndex > rcvArray.Length - 1)
                                        chksumByteIndex = 0;
                                }
                                chksum = (byte)(0 - chksum);

                                // Offsets from the start byte: +2 and +3 are the two address
                                // bytes, +4 the command byte, +5 the first data byte.
                                int byteIndex0 = rcvArrayIndexUnprocessed + 2;
                                if (byteIndex0 > rcvArray.Length - 1)
                                    byteIndex0 -= rcvArray.Length;

                                int byteIndex1 = rcvArrayIndexUnprocessed + 3;
                                if (byteIndex1 > rcvArray.Length - 1)
                                    byteIndex1 -= rcvArray.Length;

                                int byteIndex2 = rcvArrayIndexUnprocessed + 4;
                                if (byteIndex2 > rcvArray.Length - 1)
                                    byteIndex2 -= rcvArray.Length;

                                int byteIndex3 = rcvArrayIndexUnprocessed + 5;
                                if (byteIndex3 > rcvArray.Length - 1)
                                    byteIndex3 -= rcvArray.Length;

                                // A bad checksum moves only one byte past the start, so a 0x3B
                                // inside the bad frame can still begin the next candidate.
                                if (chksum != rcvArray[chksumIndex])
                                {
                                    rcvArrayIndexUnprocessed++;
                                    if (rcvArrayIndexUnprocessed > rcvArray.Length - 1)
                                        rcvArrayIndexUnprocessed = 0;
                                }
                                else
                                {
                                    // checksum is ok!
                                    byteIndex0 = rcvArrayIndexUnprocessed + 2;
                                    if (byteIndex0 > rcvArray.Length - 1)
                                        byteIndex0 -= rcvArray.Length;

                                    byteIndex1 = rcvArrayIndexUnprocessed + 3;
                                    if (byteIndex1 > rcvArray.Length - 1)
                                        byteIndex1 -= rcvArray.Length;

                                    byteIndex2 = rcvArrayIndexUnprocessed + 4;
                                    if (byteIndex2 > rcvArray.Length - 1)
                                        byteIndex2 -= rcvArray.Length;


                                    // Any frame whose command byte matches GET_VERSION completes
                                    // the connection; the nonempty VersionString also stops
                                    // further version requests.
                                    if (rcvArray[byteIndex2] == (byte)EnumEfaCmds.GET_VERSION)
                                    {
                                        Status.DeltaTHeaterDriver.VersionString = "1";
                                        Log.WriteString("Delta T Heater, Connected "+byteIndex2.ToString());
                                        Status.DeltaTHeaterDriver.IsBusyConnecting = false;
                                        Status.DeltaTHeaterDriver.IsConnected = true;
                                    }

                                    // A report is recognised by its command byte and a length byte
                                    // of 0x10, giving a 19-byte frame.
                                    if (rcvArray[byteIndex2] == (byte)EnumCmdsDeltaT.COH_REPORT && rcvArray[byteCountIndex] == 0x10)
                                    {
                                        // check output status
                                        int onIndex = rcvArrayIndexUnprocessed + 6;
                                        if (onIndex > rcvArray.Length - 1)
                                            onIndex -= rcvArray.Length;

                                        // The byte at offset +6 reads as on when it is any nonzero
                                        // value.
                                        if (rcvArray[onIndex] == 0)
                                            Status.DeltaTHeaterDriver.OutputIsOn[indexStatus_HeaterLastRequested] = false;
                                        else
                                            Status.DeltaTHeaterDriver.OutputIsOn[indexStatus_HeaterLastRequested] = true;

                                        // check duty cycle percent
                                        int dutyCycleIndex = byteIndex2 + 13;
                                        if (dutyCycleIndex > rcvArray.Length - 1)
                                            dutyCycleIndex -= rcvArray.Length;
                                        Status.DeltaTHeaterDriver.DutyCyclePercent[indexStatus_HeaterLastRequested] = rcvArray[dutyCycleIndex];
                                    }

                                    if (rcvArray[byteIndex2] == (byte)EnumCmdsDeltaT.TEMP_SENSOR)
                                    {
                                        long temp = 0L;
                                        // Temperatures are decoded only from frames whose second
                                        // address byte is the PC address.
                                        if (rcvArray[byteIndex1] == (byte)EnumEfaAddress.PC)
                                        {
                                            if (rcvArray[byteIndex2] == (byte)EnumCmdsDeltaT.TEMP_SENSOR)
                                            {
                                                string debugString = "LAST_REQUESTED, " + indexDriverTempSensor_LastRequested.ToString() + ", ";
                                                // The raw value is read only when the length byte is
                                                // 5; otherwise temp stays 0 and decodes to 0.0 °C.
                                                if (rcvArray[byteCountIndex] == 5)
                                                {
                                                    temp = rcvArray[byteIndex3];

                                                    int index = rcvArrayIndexUnprocessed + 6;
                                                    if (index > rcvArray.Length - 1)
                                                        index -= rcvArray.Length;

                                                    // Here the byte at +5 is the low byte and the byte
                                                    // at +6 the high byte.
                                                    temp += rcvArray[index] * 256;

                                                    debugString += String.Format("TEMP_RAW, {0:X2} {1:X2}, ", rcvArray[byteIndex3], rcvArray[index]);
                                                }

                                                int valueInt = Convert.ToInt32(temp);
                                                // On a little-endian host, element 0 is the byte
                                                // from offset +5 and element 1 the byte from offset
                                                // +6.
                                                byte[] convertedArray = BitConverter.GetBytes(valueInt);
                                                double tempC;
                                                // These three byte pairs are treated as sentinels
                                                // and all give -273.
                                                if (convertedArray[0] == 0x7F && convertedArray[1] == 0x7F)
                                                {
                                                    tempC = -273;
                                                }
                                                else if (convertedArray[0] == 0xFF && convertedArray[1] == 0xFF)
                                                {
                                                    tempC = -273;
                                                }
                                                else if (convertedArray[0] == 0x05 && convertedArray[1] == 0x50)
                                                {
                                                    // not connected
                                                    tempC = -273;
                                                }
                                                else
                                                {
                                                    Boolean isNegative = false;

                                                    // The bytes are recombined with offset +5 as the
                                                    // high byte, read as a 16-bit two's complement value
                                                    // in sixteenths of a degree. Bytes 0x01, 0x91 give
                                                    // 0x0191 = 401, so 25 remainder 1 gives 25.0625 °C.
                                                    temp = convertedArray[1] + convertedArray[0] * 256;
                                                    if (temp >= (1 << 15))
                                                    {
                                                        //2's compliment
                                                        isNegative = true;
                                                        // A negative is turned into its magnitude: 0xFF5E =
                                                        // 65374, and 65536 - 65374 = 162 gives 10.125, so
                                                        // the result is -10.125 °C.
                                                        temp = (1 << 16) - temp;
                                                    }

                                                    long c = temp / 16;
                                                    long bBase2 = temp % 16;
                                                    // Each sixteenth is 0.0625, so the remainder times
                                                    // 625 is exact in ten-thousandths.
                                                    long decimalPart = bBase2 * 625;

                                                    tempC = c + ((double)decimalPart) / 10000;
                                                    if (isNegative)
                                                        tempC = -tempC;
                                                }

                                                debugString += String.Format("TEMP_CELSIUS, {0:0.0000}, LAST_TEMP, {1:0.0000}, ", tempC, lastTemp[indexDriverTempSensor_LastRequested]);

                                                // Accepted only within 3 °C of the previous reading
                                                // for this sensor. From 20, a reading of 24 is
                                                // rejected but stored, so a following 24.2 is
                                                // accepted; after a -273 sentinel, the next real
                                                // reading is rejected once.
                                                if (Math.Abs(lastTemp[indexDriverTempSensor_LastRequested] - tempC) < 3)
                                                {
                                                    Status.DeltaTHeaterDriver.CelciusArray[indexDriverTempSensor_LastRequested] = tempC;
                                                    Status.DeltaTHeaterDriver.DateTimeArray[indexDriverTempSensor_LastRequested] = DateTime.Now;
                                                }
                                                else
                                                {
                                                    debugString += "REJECTED";
                                                }

                                                // Stored even when rejected, so a lasting step
                                                // change is accepted on its second reading.
                                                lastTemp[indexDriverTempSensor_LastRequested] = tempC;

                                                LogTemp(debugString);
                                            }
                                        }
                                    }

                                    // Skips the whole frame of length + 3 bytes, wrapping past the
                                    // buffer's end.
                                    rcvArrayIndexUnprocessed = rcvArrayIndexUnprocessed + 3 + rcvArray[byteCountIndex];
                                    if (rcvArrayIndexUnprocessed > rcvArray.Length - 1)
                                            rcvArrayIndexUnprocessed -= rcvArray.Length;

                                    
                                }
                            }
                            else
                            {
                                // not enough characters in the buffer to valate the crc
                                processingRcvMessages = false;
                            }
                        
                    }
                }

                // Recounted against the snapshot so the loop ends once parsing reaches the bytes
                // read on this call.
                unprocessedByteCount = receiveArrayIndex - rcvArrayIndexUnprocessed;
                if (unprocessedByteCount < 0)
                    unprocessedByteCount += rcvArray.Length;
            }
        }

        /// <summary>
        /// 19200 baud, 8 data bits, no parity, one stop bit, no handshake; reads and writes time
        /// out after 1 second.
        /// </summary>
        internal void InitializeComPort()
        {
            serialPort = new System.IO.Ports.SerialPort();
            serialPort.BaudRate = 19200;
            serialPort.PortName = Config.DeltaTHeaterDriver.ComPortString;
            serialPort.Parity = System.IO.Ports.Parity.None;
            serialPort.DataBits = 8;
            serialPort.StopBits = StopBits.One;
            serialPort.ReadBufferSize = 32768;
            serialPort.ReadTimeout = 1000;
            serialPort.WriteTimeout = 1000;
            serialPort.Handshake = System.IO.Ports.Handshake.None;
        }

        /// <summary>
        /// LogComm and LogTemp pass args through to their logger, which writes only while the
        /// config switch is on.
        /// </summary>
        void LogComm(string line, params object[] args)
        {
            _commLogger.Write(line, args);
        }

        void LogTemp(string line, params object[] args)
        {
            _tempLogger.Write(line, args);
        }
    }
}
