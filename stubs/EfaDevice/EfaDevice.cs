// EfaDevice: a stand-in for the EFA controller, the serial device behind CALNONO's focuser (motor
// channel 0), rotator (channel 1), fans and three temperature sensors. It lets DriverEFA run with
// no device: it reads the driver's frames on standard input and writes the replies on standard
// output; socat joins it to a pseudo-terminal (stubs/start-standins.sh).
//   mono EfaDevice.exe [primaryC ambientC secondaryC]      (temperatures; default 20 15 18)
//
// Frame layout (both ways; the same in DriverEFA):
//   0x3B, length, source, destination, command, data..., checksum
//   length   = the bytes from source through the last data byte (data length + 3)
//   checksum = minus the sum of the bytes from length through the last data byte (mod 256)
//   addresses: PC 0x20, FOC 0x12 (channel 0), ROT 0x13 (channel 1); replies come from the board
//   addressed, to the PC. 24-bit numbers are sent high byte first; positions are raw 24-bit
//   encoder counts, which wrap (the driver decides where they turn negative).
// Commands (request data -> reply data):
//   GET_VERSION 254          ()                      -> (major, minor)
//   MTR_GET_POS 1            ()                      -> (position24)
//   MTR_GOTO 2               (target24, backlash24)  -> ()   ends a slew; a move downward with a
//                            backlash goes to target - backlash first, then up to the target
//   MTR_GOTO_OVER 19         ()                      -> (1 when no goto runs, else 0)
//   MTR_PMSLEW_RATE 36, MTR_NMSLEW_RATE 37 (rate24, counts/s, up / down) -> ()   ends a goto;
//                            rate 0 stops
//   MTR_OFFSET_CNT 4         (position24)            -> ()   the encoder reads this from now on
//   MTR_HARDSTOP_SWITCH 239  (1 on, 0 off)           -> ()   stop detect: a slew that reaches the
//                            hard stop ends there (without it the motor keeps pushing)
//   MTR_SLEWLIMITMIN 26, MTR_SLEWLIMITMAX 27 ()      -> ()   lift that slew limit (none are set here)
//   MTR_FANS_SET_ON_OFF 39   (1 on, 0 off)           -> (fans, 1 on)
//   MTR_FANS_GET_ON_OFF 40   ()                      -> (fans, 1 on)
//   TEMP_SENSOR 38           (sensor 0..2)           -> (sensor, low, high): sixteenths of a
//                            degree C, two's complement, low byte first
// Each channel's travel has a hard stop on the low side, 1000000 counts below where it starts;
// gotos run at 100000 counts/s. A goto that reaches the hard stop ends there.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;

namespace EfaDevice
{
    class Channel
    {
        const double GotoSpeed = 100000;
        double _mech = 1000000;          // counts above the hard stop
        long _offset;                    // encoder = mech + offset, 24 bits
        double _rate;                    // counts/s while slewing
        readonly Queue<double> _gotos = new Queue<double>();
        internal bool StopDetect;

        internal bool GotoOver => _gotos.Count == 0;
        internal int Encoder => (int)(((long)Math.Round(_mech) + _offset) & 0xFFFFFF);

        internal void Advance(double dt)
        {
            while (dt > 0 && _gotos.Count > 0)
            {
                double dist = _gotos.Peek() - _mech;
                if (Math.Abs(dist) > GotoSpeed * dt) { _mech += Math.Sign(dist) * GotoSpeed * dt; dt = 0; }
                else { _mech += dist; dt -= Math.Abs(dist) / GotoSpeed; _gotos.Dequeue(); }
                if (_mech <= 0) { _mech = 0; _gotos.Clear(); }
            }
            if (dt > 0 && _rate != 0)
            {
                _mech += _rate * dt;
                if (_mech <= 0) { _mech = 0; if (StopDetect) _rate = 0; }
            }
        }

        internal void Slew(double rate) { _gotos.Clear(); _rate = rate; }

        internal void Goto(int target, int backlash)
        {
            int delta = (target - Encoder) & 0xFFFFFF;
            double mech = _mech + (delta >= 0x800000 ? delta - 0x1000000 : delta);
            _rate = 0;
            _gotos.Clear();
            if (backlash > 0 && mech < _mech) _gotos.Enqueue(mech - backlash);
            _gotos.Enqueue(mech);
        }

