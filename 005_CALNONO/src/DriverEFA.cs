using System;
using System.Collections.Generic;
using System.IO.Ports;
using TalviRen;

namespace CALNONO
{
    /// <summary>
    /// Driver of the EFA controller on a serial port (19200 8N1): motor channel 0 is the focuser,
    /// channel 1 the rotator, and the controller also switches the fans and reads three temperature
    /// sensors. Each ServiceRead pass reads the replies, then sends what Request.EFADriver asks and
    /// polls positions, goto-over, a temperature and the fans.
    /// Frames, both ways: 0x3B, length, source, destination, command, data..., checksum, where
    /// length counts source through the last data byte and the checksum makes the bytes from length
    /// on add up to 0 (mod 256), as DriverDeltaTHeater's on the same bus. Source is PC, destination
    /// FOC for channel 0 and ROT for channel 1; replies come back from that board. 24-bit numbers go
    /// high byte first; positions are 24-bit counts that turn negative at Config.EFA.DividingEnc.
    /// The data of each command is listed at the top of stubs/EfaDevice/EfaDevice.cs.
    /// </summary>
    class DriverEFA
    {
        const double CountsPerTurn = 16777216;   // 2^24
        System.IO.Ports.SerialPort serialPort;
        SimpleLogger _commLogger;

        DateTime dtRequestedConnect;
        DateTime dtAskedForVersion = DateTime.Now.AddSeconds(-10000);
        DateTime dtDisconnectStart;

        EnumEfaGotoStep[] gotoStep = new EnumEfaGotoStep[2];
        int[] gotoDirection = new int[2];
        double[] lastRateSent = new double[2];
        int indexPolledLast = -1;   // 0 to 2 temperature sensors, 3 fans

        List<byte> rcvBytes = new List<byte>();

        internal DriverEFA()
        {
            _commLogger = new SimpleLogger(PathUtil.CombinePaths(Config.Log.FolderString, "EFA Logs", "EfaCommLog.txt"));
            _commLogger.SetLogEnabledChecker(() => Config.Log.LogEfaCommunication);

            Status.EFADriver.Initialize();
        }

        /// <summary>
        /// Returns false when no pass could be made (the port did not open or failed), so the next
        /// call comes without waiting.
        /// </summary>
        internal bool ServiceRead()
        {
            if (Request.EFADriver.Flag_Connect)
            {
                Request.EFADriver.Flag_Connect = false;
                if (!Connect())
                    return false;
            }

            if (serialPort == null || !serialPort.IsOpen)
            {
                CloseConnection();
                return false;
            }

            if (!ReadReplies())
                return false;

            if (Status.EFADriver.IsBusyConnecting)
            {
                // The version is asked every 0.5 s; its reply finishes connecting.
                if ((DateTime.Now - dtRequestedConnect).TotalSeconds > 6)
                {
                    Log.WriteString("EFA, Could not CONNECT");
                    CloseConnection();
                }
                else if ((DateTime.Now - dtAskedForVersion).TotalSeconds > 0.5)
                {
                    dtAskedForVersion = DateTime.Now;
                    Send(Board(0), EnumEfaCmds.GET_VERSION);
                }
                return true;
            }

            if (Status.EFADriver.IsBusyDisconnecting && ServiceDisconnect())
                return true;

            ServiceRequests();
            Poll();
            return true;
        }

        bool Connect()
        {
            Log.WriteString("EFA, Connecting");
            dtRequestedConnect = DateTime.Now;
            Status.EFADriver.VersionString = "";
            rcvBytes.Clear();

            try
            {
                InitializeComPort();
                serialPort.Open();
                return true;
            }
            catch (Exception ex)
            {
                Log.WriteString("EFA, Problem opening port, " + Config.EFA.ComPortString + ", " + ex.Message);
                Status.EFADriver.IsBusyConnecting = false;
                return false;
            }
        }

