/*
 * Holds the mount's live state: clock and sidereal-time values from both the PC and the
 * controller, position in alt-az and equatorial coordinates, goto target, park state,
 * pointing-model figures and two axis objects. Several 500-entry arrays keep a history beside each
 * current value. Derived properties pick the controller's time values for JD and LstRadArray and
 * use the axis errors to decide whether a goto is still running.
 */
using System;

namespace CALNONO
{
   internal static partial class Status
   {
      internal static class Mount
      {
         internal static int DriverID = (int)enumAddress.Sitech;
         internal static int ID = (int)enumAddress.Mount;
         internal static string StringStatus = "Mount";
         internal static System.Drawing.Color ColorStatus = System.Drawing.Color.FromArgb(128, 128, 128);

         internal static int Index = 0;

         internal static bool HomeFindScriptActive = false;
         internal static int HomeFindScriptIndex = 0;

         internal static DateTime PcDateTime = DateTime.Now;
         internal static double ClockPcSeconds = 0;
         internal static double LstDelta_PCminusController = 0;
         internal static double LstDelta_PCminusController_Filtered = 0;
         /// <summary>
         /// The 500-entry arrays hold a history of the matching current value beside them.
         /// </summary>
         internal static double[] ClockSecondsArrayPC = new double[500];

         internal static double JdAtConnectPC = 0;
         internal static double JDPC = 0;

         internal static double LSTAtConnectPC = 0;
         internal static double LstRadPC = 0;
         internal static double[] LstRadArrayPC = new double[500];

         internal static double ClockSecondsController = 0;
         internal static double[] ClockSecondsArrayController = new double[500];

         internal static double JdAtConnectController = 0;
         internal static double JDController = 0;
         internal static double[] JDArrayController = new double[500];

         internal static double LSTAtConnectController = 0;
         internal static double LstRadController = 0;
         internal static double LstRadControllerCorrected = 0;
         internal static double[] LstRadArrayController = new double[500];

         internal static double AltRadian = 0;
         internal static double AzmRadian = 0;
         internal static double[] altArray = new double[500];
         internal static double[] azmArray = new double[500];

         internal static double Ra2000 = 0;
         internal static double Dec2000 = 0;
         internal static double Ra = 0;
         internal static double Dec = 0;
         internal static double[] RaArray = new double[500];
         internal static double[] DecArray = new double[500];

         internal static DateTime dtSlewingStart = DateTime.Now;

         internal static bool TargetIsActive = false;
         internal static double TargetRA = 0;
         internal static double TargetDec = 0;
         internal static bool Target_J2000 = true;
         internal static short Target_tsign = 0;

         internal static bool IsParked = false;

         internal static int PxpCalPointsActive = 0;
         internal static double PxpRmsError_Arcsec = 0;

         /// <summary>
         /// Phi is built with true and Theta with false; that constructor argument is the only
         /// difference between the two axis objects.
         /// </summary>
         internal static Status_Mount_Axis Phi = new Status_Mount_Axis(true);
         internal static Status_Mount_Axis Theta = new Status_Mount_Axis(false);

         private static bool gotoUpdateInterface = false;

         internal static bool GotoUpdateInterface
         {
            get { return Mount.gotoUpdateInterface; }
            set { Mount.gotoUpdateInterface = value; }
         }

         /// <summary>
         /// Reports the controller's Julian date, not the PC's, so callers follow the controller
         /// clock.
         /// </summary>
         internal static double JD
         {
            get
            {
               return JDController;
            }
         }

         /// <summary>
         /// Returns the controller's array itself, not a copy, so changes through it reach
         /// LstRadArrayController.
         /// </summary>
         internal static double[] LstRadArray
         {
            get
            {
               return LstRadArrayController;
            }
         }

         /// <summary>
         /// With no active target the mount never counts as slewing. With a target it counts as
         /// slewing until both axes' RMS errors are strictly below their configured goto limits;
         /// for example, with limits of 5 arcsec, errors of 3 and 6 still give true, and 3 and 4
         /// give false.
         /// </summary>
         internal static bool IsSlewing
         {
            get
            {
               if (TargetIsActive)
               {
                  if (Mount.Phi.RmsErrorArcsec < Config.Mount.Phi.GotoRmsErrorRequirement_Arcsecond
                     && Mount.Theta.RmsErrorArcsec < Config.Mount.Theta.GotoRmsErrorRequirement_Arcsecond)
                     return false;
                  else
                     return true;
               }
               else
                  return false;
            }
         }

         /// <summary>
         /// Gives -1 when Theta's position is negative and 1 otherwise, so a position of exactly
         /// zero gives 1.
         /// </summary>
         internal static short Tsign
         {
            get
            {
               if (Status.Mount.Theta.PositionRadians < 0) return -1; else return 1;
            }
         }
      }
   }
}
