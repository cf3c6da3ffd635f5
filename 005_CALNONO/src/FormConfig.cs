/*
 * Copies the settings form's control values and cached fields into the shared static Config
 * object. The form fields (the efa arrays, the fan, focuser and rotator values, and the COM port
 * strings) act as a working copy. The focuser preset combo, the fan, focuser and rotator dialogs
 * and the COM port dialogs change them, and buttonSave_Click copies them into Config together with
 * the current control values, then sets DialogResult to OK. The dialog handlers also write their
 * results straight into Config and persist them at once with Config.WriteFile. The default buttons
 * only reset controls or fields, so their values reach Config only when Save runs. Saving also
 * raises side effects through Request: it disconnects the mount when the Sitech simulator is
 * turned off, clears the Sitech derotation state and flags a derotation mount change.
 */
using System;
using System.IO.Ports;
using System.Windows.Forms;
using TalviRen;

namespace CALNONO
{
    public partial class FormConfig : Form
    {
        void buttonSave_Click(object sender, EventArgs e)
        {
            // The location user control pushes its own values into Config first, before any of
            // this form's sections are copied.
            ucConfig_Location1.UpdateConfigClassWithNewValues();
            Config.TelescopeSystem.EnabledControllers.EFA = checkBoxEnableEFA.Checked;
            Config.TelescopeSystem.EnabledControllers.DeltaTHeater = checkBoxEnableDeltaT.Checked;
            Config.TelescopeSystem.EnabledControllers.Sitech = checkBoxEnableSitech.Checked;

            //
            // Sitech Controller
            //
            if (Config.SitechDriver.IsSimulator && !checkBoxControllerSitechSimulator.Checked)
            {
                // The mount is disconnected only when moving from the simulator to real hardware.
                // The disconnect is requested while IsSimulator still reads true, so it targets
                // the simulated mount before the flag is flipped below.
                Request.DisconnectDevice((int)enumAddress.Mount);
                DateTime dtWaitToDisconnect = DateTime.Now;
                // This busy wait lasts at most 2 seconds. It stops as soon as Status no longer
                // reports the mount connected, and otherwise gives up and continues saving with
                // the mount possibly still connected.
                while (Status.IsConnectedDevice((int)enumAddress.Mount) && (DateTime.Now - dtWaitToDisconnect).TotalSeconds < 2 )
                {
                    // Application.DoEvents keeps the UI thread pumping messages during the wait,
                    // so the form stays responsive and any UI-thread work involved in the
                    // disconnect can run.
                    Application.DoEvents();
                }
            }
            Config.SitechDriver.IsSimulator = checkBoxControllerSitechSimulator.Checked;
            // sitechComPortString is a form field, not read from a control, so it holds whatever
            // was set elsewhere on this form.
            Config.SitechDriver.ComPortString = sitechComPortString;
            Config.SitechDriver.AutoConnectAtStartUp = checkBoxControllerSitechAutoConnect.Checked;


            //
            // EFA Controller
            //
            Config.EFA.ComPortString = efaComPortString;
            Config.EFA.AutoConnectAtStartUp = checkBoxControllerEFAAutoConnect.Checked;
            // Axis index 0 of every EFA array belongs to the focuser and index 1 to the rotator,
            // matching how the focuser and rotator dialogs below read and write them.
            Config.EFA.MaxSpeedEncPerSec[0] = efaMaxRate[0];
            Config.EFA.MaxSpeedEncPerSec[1] = efaMaxRate[1];
            Config.EFA.MaxPositionEncoder[0] = efaRangeMaxEncoder[0];
            Config.EFA.MinPositionEncoder[0] = efaRangeMinEncoder[0];
            Config.EFA.MaxPositionEncoder[1] = efaRangeMaxEncoder[1];
            Config.EFA.MinPositionEncoder[1] = efaRangeMinEncoder[1];

            Config.EFA.BacklashEncoder[0] = efaBacklashEncoder[0]; // typically in steps.
            Config.EFA.BacklashEncoder[1] = efaBacklashEncoder[1]; // typically in steps.

            Config.EFA.SlowGotoRangeEncoder[0] = efaSlowGotoRangeEncoder[0];
            Config.EFA.SlowGotoRangeEncoder[1] = efaSlowGotoRangeEncoder[1];

            Config.EFA.HomeEncoder[0] = efaHomeEnc[0];
            Config.EFA.HomeEncoder[1] = efaHomeEnc[1];

            //
            // Fans
            //
            Config.Fans.State = fanState;
            Config.Fans.PrimaryTemperatureAboveCelcius = fanPrimaryTemperatureAboveCelcius;// primary Mirror Temp above this, turn on the fan.
            Config.Fans.PrimaryMinusAmbientTemperatureAboveCelcius = fanPrimaryMinusAmbientTemperatureAboveCelcius;//Primary minus ambient temp above this, turn on the fan.
            Config.Fans.DeadZoneCelcius = fanDeadZoneCelcius;
            Config.Fans.FanPowerOffUponSoftwareExit = fansOffWhenDisconnecting; // true, then if you disconnect fan controller or shut down software, fans will turn off.



            //
            // Focuser and Rotator
            //
            bool focuserChanged = false;
            // The old hardware ID must be compared before it is overwritten on the next line. If
            // the order is reversed, focuserChanged is never set and the GUI tab refresh at the
            // end of Save is skipped.
            if (Config.Focuser.HardwareID != focuserHardwareID)
            {
                focuserChanged = true;
            }
            Config.Focuser.HardwareID = focuserHardwareID;
            Config.Focuser.ReversePositiveDirection = focuserReverse;
            Config.Focuser.Offset = focuserOffset;
            Config.Focuser.EncoderCountsPerUnit = focuserConversion;

            Config.Rotator.HardwareID = rotatorHardwareID;
            Config.Rotator.ReversePositiveDirection = rotatorReverse;
            Config.Rotator.Offset = rotatorOffset;
            Config.Rotator.EncoderCountsPerUnit = rotatorConversion;

            

            //
            // Delta-T
            //
            Config.TelescopeSystem.EnabledControllers.DeltaTHeater = checkBoxEnableDeltaT.Checked;
            Config.DeltaTHeaterDriver.ComPortString = deltaTComPortString;
            Config.DeltaTHeaterDriver.AutoConnectAtStartUp = checkBoxControllerDeltaTAutoConnect.Checked;

            Config.DeltaTHeaterDriver.PowerOffUponSoftwareExit = checkBoxHeaterPowerOffUponExit.Checked;
	        Config.DeltaTHeaterDriver.DisableHeatersBetweenTimes = checkBoxDisableHeatersBasedOnTimes.Checked;
            // TimeOfDay keeps only the time portion of the picker's value. A picker showing 22:30
            // on any date stores 22:30:00.
            Config.DeltaTHeaterDriver.DisableHeatersBetweenTimesBegin = dateTimeHeaterOffBegin.Value.TimeOfDay;
            Config.DeltaTHeaterDriver.DisableHeatersBetweenTimesEnd = dateTimeHeaterOffEnd.Value.TimeOfDay;

            Config.DeltaTHeaterDriver.HighPowerBasedOnTimes = checkBoxHighPowerBasedOnTimes.Checked;
            Config.DeltaTHeaterDriver.HighPowerBegin = dateTimeHighPowerBegin.Value.TimeOfDay;
            Config.DeltaTHeaterDriver.HighPowerEnd = dateTimeHighPowerEnd.Value.TimeOfDay;

            // The checks run in order and the first checked radio button wins. If none of Control,
            // On or On-When is checked, the primary heater state falls back to OFF.
            if (radioButtonHeaterPrimControl.Checked) Config.Heater.State[0] = (int)EnumHeater_ConfigStates.CONTROL; 
            else if (radioButtonHeaterPrimOn.Checked) Config.Heater.State[0] = (int)EnumHeater_ConfigStates.ALWAYS_ON;
            else if (radioButtonHeaterOnWhenPrimaryBackplateLessThan.Checked) Config.Heater.State[0] = (int)EnumHeater_ConfigStates.ON_WHEN;
            else Config.Heater.State[0] = (int)EnumHeater_ConfigStates.OFF;
            Config.Heater.PowerPercent_WhenOn[0] = Convert.ToDouble(textBoxHeaterManualPowerPercentPrim.Text);
            Config.Heater.ControlDeltaT_Celcius[0] = Convert.ToDouble(textBoxHeaterPrimBackplateMinusAmbient.Text);
	        Config.Heater.PowerPercent_WhenAmbientLessThan[0] = Convert.ToDouble(textBoxHeaterPrimBackplateAmbientLessThanPowerPercent.Text);
	        Config.Heater.WhenAmbientLessThan_Celcius[0] = Convert.ToDouble(textBoxHeaterPrimBackplateAmbientLessThan.Text);
 
            // Only one high-power delta-T value exists; it is shared by both heaters rather than
            // indexed per heater.
            Config.Heater.ControlDeltaT_Celcius_HighPower = Convert.ToDouble(textBoxBackplateMinusAmbientHighPower.Text);

            // This is the same first-checked-wins chain as for the primary heater, applied to
            // index 1, with OFF when no other secondary button is checked.
            if (radioButtonHeaterSecControl.Checked) Config.Heater.State[1] = (int)EnumHeater_ConfigStates.CONTROL; 
            else if (radioButtonHeaterSecOn.Checked) Config.Heater.State[1] = (int)EnumHeater_ConfigStates.ALWAYS_ON;
            else if (radioButtonHeaterSecOnWhenAmbientLessThan.Checked) Config.Heater.State[1] = (int)EnumHeater_ConfigStates.ON_WHEN;
            else Config.Heater.State[1] = (int)EnumHeater_ConfigStates.OFF;
            Config.Heater.PowerPercent_WhenOn[1] = Convert.ToDouble(textBoxHeaterManualPowerPercentSec.Text);
            Config.Heater.ControlDeltaT_Celcius[1] = Convert.ToDouble(textBoxHeaterSecMinusAmbient.Text);
	        Config.Heater.PowerPercent_WhenAmbientLessThan[1] = Convert.ToDouble(textBoxHeaterSecAmbientLessThanPowerPercent.Text);
	        Config.Heater.WhenAmbientLessThan_Celcius[1] = Convert.ToDouble(textBoxHeaterSecAmbientLessThan.Text);

            //
            // Auto Focus
            //
            Config.Scripts.AutoFocus.StepSize_Micron = Convert.ToDouble(textBoxAutoFocusStepSizeMicrons.Text);
            // Convert.ToInt16 accepts only -32768 to 32767 and throws on larger or non-numeric
            // text. The same applies to Bin, RepeatCount, the filter number, the plate-solve close
            // delay and the readout mode.
            Config.Scripts.AutoFocus.Steps = Convert.ToInt16(textBoxAutoFocusSteps.Text);
            Config.Scripts.AutoFocus.Exposure_Second = Convert.ToDouble(textBoxAutoFocusExposureSecond.Text);
            Config.Scripts.AutoFocus.Bin = Convert.ToInt16(textBoxAutoFocusBin.Text);
            Config.Scripts.AutoFocus.RepeatCount = Convert.ToInt16(textBoxAutoFocusRepeat.Text);
            Config.Scripts.AutoFocus.SubframeCentral_QuarterPixels = checkBoxAutoFocusSubFrame.Checked;
            Config.Scripts.AutoFocus.ChangeFilterBeforeImage = checkBoxAutoFocusMoveFilter.Checked;
            Config.Scripts.AutoFocus.FilterIndexBeforeImageStartAtOne = Convert.ToInt16(textBoxAutoFocusFilterNumber.Text);
            Config.Scripts.AutoFocus.SaveAllFiles = checkBoxAutoFocusSaveAllImages.Checked;
            // The folder is taken from the label, not a text box. The label is filled by the
            // folder browser or the default button, and it is copied even while hidden because
            // Save All Images is unchecked.
            Config.Scripts.AutoFocus.FolderString = labelAutoFocusFolder.Text;
            Config.TelescopeSystem.ThePrograms.PlatesolveString = platesolveString;
            Config.Scripts.AutoFocus.AutoClosePlateSolve = checkBoxAutoClosePlateSolve.Checked;
            Config.Scripts.AutoFocus.AutoClosePlateSolveAfterSeconds = Convert.ToInt16(textBoxClosePlateSolveAfterSeconds.Text);
            Config.Scripts.AutoFocus.SimulateAutoFocus = checkBoxAutoFocusSimulate.Checked;
            Config.Scripts.AutoFocus.ReadoutMode = Convert.ToInt16(textBoxAutoFocusReadoutMode.Text);
        

            //
            // Logging
            //
            Config.Log.IsWritingToFile = checkBoxLogWrite.Checked;
            // The folder comes from a text box, so a typed path is stored as entered; the browse
            // button only fills this box.
            Config.Log.FolderString = textBoxLogFolder.Text;
            Config.Log.LogEfaCommunication = checkBoxLogWriteEfaComm.Checked;
            Config.Log.LogDeltaTCommunication = checkBoxLogWriteDeltaTComm.Checked;
            Config.Log.LogDerotationInfo = checkBoxWriteDerotationStatusToLog.Checked;

            Config.LogTemperature.IsWritingToFile = checkBoxLogWriteTemperature.Checked;
            Config.LogTemperature.LogFansAndHeaters = checkBoxLogHeatersFans.Checked;
            Config.LogTemperature.WriteTimeSeconds = Convert.ToDouble(textBoxLogWriteTempPeriodSeconds.Text);

            //
            // Temperature
            //
            Config.Temperature.AvgTimeSeconds = Convert.ToDouble(textBoxDeltaTSensorAvgTime.Text);
            Config.Temperature.Offset.Ambient = Convert.ToDouble(textBoxTempOffset_Ambient.Text);
            Config.Temperature.Offset.PrimaryMirror = Convert.ToDouble(textBoxTempOffset_PrimMirror.Text);
            Config.Temperature.Offset.SecondaryMirror = Convert.ToDouble(textBoxTempOffset_SecMirror.Text);
            Config.Temperature.Offset.PrimaryBackplate = Convert.ToDouble(textBoxTempOffset_PrimBackplate.Text);

            // Index 0 stores a single ambient preferring Delta-T, and index 1 a single ambient not
            // preferring it. Any other index, including -1 for no selection, stores both ambients
            // shown, with the preference flag true.
            if (comboBoxMultipleAmbientHandling.SelectedIndex == 0)
            {
                Config.Temperature.ShowBothAmbients = false;
                Config.Temperature.SingleTemperaturePreferDeltaT = true;
            }
            else if (comboBoxMultipleAmbientHandling.SelectedIndex == 1)
            {
                Config.Temperature.ShowBothAmbients = false;
                Config.Temperature.SingleTemperaturePreferDeltaT = false;
            }
            else
            {
                Config.Temperature.ShowBothAmbients = true;
                Config.Temperature.SingleTemperaturePreferDeltaT = true;
            }

            // The sensor is Ambient only when its radio button is checked; every other state of
            // the buttons stores Primary.
            if (radioButtonAscomTemperatureAmbient.Checked)
            {
                Config.Temperature.AscomTemperatureSensor = TemperatureSensor.Ambient;
            }
            else
            {
                Config.Temperature.AscomTemperatureSensor = TemperatureSensor.Primary;
            }

            

 
            // Siderea technology derotate check
            if (Config.TelescopeSystem.SitechAltAzDeRotateVisible != checkBoxSiderealTechnologyDerotate.Checked)
            {
                // This runs only when the checkbox differs from the stored value. When visibility
                // is turned off, the active Sitech derotation is also switched off through
                // Request, so derotation does not keep running without a visible control.
                Config.TelescopeSystem.SitechAltAzDeRotateVisible = checkBoxSiderealTechnologyDerotate.Checked;

                if (!Config.TelescopeSystem.SitechAltAzDeRotateVisible)
                    Request.Rotator.SitechAltAzDeRotateActive = false;
            }

            


            // derotation
            bool bDerotationMountChanged = false;
            // Each derotation mount setting is compared before assignment. The change flag is
            // raised only when the PWI4 choice or the selected ASCOM driver name actually differs
            // from Config.
            if (Config.TelescopeSystem.DerotateUsePwi4Direct != this.radioButtonDerotateWithPwi4.Checked)
            {
                Config.TelescopeSystem.DerotateUsePwi4Direct = this.radioButtonDerotateWithPwi4.Checked;
                bDerotationMountChanged = true;
            }

            // The button's caption is used as the stored ASCOM driver identifier, so changing that
            // caption elsewhere changes what is saved here.
            if (Config.TelescopeSystem.DerotationCustomAscomDriver != this.buttonSelectAscomMount.Text)
            {
                Config.TelescopeSystem.DerotationCustomAscomDriver = this.buttonSelectAscomMount.Text;
                bDerotationMountChanged = true;
            }

            Config.TelescopeSystem.MaintainPositionAngleWhileSlewing = this.radioButtonWhenSlewingMoveRotator.Checked;
            Config.TelescopeSystem.DerotationOnByDefault = this.checkBoxActivateDerotationAtStartup.Checked;
            Config.TelescopeSystem.ResetTargetPaWhileSlewing = this.radioButtonUseTargetPA.Checked;
            // NumericUpDown.Value is a decimal, so it is cast to double to fit the Config field.
            Config.TelescopeSystem.TargetPaForSlewDegs = (double)this.numericTargetPosAngleDegs.Value;
            Config.TelescopeSystem.OffsetPaBy180ForNorthernTargets = this.checkBoxOffsetPA180IfNorth.Checked;

            if (bDerotationMountChanged)
            {
                // Request.Rotator.MountChanged is set only after both mount settings are stored,
                // so whatever reads the flag sees the new values in Config.
                Request.Rotator.MountChanged = true;
            }

            //
            // Config.Gui 
            //
            if (focuserChanged)
            {
                // The current time is stored as a timestamp rather than a flag, so a focuser
                // hardware change is signalled by a newer dtEnableDisableTabs value.
                Config.Gui.dtEnableDisableTabs = DateTime.Now;
            }
            // Setting DialogResult on a form shown with ShowDialog closes it and returns OK to the
            // caller. This handler itself does not call Config.WriteFile.
            DialogResult = DialogResult.OK;
        }


