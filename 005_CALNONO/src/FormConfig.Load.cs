/*
 * Fills the configuration dialog from the static Config settings when it loads, and picks the tab
 * it opens on when it is built. The constructor turns a page name into a selected tab.
 * FormConfig_Load copies each Config value either into a control or into one of the working fields
 * below, with formInitializing true for the whole copy. Once the values are in place, the load
 * calls the check-box handlers and enabling methods itself so that which controls are enabled
 * matches what was loaded, and it runs one refresh tick. OnShown then keeps the dialog's top edge
 * on the screen.
 */
using System;
using System.Windows.Forms;

namespace CALNONO
{
    public partial class FormConfig : Form
    {
        // Working copies of the settings that are edited in sub-dialogs or presets. The EFA arrays
        // are copies, so CANCEL leaves Config's arrays as they were.
        double[] efaMaxRate, efaRangeMaxEncoder, efaRangeMinEncoder, efaBacklashEncoder, efaSlowGotoRangeEncoder, efaHomeEnc;
        /// <summary>
        /// Hardware IDs, decimal places and the fan mode copied from Config in FormConfig_Load;
        /// focuserHardwareID also chooses the focuser combo box entry and whether the rotator
        /// button shows.
        /// </summary>
        int focuserHardwareID, rotatorHardwareID, focuserDecimalPlaces, rotatorDecimalPlaces, fanState;
        /// <summary>
        /// formInitializing is set true at the start of FormConfig_Load and false at its end, so
        /// any code that checks it can tell changes made while loading from the user's own edits.
        /// </summary>
        bool focuserReverse, rotatorReverse, fansOffWhenDisconnecting, formInitializing;
        /// <summary>
        /// Offset and encoder-counts-per-unit values of the focuser and rotator, copied from Config
        /// unchanged.
        /// </summary>
        double focuserOffset, focuserConversion, rotatorOffset, rotatorConversion;
        double fanPrimaryTemperatureAboveCelcius, fanPrimaryMinusAmbientTemperatureAboveCelcius, fanDeadZoneCelcius;
        /// <summary>
        /// The COM port and plate-solve strings are held here as well as in the labels that display
        /// them.
        /// </summary>
        string focuserUnitString, rotatorUnitString, efaComPortString, deltaTComPortString, sitechComPortString, platesolveString;

        /// <summary>
        /// Opens on the tab whose text is the page name. "Mount" opens the Sitech page (the mount
        /// controller) and "Server" the Telescope page, as the form has no tab of those names.
        /// </summary>
        public FormConfig(string page)
        {
            // InitializeComponent must run first, because the tab pages compared below exist only
            // after it.
            InitializeComponent();
            // For example, FormConfig("Mount") is turned into tabPageSitech.Text, and the loop
            // then selects that page.
            if (page == "Mount") page = tabPageSitech.Text;
            if (page == "Server") page = tabPageTelescope.Text;
            // When no tab text matches, the tab chosen by InitializeComponent stays selected; when
            // several match, the last one in the collection wins.
            foreach (TabPage tab in tabControl.TabPages)
                if (tab.Text == page) tabControl.SelectedTab = tab;
        }

