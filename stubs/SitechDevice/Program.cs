// SitechDevice: a stand-in for the Sitech servo controller of the mount, for runs and tests
// without the hardware. It reads the bytes that DriverSitech (005_CALNONO/src/DriverSitech.cs)
// sends on standard input and writes the controller's replies on standard output; socat joins it
// to a pseudo-terminal:
//   socat PTY,link=/dev/ttyUSB92,raw,echo=0 EXEC:"mono stubs/SitechDevice/bin/Debug/net48/SitechDevice.exe"
// It logs each command but the rate frame on standard error.
//
// Axis X is Theta, axis Y is Phi. Integers are 32-bit little-endian.
// ck1 = 255 - (byte-wrapped sum of the bytes before it); ck2 = two bytes, the low byte of the
// 16-bit sum of the bytes it covers, then 255 - its high byte. A ck1 after "\r" is taken when it
// matches (the connect string comes without one).
//   "YXY1\r"                    enter ACS mode (binary rate frames); sent at connect
//   "YXY0\r" ck1                leave ACS mode
//   "YA\r" ck1, "XA\r" ck1      clear the Phi / Theta blinky bit
//   "YZ<n>\r" ck1, "XZ<n>\r" ck1   preset the Phi / Theta axis count to the ASCII integer n
//   "YF<n>\r" ck1, "XF<n>\r" ck1   preset the Phi / Theta motor count
//   "YXR\r" ck1, 32 bytes, ck2 of those 32 bytes: rate frame. Theta target motor count, Theta
//       speed, Phi target, Phi speed, 16 zero bytes. Speed is counts per second * 33.5565796210956;
//       each motor runs towards its target at that speed and the axis count follows it through the
//       gear ratio. In ACS mode the controller answers with the 41-byte status frame:
//   [0] 0, [1..4] Theta motor count, [5..8] Phi motor, [9..12] Theta axis, [13..16] Phi axis,
//   [17..19] 0, [20] digital inputs, [21..24] 0, [25..28] millisecond clock, [29..38] 0,
//   [39..40] ck2 of bytes 0..38.
//   Digital inputs: bit 0 / bit 4 Theta / Phi handpad (set while no button is pressed; no button
//   is ever pressed here), bit 1 / bit 5 Theta / Phi blinky (set at power-up until reset),
//   bit 2 / bit 3 Phi / Theta home sensor: on while the axis is in the first half of its turn.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;

class SitechDevice
{
    const double SpeedUnitsPerCountPerSec = 33.5565796210956;

    class Axis
    {
        public double Motor, AxisCount, Target, CountsPerSec;
        public double CountsPerRevMotor, CountsPerRevAxis;
        public bool Blinky = true;

        public void Advance(double seconds)
        {
            double step = Math.Min(Math.Abs(Target - Motor), CountsPerSec * seconds) * Math.Sign(Target - Motor);
            Motor += step;
            AxisCount += step * CountsPerRevAxis / CountsPerRevMotor;
        }

        public bool Home
        {
            get { double turn = AxisCount / CountsPerRevAxis; return turn - Math.Floor(turn) < 0.5; }
        }
    }

    static Axis theta = new Axis { CountsPerRevMotor = 11797925, CountsPerRevAxis = 14351984 };
    static Axis phi = new Axis { CountsPerRevMotor = 11797925, CountsPerRevAxis = 14352714 };
    static bool acs;
    static Stopwatch clock = Stopwatch.StartNew();
    static double lastSeconds;
    static Stream input = Console.OpenStandardInput(), output = Console.OpenStandardOutput();
    static int pushedBack = -1;

    static int ReadByte()
    {
        int b = pushedBack;
        pushedBack = -1;
        return b >= 0 ? b : input.ReadByte();
    }

    static void Main()
    {
        var line = new List<byte>();
        int b;
        while ((b = ReadByte()) >= 0)
        {
            line.Add((byte)b);
            if (b != 13) { if (line.Count > 32) line.Clear(); continue; }
            byte sum = 0;
            foreach (byte x in line) sum += x;
            int next = ReadByte();
            if (next >= 0 && next != (byte)(255 - sum)) pushedBack = next;
            string cmd = Encoding.ASCII.GetString(line.ToArray(), 0, line.Count - 1);
            line.Clear();
            Advance();
            if (cmd == "YXR") RateFrame();
            else Command(cmd);
        }
    }

    static void Advance()
    {
        double now = clock.Elapsed.TotalSeconds;
        theta.Advance(now - lastSeconds);
        phi.Advance(now - lastSeconds);
        lastSeconds = now;
    }

    static void Command(string cmd)
    {
        Console.Error.WriteLine("SitechDevice: " + cmd);
        if (cmd == "YXY1" || cmd == "YXY0") { acs = cmd == "YXY1"; return; }
        if (cmd.Length < 2) return;
        Axis axis = cmd[0] == 'Y' ? phi : cmd[0] == 'X' ? theta : null;
        if (axis == null) return;
        long n;
        if (cmd == "YA" || cmd == "XA") axis.Blinky = false;
        else if (cmd[1] == 'Z' && long.TryParse(cmd.Substring(2), out n)) axis.AxisCount = n;
        else if (cmd[1] == 'F' && long.TryParse(cmd.Substring(2), out n)) axis.Motor = n;
    }

    static void RateFrame()
    {
        byte[] data = new byte[34];
        for (int i = 0; i < data.Length; i++)
        {
            int b = ReadByte();
            if (b < 0) return;
            data[i] = (byte)b;
        }
        byte[] ck = Checksum(data, 32);
        if (ck[0] != data[32] || ck[1] != data[33])
        {
            Console.Error.WriteLine("SitechDevice: rate frame checksum error");
            return;
        }
        theta.Target = BitConverter.ToInt32(data, 0);
        theta.CountsPerSec = BitConverter.ToInt32(data, 4) / SpeedUnitsPerCountPerSec;
        phi.Target = BitConverter.ToInt32(data, 8);
        phi.CountsPerSec = BitConverter.ToInt32(data, 12) / SpeedUnitsPerCountPerSec;
        if (acs) SendStatus();
    }

    static void SendStatus()
    {
        byte[] frame = new byte[41];
        Put(frame, 1, theta.Motor);
        Put(frame, 5, phi.Motor);
        Put(frame, 9, theta.AxisCount);
        Put(frame, 13, phi.AxisCount);
        frame[20] = (byte)(0x11 | (theta.Blinky ? 0x02 : 0) | (phi.Home ? 0x04 : 0) | (theta.Home ? 0x08 : 0) | (phi.Blinky ? 0x20 : 0));
        Put(frame, 25, clock.ElapsedMilliseconds);
        Checksum(frame, 39).CopyTo(frame, 39);
        output.Write(frame, 0, frame.Length);
        output.Flush();
    }

    static void Put(byte[] frame, int offset, double value)
    {
        BitConverter.GetBytes((int)Math.Round(value)).CopyTo(frame, offset);
    }

    static byte[] Checksum(byte[] bytes, int count)
    {
        ushort sum = 0;
        for (int i = 0; i < count; i++) sum += bytes[i];
        return new byte[] { (byte)(sum & 0xFF), (byte)(255 - (sum >> 8)) };
    }
}