        /// <summary>
        /// Maps the combo position to a driver ID: 1 gives the EFA, 2 the Delta T heater driver, and
        /// index 0 or -1 (no selection) gives 0.
        /// </summary>
        int getDriverIDFromComboBox(ComboBox cb)
        {
            switch (cb.SelectedIndex)
            {
                case 1: return (int)enumAddress.EFA;
                case 2: return (int)enumAddress.DeltaTHeaterDriver;
                default: return 0;
            }
        }

        void buttonEFASelectComPort_Click(object sender, EventArgs e)
        {
            // The using block disposes the identification dialog whether or not a port was chosen.
            using (ComPortIdentificationDialog dlg = new ComPortIdentificationDialog())
            {
                dlg.StartPosition = FormStartPosition.CenterParent;
                // The dialog is preselected with the port currently stored in Config, not the
                // form's efaComPortString field.
                dlg.SelectPort(Config.EFA.ComPortString);
                dlg.InstructionText = "Select the COM port for your EFA";
                if (DialogResult.OK == dlg.ShowDialog())
                {
                    // On OK the chosen port goes into the form field, Config and the label, and is
                    // written to file immediately. Cancel leaves all three unchanged.
                    efaComPortString = dlg.SelectedPort;
                    Config.EFA.ComPortString = efaComPortString;

                    Config.WriteFile();
                    
                    labelEFAComPort.Text = efaComPortString;
                }
            }
        }

