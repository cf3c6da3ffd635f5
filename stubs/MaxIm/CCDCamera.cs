// Stand-in for the MaxIm DL camera objects (MaxIm.CCDCamera, MaxIm.Application); there is no COM
// and no camera here. Only the members that CALNONO calls (MaximCam.cs, FormConfig.Handlers.cs) exist.
// The two MaxIm enums of 003_MaxIm/src/Interop.MaxIm.cs stay in CALNONO; this assembly defines
// none.
//
// Expose starts a timed exposure and asks the program's own server for the focuser position
// (http://<MAXIM_STANDIN_SERVER>/?, default 127.0.0.1:55555, the default Config.Server.Port);
// ImageReady is true once the exposure time has passed. SaveImage writes a 16-bit FITS image of
// the exposed frame with one star at its centre, a Gaussian whose full width at half maximum in
// unbinned pixels is sqrt(3^2 + (0.01 * (position - best))^2), best being
// MAXIM_STANDIN_BEST_FOCUS_MICRON (default 5000 microns): a 3 px seeing disc at focus, growing by
// 1 px per 100 microns of defocus.
using System;
using System.Globalization;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

namespace MaxIm
{
    [ProgId("MaxIm.CCDCamera")]
    public class CCDCamera
    {
        private DateTime _exposureEnd = DateTime.MaxValue;
        private bool _exposing;
        private int _width, _height, _bin;
        private double _exposureSec, _focuserMicron;

        private short _binX = 1, _binY = 1;

        public bool LinkEnabled { get; set; }
        public bool DisableAutoShutdown { get; set; }
        /// <summary>As a camera does, refuses a binning below 1.</summary>
        public short BinX { get { return _binX; } set { _binX = Binning(value); } }
        public short BinY { get { return _binY; } set { _binY = Binning(value); } }
        public short StartX { get; set; }
        public short StartY { get; set; }
        public short NumX { get; set; } = 1024;
        public short NumY { get; set; } = 1024;
        public short CameraXSize => 1024;
        public short CameraYSize => 1024;
        public object ReadoutModes => new object[0];
        public short ReadoutMode { get; set; }
        public short Filter { get; set; }

        /// <summary>2 while exposing, 0 when idle.</summary>
        public short CameraStatus { get { CheckLinked(); return (short)(_exposing && !ImageReady ? 2 : 0); } }

        public bool ImageReady { get { CheckLinked(); return _exposing && DateTime.Now >= _exposureEnd; } }

        public bool Expose(double duration, int light, int filter)
        {
            CheckLinked();
            _bin = Math.Max(1, (int)BinX);
            _width = Math.Max(1, (int)NumX);
            _height = Math.Max(1, (int)NumY);
            _exposureSec = duration;
            _focuserMicron = ReadFocuserMicron();
            _exposureEnd = DateTime.Now.AddSeconds(Math.Max(0, duration));
            _exposing = true;
            return true;
        }

        public void AbortExposure()
        {
            _exposing = false;
        }

        public void SaveImage(string path)
        {
            if (!ImageReady)
                throw new InvalidOperationException("No image to save");
            string best = Environment.GetEnvironmentVariable("MAXIM_STANDIN_BEST_FOCUS_MICRON");
            double bestMicron = string.IsNullOrEmpty(best) ? 5000 : double.Parse(best, CultureInfo.InvariantCulture);
            double defocus = 0.01 * (_focuserMicron - bestMicron);
            double fwhm = Math.Sqrt(9 + defocus * defocus) / _bin;

            var header = new StringBuilder();
            Card(header, "SIMPLE", "T");
            Card(header, "BITPIX", "16");
            Card(header, "NAXIS", "2");
            Card(header, "NAXIS1", _width.ToString(CultureInfo.InvariantCulture));
            Card(header, "NAXIS2", _height.ToString(CultureInfo.InvariantCulture));
            Card(header, "BZERO", "32768");
            Card(header, "BSCALE", "1");
            Card(header, "EXPTIME", _exposureSec.ToString("0.000", CultureInfo.InvariantCulture));
            Card(header, "XBINNING", _bin.ToString(CultureInfo.InvariantCulture));
            Card(header, "YBINNING", _bin.ToString(CultureInfo.InvariantCulture));
            header.Append("END".PadRight(80));
            while (header.Length % 2880 != 0) header.Append(' ');

            var data = new byte[(2 * _width * _height + 2879) / 2880 * 2880];
            var random = new Random(1);
            double cx = _width / 2.0, cy = _height / 2.0;
            for (int y = 0; y < _height; y++)
                for (int x = 0; x < _width; x++)
                {
                    double r2 = (x + 0.5 - cx) * (x + 0.5 - cx) + (y + 0.5 - cy) * (y + 0.5 - cy);
                    double value = 1000 + random.Next(-20, 21) + 20000 * Math.Exp(-4 * Math.Log(2) * r2 / (fwhm * fwhm));
                    int stored = (int)Math.Round(value) - 32768;
                    int i = 2 * (y * _width + x);
                    data[i] = (byte)(stored >> 8);
                    data[i + 1] = (byte)stored;
                }

            using (var file = File.Create(path))
            {
                byte[] headerBytes = Encoding.ASCII.GetBytes(header.ToString());
                file.Write(headerBytes, 0, headerBytes.Length);
                file.Write(data, 0, data.Length);
            }
        }

        private static void Card(StringBuilder header, string key, string value)
        {
            header.Append((key.PadRight(8) + "= " + value.PadLeft(20)).PadRight(80));
        }

        private static double ReadFocuserMicron()
        {
            string server = Environment.GetEnvironmentVariable("MAXIM_STANDIN_SERVER");
            if (string.IsNullOrEmpty(server)) server = "127.0.0.1:55555";
            var request = (HttpWebRequest)WebRequest.Create("http://" + server + "/?");
            request.Timeout = 5000;
            request.KeepAlive = false;
            request.ReadWriteTimeout = 5000;
            string xml;
            using (var response = request.GetResponse())
            using (var reader = new StreamReader(response.GetResponseStream()))
                xml = reader.ReadToEnd();
            Match m = Regex.Match(xml, "<status><focuser>.*?<position>([-0-9.]+)</position>");
            if (!m.Success)
                throw new InvalidOperationException("Focuser position not reported by " + server);
            return double.Parse(m.Groups[1].Value, CultureInfo.InvariantCulture);
        }

        private static short Binning(short value)
        {
            if (value < 1)
                throw new ArgumentException("Invalid binning " + value);
            return value;
        }

        private void CheckLinked()
        {
            if (!LinkEnabled)
                throw new InvalidOperationException("Camera not linked");
        }
    }

    [ProgId("MaxIm.Application")]
    public class Application
    {
        public bool LockApp { get; set; }
    }
}
