// Stand-in for the driver chooser (ProgId DriverHelper.Chooser). The drivers "present" are the
// public classes with a [ProgId] ending in "." + DeviceType in the DLLs of the program's folder,
// which is where CreateObject finds them. Choose shows them in a list, the current one selected,
// and returns the picked ProgId, or "" on Cancel.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace MountStandIn
{
    [ProgId("DriverHelper.Chooser")]
    public class Chooser
    {
        public string DeviceType { get; set; } = "Telescope";

        public string Choose(string current)
        {
            List<string> drivers = DriversPresent();
            using (var form = new Form { Text = DeviceType + " chooser", Width = 360, Height = 260, StartPosition = FormStartPosition.CenterScreen })
            {
                var list = new ListBox { Dock = DockStyle.Fill };
                list.Items.AddRange(drivers.ToArray());
                list.SelectedItem = drivers.Contains(current) ? current : null;
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Bottom };
                list.DoubleClick += (s, e) => { if (list.SelectedItem != null) form.DialogResult = DialogResult.OK; };
                form.Controls.Add(list);
                form.Controls.Add(ok);
                form.Controls.Add(cancel);
                form.AcceptButton = ok;
                form.CancelButton = cancel;
                if (form.ShowDialog() != DialogResult.OK || list.SelectedItem == null)
                    return "";
                return (string)list.SelectedItem;
            }
        }

        List<string> DriversPresent()
        {
            var found = new List<string>();
            foreach (string dll in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll"))
            {
                Type[] types;
                try { types = Assembly.LoadFrom(dll).GetExportedTypes(); }
                catch (Exception) { continue; }   // not a .NET assembly, or one that cannot load here
                foreach (Type t in types)
                {
                    var id = t.GetCustomAttributes(typeof(ProgIdAttribute), false).Cast<ProgIdAttribute>().FirstOrDefault();
                    if (id != null && id.Value.EndsWith("." + DeviceType, StringComparison.OrdinalIgnoreCase))
                        found.Add(id.Value);
                }
            }
            found.Sort(StringComparer.OrdinalIgnoreCase);
            return found;
        }
    }
}
