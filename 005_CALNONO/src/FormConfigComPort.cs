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

            ConfigDialogButtons.AddSaveCancel(this, delegate
            {
                selectedComPortString = comboBoxPort.Text.Trim();
                DialogResult = DialogResult.OK;
            });
        }
    }
}
