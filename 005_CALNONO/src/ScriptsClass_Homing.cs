using System;

namespace CALNONO
{
    /// <summary>
    /// Homing of an EFA channel (0 focuser, 1 rotator): with stop detect on and the low range limit
    /// off, the channel slews down onto its hard stop; once it has stopped there, the encoder is
    /// reset to Config.EFA.HomeEncoder and stop detect is turned off again. A stop request ends it
    /// at any step.
    /// </summary>
    partial class ScriptsClass
    {
        int[] homingStep = new int[2];
        DateTime[] dtHomingStep = new DateTime[2];

        partial void ServiceHoming()
        {
            for (int ch = 0; ch < 2; ch++)
            {
                if (Request.Scripts.HomingStop_Flag[ch])
                {
                    Request.Scripts.HomingStop_Flag[ch] = false;
                    Request.Scripts.HomingStart_Flag[ch] = false;
                    if (Status.Scripts.HomingState[ch] != (int)enumEfaMotorHomingState.NotActive)
                    {
                        Request.EFADriver.SetStopDetect(ch, false);
                        EndHoming(ch, "stopped");
                    }
                }

                if (Request.Scripts.HomingStart_Flag[ch])
                {
                    Request.Scripts.HomingStart_Flag[ch] = false;
                    if (Status.EFADriver.IsConnected)
                    {
                        Status.Scripts.HomingState[ch] = (int)enumEfaMotorHomingState.Active;
                        homingStep[ch] = 1;
                        dtHomingStep[ch] = DateTime.Now;
                        Request.EFADriver.SetStopDetect(ch, true);
                        Request.EFADriver.TurnOffRangeLimitMin(ch);
                        Log.WriteString("Homing " + ch + ", started");
                    }
                }

                if (Status.Scripts.HomingState[ch] == (int)enumEfaMotorHomingState.NotActive)
                    continue;

                if (!Status.EFADriver.IsConnected)
                {
                    EndHoming(ch, "ended, not connected");
                    continue;
                }

                switch (homingStep[ch])
                {
                    case 1:
                        // slew down once stop detect and the range limit have gone out
                        if (Status.EFADriver.DateTimeSuccessfullySentStopDetectOn[ch] >= dtHomingStep[ch]
                            && Status.EFADriver.DateTimeSuccessfullySent_TurnOffRangeLimitMin[ch] >= dtHomingStep[ch])
                        {
                            Request.EFADriver.RateEncoderPerSec(ch, -Config.EFA.MaxSpeedEncPerSec[ch]);
                            homingStep[ch] = 2;
                            dtHomingStep[ch] = DateTime.Now;
                        }
                        break;
                    case 2:
                        // on the hard stop when a position read over a second after the slew began
                        // shows the channel no longer moving
                        if ((Status.EFADriver.PositionEncoder_DateTime[ch] - dtHomingStep[ch]).TotalSeconds > 1
                            && !Status.EFADriver.IsMoving[ch])
                        {
                            Request.EFADriver.RateEncoderPerSec(ch, 0);
                            Request.EFADriver.ResetEncoder(ch);
                            homingStep[ch] = 3;
                        }
                        break;
                    case 3:
                        if (Status.EFADriver.EncoderResetAcked[ch])
                        {
                            Request.EFADriver.SetStopDetect(ch, false);
                            EndHoming(ch, "done");
                        }
                        break;
                }
            }
        }

        void EndHoming(int ch, string how)
        {
            Status.Scripts.HomingState[ch] = (int)enumEfaMotorHomingState.NotActive;
            homingStep[ch] = 0;
            Log.WriteString("Homing " + ch + ", " + how);
        }
    }
}