        /// <summary>
        /// Where configured, the fans are switched off first and the port stays open until they
        /// report off or 3 s have passed. Returns true once the port is closed.
        /// </summary>
        bool ServiceDisconnect()
        {
            if (Request.EFADriver.Flag_Disconnect)
            {
                Request.EFADriver.Flag_Disconnect = false;
                dtDisconnectStart = DateTime.Now;
                if (Config.Fans.FanPowerOffUponSoftwareExit)
                {
                    Status.Fans.IgnoreConfig_SetFansOff_ForDisconnect = true;
                    Send(Board(0), EnumEfaCmds.MTR_FANS_SET_ON_OFF, 0);
                    return false;
                }
            }

            if (Status.Fans.IgnoreConfig_SetFansOff_ForDisconnect && Status.EFADriver.FansAreOn
                && (DateTime.Now - dtDisconnectStart).TotalSeconds <= 3)
                return false;

            Status.Fans.IgnoreConfig_SetFansOff_ForDisconnect = false;
            CloseConnection();
            return true;
        }

        void ServiceRequests()
        {
            for (int ch = 0; ch < 2; ch++)
            {
                lock (Request.EFADriver._locker)
                {
                    // A goto request clears an older rate request, so when both are set the rate
                    // came later and wins.
                    if (Request.EFADriver.NewGoto_Flag[ch])
                    {
                        Request.EFADriver.NewGoto_Flag[ch] = false;
                        Status.EFADriver.EncoderTargetFinalGoto[ch] = Math.Min(Math.Max(Request.EFADriver.NewGoto_Encoder[ch],
                            Config.EFA.MinPositionEncoder[ch]), Config.EFA.MaxPositionEncoder[ch]);
                        Status.EFADriver.IsMovingGoto[ch] = true;
                        Status.EFADriver.GOTO_OVER[ch] = false;
                        gotoStep[ch] = EnumEfaGotoStep.SEND_FAST_RATE;
                    }
                    if (Request.EFADriver.NewRateRequested_Flag[ch])
                    {
                        Request.EFADriver.NewRateRequested_Flag[ch] = false;
                        gotoStep[ch] = EnumEfaGotoStep.NOT_ACTIVE;
                        Status.EFADriver.IsMovingGoto[ch] = false;
                        SendRate(ch, Request.EFADriver.NewRateRequested_EncoderPerSec[ch]);
                    }
                }

                if (Request.EFADriver.Flag_SetStopDetect_True[ch])
                {
                    Request.EFADriver.Flag_SetStopDetect_True[ch] = false;
                    if (Send(Board(ch), EnumEfaCmds.MTR_HARDSTOP_SWITCH, 1))
                        Status.EFADriver.DateTimeSuccessfullySentStopDetectOn[ch] = DateTime.Now;
                }
                if (Request.EFADriver.Flag_SetStopDetect_False[ch])
                {
                    Request.EFADriver.Flag_SetStopDetect_False[ch] = false;
                    Send(Board(ch), EnumEfaCmds.MTR_HARDSTOP_SWITCH, 0);
                }
                if (Request.EFADriver.Flag_TurnOffRangeLimitMin[ch])
                {
                    Request.EFADriver.Flag_TurnOffRangeLimitMin[ch] = false;
                    if (Send(Board(ch), EnumEfaCmds.MTR_SLEWLIMITMIN))
                        Status.EFADriver.DateTimeSuccessfullySent_TurnOffRangeLimitMin[ch] = DateTime.Now;
                }
                if (Request.EFADriver.Flag_TurnOffRangeLimitMax[ch])
                {
                    Request.EFADriver.Flag_TurnOffRangeLimitMax[ch] = false;
                    if (Send(Board(ch), EnumEfaCmds.MTR_SLEWLIMITMAX))
                        Status.EFADriver.DateTimeSuccessfullySent_TurnOffRangeLimitMax[ch] = DateTime.Now;
                }
                if (Request.EFADriver.ResetEncoder_Flag[ch])
                {
                    Request.EFADriver.ResetEncoder_Flag[ch] = false;
                    Send(Board(ch), EnumEfaCmds.MTR_OFFSET_CNT, To24(Request.EFADriver.ResetEncoder_EncoderValue_Flag[ch]));
                }

                ServiceGoto(ch);
            }

            if (Request.EFADriver.NewFanOn)
            {
                Request.EFADriver.NewFanOn = false;
                Send(Board(0), EnumEfaCmds.MTR_FANS_SET_ON_OFF, 1);
            }
            if (Request.EFADriver.NewFanOff)
            {
                Request.EFADriver.NewFanOff = false;
                Send(Board(0), EnumEfaCmds.MTR_FANS_SET_ON_OFF, 0);
            }
        }

