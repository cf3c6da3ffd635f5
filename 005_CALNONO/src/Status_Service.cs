/*
 * Builds the display text and colour for the mount, focuser, rotator, fans and two heaters from
 * connection flags, script states and motion flags, storing them in each device's status fields.
 * GetStatusString and GetStatusColor then return these stored values by device address, so they
 * show whatever the last update produced. IsConnectedDriver maps a driver address to its
 * connection flag, and IsConnectedDevice first looks up the device's configured driver.
 */
using System.Drawing;

namespace CALNONO
{
    internal static partial class Status
    {
        #region Update

        internal static void Service_UpdateStatusStringAndColor()  // Sets Status strings, for Mount, Focuser, Rotator, DeltaTHeater and EFA.
        {
            // The initial value is only a placeholder; each device section sets x and c before
            // use.
            string x = "x";
            Color c = Color.Gray;

            // Mount.
            x = "Mount";
            c = Color.Gray;
            // The simulator prefix goes first, so text reads like "Sim Mount Tracking".
            if (Config.SitechDriver.IsSimulator) x = "Sim " + x;
            if (IsConnectedDriver((int)enumAddress.Sitech)) c = Color.Green;
            // An active auto model turns the colour red and adds a suffix; the park, goto and
            // tracking text can still follow, for example "Mount Auto Model Goto".
            if (Status.Scripts.AutoMountModel.State != (int)enumAutoMountModelState.NotActive)
            {
                c = Color.Red;
                x += " Auto Model";
            }

            // Parked takes priority over goto, and goto over tracking, so only one of the three is
            // added. Goto forces red even if the mount is disconnected.
            if (Mount.IsParked) x += " Parked";
            else if (Mount.IsSlewing)
            {
                c = Color.Red;
                x += " Goto";
            }
            else if (Mount.TargetIsActive) x += " Tracking";

            Mount.ColorStatus = c;
            Mount.StringStatus = x;

            // Focuser.
            x = "Focuser";
            c = Color.Gray;
            // Connecting is checked before the connection flag, so a connection in progress shows
            // blue regardless of other focuser state.
            if (EFADriver.IsBusyConnecting)
            {
                c = Color.Blue;
                x += " Connecting";
            }
            else if (IsConnectedDriver((int)enumAddress.EFA))
            {
                c = Color.Green;
                // Autofocus wins over homing, and homing over plain motion; only the first
                // matching state is shown, all in red.
                if (Scripts.AutoFocus.State == (int)enumAutoFocusState.Active)
                {
                    x += " AutoFocus";
                    c = Color.Red;
                }
                else if (Scripts.HomingState[0] != (int)enumEfaMotorHomingState.NotActive)
                {
                    x += " Homing";
                    c = Color.Red;
                }
                else if (Focuser.IsMoving)
                {
                    x += " Moving";
                    c = Color.Red;
                }
            }

            Focuser.ColorStatus = c;
            Focuser.StringStatus = x;

            // Rotator.
            x = "Rotator";
            c = Color.Gray;
            // The rotator is only judged on the EFA connection; homing, then goto, then other
            // motion decide the suffix.
            if (IsConnectedDriver((int)enumAddress.EFA))
            {
                c = Color.Green;
                if (Scripts.HomingState[1] != (int)enumEfaMotorHomingState.NotActive)
                {
                    x += " Homing";
                    c = Color.Red;
                }
                else if (Rotator.IsMovingGoto)
                {
                    x += " Goto";
                    c = Color.Red;
                }
                else if(Rotator.IsMoving)
                { 
                   // Within plain motion, settling is checked before derotating because settling
                   // is a derotating state that has not yet reached target.
                   if (Rotator.IsWaitingForDerotatorToSettle)
                   {
                      x += " Settling";
                      c = Color.DarkGoldenrod;
                   }
                   else if (Rotator.IsDerotating)
                   {
                      x += " Derotating";
                      c = Color.Gold;
                   }
                   else
                   {
                      x += " Moving";
                      c = Color.Gold;
                   }
                }
            }

            Rotator.ColorStatus = c;
            Rotator.StringStatus = x;

            // Fans.
            x = "Fans";
            c = Color.Gray;
            // Fans show red when on and green when off, but only while the EFA driver is
            // connected; otherwise gray.
            if (IsConnectedDriver((int)enumAddress.EFA))
            {
                c = Color.Green;
                if (Fans.IsOn)
                {
                    x += " ON";
                    c = Color.Red;
                }
            }

            Fans.ColorStatus = c;
            Fans.StringStatus = x;

            // Two Heaters.
            if (IsConnectedDriver((int)enumAddress.DeltaTHeaterDriver))
            {
                for (int idNumber = 0; idNumber < 2; idNumber++)
                {
                    x = "";
                    x += Config.Heater.StringID[idNumber];
                    if (Heater.PowerIsOn[idNumber])
                    {
                        // The duty cycle is appended with its default ToString format; a name X at
                        // 75 percent becomes "X 75%".
                        x = x + " " + Heater.DutyCyclePercent[idNumber].ToString() + "%";
                        c = Color.Red;
                    }
                    else
                    {
                        c = Color.Green;
                        x += " OFF";
                    }
                    Heater.StringStatus[idNumber] = x;
                    Heater.ColorStatus[idNumber] = c;
                }
            }
            else
            {
                // When disconnected, both heaters return to gray and their default names, dropping
                // the configured names used while connected.
                Heater.ColorStatus[0] = Color.Gray;
                Heater.ColorStatus[1] = Color.Gray;
                Heater.StringStatus[0] = "Prim Heat";
                Heater.StringStatus[1] = "Sec Heat";
            }
        }

