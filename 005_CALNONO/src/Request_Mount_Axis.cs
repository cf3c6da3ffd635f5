/*
 * Holds one mount axis's requested manual rate in radians per second; Stop sets it to zero.
 */
namespace CALNONO
{
    class Request_Mount_Axis
    {
        internal double Flag_RateManual_RadianPerSec = 0.0;

        internal Request_Mount_Axis(bool isPhi)
        {

        }

        internal void Stop()
        {
            RateManual(0);
        }

        internal void RateManual(double newRate)
        {
            Flag_RateManual_RadianPerSec = newRate;
        }
    }
}