        void buttonHeaterSelectComPort_Click(object sender, EventArgs e)
        {
            using (ComPortIdentificationDialog dlg = new ComPortIdentificationDialog())
            {
                dlg.StartPosition = FormStartPosition.CenterParent;
                // This follows the same flow as the EFA port selection, here for the Delta-T
                // heater driver's port and label.
                dlg.SelectPort(Config.DeltaTHeaterDriver.ComPortString);
                dlg.InstructionText = "Select the COM port for your Delta-T";
                if (DialogResult.OK == dlg.ShowDialog())
                {
                    deltaTComPortString = dlg.SelectedPort;
                    Config.DeltaTHeaterDriver.ComPortString = deltaTComPortString;

                    // The new port is persisted at once rather than waiting for Save. Save later
                    // copies the same deltaTComPortString field again.
                    Config.WriteFile();

                    labelDeltaTComPort.Text = deltaTComPortString;
                }
            }
        }

        void radioButtonHeaterPrimOn_CheckedChanged(object sender, EventArgs e)
        {
        }

        void radioButtonHeaterPrimControl_CheckedChanged(object sender, EventArgs e)
        {
        }

        void radioButtonHeaterSecOn_CheckedChanged(object sender, EventArgs e)
        {
        }

        void radioButtonHeaterSecControl_CheckedChanged(object sender, EventArgs e)
        {
        }

