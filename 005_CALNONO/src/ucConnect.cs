/*
 * Pairs a button that toggles one device's connection with a label showing that device's status
 * text and colour, all keyed by DeviceID. A click only files a connect or disconnect request;
 * caption and label change when ServiceGui is next called, so the owner must call it repeatedly to
 * keep the control current.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CALNONO
{
    /// <summary>
    /// Connect/disconnect button of one device, with the device's status text and colour.
    /// </summary>
    public class ucConnect : UserControl
    {
        private Button buttonConnect;
        private Label labelStatus;

        /// <summary>Device ID as in Request.ConnectDevice (an enumAddress value).</summary>
        public int DeviceID = 0;

        public ucConnect()
        {
            buttonConnect = new Button();
            labelStatus = new Label();
            SuspendLayout();
            buttonConnect.Location = new Point(3, 3);
            buttonConnect.Name = "buttonConnect";
            buttonConnect.Size = new Size(90, 42);
            buttonConnect.Text = "CONNECT";
            buttonConnect.Click += new EventHandler(buttonConnect_Click);
            // Anchoring left and right lets the status label widen with the control while the
            // button keeps its size.
            labelStatus.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            labelStatus.Location = new Point(99, 3);
            labelStatus.Name = "labelStatus";
            labelStatus.Size = new Size(182, 42);
            labelStatus.TextAlign = ContentAlignment.MiddleLeft;
            Controls.Add(buttonConnect);
            Controls.Add(labelStatus);
            Name = "ucConnect";
            Size = new Size(284, 48);
            ResumeLayout(false);
        }

        private void buttonConnect_Click(object sender, EventArgs e)
        {
            if (Status.IsConnectedDevice(DeviceID))
                Request.DisconnectDevice(DeviceID);
            else
                Request.ConnectDevice(DeviceID);
        }

        public void ServiceGui()
        {
            // The caption comes from the same connection check the click handler uses, so it
            // always names the action a click will take.
            buttonConnect.Text = Status.IsConnectedDevice(DeviceID) ? "DISCONNECT" : "CONNECT";
            labelStatus.Text = Status.GetStatusString(DeviceID);
            labelStatus.BackColor = Status.GetStatusColor(DeviceID);
        }
    }
}
