/*
 * Drives a two-axis motor controller over a serial port, or simulates one, by exchanging fixed
 * binary frames. Connect opens the port and sends a mode command. After that, a caller is expected
 * to call ServiceRead and ServiceWrite repeatedly, and these methods pass data only through the
 * shared Status, Request and Config objects. ServiceRead takes the newest 41-byte status frame,
 * checks its checksum and unpacks encoder counts, input bits and the controller clock into Status.
 * ServiceWrite runs at most once per configured period, and each pass may send a mode command plus
 * one other frame, falling back to a combined target-and-speed frame for both axes. In simulator
 * mode no port is used, and encoder counts are integrated from the requested rates.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.IO.Ports;

namespace CALNONO
{
    /// <summary>
    /// Holds the serial port and send timestamps for one controller; all measured and requested
    /// values live in the shared Status and Request objects, not in this class.
    /// </summary>
    class DriverSitech
    {
        /// <summary>
        /// Per-axis helpers; in this class they are used only to convert a counts-per-second rate
        /// into the speed integer sent in the rate frame.
        /// </summary>
        internal DriverSitechChannel Phi, Theta;
        
        /// <summary>
        /// Holds the enumAddress value for the controller itself, separate from the per-axis
        /// addresses given to the two channels.
        /// </summary>
        internal int ID = (int)enumAddress.Sitech;
        /// <summary>
        /// Null until InitializeComPort runs, which Connect does only outside simulator mode, so
        /// Disconnect checks for null before closing.
        /// </summary>
        System.IO.Ports.SerialPort serialPort;

        /// <summary>
        /// Starts 1000 seconds in the past, so any request timestamp taken after construction
        /// counts as newer than the last send in ServiceWrite.
        /// </summary>
        System.DateTime dtGotoACS_Sent = System.DateTime.Now.AddSeconds(-1000);
        System.DateTime dtGotoOutOfACS_Sent = System.DateTime.Now.AddSeconds(-1000);  
        /// <summary>
        /// Starts at construction time, so an encoder-set request is held back until at least 0.1 s
        /// after the driver is created.
        /// </summary>
        System.DateTime dtLastSendEncoderSet = System.DateTime.Now;  
        /// <summary>
        /// Time of the previous pass. Connect sets it on a real connection, while in simulator mode
        /// it keeps its default value until the first simulated read, whose gap therefore exceeds
        /// 10 s and is zeroed.
        /// </summary>
        System.DateTime dtLastServiceRead;

        internal DriverSitech()
        {
            // The address constant passed in decides only the channel's IsPhi flag.
            Phi = new DriverSitechChannel((int)enumAddress.SitechPhi);
            Theta = new DriverSitechChannel((int)enumAddress.SitechTheta);
        }

        internal void Connect()
        {
            // Simulator mode marks the driver connected without creating or opening any port.
            if (Config.SitechDriver.IsSimulator)
            {
                Log.WriteString("Sitech, Simulator Connected");
                Status.SitechDriver.IsConnected = true;
                return;
            }

            // Calling Connect while already connected does nothing.
            if (Status.SitechDriver.IsConnected == false)
            {
                try
                {
                    // A fresh port object is built on each connection attempt from the current
                    // Config values.
                    InitializeComPort();
                    serialPort.Open();
                    // The pauses keep the mode command 200 ms apart from the port opening and from
                    // whatever the caller does next.
                    System.Threading.Thread.Sleep(200);
                    GotoACS();
                    System.Threading.Thread.Sleep(200);
                    Status.SitechDriver.IsConnected = true;
                    Log.WriteString("Sitech, Controller Connected");

                    // Sets the reference time that ServiceRead uses to measure the gap between
                    // simulated passes.
                    dtLastServiceRead = System.DateTime.Now; 
                }
                catch
                {
                    // Failures from building or opening the port land here, while write failures
                    // inside GotoACS are caught there; the connected flag stays false, so a later
                    // Connect call tries again.
                    Log.WriteString("Sitech, Could not open port to Sitech, " + serialPort.PortName);
                    Status.SitechDriver.IsConnected = false;
                    return;
                }
            }
        }

        /// <summary>
        /// Sends the fixed five-byte command and stamps dtGotoACS_Sent, which ServiceWrite compares
        /// with the request time to decide whether to send again or to clear the request flag.
        /// </summary>
        internal void GotoACS()
        {
            dtGotoACS_Sent = System.DateTime.Now;
            // Unlike the rate frame, this command carries no computed checksum and goes straight
            // to the port.
            byte[] bytesToSend = new byte[5] { 89, 88, 89, 49, 13 };
            try { serialPort.Write(bytesToSend, 0, bytesToSend.Length); }
            catch { MessageBox.Show("Sitech, did not Goto ACS"); }
        }

        /// <summary>
        /// Sends the fixed six-byte command for leaving that mode; it stamps the same
        /// dtGotoACS_Sent field that the enter path uses.
        /// </summary>
        internal void GotoOutOfACS()
        {
            dtGotoACS_Sent = System.DateTime.Now;
            byte[] bytesToSend = new byte[6] { 89, 88, 89, 48, 13, 184 };
            try { serialPort.Write(bytesToSend, 0, bytesToSend.Length); }
            catch { MessageBox.Show("Sitech did not Go Out of ACS"); }
        }

        /// <summary>
        /// Clears the connected flag first; in simulator mode no port was created, so only the log
        /// line and the flag change happen.
        /// </summary>
        internal void Disconnect()
        {
            Status.SitechDriver.IsConnected = false;
            if (Config.SitechDriver.IsSimulator) Log.WriteString("Sitech, Simulator Disconnected");
            if (serialPort != null) serialPort.Close();
        }

        /// <summary>
        /// Builds the two-byte checksum that sendMessage appends. Bytes 0 to 4, the five-byte
        /// header, are skipped, and the rest are summed in 16 bits, wrapping past 65535. The first
        /// returned byte is the low byte of the sum and the second is 255 minus the high byte.
        /// Example: a sum of 4660 has high byte 18, giving { 52, 237 }.
        /// </summary>
        internal byte[] CalculateCheckSumNew(byte[] inputArray)
        {
            ushort sum = 0;
            for (int i = 5; i < inputArray.Length; i++)
            {
                sum = (ushort)(sum + inputArray[i]);
            }
            byte[] returnBytes = new byte[2];

            // sum / 256.0 is at most 255.996, so the cast truncates it to the high byte, 0 to 255.
            byte highByte = (byte)(sum / 256.0);

            returnBytes[1] = (byte)(255.0 - highByte);
            returnBytes[0] = (byte)(sum - highByte * 256.0);
            return returnBytes;
        }

       

        /// <summary>
        /// Updates Status once per call. The PC-side clocks are always refreshed; then either the
        /// simulator integrates counts or the port is polled for a status frame, and when no full
        /// frame is waiting only the PC clocks change.
        /// </summary>
        internal void ServiceRead()
        {
            System.DateTime curDateTime = System.DateTime.Now;

            // The first call latches the PC time at connect. Ticks are 100 ns units, so
            // multiplying by 1e-7 gives seconds, and PcSecondClock then counts seconds since that
            // first call; a call 2.5 s later gives 2.5.
            if (Status.SitechDriver.PcSecondsAtConnect == 0)
            {
                Status.SitechDriver.PcDateTimeAtConnect = curDateTime;
                Status.SitechDriver.PcSecondsAtConnect = Status.SitechDriver.PcDateTimeAtConnect.Ticks * 0.0000001;
            }
            Status.SitechDriver.PcDateTime = curDateTime;
            Status.SitechDriver.PcSecondClock = Status.SitechDriver.PcDateTime.Ticks * 0.0000001 - Status.SitechDriver.PcSecondsAtConnect;


            if (Config.SitechDriver.IsSimulator)
            {

                System.TimeSpan ts = curDateTime - dtLastServiceRead;
                // In simulation the millisecond clock is derived from the PC second clock, and its
                // connect value is latched once, as with the real controller clock.
                Status.SitechDriver.MillisecondClock = Status.SitechDriver.PcSecondClock * 1000.0;
             
                if (Status.SitechDriver.MillisecondClockAtConnect == 0)
                    Status.SitechDriver.MillisecondClockAtConnect = Status.SitechDriver.MillisecondClock;

                // Elapsed seconds since the previous simulated read. A gap over 10 s, including
                // the first call, is treated as zero so the counts do not jump.
                double dSeconds = ts.Ticks * 0.0000001;
                if (dSeconds > 10.0)
                {
                    dSeconds = 0;
                }

                System.Random rand = new System.Random();

                if (Status.SitechDriver.Phi.RateSetCountsPerSec != 0)
                {
                    // Motor counts advance by rate times elapsed time plus noise spread evenly
                    // over -1 to 1. Axis counts are the motor counts scaled by the axis-to-motor
                    // counts-per-revolution ratio, plus fresh noise. Example: a rate of 100 over
                    // 0.2 s adds about 20 motor counts. A zero rate leaves both counts unchanged,
                    // noise included.
                    Status.SitechDriver.Phi.EncCountsMotor = Status.SitechDriver.Phi.EncCountsMotor + Status.SitechDriver.Phi.RateSetCountsPerSec * dSeconds + (1.0 - 2.0 * rand.NextDouble());
                    Status.SitechDriver.Phi.EncCountsAxis = Status.SitechDriver.Phi.EncCountsMotor * Config.Mount.Phi.EncCountsPerRevAxis / Config.Mount.Phi.EncCountsPerRevMotor + (1.0 - 2.0 * rand.NextDouble());
                }
                if (Status.SitechDriver.Theta.RateSetCountsPerSec != 0)
                {
                    Status.SitechDriver.Theta.EncCountsMotor = Status.SitechDriver.Theta.EncCountsMotor + Status.SitechDriver.Theta.RateSetCountsPerSec * dSeconds + (1.0 - 2.0 * rand.NextDouble());
                    Status.SitechDriver.Theta.EncCountsAxis = Status.SitechDriver.Theta.EncCountsMotor * Config.Mount.Theta.EncCountsPerRevAxis / Config.Mount.Theta.EncCountsPerRevMotor + (1.0 - 2.0 * rand.NextDouble());
                }
                // HomeMask is set while the axis count lies strictly between 0 and π times one
                // axis revolution of counts.
                if (Status.SitechDriver.Phi.EncCountsAxis > 0.0 && Status.SitechDriver.Phi.EncCountsAxis < Math.PI * Config.Mount.Phi.EncCountsPerRevAxis)
                {

                    Status.SitechDriver.Phi.HomeMask = true;
                }
                else
                    Status.SitechDriver.Phi.HomeMask = false;

                if (Status.SitechDriver.Theta.EncCountsAxis > 0.0 && Status.SitechDriver.Theta.EncCountsAxis < Math.PI * Config.Mount.Theta.EncCountsPerRevAxis)
                    Status.SitechDriver.Theta.HomeMask = true;
                else
                    Status.SitechDriver.Theta.HomeMask = false;

                // Stored only in simulator mode; the real-port path does not measure this gap.
                dtLastServiceRead = curDateTime;
            }
            else
            {

                // Status frames are 41 bytes, and nothing is read until a whole one is buffered.
                if (serialPort.BytesToRead >= 8 * 5 + 1)
                {

                    byte[] bytesRead = new byte[8 * 5 + 1];
                    // Each pass overwrites the same buffer, so only the newest complete frame is
                    // kept and older ones are dropped.
                    while (serialPort.BytesToRead >= 8 * 5 + 1)
                    {
                        serialPort.Read(bytesRead, 0, 8 * 5 + 1);
                    }

                    // Marks the time a frame arrived, whether or not its checksum matches.
                    Status.SitechDriver.DateTimeLastRead = curDateTime;

                    // The incoming checksum covers bytes 0 to 38, first byte included, unlike
                    // CalculateCheckSumNew, which skips five header bytes. Byte 39 must equal the
                    // low byte of the sum, and byte 40 must equal 255 minus its high byte.
                    ushort sum = 0;
                    for (int i = 0; i < bytesRead.Length - 2; i++)
                    {
                        sum = (ushort)(sum + bytesRead[i]);
                    }

                    byte[] CheckSumData = new byte[2];
                    byte highByte = (byte)(sum / 256.0);

                    CheckSumData[1] = (byte)(255.0 - highByte);
                    CheckSumData[0] = (byte)(sum - highByte * 256.0);

                    if (CheckSumData[0] == bytesRead[39] && CheckSumData[1] == bytesRead[40])
                    {
                        // Encoder counts are 32-bit integers in the machine's byte order at
                        // offsets 1, 5, 9 and 13, with Theta before Phi in each pair.
                        Status.SitechDriver.Theta.EncCountsMotor = BitConverter.ToInt32(bytesRead, 1);
                        Status.SitechDriver.Phi.EncCountsMotor = BitConverter.ToInt32(bytesRead, 5);

                        Status.SitechDriver.Theta.EncCountsAxis = BitConverter.ToInt32(bytesRead, 9);
                        Status.SitechDriver.Phi.EncCountsAxis = BitConverter.ToInt32(bytesRead, 13);

                        // Byte 20 packs per-axis bits: 0x04 and 0x08 are the Phi and Theta home
                        // bits, 0x01 and 0x10 the Theta and Phi hand-pad bits, and 0x02 and 0x20
                        // the Theta and Phi Blinky bits.
                        Status.SitechDriver.DigInput = bytesRead[20];
                        if ((Status.SitechDriver.DigInput & 0x04) == 0x04)
                            Status.SitechDriver.Phi.HomeMask = true;
                        else
                            Status.SitechDriver.Phi.HomeMask = false;

                        if ((Status.SitechDriver.DigInput & 0x08) == 0x08)
                            Status.SitechDriver.Theta.HomeMask = true;
                        else
                            Status.SitechDriver.Theta.HomeMask = false;


                        // The hand-pad bits are inverted: a set bit means the button is not
                        // active.
                        if ((Status.SitechDriver.DigInput & 0x01) == 0x01)
                            Status.SitechDriver.Theta.HandPadButtonActive = false;
                        else
                            Status.SitechDriver.Theta.HandPadButtonActive = true;

                        if ((Status.SitechDriver.DigInput & 0x10) == 0x10)
                            Status.SitechDriver.Phi.HandPadButtonActive = false;
                        else
                            Status.SitechDriver.Phi.HandPadButtonActive = true;


                        if ((Status.SitechDriver.DigInput & 0x02) == 0x02)
                            Status.SitechDriver.Theta.Blinky = true;
                        else
                            Status.SitechDriver.Theta.Blinky = false;

                        if ((Status.SitechDriver.DigInput & 0x20) == 0x20)
                            Status.SitechDriver.Phi.Blinky = true;
                        else
                            Status.SitechDriver.Phi.Blinky = false;

                        // The controller's millisecond counter at offset 25 is latched from the
                        // first valid frame, and later frames report time relative to it. A raw
                        // reading of exactly 0 leaves it unlatched, so the next frame latches
                        // again.
                        if (Status.SitechDriver.MillisecondClockAtConnect == 0)
                            Status.SitechDriver.MillisecondClockAtConnect = BitConverter.ToInt32(bytesRead, 25);
                        Status.SitechDriver.MillisecondClock = BitConverter.ToInt32(bytesRead, 25) - Status.SitechDriver.MillisecondClockAtConnect;
                    }
                    else
                    {
                        // A bad frame changes nothing in Status except DateTimeLastRead; the
                        // received and computed checksum bytes are logged.
                        Log.WriteString("Sitech, Checksum Error " + bytesRead[39] + " " + bytesRead[40] + "    " + CheckSumData[0] + " " + CheckSumData[1]);
                    }

                }
            }
        }

        /// <summary>
        /// Writes a one-byte checksum into the last element: all other bytes are summed modulo 256
        /// and subtracted from 255. Example: bytes summing to 300 wrap to 44, giving 211. The array
        /// must already have its final length with the last slot free.
        /// </summary>
        private void calculateCheckSum_OneByte(ref byte[] inputArray)
        {
            byte sum = 0;
            for (int i = 0; i < inputArray.Length - 1; i++)
            {
                sum = (byte)(sum + inputArray[i]);
            }
            sum = (byte)(255 - sum);
            inputArray[inputArray.Length - 1] = sum;
        }

        /// <summary>
        /// Sends commands at most once per configured period. An enter or leave request is handled
        /// first and does not stop the rest. Then one of these goes out, in this priority: Phi
        /// Blinky reset, Theta Blinky reset, the four encoder-set requests, and otherwise the
        /// combined rate frame for both axes.
        /// </summary>
        internal void ServiceWrite()
        {
            System.DateTime curDateTime = System.DateTime.Now;

            // Calls within the write period return before touching anything; DateTimeLastWrite is
            // updated only when a pass goes ahead.
            if ((curDateTime - Status.SitechDriver.DateTimeLastWrite).TotalSeconds < Config.SitechDriver.TimePeriodWrite_Seconds) return;

            Status.SitechDriver.DateTimeLastWrite = curDateTime;
          
            // The simulator only copies the requested rates into Status, where ServiceRead
            // integrates them.
            if (Config.SitechDriver.IsSimulator)
            {
                Status.SitechDriver.Phi.RateSetCountsPerSec = Request.SitechDriver.Phi.Flag_RateSet_CountsPerSec;
                Status.SitechDriver.Theta.RateSetCountsPerSec = Request.SitechDriver.Theta.Flag_RateSet_CountsPerSec;
                return;
            }
            else
            {
                // A request newer than the last send triggers GotoACS. Once a send has happened
                // after the request, the flag is cleared 0.5 s later, so one request yields a
                // single command. Leave requests are looked at only when no enter request is
                // pending.
                if (Request.SitechDriver.Flag_EnterACS)
                {
                    if (dtGotoACS_Sent < Request.SitechDriver.Flag_EnterACS_DateTime)
                    {
                        dtGotoACS_Sent = System.DateTime.Now;
                        GotoACS();
                    }
                    else
                    {
                        if ((System.DateTime.Now - dtGotoACS_Sent).TotalSeconds > 0.5)
                        {
                            Request.SitechDriver.Flag_EnterACS = false;
                        }
                    }
                }
                else if (Request.SitechDriver.Flag_LeaveACS)
                {
                    // Same pattern as the enter request, using the leave request time.
                    if (dtGotoACS_Sent < Request.SitechDriver.Flag_LeaveACS_DateTime)
                    {
                        dtGotoACS_Sent = System.DateTime.Now;
                        GotoOutOfACS();
                    }
                    else
                    {
                        if ((System.DateTime.Now - dtGotoACS_Sent).TotalSeconds > 0.5)
                        {
                            Request.SitechDriver.Flag_LeaveACS = false;
                        }
                    }
                }


                // The request flag is cleared before writing, so a failed write is logged but not
                // retried.
                if (Status.SitechDriver.RequestBlinkyResetPhi)
                {
                    byte[] bytesToSend = new byte[4] { 89, 65, 13, 88 };
                   
                    Status.SitechDriver.RequestBlinkyResetPhi = false;
                    try
                    {
                        serialPort.Write(bytesToSend, 0, bytesToSend.Length);
                    }
                    catch
                    {
                        Log.WriteString("Sitech, Could not write to port");
                    }
                }
                else if (Status.SitechDriver.RequestBlinkyResetTheta)
                {
                    byte[] bytesToSend = new byte[4] { 88, 65, 13, 89 };
                   
                    Status.SitechDriver.RequestBlinkyResetTheta = false;
                    try
                    {
                        serialPort.Write(bytesToSend, 0, bytesToSend.Length);
                    }
                    catch
                    {
                        Log.WriteString("Sitech, Could not write to port");
                    }
                }
                else
                if (Request.SitechDriver.Phi.Flag_EncoderAxisSet)
                {
                    // Encoder-set frames are spaced at least 0.1 s apart across all four kinds. An
                    // early return here also skips the rate frame for this pass, and the flag
                    // stays set for a later pass.
                    if ((System.DateTime.Now - dtLastSendEncoderSet).TotalSeconds < 0.1)
                    {
                        return;
                    }
                    else
                    {
                        dtLastSendEncoderSet = System.DateTime.Now;
                        Request.SitechDriver.Phi.Flag_EncoderAxisSet = false;
                        // The frame is two fixed bytes, the value rounded to a whole number as
                        // ASCII digits, one fixed byte, and a one-byte checksum, so its length is
                        // the digit count plus 4. Example: 1234.6 becomes the digits 1235 and an
                        // 8-byte frame.
                        byte[] bytesInput = System.Text.Encoding.ASCII.GetBytes(Request.SitechDriver.Phi.Flag_EncoderAxisValue.ToString("0"));
                        byte[] bytesOut = new byte[bytesInput.Length + 4];
                        bytesOut[0] = 89;
                        bytesOut[1] = 90;
                        for (int i = 0; i < bytesInput.Length; i++)
                        {
                            bytesOut[i + 2] = bytesInput[i];
                        }
                        bytesOut[bytesOut.Length - 2] = 13;
                        calculateCheckSum_OneByte(ref bytesOut);
                        // This write is not wrapped in a try block, so a port error propagates to
                        // the caller of ServiceWrite.
                        serialPort.Write(bytesOut, 0, bytesOut.Length);
                    }
                }
                else if (Request.SitechDriver.Phi.Flag_EncoderMotorSet)
                {
                    if ((System.DateTime.Now - dtLastSendEncoderSet).TotalSeconds < 0.1)
                    {
                        return;
                    }
                    else
                    {
                        dtLastSendEncoderSet = System.DateTime.Now;
                        Request.SitechDriver.Phi.Flag_EncoderMotorSet = false;
                        // Same layout as the axis set; only the second byte differs.
                        byte[] bytesInput = System.Text.Encoding.ASCII.GetBytes(Request.SitechDriver.Phi.Flag_EncoderMotorValue.ToString("0"));
                        byte[] bytesOut = new byte[bytesInput.Length + 4];
                        bytesOut[0] = 89;
                        bytesOut[1] = 70;
                        for (int i = 0; i < bytesInput.Length; i++)
                        {
                            bytesOut[i + 2] = bytesInput[i];
                        }
                        bytesOut[bytesOut.Length - 2] = 13;
                        calculateCheckSum_OneByte(ref bytesOut);
                        serialPort.Write(bytesOut, 0, bytesOut.Length);
                    }
                }
                else if (Request.SitechDriver.Theta.Flag_EncoderAxisSet)
                {
                    if ((System.DateTime.Now - dtLastSendEncoderSet).TotalSeconds < 0.1)
                    {
                        return;
                    }
                    else
                    {
                        dtLastSendEncoderSet = System.DateTime.Now;
                        Request.SitechDriver.Theta.Flag_EncoderAxisSet = false;
                        // Theta frames use a different first byte from the Phi frames but the same
                        // second bytes.
                        byte[] bytesInput = System.Text.Encoding.ASCII.GetBytes(Request.SitechDriver.Theta.Flag_EncoderAxisValue.ToString("0"));
                        byte[] bytesOut = new byte[bytesInput.Length + 4];
                        bytesOut[0] = 88;
                        bytesOut[1] = 90;
                        for (int i = 0; i < bytesInput.Length; i++)
                        {
                            bytesOut[i + 2] = bytesInput[i];
                        }
                        bytesOut[bytesOut.Length - 2] = 13;
                        calculateCheckSum_OneByte(ref bytesOut);
                        serialPort.Write(bytesOut, 0, bytesOut.Length);
                    }
                }
                else if (Request.SitechDriver.Theta.Flag_EncoderMotorSet)
                {
                    if ((System.DateTime.Now - dtLastSendEncoderSet).TotalSeconds < 0.1)
                    {
                        return;
                    }
                    else
                    {
                        dtLastSendEncoderSet = System.DateTime.Now;
                        Request.SitechDriver.Theta.Flag_EncoderMotorSet = false;
                        byte[] bytesInput = System.Text.Encoding.ASCII.GetBytes(Request.SitechDriver.Theta.Flag_EncoderMotorValue.ToString("0"));
                        byte[] bytesOut = new byte[bytesInput.Length + 4];
                        bytesOut[0] = 88;
                        bytesOut[1] = 70;
                        for (int i = 0; i < bytesInput.Length; i++)
                        {
                            bytesOut[i + 2] = bytesInput[i];
                        }
                        bytesOut[bytesOut.Length - 2] = 13;
                        calculateCheckSum_OneByte(ref bytesOut);
                        serialPort.Write(bytesOut, 0, bytesOut.Length);
                    }
                }
                else
                {
                    // The rate frame is a 5-byte header, then the Theta target, Theta speed, Phi
                    // target and Phi speed as 32-bit integers in the machine's byte order, then 16
                    // zero bytes, 37 bytes in all; sendMessage adds 2 checksum bytes, for 39 bytes
                    // on the wire.
                    byte[] header = new byte[5] { 89, 88, 82, 13, 239 };
                    // The target position sits well past the current motor count in the direction
                    // of travel: +1e6 counts forward or -1e8 back. The direction is that of the
                    // requested rate, the one sent in this frame.
                    byte[] targetTheta = BitConverter.GetBytes((int)(Status.SitechDriver.Theta.EncCountsMotor + 1.0E6));
                    if (Request.SitechDriver.Theta.Flag_RateSet_CountsPerSec < 0)
                        targetTheta = BitConverter.GetBytes((int)(Status.SitechDriver.Theta.EncCountsMotor - 1.0E8));
                    // The requested rate is copied into Status here, so Status shows the rate last
                    // sent. The speed field carries only the magnitude, and the sign goes into the
                    // target: -100 counts/s sends speed 3356 with the lower target.
                    Status.SitechDriver.Theta.RateSetCountsPerSec = Request.SitechDriver.Theta.Flag_RateSet_CountsPerSec;
                    byte[] SpeedTheta = BitConverter.GetBytes(Theta.CountsPerSec2MotorSpeed(Status.SitechDriver.Theta.RateSetCountsPerSec));
                    if (Status.SitechDriver.Theta.RateSetCountsPerSec < 0)
                        SpeedTheta = BitConverter.GetBytes(Theta.CountsPerSec2MotorSpeed(-Status.SitechDriver.Theta.RateSetCountsPerSec));
                    byte[] targetPhi = BitConverter.GetBytes((int)(Status.SitechDriver.Phi.EncCountsMotor + 1.0E6));
                    if (Request.SitechDriver.Phi.Flag_RateSet_CountsPerSec < 0)
                        targetPhi = BitConverter.GetBytes((int)(Status.SitechDriver.Phi.EncCountsMotor - 1.0E8));
                    Status.SitechDriver.Phi.RateSetCountsPerSec = Request.SitechDriver.Phi.Flag_RateSet_CountsPerSec;
                    byte[] SpeedPhi = BitConverter.GetBytes(Phi.CountsPerSec2MotorSpeed(Status.SitechDriver.Phi.RateSetCountsPerSec));
                    if (Status.SitechDriver.Phi.RateSetCountsPerSec < 0)
                    {
                        SpeedPhi = BitConverter.GetBytes(Phi.CountsPerSec2MotorSpeed(-Status.SitechDriver.Phi.RateSetCountsPerSec));                     
                    }
                    // These four all-zero blocks fill bytes 21 to 36 of the frame.
                    byte[] Dummypart = new byte[4];
                    byte[] Dummypart2 = new byte[4];
                    byte[] Dummypart3 = new byte[4];
                    byte[] Dummypart4 = new byte[4];


                    byte[] bytesToSend = new byte[header.Length + targetTheta.Length + SpeedTheta.Length + targetPhi.Length + SpeedPhi.Length + Dummypart.Length + Dummypart2.Length + Dummypart3.Length + Dummypart4.Length];

                    Array.Copy(header, 0, bytesToSend, 0, header.Length);
                    int offset = header.Length;

                    Array.Copy(targetTheta, 0, bytesToSend, offset, targetTheta.Length);
                    offset = offset + targetTheta.Length;

                    Array.Copy(SpeedTheta, 0, bytesToSend, offset, SpeedTheta.Length);
                    offset = offset + SpeedTheta.Length;

                    Array.Copy(targetPhi, 0, bytesToSend, offset, targetPhi.Length);
                    offset = offset + targetPhi.Length;

                    Array.Copy(SpeedPhi, 0, bytesToSend, offset, SpeedPhi.Length);
                    offset = offset + SpeedPhi.Length;

                    Array.Copy(Dummypart, 0, bytesToSend, offset, Dummypart.Length);
                    offset = offset + Dummypart.Length;

                    Array.Copy(Dummypart2, 0, bytesToSend, offset, Dummypart2.Length);
                    offset = offset + Dummypart2.Length;

                    Array.Copy(Dummypart3, 0, bytesToSend, offset, Dummypart3.Length);
                    offset = offset + Dummypart3.Length;

                    Array.Copy(Dummypart4, 0, bytesToSend, offset, Dummypart4.Length);
                    // The offset is not advanced after the last block because nothing follows it.
                    sendMessage(bytesToSend);
                }
            }
        }

        /// <summary>
        /// Appends CalculateCheckSumNew's two bytes after a copy of the frame and writes the
        /// result; a write failure is logged and the frame is dropped.
        /// </summary>
        private void sendMessage(byte[] inputArray)
        {
            byte[] bytesToSend = new byte[inputArray.Length + 2];
            Array.Copy(inputArray, bytesToSend, bytesToSend.Length - 2);
            Array.Copy(CalculateCheckSumNew(inputArray), 0, bytesToSend, bytesToSend.Length - 2, 2);
            try
            {
                serialPort.Write(bytesToSend, 0, bytesToSend.Length);
            }
            catch
            {
                Log.WriteString("Sitech, Could not write to port");
            }
        }

        /// <summary>
        /// Sets 19200 baud, 8 data bits, no parity, one stop bit, no handshake, a 32 KiB read
        /// buffer and one-second read and write timeouts; the port name comes from Config.
        /// </summary>
        internal void InitializeComPort()
        {
            serialPort = new System.IO.Ports.SerialPort();
            serialPort.BaudRate = 19200;
            serialPort.PortName = Config.SitechDriver.ComPortString;
            serialPort.Parity = System.IO.Ports.Parity.None;
            serialPort.DataBits = 8;
            serialPort.StopBits = System.IO.Ports.StopBits.One;
            serialPort.ReadBufferSize = 32768;
            serialPort.ReadTimeout = 1000; //milliseconds
            serialPort.WriteTimeout = 1000;
            serialPort.Handshake = System.IO.Ports.Handshake.None;
        }

    }

    /// <summary>
    /// Per-axis helper that records which axis it serves and converts rates to the controller's
    /// speed integer.
    /// </summary>
    class DriverSitechChannel
    {
        /// <summary>
        /// True only when the channel is constructed with the SitechPhi address.
        /// </summary>
        internal bool IsPhi;

        internal DriverSitechChannel(int theID)
        {
            if (theID == (int)enumAddress.SitechPhi)
                IsPhi = true;
            else
                IsPhi = false;

        }

        /// <summary>
        /// Scales counts per second by a fixed factor and rounds to the nearest integer, with exact
        /// halves going to the even neighbor. Example: 100 counts/s gives 3355.66, sent as 3356.
        /// Negative input gives a negative result, which is why ServiceWrite passes the magnitude.
        /// </summary>
        internal int CountsPerSec2MotorSpeed(double inputCountsPerSec)
        {
            return (int)Math.Round(inputCountsPerSec * 33.5565796210956);
        }
    }
}