        void buttonFanConfig_Click(object sender, EventArgs e)
        {
            // The dialog is seeded from the form fields, not Config, so values changed earlier in
            // this session (and not yet saved) are shown.
            FormConfigFans dlg = new FormConfigFans(fanState, fanPrimaryTemperatureAboveCelcius, fanPrimaryMinusAmbientTemperatureAboveCelcius, fanDeadZoneCelcius, fansOffWhenDisconnecting);
            DialogResult dr = dlg.ShowDialog();

            if (dr == DialogResult.OK)
            {
                // On OK each value is stored both in its form field, which Save copies again, and
                // directly in Config. The result is then persisted immediately.
                fanState = dlg.selectedFanState;
                Config.Fans.State = fanState;
                fanPrimaryTemperatureAboveCelcius = dlg.selectedPrimaryTemp;
                Config.Fans.PrimaryTemperatureAboveCelcius = fanPrimaryTemperatureAboveCelcius;
                fanPrimaryMinusAmbientTemperatureAboveCelcius = dlg.selectedPrimaryMinusAmbient;
                Config.Fans.PrimaryMinusAmbientTemperatureAboveCelcius = fanPrimaryMinusAmbientTemperatureAboveCelcius;
                fanDeadZoneCelcius = dlg.selectedDeadZone;
                Config.Fans.DeadZoneCelcius = fanDeadZoneCelcius;
                fansOffWhenDisconnecting = dlg.fansOffWhenDisconnecting;
                Config.Fans.FanPowerOffUponSoftwareExit = fansOffWhenDisconnecting;

                Config.WriteFile();

                // The summary label is refreshed only after OK; a cancelled dialog leaves both the
                // fields and the label as they were.
                updateFanString();
            }
            // This dialog is not in a using block, so it is disposed explicitly after its values
            // have been read.
            dlg.Dispose();
        }

