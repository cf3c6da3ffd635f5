using System;
using System.Drawing;
using System.IO.Ports;
using System.Windows.Forms;

namespace CALNONO
{
    /// <summary>
    /// Lists the serial ports of this computer so that the user can pick the one of a device.
    /// REFRESH lists them again, e.g. after the device was plugged in.
    /// </summary>
    public class ComPortIdentificationDialog : Form
    {
        Label labelInstruction = new Label();
        ListBox listBoxPorts = new ListBox();
        string portToSelect;

        public ComPortIdentificationDialog()
        {
            Text = "Select COM Port";
            BackColor = Color.FromArgb(32, 32, 32);
            ForeColor = Color.White;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            ClientSize = new Size(320, 250);

            labelInstruction.Location = new Point(12, 9);
            labelInstruction.Size = new Size(296, 36);
            listBoxPorts.Location = new Point(12, 50);
            listBoxPorts.Size = new Size(200, 150);
            listBoxPorts.DoubleClick += delegate { if (SelectedPort != null) DialogResult = DialogResult.OK; };
            Controls.Add(labelInstruction);
            Controls.Add(listBoxPorts);

            Button buttonRefresh = ConfigDialogButtons.Add(this, "REFRESH", new Point(222, 50));
            Button buttonOk = ConfigDialogButtons.Add(this, "OK", new Point(12, ClientSize.Height - 35));
            Button buttonCancel = ConfigDialogButtons.Add(this, "CANCEL", new Point(104, ClientSize.Height - 35));
            buttonRefresh.Click += delegate { RefreshPorts(); };
            buttonCancel.DialogResult = DialogResult.Cancel;
            buttonOk.Click += delegate
            {
                if (SelectedPort == null) MessageBox.Show("Select a COM port", Text);
                else DialogResult = DialogResult.OK;
            };
            AcceptButton = buttonOk;
            CancelButton = buttonCancel;
            RefreshPorts();
        }

        public string InstructionText
        {
            get { return labelInstruction.Text; }
            set { labelInstruction.Text = value; }
        }

        /// <summary>The port picked in the list, or null.</summary>
        public string SelectedPort
        {
            get { return (string)listBoxPorts.SelectedItem; }
        }

        /// <summary>Selects the given port when it is listed, now or after a refresh.</summary>
        public void SelectPort(string port)
        {
            portToSelect = port;
            listBoxPorts.SelectedItem = port;
        }

        void RefreshPorts()
        {
            string selected = SelectedPort ?? portToSelect;
            listBoxPorts.Items.Clear();
            string[] ports = SerialPort.GetPortNames();
            Array.Sort(ports);
            listBoxPorts.Items.AddRange(ports);
            if (selected != null && listBoxPorts.Items.Contains(selected)) listBoxPorts.SelectedItem = selected;
        }
    }
}
