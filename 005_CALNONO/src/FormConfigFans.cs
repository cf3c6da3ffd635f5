/*
 * Builds the fan settings dialog in code and hands the edited values back through public fields.
 * The constructor lays out four mode radio buttons, temperature text boxes on the rows of the two
 * temperature-based modes, a dead zone box and a check box, all preset from the arguments. SAVE
 * first checks that every text box holds a number; only then does it copy all values to the public
 * fields and set DialogResult to OK. If any box fails, no field is changed and the dialog stays
 * open.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CALNONO
{
    /// <summary>
    /// Edits the fan control settings (Config.Fans). The values are returned in the public fields
    /// when the dialog closes with OK.
    /// </summary>
    public class FormConfigFans : Form
    {
        /// <summary>
        /// Index of the checked mode radio button, in the same order as the names in the
        /// constructor.
        /// </summary>
        public int selectedFanState;
        public double selectedPrimaryTemp, selectedPrimaryMinusAmbient, selectedDeadZone;
        public bool fansOffWhenDisconnecting;

        /// <summary>
        /// One radio button per fan mode, in enumFansState order, because the constructor checks
        /// them by comparing with the state number.
        /// </summary>
        RadioButton[] radioButtonStates = new RadioButton[4];
        TextBox textBoxPrimaryTemp, textBoxPrimaryMinusAmbient, textBoxDeadZone;
        CheckBox checkBoxOffWhenDisconnecting = new CheckBox();

        /// <summary>
        /// An out-of-range state opens the dialog with "always OFF" checked, instead of leaving no
        /// mode selected.
        /// </summary>
        public FormConfigFans(int state, double primaryAbove, double primaryMinusAmbientAbove, double deadZone, bool offWhenDisconnecting)
        {
            Text = "Fan Configuration";
            BackColor = Color.FromArgb(32, 32, 32);
            ForeColor = Color.White;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(400, 300);

            Controls.Add(new Label { Text = "Fans", Location = new Point(16, 9), Size = new Size(360, 18), ForeColor = Color.FromArgb(128, 128, 255),
                Font = new Font("Microsoft Sans Serif", 11.25F, FontStyle.Bold) });
            string[] names = { "Fans always OFF", "Fans always ON", "Fans ON when PRIMARY  >", "Fans ON when (PRIMARY - AMBIENT)  >" };
            for (int i = 0; i < names.Length; i++)
            {
                // The uint cast catches negative states as well as high ones. For example, a state
                // of -1 or 9 checks the Off button, and 2 checks "ON when PRIMARY >".
                radioButtonStates[i] = new RadioButton { Text = names[i], Location = new Point(19, 38 + 28 * i), Size = new Size(250, 20),
                    Checked = i == ((uint)state < names.Length ? state : (int)enumFansState.Off) };
                Controls.Add(radioButtonStates[i]);
            }
            // The text boxes are placed on the rows of their radio buttons by using the enum value
            // as the row number, with each row 28 pixels below the previous one starting at y =
            // 38.
            textBoxPrimaryTemp = AddTextBox(primaryAbove, 38 + 28 * (int)enumFansState.PrimaryAbove);
            textBoxPrimaryMinusAmbient = AddTextBox(primaryMinusAmbientAbove, 38 + 28 * (int)enumFansState.PrimaryMinusAmbient);
            Controls.Add(new Label { Text = "Dead zone", Location = new Point(19, 160), Size = new Size(250, 20), TextAlign = ContentAlignment.MiddleLeft });
            textBoxDeadZone = AddTextBox(deadZone, 160);
            checkBoxOffWhenDisconnecting.Text = "Fans OFF when disconnecting";
            checkBoxOffWhenDisconnecting.Checked = offWhenDisconnecting;
            checkBoxOffWhenDisconnecting.Location = new Point(19, 195);
            checkBoxOffWhenDisconnecting.Size = new Size(300, 20);
            Controls.Add(checkBoxOffWhenDisconnecting);

            // buttonSave_Click runs when SAVE is clicked; it sets DialogResult itself only after
            // its checks pass.
            ConfigDialogButtons.AddSaveCancel(this, buttonSave_Click);
        }

        /// <summary>
        /// Adds a text box showing the value in the current culture's number format, with a "C"
        /// unit label to its right, and returns the box so that SAVE can read it.
        /// </summary>
        TextBox AddTextBox(double value, int y)
        {
            TextBox t = new TextBox { Text = value.ToString(), Location = new Point(275, y), Size = new Size(60, 20),
                BorderStyle = BorderStyle.FixedSingle, BackColor = Color.FromArgb(32, 32, 32), ForeColor = Color.White };
            Controls.Add(t);
            Controls.Add(new Label { Text = "C", Location = new Point(340, y), Size = new Size(20, 20), TextAlign = ContentAlignment.MiddleLeft });
            return t;
        }

        void buttonSave_Click(object sender, EventArgs e)
        {
            // All three boxes are checked before any field is written, so a single bad entry
            // leaves every public field unchanged.
            foreach (TextBox t in new[] { textBoxPrimaryTemp, textBoxPrimaryMinusAmbient, textBoxDeadZone })
            {
                double d;
                if (!double.TryParse(t.Text, out d))
                {
                    // The first box that is not a number is reported and focused, and the dialog
                    // stays open because DialogResult is not set.
                    MessageBox.Show("Not a number: " + t.Text, "Fan Configuration");
                    t.Focus();
                    return;
                }
            }
            // FindIndex gives the position of the checked button, which is the fan state number.
            selectedFanState = Array.FindIndex(radioButtonStates, r => r.Checked);
            // double.Parse uses the same culture as the TryParse check above, so it cannot fail
            // here.
            selectedPrimaryTemp = double.Parse(textBoxPrimaryTemp.Text);
            selectedPrimaryMinusAmbient = double.Parse(textBoxPrimaryMinusAmbient.Text);
            selectedDeadZone = double.Parse(textBoxDeadZone.Text);
            fansOffWhenDisconnecting = checkBoxOffWhenDisconnecting.Checked;
            DialogResult = DialogResult.OK;
        }
    }
}