        void updateFanString()
        {
            string s = "Config: ";

            // Only the four listed states add text; any other fanState leaves the label as just
            // "Config: ". The threshold-based states show one decimal, so 2.46 appears as "2.5 C",
            // and "\r\n\r\n" puts a blank line between the heading and the condition.
            switch (fanState)
            {
                case (int)enumFansState.On: s += "Fans Always ON"; break;
                case (int)enumFansState.Off: s += "Fans Always OFF"; break;
                case (int)enumFansState.PrimaryAbove: s += "Fans ON when\r\n\r\nPRIMARY   >   " + fanPrimaryTemperatureAboveCelcius.ToString("0.0") + " C"; break;
                case (int)enumFansState.PrimaryMinusAmbient: s += "Fans ON when\r\n\r\n(PRIMARY - AMBIENT)   >   " + fanPrimaryMinusAmbientTemperatureAboveCelcius.ToString("0.0") + " C"; break;
            }

            labelFansConfig.Text = s;
        }


        void comboBoxFocuserSelect_SelectedIndexChanged(object sender, EventArgs e)
        {
            // formInitializing suppresses the confirmation and preset logic while the combo is
            // being filled during form load.
            if (!formInitializing)
            {
                // Only indexes 0 and 1 are named. Any other index leaves s empty, which still
                // shows the prompt, while the preset branch below matches neither index and
                // changes nothing.
                string s = "";
                switch (comboBoxFocuserSelect.SelectedIndex)
                {
                    case 0: s = "Hedrick Focuser"; break;
                    case 1: s = "IRF90 Rotating Focuser"; break;
                }

                // Answering No returns before any field changes, but the combo keeps the newly
                // selected index.
                DialogResult dr = MessageBox.Show("You are about to set the Config to the " + s + " Default.  Do you want to continue.", "Set to Default", MessageBoxButtons.YesNo);
                if (dr == DialogResult.No) return;

                // Reselecting the preset that is already active changes nothing, so any custom
                // tuning is kept.
                if ((comboBoxFocuserSelect.SelectedIndex == 0 && focuserHardwareID != (int)enumDeviceHardware.FocuserHedrick) || (comboBoxFocuserSelect.SelectedIndex == 1 && focuserHardwareID != (int)enumDeviceHardware.FocuserIRF90))
                {
                    // The preset only overwrites form fields; nothing reaches Config until Save
                    // copies them. Backlash and home positions are not part of either preset and
                    // keep their current values.
                    if (comboBoxFocuserSelect.SelectedIndex == 1)
                    {
                        // set the rotating FOcuser default
                        focuserHardwareID = (int)enumDeviceHardware.FocuserIRF90;
                        // The IRF90 carries a rotator, so both EFA axes and the rotator settings
                        // are reset.
                        rotatorHardwareID = (int)enumDeviceHardware.RotatorIRF90;

                        // The rotator button is shown for the IRF90 because that preset assigns a
                        // rotator whose axis-1 settings can then be edited.
                        buttonRotatorConfig.Visible = true;
                        
                        // Both EFA axes are loaded from the IRF90 defaults: max rate, min/max
                        // range and slow-goto range for axis 0 (focuser) and axis 1 (rotator).
                        efaMaxRate[0] = Config.EfaIRF90_Default.MaxSpeedEncPerSec[0];
                        efaMaxRate[1] = Config.EfaIRF90_Default.MaxSpeedEncPerSec[1];
                        efaRangeMinEncoder[0] = Config.EfaIRF90_Default.MinPositionEncoder[0];
                        efaRangeMaxEncoder[0] = Config.EfaIRF90_Default.MaxPositionEncoder[0];
                        efaRangeMinEncoder[1] = Config.EfaIRF90_Default.MinPositionEncoder[1];
                        efaRangeMaxEncoder[1] = Config.EfaIRF90_Default.MaxPositionEncoder[1];
                        efaSlowGotoRangeEncoder[0] = Config.EfaIRF90_Default.SlowGotoRangeEncoder[0];
                        efaSlowGotoRangeEncoder[1] = Config.EfaIRF90_Default.SlowGotoRangeEncoder[1];

                        focuserReverse = Config.FocuserIRF90_Default.ReversePositiveDirection;
                        focuserConversion = Config.FocuserIRF90_Default.EncoderCountsPerUnit;
                        focuserOffset = Config.FocuserIRF90_Default.Offset;

                        // The rotator's direction, conversion and offset come from a separate
                        // rotator default, alongside the focuser default above.
                        rotatorReverse = Config.Rotator_IRF90_Default.ReversePositiveDirection;
                        rotatorConversion = Config.Rotator_IRF90_Default.EncoderCountsPerUnit;
                        rotatorOffset = Config.Rotator_IRF90_Default.Offset;
                    }
                    else
                    {
                        // set the Hedrick Focuser default
                        focuserHardwareID = (int)enumDeviceHardware.FocuserHedrick;
                        // No rotator, and its button is hidden.
                        rotatorHardwareID = (int)enumDeviceHardware.NotAssigned;

                        // Hiding the button prevents editing axis 1, since the Hedrick preset sets
                        // the rotator hardware to NotAssigned.
                        buttonRotatorConfig.Visible = false;
                        
                        // Only axis 0 is reset here. The axis-1 EFA values and the rotator's
                        // reverse, conversion and offset fields keep what they held and are still
                        // copied into Config on Save.
                        efaMaxRate[0] = Config.EfaHedrickFocuser_Default.MaxSpeedEncPerSec[0];
                        efaRangeMinEncoder[0] = Config.EfaHedrickFocuser_Default.MinPositionEncoder[0];
                        efaRangeMaxEncoder[0] = Config.EfaHedrickFocuser_Default.MaxPositionEncoder[0];
                        efaSlowGotoRangeEncoder[0] = Config.EfaHedrickFocuser_Default.SlowGotoRangeEncoder[0];

                        focuserReverse = Config.FocuserHedrickFocuser_Default.ReversePositiveDirection;
                        focuserConversion = Config.FocuserHedrickFocuser_Default.EncoderCountsPerUnit;
                        focuserOffset = Config.FocuserHedrickFocuser_Default.Offset;
                    }

                    
                }
            }

        }

