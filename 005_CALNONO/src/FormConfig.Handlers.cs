/*
 * Event handlers for a settings form: they enable or disable groups of controls when checkboxes or
 * radio buttons change, reset the focuser, rotator and fan settings to defaults, and open pickers
 * for a plate-solve file, a COM port and an ASCOM telescope driver. Most handlers only change form
 * fields or controls, but the COM port picker also writes its choice straight to Config and saves
 * the file. Shared helpers such as UpdateHeaterDateTimeEnabled and EnableDisableDerotationControls
 * recompute control states from several controls at once, so more than one handler calls each of
 * them. A timer keeps a clock label current, and one button asks MaxIm DL for the camera's readout
 * modes.
 */
using System;
using System.Windows.Forms;



namespace CALNONO
{
	/// <summary>
	/// Summary description for FormConfig.
	/// </summary>
	public partial class FormConfig : System.Windows.Forms.Form
	{
        #region Form functions

        private void buttonEfaDefault_Click(object sender, System.EventArgs e)
        {
            // Nothing changes unless the user answers Yes, so an accidental click can be backed
            // out.
            DialogResult result = MessageBox.Show("Do you want to set the Configuration for all EFA settings to Default?", "Set to Default", MessageBoxButtons.YesNo);
            if (result == DialogResult.Yes)
            {
                // The auto-connect and fan settings are reset for every hardware type, including
                // types the switch below does not handle.
                this.checkBoxControllerEFAAutoConnect.Checked = true;                
                this.fanState = (int)enumFansState.Off;
                this.fanPrimaryTemperatureAboveCelcius = 25.0;
                this.fanPrimaryMinusAmbientTemperatureAboveCelcius = 1.0;
                this.fanDeadZoneCelcius = 0.5;

                // This is called after the fan fields are set, so it works from the new default
                // values.
                this.updateFanString();

                this.fansOffWhenDisconnecting = true;

                // Device defaults depend on the focuser hardware ID. For any ID other than the two
                // cases below, the EFA, focuser and rotator fields keep their current values.
                switch ( Config.Focuser.HardwareID)
                {
                    case (int)enumDeviceHardware.FocuserHedrick:

                        // Only channel 0 is filled for this hardware type, and the rotator fields
                        // are left alone.
                        this.efaMaxRate[0] = Config.EfaHedrickFocuser_Default.MaxSpeedEncPerSec[0];
                        this.efaRangeMaxEncoder[0] = Config.EfaHedrickFocuser_Default.MaxPositionEncoder[0];
                        this.efaRangeMinEncoder[0] = Config.EfaHedrickFocuser_Default.MinPositionEncoder[0];
                        this.efaBacklashEncoder[0] = Config.EfaHedrickFocuser_Default.BacklashEncoder[0];
                        this.efaSlowGotoRangeEncoder[0] = Config.EfaHedrickFocuser_Default.SlowGotoRangeEncoder[0];
                        this.efaHomeEnc[0] = Config.EfaHedrickFocuser_Default.HomeEncoder[0];
                        this.focuserReverse = Config.FocuserHedrickFocuser_Default.ReversePositiveDirection;
                        this.focuserOffset = Config.FocuserHedrickFocuser_Default.Offset;
                        this.focuserConversion = Config.FocuserHedrickFocuser_Default.EncoderCountsPerUnit;
                        break;

                    case (int)enumDeviceHardware.FocuserIRF90:

                        this.efaMaxRate[0] = Config.EfaIRF90_Default.MaxSpeedEncPerSec[0];
                        this.efaRangeMaxEncoder[0] = Config.EfaIRF90_Default.MaxPositionEncoder[0];
                        this.efaRangeMinEncoder[0] = Config.EfaIRF90_Default.MinPositionEncoder[0];
                        this.efaBacklashEncoder[0] = Config.EfaIRF90_Default.BacklashEncoder[0];
                        this.efaSlowGotoRangeEncoder[0] = Config.EfaIRF90_Default.SlowGotoRangeEncoder[0];
                        this.efaHomeEnc[0] = Config.EfaIRF90_Default.HomeEncoder[0];
                        this.focuserReverse = Config.FocuserIRF90_Default.ReversePositiveDirection;
                        this.focuserOffset = Config.FocuserIRF90_Default.Offset;
                        this.focuserConversion = Config.FocuserIRF90_Default.EncoderCountsPerUnit;

                        // IRF90 also fills channel 1 of the same arrays and sets the rotator
                        // fields, so index 1 holds the rotator's motion limits.
                        this.efaMaxRate[1] = Config.EfaIRF90_Default.MaxSpeedEncPerSec[1];
                        this.efaRangeMaxEncoder[1] = Config.EfaIRF90_Default.MaxPositionEncoder[1];
                        this.efaRangeMinEncoder[1] = Config.EfaIRF90_Default.MinPositionEncoder[1];
                        this.efaBacklashEncoder[1] = Config.EfaIRF90_Default.BacklashEncoder[1];
                        this.efaSlowGotoRangeEncoder[1] = Config.EfaIRF90_Default.SlowGotoRangeEncoder[1];
                        this.efaHomeEnc[1] = Config.EfaIRF90_Default.HomeEncoder[1];
                        this.rotatorReverse = Config.Rotator_IRF90_Default.ReversePositiveDirection;
                        this.rotatorOffset = Config.Rotator_IRF90_Default.Offset;
                        this.rotatorConversion = Config.Rotator_IRF90_Default.EncoderCountsPerUnit;
                        break;
                }
            }
        }

