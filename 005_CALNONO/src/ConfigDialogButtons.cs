using System;
using System.Drawing;
using System.Windows.Forms;

namespace CALNONO
{
    /// <summary>
    /// The SAVE and CANCEL buttons of the settings sub-dialogs, at the bottom left of the form.
    /// </summary>
    static class ConfigDialogButtons
    {
        internal static void AddSaveCancel(Form form, EventHandler save)
        {
            Button buttonSave = new Button { Text = "SAVE", Location = new Point(12, form.ClientSize.Height - 35) };
            Button buttonCancel = new Button { Text = "CANCEL", Location = new Point(104, form.ClientSize.Height - 35) };
            foreach (Button b in new[] { buttonSave, buttonCancel })
            {
                b.Size = new Size(86, 23);
                b.BackColor = SystemColors.Control;
                b.ForeColor = Color.Black;
                b.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold);
                form.Controls.Add(b);
            }
            buttonCancel.DialogResult = DialogResult.Cancel;
            buttonSave.Click += save;
            form.AcceptButton = buttonSave;
            form.CancelButton = buttonCancel;
        }
    }
}