        void buttonFocuserConfig_Click(object sender, EventArgs e)
        {
            // The focuser's axis-0 EFA values, its conversion, offset, unit string and decimal
            // places are passed in, so the same FormConfigFocRot class serves both focuser and
            // rotator.
            FormConfigFocRot dlg = new FormConfigFocRot(focuserHardwareID, focuserReverse, efaRangeMaxEncoder[0], efaRangeMinEncoder[0], 
                efaBacklashEncoder[0], efaSlowGotoRangeEncoder[0], focuserConversion, focuserOffset, efaHomeEnc[0], focuserUnitString, focuserDecimalPlaces, efaMaxRate[0]);
            DialogResult dr = dlg.ShowDialog();
            

            if (dr == DialogResult.OK)
            {
                focuserReverse = dlg.reverse;
                Config.Focuser.ReversePositiveDirection = focuserReverse;

                // On OK each returned value updates both the form field and Config, then
                // everything is persisted at once. Cancel leaves the fields and Config untouched.
                efaMaxRate[0] = dlg.maxRateEncPerSec;
                Config.EFA.MaxSpeedEncPerSec[0] = efaMaxRate[0];

                efaRangeMaxEncoder[0] = dlg.rangeMax;
                Config.EFA.MaxPositionEncoder[0] = efaRangeMaxEncoder[0];

                efaRangeMinEncoder[0] = dlg.rangeMin;
                Config.EFA.MinPositionEncoder[0] = efaRangeMinEncoder[0];

                efaBacklashEncoder[0] = dlg.backlashEnc;
                Config.EFA.BacklashEncoder[0] = efaBacklashEncoder[0];

                focuserOffset = dlg.offset;
                Config.Focuser.Offset = focuserOffset;

                efaSlowGotoRangeEncoder[0] = dlg.gotoSlowRange;
                Config.EFA.SlowGotoRangeEncoder[0] = efaSlowGotoRangeEncoder[0];

                focuserConversion = dlg.conversion;
                Config.Focuser.EncoderCountsPerUnit = focuserConversion;

                efaHomeEnc[0] = dlg.homeEnc;
                Config.EFA.HomeEncoder[0] = efaHomeEnc[0];

                Config.WriteFile();
            }
            dlg.Dispose();
        }