        /// <summary>
        /// Returns the last text stored by Service_UpdateStatusStringAndColor; addresses without a
        /// display text get "Status Not Available".
        /// </summary>
        internal static string GetStatusString(int idDevice)
        {
            switch (idDevice)
            {
                case (int)enumAddress.Focuser:
                    return Focuser.StringStatus;
                case (int)enumAddress.Rotator:
                    return Rotator.StringStatus;
                case (int)enumAddress.Heater0:
                    return Heater.StringStatus[0];
                case (int)enumAddress.Heater1:
                    return Heater.StringStatus[1];
                case (int)enumAddress.Mount:
                    return Mount.StringStatus;
                case (int)enumAddress.Fans:
                    return Fans.StringStatus;
                default:
                    break;
            }
            return "Status Not Available";
        }

        /// <summary>
        /// Unknown addresses give Transparent, so nothing is drawn for them.
        /// </summary>
        internal static Color GetStatusColor(int idDevice)
        {
            switch (idDevice)
            {
                case (int)enumAddress.Focuser:
                    return Focuser.ColorStatus;
                case (int)enumAddress.Rotator:
                    return Rotator.ColorStatus;
                case (int)enumAddress.Heater0:
                    return Heater.ColorStatus[0];
                case (int)enumAddress.Heater1:
                    return Heater.ColorStatus[1];
                case (int)enumAddress.Fans:
                    return Fans.ColorStatus;
                case (int)enumAddress.Mount:
                    return Mount.ColorStatus;
                default:
                    break;
            }
            return System.Drawing.Color.Transparent;
        }

        /// <summary>
        /// Only the EFA, DeltaT heater and Sitech addresses have connection flags; any other ID
        /// gives false.
        /// </summary>
        internal static bool IsConnectedDriver(int ID)
        {
            switch (ID)
            {
                case (int)enumAddress.EFA:
                    return EFADriver.IsConnected;
                case (int)enumAddress.DeltaTHeaterDriver:
                    return DeltaTHeaterDriver.IsConnected;
                case (int)enumAddress.Sitech:
                    return SitechDriver.IsConnected;
                default:
                    break;
            }
            return false;
        }

        /// <summary>
        /// Looks up each device's driver from Config, not from the DriverID fields in Status, then
        /// asks IsConnectedDriver; unlisted IDs give false.
        /// </summary>
        internal static bool IsConnectedDevice(int ID)
        {
            switch (ID)
            {
                case (int)enumAddress.Mount:
                    return IsConnectedDriver(Config.Mount.DriverID);
                case (int)enumAddress.Focuser:
                    return IsConnectedDriver(Config.Focuser.DriverID);
                case (int)enumAddress.Rotator:
                    return IsConnectedDriver(Config.Rotator.DriverID);
                case (int)enumAddress.Fans:
                    return IsConnectedDriver(Config.Fans.DriverID);
                case (int)enumAddress.Heater0:
                    return IsConnectedDriver(Config.Heater.DriverID[0]);
                case (int)enumAddress.Heater1:
                    return IsConnectedDriver(Config.Heater.DriverID[1]);
                default:
                    break;
            }
            return false;
        }

        #endregion
    }
}