        /// <summary>
        /// A goto far from the target slews at the channel's top rate until it is within
        /// SlowGotoRangeEncoder (or past the target), then hands the rest to the controller's own
        /// goto with the backlash, and ends when the controller reports the goto over.
        /// </summary>
        void ServiceGoto(int ch)
        {
            double distance = Status.EFADriver.EncoderTargetFinalGoto[ch] - Status.EFADriver.PositionEncoder[ch];

            if (gotoStep[ch] == EnumEfaGotoStep.SEND_FAST_RATE)
            {
                gotoDirection[ch] = Math.Sign(distance);
                if (Math.Abs(distance) > Config.EFA.SlowGotoRangeEncoder[ch])
                {
                    SendRate(ch, gotoDirection[ch] * Config.EFA.MaxSpeedEncPerSec[ch]);
                    gotoStep[ch] = EnumEfaGotoStep.WAIT_FAST_RATE_UNTIL_CLOSE_TO_TARGET;
                }
                else
                    gotoStep[ch] = EnumEfaGotoStep.SEND_SLOW_GOTO;
            }
            else if (gotoStep[ch] == EnumEfaGotoStep.WAIT_FAST_RATE_UNTIL_CLOSE_TO_TARGET)
            {
                if (Math.Abs(distance) <= Config.EFA.SlowGotoRangeEncoder[ch] || Math.Sign(distance) != gotoDirection[ch])
                    gotoStep[ch] = EnumEfaGotoStep.SEND_SLOW_GOTO;
            }

            if (gotoStep[ch] == EnumEfaGotoStep.SEND_SLOW_GOTO)
            {
                byte[] target = To24(Status.EFADriver.EncoderTargetFinalGoto[ch]);
                byte[] backlash = To24(Config.EFA.BacklashEncoder[ch]);
                if (Send(Board(ch), EnumEfaCmds.MTR_GOTO, target[0], target[1], target[2], backlash[0], backlash[1], backlash[2]))
                {
                    lastRateSent[ch] = 0;
                    gotoStep[ch] = EnumEfaGotoStep.WAIT_SLOW_GOTO_OVER;
                }
            }
        }

        /// <summary>
        /// The rate is clamped to the channel's top rate; its sign picks the command.
        /// </summary>
        void SendRate(int ch, double rateEncoderPerSec)
        {
            double rate = Math.Max(-Config.EFA.MaxSpeedEncPerSec[ch], Math.Min(Config.EFA.MaxSpeedEncPerSec[ch], rateEncoderPerSec));
            if (Send(Board(ch), rate < 0 ? EnumEfaCmds.MTR_NMSLEW_RATE : EnumEfaCmds.MTR_PMSLEW_RATE, To24(Math.Abs(rate))))
                lastRateSent[ch] = rate;
        }

        /// <summary>
        /// Every pass asks both positions, goto-over while the controller's goto runs, and in turn
        /// one temperature sensor or the fans.
        /// </summary>
        void Poll()
        {
            for (int ch = 0; ch < 2; ch++)
            {
                Send(Board(ch), EnumEfaCmds.MTR_GET_POS);
                if (gotoStep[ch] == EnumEfaGotoStep.WAIT_SLOW_GOTO_OVER)
                    Send(Board(ch), EnumEfaCmds.MTR_GOTO_OVER);
            }

            indexPolledLast = (indexPolledLast + 1) % (Status.EFADriver.CelsiusArray.Length + 1);
            if (indexPolledLast < Status.EFADriver.CelsiusArray.Length)
                Send(Board(0), EnumEfaCmds.TEMP_SENSOR, Convert.ToByte(Config.EFA.SensorID_Array[indexPolledLast]));
            else
                Send(Board(0), EnumEfaCmds.MTR_FANS_GET_ON_OFF);
        }