        void buttonRotatorConfig_Click(object sender, EventArgs e)
        {
            // This mirrors the focuser dialog, passing axis index 1 of every EFA array with the
            // rotator's own hardware ID, conversion, offset and display settings.
            FormConfigFocRot dlg = new FormConfigFocRot(rotatorHardwareID, rotatorReverse, efaRangeMaxEncoder[1], efaRangeMinEncoder[1],
                efaBacklashEncoder[1], efaSlowGotoRangeEncoder[1], rotatorConversion, rotatorOffset, efaHomeEnc[1], rotatorUnitString, rotatorDecimalPlaces, efaMaxRate[1]);
            DialogResult dr = dlg.ShowDialog();

            if (dr == DialogResult.OK)
            {
                rotatorReverse = dlg.reverse;
                Config.Rotator.ReversePositiveDirection = rotatorReverse;

                efaMaxRate[1] = dlg.maxRateEncPerSec;
                Config.EFA.MaxSpeedEncPerSec[1] = efaMaxRate[1];

                efaRangeMaxEncoder[1] = dlg.rangeMax;
                Config.EFA.MaxPositionEncoder[1] = efaRangeMaxEncoder[1];

                efaRangeMinEncoder[1] = dlg.rangeMin;
                Config.EFA.MinPositionEncoder[1] = efaRangeMinEncoder[1];

                efaBacklashEncoder[1] = dlg.backlashEnc;
                Config.EFA.BacklashEncoder[1] = efaBacklashEncoder[1];

                rotatorOffset = dlg.offset;
                Config.Rotator.Offset = rotatorOffset;

                efaSlowGotoRangeEncoder[1] = dlg.gotoSlowRange;
                Config.EFA.SlowGotoRangeEncoder[1] = efaSlowGotoRangeEncoder[1];

                rotatorConversion = dlg.conversion;
                Config.Rotator.EncoderCountsPerUnit = rotatorConversion;

                efaHomeEnc[1] = dlg.homeEnc;
                Config.EFA.HomeEncoder[1] = efaHomeEnc[1];

                // Rotator changes are written to file immediately. Save also copies the same
                // fields into Config again, so the two stay consistent.
                Config.WriteFile();
            }
            dlg.Dispose();
        }

