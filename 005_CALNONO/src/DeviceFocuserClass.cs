/*
 * Converts between EFA axis 0 encoder counts and focuser microns. Each write pass turns focuser
 * rate or target requests into driver commands, and each read pass copies the axis's position,
 * target and motion flags back into Status.Focuser.
 */
using TalviRen;
using System;

namespace CALNONO
{
    class DeviceFocuserClass
    {
        internal int ID;
        internal int DriverID;

        private double previousPosition = 0;
        private DateTime dtPreviousPosition = DateTime.Now;

        internal DeviceFocuserClass(int newDeviceID, int newDriverID)
        {
            ID = newDeviceID;
            DriverID = newDriverID;
        }
        internal void ServiceWriteToDriver()
        {


            // A rate request also clears any pending target. If both are set in the same pass,
            // only the rate is sent and the goto is dropped.
            if (Request.Focuser.NewRate_Flag)
            {
                double rateUnit = Request.Focuser.NewRate_MicronsPerSec * Config.Focuser.EncoderCountsPerUnit;
                // In reversed direction the counts run opposite to the microns, so the rate sign
                // flips to match ConvertUnitToEncoder.
                if (Config.Focuser.ReversePositiveDirection)
                    rateUnit = -rateUnit;

                Request.EFADriver.RateEncoderPerSec(0, rateUnit);

                Request.Focuser.NewRate_Flag = false;
                Request.Focuser.NewTarget_Flag = false;
            }
            if (Request.Focuser.NewTarget_Flag)
            {
                Request.EFADriver.Goto_Encoder(0, ConvertUnitToEncoder(Request.Focuser.NewTarget_Micron));

                Log.WriteString(String.Format("Focuser, Goto {0:0.000}", Request.Focuser.NewTarget_Micron));

                Request.Focuser.NewTarget_Flag = false;
            }


        }
        internal void ServiceGetStatusFromDriver()
        {
            DateTime dtnow = DateTime.Now;
            Status.Focuser.PositionMicron = ConvertEncoderToUnit(Status.EFADriver.PositionEncoder[0]);
            Status.Focuser.LastPositionUpdate = Status.EFADriver.PositionEncoder_DateTime[0];
            Status.Focuser.TargetMicron = ConvertEncoderToUnit(Status.EFADriver.EncoderTargetFinalGoto[0]);
            Status.Focuser.IsMoving = Status.EFADriver.IsMoving[0];
            Status.Focuser.IsMovingGoto = Status.EFADriver.IsMovingGoto[0];

            // Update rate unit.
            Status.Focuser.RateMeasuredMicronPerSec = (Status.Focuser.PositionMicron - previousPosition) / (dtnow - dtPreviousPosition).TotalSeconds;

            // Remembering this pass's position and time makes the next measured rate span exactly
            // one read interval. The first pass compares against 0 µm, so its rate counts the
            // whole starting position as movement.
            previousPosition = Status.Focuser.PositionMicron;
            dtPreviousPosition = dtnow;
        }

        internal static double ConvertEncoderToUnit(double Encoder)
        {
            double temp = 0;

            // When reversed, microns grow as counts fall from MinPositionEncoder. Example: with 10
            // counts per micron, offset 0 and MinPositionEncoder 1000, 800 counts gives (1000 -
            // 800) / 10 = 20 µm.
            if (Config.Focuser.ReversePositiveDirection)
            {
                temp = (Config.EFA.MinPositionEncoder[0] - Encoder) / Config.Focuser.EncoderCountsPerUnit;
            }
            else
            {
                temp = Encoder / Config.Focuser.EncoderCountsPerUnit;
            }

            temp += Config.Focuser.Offset;

            return temp;
        }
        internal static double ConvertUnitToEncoder(double Unit)
        {
            double temp = 0;

            // This is the exact inverse of ConvertEncoderToUnit. With the same numbers, 20 µm
            // gives 1000 - 20 * 10 = 800 counts.
            if (Config.Focuser.ReversePositiveDirection)
            {
                temp = Config.EFA.MinPositionEncoder[0] - (Unit - Config.Focuser.Offset) * Config.Focuser.EncoderCountsPerUnit;
            }
            else
            {
                temp = (Unit - Config.Focuser.Offset) * Config.Focuser.EncoderCountsPerUnit;
            }

            return temp;

        }
    }
}
