/*
 * Per-axis mount status: motion state, axis and motor positions, sample buffers of position and
 * error, rates, and home-finding state. The same class serves either axis, with IsPhi chosen at
 * construction, and PositionRadians picks which stored position to report.
 */
using System;
namespace CALNONO
{
    class Status_Mount_Axis
    {
        internal bool HomeMask = false;
        internal int StateOfMotion = (int)enumMountStateOfMotion.NotActive;
        internal bool HandPadButtonActive = false;
      
        /// <summary>
        /// Both sample buffers hold 500 entries.
        /// </summary>
        internal double[] PositionRadiansArray = new double[500];
        /// <summary>
        /// Both position readings start at π/4 rad (45°) until a real reading replaces them.
        /// </summary>
        internal double PositionRadiansAxis = Constants.pi / 4.0;
        internal double PositionRadiansMotor = Constants.pi / 4.0;
        internal double RmsErrorArcsec = 0.0;
        internal double[] PositionErrorArcsecArray = new double[500];
        internal double PositionErrorArcsec = 0.0;
        internal bool IsPhi;
        internal double TargetRadians = 0.0;

        internal double SetRateRadianPerSec_Previous = 0.0;
        internal double RateSetRadianPerSec = 0.0;
        internal double RateSiderealRadPerSec = 0.0;

        //Variables for rate measurement (updated after new device position retrieved)
        internal double PositionLastMeasuredRad = 0.0;
        /// <summary>
        /// MinValue marks that no measurement has been taken yet.
        /// </summary>
        internal DateTime DtLastMeasured = DateTime.MinValue;
        internal double RateMeasuredRadPerSec = 0.0;
        internal double RateMeasuredRadPerSec_Avg10 = 0.0;
        /// <summary>
        /// Write index into the 10-entry rate buffer, which is shaped like a rolling window for the
        /// 10-sample average.
        /// </summary>
        internal int rateMeasuredRadPerSecArray_Index = 0;
        internal double[] rateMeasuredRadPerSecArray = new double[10];

        internal bool Slipped = false;

        internal double HomeRate = 0.0;
        internal bool HomeFindMaskStateLastTime = false;
        internal DateTime HomeFindRateDateTimeLastRateChange = DateTime.Now.AddSeconds(-10.0);
        internal double HomeFindRatePercentage = 1.0;
        internal bool HomeFound_MotorStopped = false;

        internal Status_Mount_Axis(bool isPhi)
        {
            IsPhi = isPhi;
        }

        /// <summary>
        /// Returns the motor-encoder position when Config.Mount.Theta.EncoderTypeMotor is set, and
        /// the axis-encoder position otherwise.
        /// </summary>
        internal double PositionRadians
        {
            get
            {
                if (Config.Mount.Theta.EncoderTypeMotor)
                {
                    return PositionRadiansMotor;
                }
                else
                    return PositionRadiansAxis;
            }
        }
    }
}