        bool ReadReplies()
        {
            try
            {
                int count = serialPort.BytesToRead;
                if (count > 0)
                {
                    byte[] bytes = new byte[count];
                    count = serialPort.Read(bytes, 0, count);
                    Array.Resize(ref bytes, count);
                    rcvBytes.AddRange(bytes);
                    _commLogger.Write("RECV: " + StringUtil.ToHexString(bytes));
                }
            }
            catch (Exception ex)
            {
                Log.WriteString("EFA, Could not read the port, " + ex.Message);
                CloseConnection();
                return false;
            }

            // Bytes before a start byte, and a start byte whose frame fails the checksum, are
            // dropped; an incomplete frame waits for the next pass.
            while (true)
            {
                int start = rcvBytes.IndexOf(0x3B);
                if (start < 0)
                {
                    rcvBytes.Clear();
                    break;
                }
                rcvBytes.RemoveRange(0, start);
                if (rcvBytes.Count < 2 || rcvBytes.Count < rcvBytes[1] + 3)
                    break;

                byte[] frame = rcvBytes.GetRange(0, rcvBytes[1] + 3).ToArray();
                if (SumFromLength(frame, frame.Length) != 0 || frame[1] < 3)
                {
                    rcvBytes.RemoveAt(0);
                    continue;
                }
                rcvBytes.RemoveRange(0, frame.Length);
                ProcessReply(frame);
            }
            return true;
        }

        void ProcessReply(byte[] frame)
        {
            int ch = frame[2] == (byte)EnumEfaAddress.FOC ? 0 : frame[2] == (byte)EnumEfaAddress.ROT ? 1 : -1;
            if (ch < 0 || frame[3] != (byte)EnumEfaAddress.PC)
                return;

            byte[] data = new byte[frame[1] - 3];
            Array.Copy(frame, 5, data, 0, data.Length);
            DateTime now = DateTime.Now;

            switch ((EnumEfaCmds)frame[4])
            {
                case EnumEfaCmds.GET_VERSION:
                    if (data.Length < 2)
                        break;
                    Status.EFADriver.VersionString = data[0] + "." + data[1];
                    if (Status.EFADriver.IsBusyConnecting)
                    {
                        for (int i = 0; i < 2; i++)
                        {
                            gotoStep[i] = EnumEfaGotoStep.NOT_ACTIVE;
                            lastRateSent[i] = 0;
                        }
                        Status.EFADriver.IsBusyConnecting = false;
                        Status.EFADriver.IsConnected = true;
                        Log.WriteString("EFA, Connected, version " + Status.EFADriver.VersionString);
                    }
                    break;

                case EnumEfaCmds.MTR_GET_POS:
                    if (data.Length < 3)
                        break;
                    double position = (data[0] << 16) | (data[1] << 8) | data[2];
                    if (position >= Config.EFA.DividingEnc(ch))
                        position -= CountsPerTurn;
                    Status.EFADriver.PositionEncoder[ch] = position;
                    Status.EFADriver.PositionEncoder_DateTime[ch] = now;
                    // The two-second sample is renewed every 2 s, so it is 2 to 4 s old.
                    if ((now - Status.EFADriver.PositionEncoder_TwoSecondAgo_Next_DateTime[ch]).TotalSeconds >= 2)
                    {
                        Status.EFADriver.PositionEncoder_TwoSecondAgo[ch] = Status.EFADriver.PositionEncoder_TwoSecondAgo_Next[ch];
                        Status.EFADriver.PositionEncoder_TwoSecondAgo_Next[ch] = position;
                        Status.EFADriver.PositionEncoder_TwoSecondAgo_Next_DateTime[ch] = now;
                    }
                    // A slew counts as moving while the channel still advances, so one that the
                    // controller ended at the hard stop counts as stopped.
                    Status.EFADriver.IsMoving[ch] = Status.EFADriver.IsMovingGoto[ch]
                        || (lastRateSent[ch] != 0 && Math.Abs(position - Status.EFADriver.PositionEncoder_TwoSecondAgo[ch]) > 10);
                    break;

                case EnumEfaCmds.MTR_GOTO_OVER:
                    if (data.Length == 1 && data[0] != 0 && gotoStep[ch] == EnumEfaGotoStep.WAIT_SLOW_GOTO_OVER)
                    {
                        gotoStep[ch] = EnumEfaGotoStep.NOT_ACTIVE;
                        Status.EFADriver.GOTO_OVER[ch] = true;
                        Status.EFADriver.IsMovingGoto[ch] = false;
                        Status.EFADriver.IsMoving[ch] = false;
                    }
                    break;

                case EnumEfaCmds.MTR_OFFSET_CNT:
                    Status.EFADriver.EncoderResetAcked[ch] = true;
                    break;

                case EnumEfaCmds.MTR_FANS_SET_ON_OFF:
                case EnumEfaCmds.MTR_FANS_GET_ON_OFF:
                    if (data.Length == 1)
                        Status.EFADriver.FansAreOn = data[0] != 0;
                    break;

                case EnumEfaCmds.TEMP_SENSOR:
                    int index = data.Length == 3 ? Array.IndexOf(Config.EFA.SensorID_Array, (int)data[0]) : -1;
                    if (index >= 0 && index < Status.EFADriver.CelsiusArray.Length)
                    {
                        // sixteenths of a degree, two's complement, low byte first
                        Status.EFADriver.CelsiusArray[index] = (short)(data[1] | (data[2] << 8)) / 16.0;
                        Status.EFADriver.DateTimeArray[index] = now;
                    }
                    break;
            }
        }