        /// <summary>
        /// The reverse of buttonSave_Click: every control and form field is filled from Config.
        /// </summary>
        void FormConfig_Load(object sender, EventArgs e)
        {
            // Stays true until the final line of this method, which covers the handler calls made
            // near its end.
            formInitializing = true;

            // Only the check marks are set here; the enabling that depends on them is applied by
            // the handler calls at the end.
            checkBoxEnableEFA.Checked = Config.TelescopeSystem.EnabledControllers.EFA;
            checkBoxEnableDeltaT.Checked = Config.TelescopeSystem.EnabledControllers.DeltaTHeater;
            checkBoxEnableSitech.Checked = Config.TelescopeSystem.EnabledControllers.Sitech;

            // Sitech
            checkBoxControllerSitechSimulator.Checked = Config.SitechDriver.IsSimulator;
            // The port is kept in a field and also shown in the label, so the two start out equal.
            sitechComPortString = Config.SitechDriver.ComPortString;
            labelSitechComPort.Text = sitechComPortString;
            checkBoxControllerSitechAutoConnect.Checked = Config.SitechDriver.AutoConnectAtStartUp;

            // EFA
            efaComPortString = Config.EFA.ComPortString;
            labelEFAComPort.Text = efaComPortString;
            checkBoxControllerEFAAutoConnect.Checked = Config.EFA.AutoConnectAtStartUp;
            efaMaxRate = (double[])Config.EFA.MaxSpeedEncPerSec.Clone();
            efaRangeMaxEncoder = (double[])Config.EFA.MaxPositionEncoder.Clone();
            efaRangeMinEncoder = (double[])Config.EFA.MinPositionEncoder.Clone();
            efaBacklashEncoder = (double[])Config.EFA.BacklashEncoder.Clone();
            efaSlowGotoRangeEncoder = (double[])Config.EFA.SlowGotoRangeEncoder.Clone();
            efaHomeEnc = (double[])Config.EFA.HomeEncoder.Clone();

            // Fans
            fanState = Config.Fans.State;
            fanPrimaryTemperatureAboveCelcius = Config.Fans.PrimaryTemperatureAboveCelcius;
            fanPrimaryMinusAmbientTemperatureAboveCelcius = Config.Fans.PrimaryMinusAmbientTemperatureAboveCelcius;
            fanDeadZoneCelcius = Config.Fans.DeadZoneCelcius;
            fansOffWhenDisconnecting = Config.Fans.FanPowerOffUponSoftwareExit;
            // Called only after all five fan fields hold the loaded values.
            updateFanString();

            // Focuser and Rotator
            focuserHardwareID = Config.Focuser.HardwareID;
            focuserReverse = Config.Focuser.ReversePositiveDirection;
            focuserOffset = Config.Focuser.Offset;
            focuserConversion = Config.Focuser.EncoderCountsPerUnit;
            focuserUnitString = Config.Focuser.unitString;
            focuserDecimalPlaces = Config.Focuser.DecimalPlaces;
            rotatorHardwareID = Config.Rotator.HardwareID;
            rotatorReverse = Config.Rotator.ReversePositiveDirection;
            rotatorOffset = Config.Rotator.Offset;
            rotatorConversion = Config.Rotator.EncoderCountsPerUnit;
            rotatorUnitString = Config.Rotator.unitString;
            rotatorDecimalPlaces = Config.Rotator.DecimalPlaces;
            // Maps the hardware ID to a combo box index: IRF90 gives 1, Hedrick gives 0, and any
            // other ID gives -1, which leaves no entry selected.
            comboBoxFocuserSelect.SelectedIndex = focuserHardwareID == (int)enumDeviceHardware.FocuserIRF90 ? 1 : focuserHardwareID == (int)enumDeviceHardware.FocuserHedrick ? 0 : -1;
            // The rotator configuration button is shown only when the focuser is an IRF90.
            buttonRotatorConfig.Visible = focuserHardwareID == (int)enumDeviceHardware.FocuserIRF90;

            // Delta-T
            deltaTComPortString = Config.DeltaTHeaterDriver.ComPortString;
            labelDeltaTComPort.Text = deltaTComPortString;
            checkBoxControllerDeltaTAutoConnect.Checked = Config.DeltaTHeaterDriver.AutoConnectAtStartUp;
            checkBoxHeaterPowerOffUponExit.Checked = Config.DeltaTHeaterDriver.PowerOffUponSoftwareExit;
            checkBoxDisableHeatersBasedOnTimes.Checked = Config.DeltaTHeaterDriver.DisableHeatersBetweenTimes;
            // A DateTimePicker needs a full date and time, so the stored time of day is added to
            // today's date; only the time part of the picker carries the setting.
            dateTimeHeaterOffBegin.Value = DateTime.Today + Config.DeltaTHeaterDriver.DisableHeatersBetweenTimesBegin;
            dateTimeHeaterOffEnd.Value = DateTime.Today + Config.DeltaTHeaterDriver.DisableHeatersBetweenTimesEnd;
            checkBoxHighPowerBasedOnTimes.Checked = Config.DeltaTHeaterDriver.HighPowerBasedOnTimes;
            dateTimeHighPowerBegin.Value = DateTime.Today + Config.DeltaTHeaterDriver.HighPowerBegin;
            dateTimeHighPowerEnd.Value = DateTime.Today + Config.DeltaTHeaterDriver.HighPowerEnd;

            // Each array is ordered by the stored heater state numbers, so index 0 is off, 1 is
            // on, 2 is control, and 3 is the temperature-triggered mode.
            RadioButton[] prim = { radioButtonHeaterPrimOff, radioButtonHeaterPrimOn, radioButtonHeaterPrimControl, radioButtonHeaterOnWhenPrimaryBackplateLessThan };
            RadioButton[] sec = { radioButtonHeaterSecOff, radioButtonHeaterSecOn, radioButtonHeaterSecControl, radioButtonHeaterSecOnWhenAmbientLessThan };
            // The uint cast turns a negative state into a huge number, so one test rejects both
            // ends of the range. For example, a state of -1 or 7 checks prim[0] (off), and 2
            // checks the control button.
            prim[(uint)Config.Heater.State[0] < prim.Length ? Config.Heater.State[0] : 0].Checked = true;
            sec[(uint)Config.Heater.State[1] < sec.Length ? Config.Heater.State[1] : 0].Checked = true;
            // These numbers are formatted with the current culture, so the decimal separator shown
            // follows the computer's regional settings.
            textBoxHeaterManualPowerPercentPrim.Text = Config.Heater.PowerPercent_WhenOn[0].ToString();
            textBoxHeaterPrimBackplateMinusAmbient.Text = Config.Heater.ControlDeltaT_Celcius[0].ToString();
            textBoxHeaterPrimBackplateAmbientLessThanPowerPercent.Text = Config.Heater.PowerPercent_WhenAmbientLessThan[0].ToString();
            textBoxHeaterPrimBackplateAmbientLessThan.Text = Config.Heater.WhenAmbientLessThan_Celcius[0].ToString();
            textBoxBackplateMinusAmbientHighPower.Text = Config.Heater.ControlDeltaT_Celcius_HighPower.ToString();
            textBoxHeaterManualPowerPercentSec.Text = Config.Heater.PowerPercent_WhenOn[1].ToString();
            textBoxHeaterSecMinusAmbient.Text = Config.Heater.ControlDeltaT_Celcius[1].ToString();
            textBoxHeaterSecAmbientLessThanPowerPercent.Text = Config.Heater.PowerPercent_WhenAmbientLessThan[1].ToString();
            textBoxHeaterSecAmbientLessThan.Text = Config.Heater.WhenAmbientLessThan_Celcius[1].ToString();

            // Auto Focus
            textBoxAutoFocusStepSizeMicrons.Text = Config.Scripts.AutoFocus.StepSize_Micron.ToString();
            textBoxAutoFocusSteps.Text = Config.Scripts.AutoFocus.Steps.ToString();
            textBoxAutoFocusExposureSecond.Text = Config.Scripts.AutoFocus.Exposure_Second.ToString();
            textBoxAutoFocusBin.Text = Config.Scripts.AutoFocus.Bin.ToString();
            textBoxAutoFocusRepeat.Text = Config.Scripts.AutoFocus.RepeatCount.ToString();
            checkBoxAutoFocusSubFrame.Checked = Config.Scripts.AutoFocus.SubframeCentral_QuarterPixels;
            checkBoxAutoFocusMoveFilter.Checked = Config.Scripts.AutoFocus.ChangeFilterBeforeImage;
            textBoxAutoFocusFilterNumber.Text = Config.Scripts.AutoFocus.FilterIndexBeforeImageStartAtOne.ToString();
            checkBoxAutoFocusSaveAllImages.Checked = Config.Scripts.AutoFocus.SaveAllFiles;
            labelAutoFocusFolder.Text = Config.Scripts.AutoFocus.FolderString;
            checkBoxAutoClosePlateSolve.Checked = Config.Scripts.AutoFocus.AutoClosePlateSolve;
            textBoxClosePlateSolveAfterSeconds.Text = Config.Scripts.AutoFocus.AutoClosePlateSolveAfterSeconds.ToString();
            checkBoxAutoFocusSimulate.Checked = Config.Scripts.AutoFocus.SimulateAutoFocus;
            // A ReadoutMode of -1 means no camera readout mode is used. The box still shows the
            // number, but it is enabled only while the check box is ticked.
            checkBoxUseCameraReadoutMode.Checked = Config.Scripts.AutoFocus.ReadoutMode != -1;
            textBoxAutoFocusReadoutMode.Text = Config.Scripts.AutoFocus.ReadoutMode.ToString();
            textBoxAutoFocusReadoutMode.Enabled = checkBoxUseCameraReadoutMode.Checked;
            // While an autofocus run is starting or running, its settings panel and default button
            // are locked and a notice is shown; the status is read once, at load.
            bool autoFocusActive = Status.Scripts.AutoFocus.IsStartingOrRunning;
            labelAutoFocusIsActive.Visible = autoFocusActive;
            panelAutoFocus.Enabled = !autoFocusActive;
            buttonAutoFocusDefault.Enabled = !autoFocusActive;

            // Logging
            checkBoxLogWrite.Checked = Config.Log.IsWritingToFile;
            textBoxLogFolder.Text = Config.Log.FolderString;
            checkBoxLogWriteEfaComm.Checked = Config.Log.LogEfaCommunication;
            checkBoxLogWriteDeltaTComm.Checked = Config.Log.LogDeltaTCommunication;
            checkBoxWriteDerotationStatusToLog.Checked = Config.Log.LogDerotationInfo;
            checkBoxLogWriteTemperature.Checked = Config.LogTemperature.IsWritingToFile;
            checkBoxLogHeatersFans.Checked = Config.LogTemperature.LogFansAndHeaters;
            textBoxLogWriteTempPeriodSeconds.Text = Config.LogTemperature.WriteTimeSeconds.ToString();

            // Temperature
            textBoxDeltaTSensorAvgTime.Text = Config.Temperature.AvgTimeSeconds.ToString();
            textBoxTempOffset_Ambient.Text = Config.Temperature.Offset.Ambient.ToString();
            textBoxTempOffset_PrimMirror.Text = Config.Temperature.Offset.PrimaryMirror.ToString();
            textBoxTempOffset_SecMirror.Text = Config.Temperature.Offset.SecondaryMirror.ToString();
            textBoxTempOffset_PrimBackplate.Text = Config.Temperature.Offset.PrimaryBackplate.ToString();
            // Maps two flags to one index: ShowBothAmbients gives 2 whatever the other flag is;
            // otherwise SingleTemperaturePreferDeltaT gives 0 and its absence gives 1.
            comboBoxMultipleAmbientHandling.SelectedIndex = Config.Temperature.ShowBothAmbients ? 2 : Config.Temperature.SingleTemperaturePreferDeltaT ? 0 : 1;
            radioButtonAscomTemperatureAmbient.Checked = Config.Temperature.AscomTemperatureSensor == TemperatureSensor.Ambient;
            // The primary radio button is checked whenever the sensor is anything other than
            // Ambient.
            radioButtonAscomTemperaturePrimary.Checked = !radioButtonAscomTemperatureAmbient.Checked;

            // Telescope
            checkBoxSiderealTechnologyDerotate.Checked = Config.TelescopeSystem.SitechAltAzDeRotateVisible;
            // Each pair of radio buttons is set from one flag and its negation, so exactly one of
            // the pair is checked.
            radioButtonDerotateWithPwi4.Checked = Config.TelescopeSystem.DerotateUsePwi4Direct;
            radioButtonDerotateWithAscom.Checked = !Config.TelescopeSystem.DerotateUsePwi4Direct;
            buttonSelectAscomMount.Text = Config.TelescopeSystem.DerotationCustomAscomDriver;
            radioButtonWhenSlewingMoveRotator.Checked = Config.TelescopeSystem.MaintainPositionAngleWhileSlewing;
            radioButtonWhenSlewingDontMoveRotator.Checked = !Config.TelescopeSystem.MaintainPositionAngleWhileSlewing;
            checkBoxActivateDerotationAtStartup.Checked = Config.TelescopeSystem.DerotationOnByDefault;
            radioButtonUseTargetPA.Checked = Config.TelescopeSystem.ResetTargetPaWhileSlewing;
            radioButtonUseLastSpecifiedPA.Checked = !Config.TelescopeSystem.ResetTargetPaWhileSlewing;
            // NumericUpDown.Value throws when given a value outside Minimum..Maximum, so the
            // stored angle is clamped first. For example, with a range of -180 to 180, a stored
            // 200 shows as 180.
            numericTargetPosAngleDegs.Value = Math.Max(numericTargetPosAngleDegs.Minimum, Math.Min(numericTargetPosAngleDegs.Maximum, (decimal)Config.TelescopeSystem.TargetPaForSlewDegs));
            checkBoxOffsetPA180IfNorth.Checked = Config.TelescopeSystem.OffsetPaBy180ForNorthernTargets;
            // Kept in a field as well as the label, like the COM port strings.
            platesolveString = Config.TelescopeSystem.ThePrograms.PlatesolveString;
            labelPlateSolveFile.Text = platesolveString;

            // Enabling that follows the check boxes, whether or not their values changed above.
            checkBoxEnableEFA_CheckedChanged(this, EventArgs.Empty);
            checkBoxEnableDeltaT_CheckedChanged(this, EventArgs.Empty);
            checkBoxEnableSitech_CheckedChanged(this, EventArgs.Empty);
            checkBoxControllerSitechSimulator_CheckedChanged(this, EventArgs.Empty);
            checkBoxAutoFocusSaveAllImages_CheckedChanged(this, EventArgs.Empty);
            radioButtonDerotateWithAscom_CheckedChanged(this, EventArgs.Empty);
            UpdateHeaterDateTimeEnabled();
            EnableDisableControls();
            EnableDisableDerotationControls();
            // One tick is run at once, so the dialog's status display is filled before the timer
            // first fires.
            TimerRefresh_Tick(this, EventArgs.Empty);
            // From here on, control changes are treated as the user's own.
            formInitializing = false;
        }

        protected override void OnShown(EventArgs e)
        {
            // Mono centres the dialog on its parent without keeping it on the screen: a parent
            // smaller than the dialog would put SAVE and CANCEL above the top of the screen.
            Top = Math.Max(Top, Screen.FromControl(this).WorkingArea.Top);
            // The dialog is moved before base.OnShown raises the Shown event, so handlers of that
            // event see the corrected position.
            base.OnShown(e);
        }
    }
}
