/*
 * Limits the rate sent to one mount axis, so that it changes no faster than the axis's configured
 * maximum acceleration and never exceeds its maximum speed. Each channel keeps its last approved
 * rate and last call time, and each call's allowed change is scaled by the time since the previous
 * call.
 */
using TalviRen;
using System;

namespace CALNONO
{
    class DeviceMountChannel
    {
        internal bool IsPhi;
        internal int ID;
        internal string idString;

        DateTime dtLastService;
        double rateLastSent = 0;

        internal DeviceMountChannel(int theID)
        {
            ID = theID;
            // Only the MountPhi address makes a Phi channel; every other address becomes Theta.
            if (theID == (int)enumAddress.MountPhi)
            {
                idString = "Phi";
                IsPhi = true;
            }
            else
            {
                IsPhi = false;
                idString = "Theta";
            }
        }
        internal double ServiceReturnApprovedRate(double desiredRate)
        {
            DateTime dt = System.DateTime.Now;
            
            // dtLastService starts at DateTime.MinValue, so the first call uses this 0.05 s step
            // instead of a huge elapsed time.
            double elapsedTime_Sec = 0.05;// in seconds, also for the first call
          
            try
            {
                TimeSpan ts = (dt - dtLastService);
                if (dtLastService != DateTime.MinValue)
                    elapsedTime_Sec = ts.TotalSeconds;
            }
            catch
            {
                // do nothing
            }

            // A second call with the same clock reading returns the previous rate without moving
            // the timestamp.
            if (elapsedTime_Sec <= 0)
                return rateLastSent;// same dt - do not service again

            dtLastService = dt;

            // NOW WE can servce this.
            double scale;
            double setTarget;
            double setPosition;
            double tracking;
            double maxAccel;
            double maxVel;
            if (IsPhi)
            {
                scale = Config.Mount.Phi.TimeScale;
                setTarget = Status.Mount.Phi.TargetRadians;
                setPosition = Status.Mount.Phi.PositionRadians;
                tracking = Status.Mount.Phi.RateSiderealRadPerSec;
                maxAccel = Config.Mount.Phi.MaxAccelRad;
                maxVel = Config.Mount.Phi.MaxVelRad;
            }
            else
            {
                scale = Config.Mount.Theta.TimeScale;
                setTarget = Status.Mount.Theta.TargetRadians;
                setPosition = Status.Mount.Theta.PositionRadians;
                tracking = Status.Mount.Theta.RateSiderealRadPerSec;
                maxAccel = Config.Mount.Theta.MaxAccelRad;
                maxVel = Config.Mount.Theta.MaxVelRad;
            }

            double rate;

            // Adjust based on max accel
            rate = desiredRate;
          
            // The change from the last rate is capped at maxAccel times the elapsed time. Example:
            // with a last rate of 0, maxAccel 0.1, 0.05 s elapsed and a desired rate of 1, the
            // result is 0.005. The speed limit is applied afterwards, so it wins when both limits
            // bind.
            if (rate > rateLastSent + maxAccel * elapsedTime_Sec)
                rate = rateLastSent + maxAccel * elapsedTime_Sec;
            else if (rate < rateLastSent - maxAccel * elapsedTime_Sec)
                rate = rateLastSent - maxAccel * elapsedTime_Sec;

            // Adjust based on max vel
            if (rate > maxVel)
                rate = maxVel;
            else if (rate < -maxVel)
                rate = -maxVel;


            // Return it
            if (rateLastSent != rate)
                rateLastSent = rate;

            // The approved rate becomes the base for the next call's acceleration limit.
            return rate;
        }
    }
    class DeviceMountClass
    {

    }
}
