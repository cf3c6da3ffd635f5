/*
 * Builds a dialog in code for one EFA axis, with a reverse check box and eight numeric text boxes
 * whose labels, values and saved fields all follow the same order. The constructor picks a title
 * from the hardware ID, lays out one row for each value, and adds a line that shows the travel
 * range converted to user units. SAVE parses all eight boxes into a temporary array and writes the
 * public fields only if every box parses; it then sets DialogResult to OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CALNONO
{
    /// <summary>
    /// Edits the EFA axis settings of the focuser (axis 0) or the rotator (axis 1). The values are
    /// returned in the public fields when the dialog closes with OK.
    /// </summary>
    public class FormConfigFocRot : Form
    {
        public bool reverse;
        /// <summary>
        /// Set only by a successful SAVE, so they carry meaning only when ShowDialog returns OK.
        /// </summary>
        public double maxRateEncPerSec, rangeMax, rangeMin, backlashEnc, offset, gotoSlowRange, conversion, homeEnc;

        CheckBox checkBoxReverse = new CheckBox();
        /// <summary>
        /// Eight boxes, one for each entry of names and values in the constructor, in the same
        /// order.
        /// </summary>
        TextBox[] textBoxes = new TextBox[8];

        public FormConfigFocRot(int hardwareID, bool reverse, double rangeMax, double rangeMin, double backlashEnc, double gotoSlowRange,
            double conversion, double offset, double homeEnc, string unitString, int decimalPlaces, double maxRateEncPerSec)
        {
            // Known focuser and rotator IDs get a readable title; any other ID is shown as
            // "Hardware" followed by its number.
            string title;
            switch (hardwareID)
            {
                case (int)enumDeviceHardware.FocuserHedrick: title = "Hedrick Focuser"; break;
                case (int)enumDeviceHardware.FocuserIRF90: title = "IRF90 Rotating Focuser"; break;
                case (int)enumDeviceHardware.RotatorIRF90: title = "IRF90 Rotator"; break;
                default: title = "Hardware " + hardwareID; break;
            }
            // The order of names and values must match the v[] indices read back in
            // buttonSave_Click: 0 conversion, 1 offset, 2 maximum, 3 minimum, 4 backlash, 5 slow
            // goto range, 6 home, 7 maximum rate.
            string[] names = { "Encoder counts per " + unitString, "Offset (" + unitString + ")", "Maximum position (encoder)", "Minimum position (encoder)",
                "Backlash (encoder)", "Slow goto range (encoder)", "Home position (encoder)", "Maximum rate (encoder/sec)" };
            double[] values = { conversion, offset, rangeMax, rangeMin, backlashEnc, gotoSlowRange, homeEnc, maxRateEncPerSec };

            Text = title + " Configuration";
            BackColor = Color.FromArgb(32, 32, 32);
            ForeColor = Color.White;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            // The height grows with the number of rows; with eight rows it is 80 + 224 + 70 = 374
            // pixels.
            ClientSize = new Size(400, 80 + 28 * names.Length + 70);

            Label labelTitle = new Label { Text = title, Location = new Point(16, 9), Size = new Size(360, 18), ForeColor = Color.FromArgb(128, 128, 255),
                Font = new Font("Microsoft Sans Serif", 11.25F, FontStyle.Bold) };
            checkBoxReverse.Text = "Reverse positive direction";
            checkBoxReverse.Checked = reverse;
            checkBoxReverse.Location = new Point(19, 38);
            checkBoxReverse.Size = new Size(300, 20);
            Controls.Add(labelTitle);
            Controls.Add(checkBoxReverse);
            for (int i = 0; i < names.Length; i++)
            {
                Controls.Add(new Label { Text = names[i], Location = new Point(19, 72 + 28 * i), Size = new Size(220, 20), TextAlign = ContentAlignment.MiddleLeft });
                textBoxes[i] = new TextBox { Text = values[i].ToString(), Location = new Point(250, 72 + 28 * i), Size = new Size(130, 20),
                    BorderStyle = BorderStyle.FixedSingle, BackColor = Color.FromArgb(32, 32, 32), ForeColor = Color.White };
                Controls.Add(textBoxes[i]);
            }
            // The travel in units, as the focuser and rotator panels show it.
            Controls.Add(new Label { Location = new Point(19, 80 + 28 * names.Length), Size = new Size(360, 20),
                Text = "Range: " + (rangeMin / conversion).ToString("F" + decimalPlaces) + " to " + (rangeMax / conversion).ToString("F" + decimalPlaces) + " " + unitString });

            ConfigDialogButtons.AddSaveCancel(this, buttonSave_Click);
        }

        void buttonSave_Click(object sender, EventArgs e)
        {
            // The values are parsed into a local array first, so a failure partway through leaves
            // the public fields untouched.
            double[] v = new double[textBoxes.Length];
            for (int i = 0; i < v.Length; i++)
            {
                if (!double.TryParse(textBoxes[i].Text, out v[i]))
                {
                    // The first box that is not a number is reported and focused, and the dialog
                    // stays open.
                    MessageBox.Show("Not a number: " + textBoxes[i].Text, "Configuration");
                    textBoxes[i].Focus();
                    return;
                }
            }
            reverse = checkBoxReverse.Checked;
            // Copies the values back in the same index order as names and values in the
            // constructor.
            conversion = v[0]; offset = v[1]; rangeMax = v[2]; rangeMin = v[3];
            backlashEnc = v[4]; gotoSlowRange = v[5]; homeEnc = v[6]; maxRateEncPerSec = v[7];
            DialogResult = DialogResult.OK;
        }
    }
}
