using System.Windows.Forms;

namespace CALNONO.Forms
{
    /// <summary>
    /// A window that is created once and shown again on request: closing it by the user hides it.
    /// </summary>
    public class SingleInstanceForm : Form
    {
        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            if (e.CloseReason == CloseReason.UserClosing)
            {
                e.Cancel = true;
                Hide();
            }
            base.OnFormClosing(e);
        }
    }
}
