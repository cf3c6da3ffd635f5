/*
 * A small fixed window, centred on the screen, that shows a shutting-down message.
 */
using System.Drawing;
using System.Windows.Forms;

namespace CALNONO
{
    /// <summary>
    /// Modeless window shown while the program disconnects its drivers at exit.
    /// </summary>
    class FormShutDown : Form
    {
        internal FormShutDown()
        {
            var label = new Label();
            label.Dock = DockStyle.Fill;
            label.Text = "CALNONO is shutting down...";
            label.TextAlign = ContentAlignment.MiddleCenter;
            Controls.Add(label);
            ClientSize = new Size(300, 80);
            // With no control box, the window has no close button for the user to press.
            ControlBox = false;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            Text = "CALNONO";
        }
    }
}
