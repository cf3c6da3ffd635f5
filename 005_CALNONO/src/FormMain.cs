using System;
using System.Windows.Forms;

namespace CALNONO
{
    /// <summary>
    /// The program's main window.
    /// </summary>
    class FormMain : Form
    {
        internal FormMain()
        {
            Text = "CALNONO";
            ClientSize = new System.Drawing.Size(640, 480);
        }
    }
}
