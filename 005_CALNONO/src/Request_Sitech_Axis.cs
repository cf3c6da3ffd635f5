/*
 * Holds one SiTech axis's requests: a rate in counts per second stored without a flag, plus
 * axis-encoder and motor-encoder set values, each raised by its own flag. A rate call just
 * overwrites the stored value, while each encoder set writes its value and then raises its flag.
 */
namespace CALNONO
{
    class Request_Sitech_Axis
    {

        internal bool IsPhi = false;

        internal double Flag_RateSet_CountsPerSec = 0.0;

        internal bool Flag_EncoderAxisSet = false;
        internal double Flag_EncoderAxisValue = 0.0;
        internal bool Flag_EncoderMotorSet = false;
        internal double Flag_EncoderMotorValue = 0.0;


        internal Request_Sitech_Axis(bool isPhi)
        {
            if (isPhi)
            {
                IsPhi = true;
            }
            else
            {
                IsPhi = false;
            }
        }

        internal void RateCountsPerSec(double newRate)
        {
            Flag_RateSet_CountsPerSec = newRate;
        }


        /// <summary>
        /// The value is written before the flag is raised.
        /// </summary>
        internal void EncoderAxisSet(double encValue)
        {
            Flag_EncoderAxisValue = encValue;
            Flag_EncoderAxisSet = true;
        }

        internal void EncoderMotorSet(double encValue)
        {
            Flag_EncoderMotorValue = encValue;
            Flag_EncoderMotorSet = true;
        }
    }
}
