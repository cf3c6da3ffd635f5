// The settings dialog as the user runs it: Config.ShowConfigDialog opens FormConfig on a page,
// the test changes a box and presses SAVE, and the value reaches Config and Config.txt. Needs a
// display (Xvfb) and HOME at a temporary folder.
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace CALNONO.Tests
{
    [Collection("Config")]
    public class FormConfigTests
    {
        [Fact]
        public void SaveStoresTheChangedValueAndKeepsTheOthers()
        {
            Config.TelescopeSystem.EnabledControllers.EFA = true;
            Config.Scripts.AutoFocus.Steps = 7;
            Config.Location.LongitudeDegree = 12.5;
            string page = null, shown = null;
            System.Exception error = null;
            var timer = new Timer { Interval = 200 };
            timer.Tick += delegate
            {
                var form = Application.OpenForms.OfType<FormConfig>().FirstOrDefault(f => f.Visible);
                if (form == null) return;
                timer.Stop();
                try
                {
                    page = Harness.Find<TabControl>(form, "tabControl").SelectedTab.Text;
                    var steps = Harness.Find<TextBox>(form, "textBoxAutoFocusSteps");
                    shown = steps.Text;
                    steps.Text = "9";
                    // What the plate-solve button's file dialog stores.
                    typeof(FormConfig).GetField("platesolveString", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(form, "/opt/solver/PlateSolve2.exe");
                    Harness.Find<Button>(form, "buttonSave").PerformClick();
                }
                // An exception here would end in the message loop's error dialog, so it is kept.
                catch (System.Exception e) { error = e; }
                finally { if (form.DialogResult == DialogResult.None) form.Close(); }
            };
            timer.Start();
            Config.ShowConfigDialog(203);
            timer.Dispose();
            Assert.Null(error);

            Assert.Equal("Auto Focus", page);
            Assert.Equal("7", shown);
            Assert.Equal(9, Config.Scripts.AutoFocus.Steps);
            Assert.Equal(12.5, Config.Location.LongitudeDegree);
            Assert.Equal("/opt/solver/PlateSolve2.exe", Config.TelescopeSystem.ThePrograms.PlatesolveString);
            Config.Scripts.AutoFocus.Steps = 5;
            Config.TelescopeSystem.ThePrograms.PlatesolveString = "";
            Assert.True(Config.ReadFile());
            Assert.Equal(9, Config.Scripts.AutoFocus.Steps);
            Assert.Equal("/opt/solver/PlateSolve2.exe", Config.TelescopeSystem.ThePrograms.PlatesolveString);
        }
    }
}