        void buttonAutoFocusDefault_Click(object sender, EventArgs e)
        {
            // Only the controls are reset; Config changes on Save. The readout mode, filter
            // number, plate-solve and simulate settings are not part of this reset and keep their
            // current entries.
            textBoxAutoFocusSteps.Text = Config.Scripts.AutoFocus_Default.Steps.ToString();
            textBoxAutoFocusStepSizeMicrons.Text = Config.Scripts.AutoFocus_Default.StepSize_Micron.ToString("0");
            textBoxAutoFocusExposureSecond.Text = Config.Scripts.AutoFocus_Default.Exposure_Second.ToString("0.0");
            textBoxAutoFocusBin.Text = Config.Scripts.AutoFocus_Default.Bin.ToString();
            textBoxAutoFocusRepeat.Text = Config.Scripts.AutoFocus_Default.RepeatCount.ToString();

            // Setting Checked raises the Save All Images handler when the value changes, so the
            // folder button and label visibility follow the default.
            checkBoxAutoFocusSubFrame.Checked = Config.Scripts.AutoFocus_Default.SubframeCentral_QuarterPixels;
            checkBoxAutoFocusSaveAllImages.Checked = Config.Scripts.AutoFocus_Default.SaveAllFiles;
            checkBoxAutoFocusMoveFilter.Checked = Config.Scripts.AutoFocus_Default.ChangeFilterBeforeImage;
            labelAutoFocusFolder.Text = Config.Scripts.AutoFocus_Default.FolderString;
            
        }
        void buttonSelectLogFileLocation_Click(object sender, EventArgs e)
        {
            // This is called with the log file name before the browser opens, so the folder
            // browser starts from the currently configured log folder.
            FileUtilities.parseDirectoryAndCreateIfNotExisting(Config.Log.FileName);
            using (FolderBrowserDialog folderBrowserDialog1 = new FolderBrowserDialog())
            {
                // Show the FolderBrowserDialog.
                folderBrowserDialog1.SelectedPath = Config.Log.FolderString;
                if (folderBrowserDialog1.ShowDialog() == DialogResult.OK)
                {
                    // The chosen path only fills the text box; Config.Log.FolderString changes on
                    // Save. Cancel leaves the box as it was.
                    textBoxLogFolder.Text = folderBrowserDialog1.SelectedPath;
                }
            }
        }
        void checkBoxAutoFocusSaveAllImages_CheckedChanged(object sender, EventArgs e)
        {
            // The folder button and label are visible only while all images are to be saved.
            // Hiding them does not clear the label, whose text Save still copies.
            if (checkBoxAutoFocusSaveAllImages.Checked)
            {
                buttonAutoFocusSelectFolder.Visible = true;
                labelAutoFocusFolder.Visible = true;
             }
             else
            {
                buttonAutoFocusSelectFolder.Visible = false;
                labelAutoFocusFolder.Visible = false;

            }
        }
        void buttonLogDefault_Click(object sender, EventArgs e)
        {
            // Only these six controls are reset. The Delta-T communication and derotation logging
            // checkboxes keep their current state.
            checkBoxLogWrite.Checked = Config.Log_Default.IsWritingToFile;
            textBoxLogFolder.Text = Config.Log_Default.FolderString;
            checkBoxLogWriteEfaComm.Checked = Config.Log_Default.LogEfaCommunication;
            checkBoxLogWriteTemperature.Checked = Config.LogTemperature_Default.IsWritingToFile;
            checkBoxLogHeatersFans.Checked = Config.LogTemperature_Default.LogFansAndHeaters;
            textBoxLogWriteTempPeriodSeconds.Text = Config.LogTemperature_Default.WriteTimeSeconds.ToString("0");
        }


        void buttonDeltaTHeaterDefault_Click(object sender, EventArgs e)
        {
            // Nothing changes unless the user answers Yes.
            DialogResult dr = MessageBox.Show("Do you want to set the Configuration for the Delta T Controller settings to Default?", "Set to Default", MessageBoxButtons.YesNo);
            if (dr == DialogResult.Yes)
            {
                checkBoxControllerDeltaTAutoConnect.Checked = Config.DeltaTHeaterDriver_Default.AutoConnectAtStartUp;
                checkBoxHeaterPowerOffUponExit.Checked = Config.DeltaTHeaterDriver_Default.PowerOffUponSoftwareExit;
                // Both heaters are set to Off, and only their manual power and delta-T boxes are
                // reset. The ambient-less-than fields, the high-power value, the time windows and
                // the COM port keep their current entries.
                radioButtonHeaterPrimOff.Checked = true;
                textBoxHeaterManualPowerPercentPrim.Text = Config.Heater_Default.PowerPercent_WhenOn[0].ToString("0");
                textBoxHeaterPrimBackplateMinusAmbient.Text = Config.Heater_Default.ControlDeltaT_Celcius[0].ToString("0.0");

                radioButtonHeaterSecOff.Checked = true;
                textBoxHeaterManualPowerPercentSec.Text = Config.Heater_Default.PowerPercent_WhenOn[1].ToString("0");
                textBoxHeaterSecMinusAmbient.Text = Config.Heater_Default.ControlDeltaT_Celcius[1].ToString("0.0");
            }
        }
        void buttonAutoFocusSelectFolder_Click(object sender, EventArgs e)
        {
            // This uses the autofocus folder from Config, not the label, so a folder browsed but
            // not yet saved is not the starting point here.
            FileUtilities.parseDirectoryAndCreateIfNotExisting(Config.Scripts.AutoFocus.FolderString);

            using (FolderBrowserDialog folderBrowserDialog1 = new FolderBrowserDialog())
            {
                folderBrowserDialog1.SelectedPath = Config.Scripts.AutoFocus.FolderString;
                if (folderBrowserDialog1.ShowDialog() == DialogResult.OK)
                {
                    // Only the label changes; Config.Scripts.AutoFocus.FolderString is updated
                    // from this label when Save runs.
                    labelAutoFocusFolder.Text = folderBrowserDialog1.SelectedPath;
                }
            }
        }

    }
}