        private void buttonPlateSolveSetFile_Click(object sender, System.EventArgs e)
        {
            System.Windows.Forms.OpenFileDialog open_dialog = new OpenFileDialog();
            open_dialog.InitialDirectory = FileUtilities.DocumentsPlateSolve;
            // If the dialog is cancelled, the path from before and its label stay unchanged.
            if ( open_dialog.ShowDialog() == DialogResult.OK)
            {
                this.platesolveString = open_dialog.FileName;
                this.labelPlateSolveFile.Text = this.platesolveString;
            }
        }

        private void checkBoxEnableEFA_CheckedChanged(object sender, System.EventArgs e)
        {
            // The defaults button follows the panel, so defaults can't be applied while EFA is
            // turned off.
            if ( this.checkBoxEnableEFA.Checked)
            {
                this.panelEfa.Enabled = true;
                this.buttonEfaDefault.Enabled = true;
            }
            else
            {
                this.panelEfa.Enabled = false;
                this.buttonEfaDefault.Enabled = false;
            }
        }

        private void checkBoxEnableDeltaT_CheckedChanged(object sender, System.EventArgs e)
        {
            if ( this.checkBoxEnableDeltaT.Checked)
            {
                this.panelDeltaT.Enabled = true;
                this.buttonDeltaTHeaterDefault.Enabled = true;
            }
            else
            {
                this.panelDeltaT.Enabled = false;
                this.buttonDeltaTHeaterDefault.Enabled = false;
            }
        }

        private void checkBoxControllerSitechSimulator_CheckedChanged(object sender, System.EventArgs e)
        {
            // The simulator needs no serial port, so the port picker is only usable when the
            // simulator is unchecked.
            this.buttonSitechSelectComPort.Enabled = ( ! this.checkBoxControllerSitechSimulator.Checked);
        }

        private void buttonSitechSelectComPort_Click(object sender, System.EventArgs e)
        {
            // The current port string is passed in so the dialog can start from the existing
            // choice.
            FormConfigComPort form_config_comport = new FormConfigComPort(this.sitechComPortString);
            
            DialogResult result = form_config_comport.ShowDialog();
            
            if ( result == DialogResult.OK)
            {
                this.sitechComPortString = form_config_comport.selectedComPortString;
                // Unlike most settings on this form, the chosen port goes into Config and is saved
                // to disk at once, not later.
                Config.SitechDriver.ComPortString = this.sitechComPortString;

                Config.WriteFile();

                this.labelSitechComPort.Text = this.sitechComPortString;
            }
            // The dialog is disposed whether the user picked OK or cancelled.
            form_config_comport.Dispose();
        }

        private void checkBoxEnableSitech_CheckedChanged(object sender, System.EventArgs e)
        {
            if (checkBoxEnableSitech.Checked)
            {
                panelSitech.Enabled = true;
            }
            else
            {
                panelSitech.Enabled = false;
            }
        }

        private void TimerRefresh_Tick(object sender, System.EventArgs e)
        {
            // The label shows local time in the long time format and updates on each timer tick.
            this.labelCurrentTime.Text = DateTime.Now.ToLongTimeString();
        }

        private void CheckBoxDisableHeatersBasedOnTime_CheckedChanged(object sender, System.EventArgs e)
        {
            UpdateHeaterDateTimeEnabled();
        }

        /// <summary>
        /// Both time-based heater checkboxes call this helper. Each checkbox enables only its own
        /// pair of time pickers, and the high-power checkbox also enables the
        /// backplate-minus-ambient text box.
        /// </summary>
        private void UpdateHeaterDateTimeEnabled()
        {
            this.dateTimeHeaterOffBegin.Enabled = this.checkBoxDisableHeatersBasedOnTimes.Checked;
            this.dateTimeHeaterOffEnd.Enabled = this.checkBoxDisableHeatersBasedOnTimes.Checked;
            
            this.dateTimeHighPowerBegin.Enabled = this.checkBoxHighPowerBasedOnTimes.Checked;
            this.dateTimeHighPowerEnd.Enabled = this.checkBoxHighPowerBasedOnTimes.Checked;

            this.textBoxBackplateMinusAmbientHighPower.Enabled = this.checkBoxHighPowerBasedOnTimes.Checked;
        }

        private void CheckBoxAutoClosePlateSolve_CheckedChanged(object sender, System.EventArgs e)
        {
            this.EnableDisableControls();
        }

        private void EnableDisableControls()
        {
            // The seconds box is only editable while auto-close is checked. Its text is kept when
            // the box is disabled.
            this.textBoxClosePlateSolveAfterSeconds.Enabled = this.checkBoxAutoClosePlateSolve.Checked;
        }

