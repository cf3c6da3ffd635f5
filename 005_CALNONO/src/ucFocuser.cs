/*
 * Builds a user control that shows focuser status and sends focuser requests. Each call of
 * ServiceGui reads the shared Status object and updates position, homing, autofocus and scheduler
 * controls; it disables the control panel while the device is not connected. Button handlers send
 * their requests through Request. generalizedButtonPress turns In/Out presses into either a
 * fixed-step move to a new target or a speed command, depending on the selected speed mode.
 * dtAutoFocusButtonPressed links the Start AF click to ServiceGui, which keeps the Stop button
 * active for two seconds after the click.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using TalviRen;
using CALNONO.Forms;

namespace CALNONO
{
    public partial class ucFocuser : UserControl
    {
        /// <summary>
        /// Last target seen from Status; the goto box is rewritten only when the reported target
        /// differs from this value. Because it starts at 0, a reported target of exactly 0 never
        /// fills the empty box.
        /// </summary>
        double previousTargetMicron = 0;

        /// <summary>
        /// One scheduler form is created with this control, and every Schedule click shows that
        /// same instance.
        /// </summary>
        FormAutoFocusScheduler _formAutoFocusScheduler = new FormAutoFocusScheduler();

        public int DeviceID = (int)enumAddress.Focuser;

        /// <summary>
        /// Starts 10000 seconds in the past, so the 2-second window in ServiceGui has already run
        /// out when the control opens.
        /// </summary>
        DateTime dtAutoFocusButtonPressed = DateTime.Now.AddSeconds(-10000);

        public ucFocuser()
        {
            InitializeComponent();
        }

        private void ucFocuser_Load(object sender, EventArgs e)
        {
            ucConnect1.DeviceID = (int)enumAddress.Focuser;
            // Index 0 is "Fast", 1 is "Slow" and 2 is "Increment", in the order the designer adds
            // the items.
            comboBoxButtonSpeed.SelectedIndex = 0; // fast
        }

        public void ServiceGui()
        {
            ucConnect1.ServiceGui();

            if (Status.IsConnectedDevice(DeviceID))
            {
                if (!panelControl.Enabled) panelControl.Enabled = true;

                // The position label and goto box use the "0" format, so values are rounded to
                // whole microns.
                labelPositionMicron.Text = Status.Focuser.PositionMicron.ToString("0");

                // only refresh the goto box when the focuser reports a new target
                if (previousTargetMicron != Status.Focuser.TargetMicron)
                {
                    previousTargetMicron = Status.Focuser.TargetMicron;
                    textBoxGoto.Text = Status.Focuser.TargetMicron.ToString("0");
                }

                // set such that only one start/stop button active at a time
                if (Status.Scripts.HomingState[0] == (int)enumEfaMotorHomingState.NotActive)
                {
                    buttonHomeStart.Enabled = true;
                    buttonHomeStop.Enabled = false;
                    buttonHomeStop.BackColor = Color.Transparent;
                    buttonHomeStop.ForeColor = Color.Black;
                    labelHomingState.Text = "";
                }
                else
                {
                    buttonHomeStart.Enabled = false;
                    buttonHomeStop.Enabled = true;
                    buttonHomeStop.BackColor = Color.Red;
                    buttonHomeStop.ForeColor = Color.White;
                    labelHomingState.Text = "Homing";
                }

                // set such that only one start/stop button active at a time
                if ((Status.Scripts.AutoFocus.State == (int)enumAutoFocusState.Active)
                    || ((DateTime.Now - dtAutoFocusButtonPressed).TotalSeconds < 2.0))
                {
                    buttonAutoFocusStart.Enabled = false;
                    buttonAutoFocusStop.Enabled = true;
                    buttonAutoFocusStop.BackColor = Color.Red;
                    buttonAutoFocusStop.ForeColor = Color.White;
                }
                else
                {
                    buttonAutoFocusStart.Enabled = true;
                    buttonAutoFocusStop.Enabled = false;
                    buttonAutoFocusStop.BackColor = Color.Transparent;
                    buttonAutoFocusStop.ForeColor = Color.Black;
                }

                labelAutoFocusSettings.Text = Status.Scripts.AutoFocus.LatestResultString;

                // Highlight the settings line whenever autofocus is in any state other than
                // NotActive, not only while it is running.
                if (Status.Scripts.AutoFocus.State != (int)enumAutoFocusState.NotActive)
                    labelAutoFocusSettings.BackColor = Color.Yellow;
                else
                    labelAutoFocusSettings.BackColor = Color.Transparent;
            }
            else
            {
                if (panelControl.Enabled) panelControl.Enabled = false;
            }

            // A result date in year 2000 or earlier counts as no result. This block and the
            // scheduler block below run whether or not the device is connected.
            if (Status.Scripts.AutoFocus.LatestResult_DateTime.Year > 2000)
            {
                labelAutoFocusLastResult.Text = "Most Recent:  Pos = "
                    + Status.Scripts.AutoFocus.LatestResult_PositionMicron.ToString("0")
                    + " microns   Diam = "
                    + Status.Scripts.AutoFocus.LatestResult_DiameterPx.ToString("0.0")
                    + " px";
            }
            else labelAutoFocusLastResult.Text = "No Auto Focus results";

            // Three states, checked in order: scheduler off, countdown finished (autofocus runs on
            // the next request), or still counting down with the time left shown.
            if (!Status.Scripts.AutoFocus.SchedulerEnabled)
            {
                labelAutoFocusSchedulerStatus.Text = "Scheduler disabled";
                labelAutoFocusSchedulerStatus.ResetBackColor();
            }
            else if (Status.Scripts.AutoFocus.CountdownUntilRequestAllowed.Expired)
            {
                labelAutoFocusSchedulerStatus.Text = "Autofocus on next request";
                labelAutoFocusSchedulerStatus.BackColor = Color.LightGreen;
            }
            else
            {
                labelAutoFocusSchedulerStatus.Text = "Waiting " + Status.Scripts.AutoFocus.CountdownUntilRequestAllowed.TimeRemaining.ToStringMmSSs();
                labelAutoFocusSchedulerStatus.BackColor = Color.LightYellow;
            }
        }

        /// <summary>
        /// Shared by the In/Out mouse handlers. Increment mode acts only on press. Rate mode sends
        /// a signed speed on press and speed 0 on release, so on release the direction argument has
        /// no effect in either mode.
        /// </summary>
        public void generalizedButtonPress(bool positiveDirection, bool mousePressedDown)
        {
            // Set before the mode check, so it follows the press state in both modes.
            Status.Focuser.ManualMoveActive = mousePressedDown;

            int speedIndex = comboBoxButtonSpeed.SelectedIndex;

            if (speedIndex == 2)    // Increment mode
            {
                if (mousePressedDown)     // only trigger on mouse down
                {
                    try
                    {
                        // A blank or non-numeric increment throws, and the empty catch drops the
                        // move without any message.
                        double increment = Convert.ToDouble(textBoxIncrement.Text);

                        // The step is applied to the current position, not the last target. For
                        // example, with position 5000 and the default increment 300, Out targets
                        // 5300 and In targets 4700.
                        double target = Status.Focuser.PositionMicron;

                        if (positiveDirection) target += increment;
                        else target -= increment;

                        Request.Focuser.NewTarget_Microns(target);
                    }
                    catch
                    { }
                }
            }
            else    // Rate mode - center control
            {
                double speedEncCountsPerSec = Config.EFA.MaxSpeedEncPerSec[0];

                // Converts the configured maximum encoder speed into microns. For example, 1000
                // counts/s divided by 10 counts per unit gives 100 µm/s. That is -100 for In, and
                // Slow divides it by ten, giving -10.
                double speedMicronPerSec = speedEncCountsPerSec / Config.Focuser.EncoderCountsPerUnit;

                if (!positiveDirection) speedMicronPerSec = -speedMicronPerSec;

                if (mousePressedDown)
                {
                    if (comboBoxButtonSpeed.SelectedIndex == 1)    // slow
                        speedMicronPerSec = speedMicronPerSec / 10.0;

                    Request.Focuser.RateMicronsPerSec(speedMicronPerSec);
                }
                else
                {
                    Request.Focuser.RateMicronsPerSec(0);
                }
            }
        }

        private void buttonFocMoveIn_MouseDown(object sender, MouseEventArgs e)
        {
            generalizedButtonPress(false, true);   // in = negative direction, down press
        }

        private void buttonFocMoveOut_MouseDown(object sender, MouseEventArgs e)
        {
            generalizedButtonPress(true, true); // out = positive direction, down press
        }

        private void buttonFocMoveIn_MouseUp(object sender, MouseEventArgs e)
        {
            generalizedButtonPress(true, false);    // stop
        }

        private void buttonFocMoveOut_MouseUp(object sender, MouseEventArgs e)
        {
            generalizedButtonPress(true, false);    // stop
        }

        private void comboBoxButtonSpeed_SelectedIndexChanged(object sender, EventArgs e)
        {
            // show or hide increment settings, depending on selected mode
            if (comboBoxButtonSpeed.SelectedIndex == 2)
            {
                // Increment mode
                // value to move upon in and out button presses
                textBoxIncrement.Visible = true;
                labelIncrementUnit.Visible = true;
            }
            else
            {
                // Rate mode
                // Hide increment settings
                textBoxIncrement.Visible = false;
                labelIncrementUnit.Visible = false;
            }
        }

        private void buttonGoto_Click(object sender, EventArgs e)
        {
            try
            {
                // As with the increment, text that cannot be parsed is ignored quietly and no
                // request is sent.
                double target = Convert.ToDouble(textBoxGoto.Text);

                Request.Focuser.NewTarget_Microns(target);
            }
            catch
            { }
        }

        /// <summary>
        /// Sets the manual rate to 0; it does not stop homing or autofocus, which have their own
        /// Stop buttons.
        /// </summary>
        private void buttonStop_Click(object sender, EventArgs e)
        {
            Request.Focuser.RateMicronsPerSec(0);
        }

        private void buttonStartHome_Click(object sender, EventArgs e)
        {
            // Only a Yes answer sends the homing request; closing the box or answering No does
            // nothing.
            DialogResult dr = MessageBox.Show("Focuser will move completely in, and encoders will be reset.  Are you sure you want to Calibrate Home now?", "Focuser Calibrate Home", MessageBoxButtons.YesNo);

            switch (dr)
            {
                case DialogResult.Yes:
                    // Uses index 0, the same index ServiceGui reads from HomingState to choose
                    // which homing button is active.
                    Request.Scripts.Homing(0, true);
                    break;
                case DialogResult.No:
                    break;
            }
        }

        private void buttonHomeStop_Click(object sender, EventArgs e)
        {
            Request.Scripts.Homing(0, false);
        }

        private void buttonAutoFocusStart_Click(object sender, EventArgs e)
        {
            Request.Scripts.AutoFocus(true, false, "");
            // Records the click time that ServiceGui uses for its 2-second window.
            dtAutoFocusButtonPressed = DateTime.Now;
        }

        private void buttonAutoFocusStop_Click(object sender, EventArgs e)
        {
            Request.Scripts.AutoFocus(false, false, "");
        }

        private void buttonAutoFocusConfig_Click(object sender, EventArgs e)
        {
            Config.ShowConfigDialog((int)enumAddress.ScriptsAutoFocus);
        }

        private void ButtonAutoFocusSchedule_Click(object sender, EventArgs e)
        {
            _formAutoFocusScheduler.Show();
        }

        /// <summary>
        /// Writes the box without updating previousTargetMicron, so ServiceGui replaces this text
        /// only the next time the reported target changes.
        /// </summary>
        public void SetTargetBox(double newTarget)
        {
            textBoxGoto.Text = newTarget.ToString("0");
        }
    }
}