        internal void SetEncoder(int position) { _offset = position - (long)Math.Round(_mech); }
    }

    static class Program
    {
        const byte PC = 0x20, FOC = 0x12, ROT = 0x13;
        static readonly Channel[] Channels = { new Channel(), new Channel() };
        static readonly double[] Celsius = { 20, 15, 18 };
        static bool _fansOn;
        static readonly Stopwatch Clock = Stopwatch.StartNew();
        static double _lastSeconds;
        static Stream _out;

        static void Main(string[] args)
        {
            for (int i = 0; i < args.Length && i < 3; i++)
                Celsius[i] = double.Parse(args[i], CultureInfo.InvariantCulture);
            Stream input = Console.OpenStandardInput();
            _out = Console.OpenStandardOutput();
            var buf = new List<byte>();
            var chunk = new byte[256];
            int n;
            while ((n = input.Read(chunk, 0, chunk.Length)) > 0)
            {
                for (int i = 0; i < n; i++) buf.Add(chunk[i]);
                while (true)
                {
                    int start = buf.IndexOf(0x3B);
                    if (start < 0) { buf.Clear(); break; }
                    buf.RemoveRange(0, start);
                    if (buf.Count < 2 || buf.Count < buf[1] + 3) break;
                    byte[] frame = buf.GetRange(0, buf[1] + 3).ToArray();
                    byte sum = 0;
                    for (int i = 1; i < frame.Length; i++) sum += frame[i];
                    if (sum != 0 || frame[1] < 3) { buf.RemoveAt(0); continue; }
                    buf.RemoveRange(0, frame.Length);
                    Handle(frame);
                }
            }
        }

        static void Handle(byte[] f)
        {
            byte board = f[3], cmd = f[4];
            if (f[2] != PC || (board != FOC && board != ROT)) return;
            double now = Clock.Elapsed.TotalSeconds;
            foreach (var c in Channels) c.Advance(now - _lastSeconds);
            _lastSeconds = now;
            Channel ch = Channels[board == FOC ? 0 : 1];
            int dataLength = f[1] - 3;
            int Number(int at) => (f[5 + at] << 16) | (f[6 + at] << 8) | f[7 + at];
            byte[] reply;
            switch (cmd)
            {
                case 254: reply = new byte[] { 1, 0 }; break;
                case 1: int p = ch.Encoder; reply = new[] { (byte)(p >> 16), (byte)(p >> 8), (byte)p }; break;
                case 2 when dataLength == 6: ch.Goto(Number(0), Number(3)); reply = new byte[0]; break;
                case 19: reply = new[] { (byte)(ch.GotoOver ? 1 : 0) }; break;
                case 36 when dataLength == 3: ch.Slew(Number(0)); reply = new byte[0]; break;
                case 37 when dataLength == 3: ch.Slew(-Number(0)); reply = new byte[0]; break;
                case 4 when dataLength == 3: ch.SetEncoder(Number(0)); reply = new byte[0]; break;
                case 239 when dataLength == 1: ch.StopDetect = f[5] != 0; reply = new byte[0]; break;
                case 26: case 27: reply = new byte[0]; break;
                case 39 when dataLength == 1: _fansOn = f[5] != 0; reply = new[] { (byte)(_fansOn ? 1 : 0) }; break;
                case 40: reply = new[] { (byte)(_fansOn ? 1 : 0) }; break;
                case 38 when dataLength == 1 && f[5] < 3:
                    int t = (int)Math.Round(Celsius[f[5]] * 16) & 0xFFFF;
                    reply = new[] { f[5], (byte)t, (byte)(t >> 8) };
                    break;
                default: return;
            }
            Send(board, cmd, reply);
        }

        static void Send(byte from, byte cmd, byte[] data)
        {
            var frame = new byte[data.Length + 6];
            frame[0] = 0x3B;
            frame[1] = (byte)(data.Length + 3);
            frame[2] = from;
            frame[3] = PC;
            frame[4] = cmd;
            data.CopyTo(frame, 5);
            byte sum = 0;
            for (int i = 1; i < frame.Length - 1; i++) sum += frame[i];
            frame[frame.Length - 1] = (byte)-sum;
            _out.Write(frame, 0, frame.Length);
            _out.Flush();
        }
    }
}