        private void linkLabelOpenFolder_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            try
            {
                // The folder path is taken as typed. Any failure, such as a bad path, is shown in
                // a message box and not thrown.
                System.Diagnostics.Process.Start("explorer.exe", this.textBoxLogFolder.Text);
            }
            catch (System.Exception ex)
            {
                MessageBox.Show("Unable to open folder: " + ex.Message);
            }
        }

        private void buttonShowReadoutModes_Click(object sender, System.EventArgs e)
        {
            DialogResult maxim_result = MessageBox.Show("Connecting to Maxim DL to retrieve readout modes. This make take a moment. Click OK to begin.",
                "Note",
                MessageBoxButtons.OKCancel,
                MessageBoxIcon.Information);

            // Cancel returns before MaxIm is contacted.
            if ( maxim_result == DialogResult.Cancel)
            {
                return;
            }

            try
            {
                MaxIm.Application app = new MaxIm.Application();

                app.LockApp = true;

                MaxIm.CCDCamera cam = new MaxIm.CCDCamera();
				
                cam.LinkEnabled = true;

                // ReadoutModes is cast to an object array. A value of any other type throws and
                // falls into the catch below.
                object[] modes = (object[])cam.ReadoutModes;

                
                if (modes.Length == 0)
                {
                    MessageBox.Show("No alternate readout modes are available with this camera", "No modes found");
                }
                else
                {
                    string s = "Available readout modes:" + System.Environment.NewLine;
                    // Each mode is listed as its index and its text, for example "  0: " followed
                    // by the first mode's name. A null entry prints as an empty name because of
                    // the null-conditional call.
                    for (int i = 0; i < modes.Length; i++)
                    {
                        s += "  " + i.ToString() + ": " + modes[i]?.ToString() + System.Environment.NewLine;
                    }
                    MessageBox.Show(s, "Modes");
                }

                // A garbage collection is forced only when the query succeeds. The catch path
                // skips it.
                GC.Collect();
            }
            catch (System.Exception ex)
            {
                MessageBox.Show("Unable to retrieve readout modes: " + ex.Message, "Error");
            }
        }

        private void checkBoxUseCameraReadoutMode_CheckedChanged(object sender, System.EventArgs e)
        {
            this.textBoxAutoFocusReadoutMode.Enabled = this.checkBoxUseCameraReadoutMode.Checked;
            // Unchecking stores -1 in the box and disables it. Checking again enables the box but
            // does not clear the -1.
            if (this.checkBoxUseCameraReadoutMode.Checked ==  false)
            {
                this.textBoxAutoFocusReadoutMode.Text = "-1";
            }
        }


        private void checkBoxHighPowerBasedOnTimes_CheckedChanged(object sender, System.EventArgs e)
        {
            UpdateHeaterDateTimeEnabled();
        }

        private void radioButtonDerotateWithAscom_CheckedChanged(object sender, System.EventArgs e)
        {
            // The driver picker is shown only while derotation through ASCOM is selected.
            buttonSelectAscomMount.Visible = radioButtonDerotateWithAscom.Checked;
        }

        private void buttonSelectAscomMount_Click(object sender, System.EventArgs e)
        {
            TalviRen.ComWrappers.ASCOM.IDriverHelper_Chooser chooser = TalviRen.ComWrappers.ASCOM.DriverHelper_Chooser.Create();
            chooser.DeviceType = "Telescope";

            // The chooser opens with the driver ID from Config already selected.
            string chosen = chooser.Choose(Config.TelescopeSystem.DerotationCustomAscomDriver);

            // An empty result, as when nothing is picked, leaves the button text as it was.
            // Otherwise the button text holds the chosen driver ID.
            if (chosen == "")
                return;

            buttonSelectAscomMount.Text = chosen;
        }

        private void checkBoxSiderealTechnologyDerotate_CheckedChanged(object sender, System.EventArgs e)
        {
            EnableDisableDerotationControls();
        }

        private void EnableDisableDerotationControls()
        {
            // Only the first four controls follow the master derotation checkbox. The last two
            // follow their own radio buttons, so this method is called from three handlers to keep
            // all of them in step.
            bool enabled = checkBoxSiderealTechnologyDerotate.Checked;
            checkBoxActivateDerotationAtStartup.Enabled = enabled;
            groupBoxDerotationMount.Enabled = enabled;
            groupBoxDerotationSlew.Enabled = enabled;
            checkBoxWriteDerotationStatusToLog.Enabled = enabled;

            panelMaintainPAOptions.Enabled = radioButtonWhenSlewingMoveRotator.Checked;
            numericTargetPosAngleDegs.Enabled = radioButtonUseTargetPA.Checked;
        }
        private void RadioButtonWhenSlewingMoveRotator_CheckedChanged(object sender, System.EventArgs e)
        {
            EnableDisableDerotationControls();
        }

        private void RadioButtonUseTargetPA_CheckedChanged(object sender, System.EventArgs e)
        {
            EnableDisableDerotationControls();
        }

        #endregion Form functions

        protected override void Dispose(bool disposing)
        {
            // Components are disposed only during explicit disposal, not when called from a
            // finalizer, and the base form is disposed either way.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
	}
}
