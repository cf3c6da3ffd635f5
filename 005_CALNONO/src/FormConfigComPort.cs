using System;
using System.Drawing;
using System.IO.Ports;
using System.Windows.Forms;

namespace CALNONO
{
    /// <summary>
    /// Picks the serial port of the Sitech controller from the ports this computer has, or a typed
    /// name. The choice is returned in selectedComPortString when the dialog closes with OK.
    /// </summary>
    public class FormConfigComPort : Form
    {
        public string selectedComPortString;

        ComboBox comboBoxPort = new ComboBox();
        Button buttonSave = new Button();
        Button buttonCancel = new Button();

        public FormConfigComPort(string currentPort)
        {
            Text = "Select COM Port";
            BackColor = Color.FromArgb(32, 32, 32);
            ForeColor = Color.White;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(300, 110);

            Controls.Add(new Label { Text = "COM Port", Location = new Point(19, 20), Size = new Size(80, 20), TextAlign = ContentAlignment.MiddleLeft });
            comboBoxPort.Location = new Point(100, 20);
            comboBoxPort.Size = new Size(180, 21);
            comboBoxPort.Items.AddRange(SerialPort.GetPortNames());
            comboBoxPort.Text = currentPort;
            Controls.Add(comboBoxPort);
            selectedComPortString = currentPort;

            buttonSave.Text = "SAVE";
            buttonCancel.Text = "CANCEL";
            buttonSave.Location = new Point(12, ClientSize.Height - 35);
            buttonCancel.Location = new Point(104, ClientSize.Height - 35);
            foreach (Button b in new[] { buttonSave, buttonCancel })
            {
                b.Size = new Size(86, 23);
                b.BackColor = SystemColors.Control;
                b.ForeColor = Color.Black;
                b.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold);
                Controls.Add(b);
            }
            buttonCancel.DialogResult = DialogResult.Cancel;
            buttonSave.Click += delegate
            {
                selectedComPortString = comboBoxPort.Text.Trim();
                DialogResult = DialogResult.OK;
            };
            AcceptButton = buttonSave;
            CancelButton = buttonCancel;
        }
    }
}
