// Stand-in for the MaxIm DL camera object (COM is not available here). Only the members that
// CALNONO calls (MaximCam.cs, FormConfig.2.cs) exist. The two MaxIm enums of
// 003_MaxIm/src/Interop.MaxIm.cs stay in CALNONO; this assembly defines no enum.
using System;
using System.Runtime.InteropServices;

namespace MaxIm
{
    [ProgId("MaxIm.CCDCamera")]
    public class CCDCamera
    {
        private DateTime _exposureEnd = DateTime.MaxValue;
        private bool _exposing;

        public bool LinkEnabled { get; set; }
        public bool DisableAutoShutdown { get; set; }
        public short BinX { get; set; } = 1;
        public short BinY { get; set; } = 1;
        public short StartX { get; set; }
        public short StartY { get; set; }
        public short NumX { get; set; } = 512;
        public short NumY { get; set; } = 512;
        public short CameraXSize => 512;
        public short CameraYSize => 512;
        public object ReadoutModes => new object[0];
        public short ReadoutMode { get; set; }
        public short Filter { get; set; }

        /// <summary>2 while exposing, 0 when idle.</summary>
        public short CameraStatus { get { CheckLinked(); return (short)(_exposing && !ImageReady ? 2 : 0); } }

        public bool ImageReady { get { CheckLinked(); return _exposing && DateTime.Now >= _exposureEnd; } }

        public bool Expose(double duration, int light, int filter)
        {
            CheckLinked();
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
                throw new InvalidOperationException("No image");
            System.IO.File.WriteAllBytes(path, new byte[0]);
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