        /// <summary>
        /// A negative value goes as its 24-bit two's complement, e.g. -72816 as 16704400.
        /// </summary>
        static byte[] To24(double value)
        {
            long n = (long)Math.Round(value) & 0xFFFFFF;
            return new byte[] { (byte)(n >> 16), (byte)(n >> 8), (byte)n };
        }

        /// <summary>The byte sum (mod 256) of the frame from its length byte up to, not including, end.</summary>
        static byte SumFromLength(byte[] frame, int end)
        {
            byte sum = 0;
            for (int i = 1; i < end; i++)
                sum = unchecked((byte)(sum + frame[i]));
            return sum;
        }

        static byte Board(int channel)
        {
            return (byte)(channel == 0 ? EnumEfaAddress.FOC : EnumEfaAddress.ROT);
        }

        bool Send(byte destination, EnumEfaCmds cmd, params byte[] data)
        {
            byte[] frame = new byte[data.Length + 6];
            frame[0] = 0x3B;
            frame[1] = Convert.ToByte(data.Length + 3);
            frame[2] = (byte)EnumEfaAddress.PC;
            frame[3] = destination;
            frame[4] = (byte)cmd;
            data.CopyTo(frame, 5);
            frame[frame.Length - 1] = (byte)(0 - SumFromLength(frame, frame.Length - 1));

            try
            {
                serialPort.Write(frame, 0, frame.Length);
                _commLogger.Write("SEND: " + StringUtil.ToHexString(frame));
                return true;
            }
            catch (Exception ex)
            {
                Log.WriteString("EFA, Could not write to port, " + ex.Message);
                return false;
            }
        }

        void CloseConnection()
        {
            bool wasOpen = Status.EFADriver.IsConnected || Status.EFADriver.IsBusyConnecting || Status.EFADriver.IsBusyDisconnecting;
            Status.EFADriver.IsConnected = false;
            Status.EFADriver.IsBusyConnecting = false;
            Status.EFADriver.IsBusyDisconnecting = false;
            for (int ch = 0; ch < 2; ch++)
            {
                gotoStep[ch] = EnumEfaGotoStep.NOT_ACTIVE;
                Status.EFADriver.IsMovingGoto[ch] = false;
                Status.EFADriver.IsMoving[ch] = false;
            }
            try
            {
                serialPort?.Close();
            }
            catch
            {
            }

            if (wasOpen)
                Log.WriteString("EFA, Disconnected");
        }

        void InitializeComPort()
        {
            serialPort = new System.IO.Ports.SerialPort();
            serialPort.BaudRate = 19200;
            serialPort.PortName = Config.EFA.ComPortString;
            serialPort.Parity = System.IO.Ports.Parity.None;
            serialPort.DataBits = 8;
            serialPort.StopBits = StopBits.One;
            serialPort.ReadTimeout = 1000;
            serialPort.WriteTimeout = 1000;
            serialPort.Handshake = System.IO.Ports.Handshake.None;
        }
    }
}
