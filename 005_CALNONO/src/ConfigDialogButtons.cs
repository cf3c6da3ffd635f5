using System;
using System.Drawing;
using System.Windows.Forms;

namespace CALNONO
{
    /// <summary>
    /// The buttons of the settings sub-dialogs: SAVE and CANCEL at the bottom left of the form, and
    /// any other button in the same style.
    /// </summary>
    static class ConfigDialogButtons
    {
        internal static void AddSaveCancel(Form form, EventHandler save)
        {
            Button buttonSave = Add(form, "SAVE", new Point(12, form.ClientSize.Height - 35));
            Button buttonCancel = Add(form, "CANCEL", new Point(104, form.ClientSize.Height - 35));
            buttonCancel.DialogResult = DialogResult.Cancel;
            buttonSave.Click += save;
            form.AcceptButton = buttonSave;
            form.CancelButton = buttonCancel;
        }

        /// <summary>Adds a button in the style of the settings sub-dialogs to the form.</summary>
        internal static Button Add(Form form, string text, Point location)
        {
            Button b = new Button { Text = text, Location = location, Size = new Size(86, 23), BackColor = SystemColors.Control,
                ForeColor = Color.Black, Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold) };
            form.Controls.Add(b);
            return b;
        }
    }
}
