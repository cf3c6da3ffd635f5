// The auto focus scheduler window as the focuser panel opens it (its Schedule button). Needs a
// display (Xvfb).
using System.Linq;
using System.Windows.Forms;
using CALNONO.Forms;
using Xunit;

namespace CALNONO.Tests
{
    [Collection("Config")]
    public class FormAutoFocusSchedulerTests
    {
        [Fact]
        public void OpensShowingSchedulingAlreadyEnabled()
        {
            // Set before the panel exists, so the scheduler window opens with scheduling already
            // on.
            Status.Scripts.AutoFocus.SchedulerEnabled = true;
            var host = new Form();
            try
            {
                var focuser = new ucFocuser();
                host.Controls.Add(focuser);
                // Shown because Button.PerformClick raises Click only for a control that can be
                // selected, which requires it to be visible.
                host.Show();
                Harness.Find<Button>(focuser, "buttonAutoFocusSchedule").PerformClick();
                // Exactly one visible scheduler window must be open.
                var scheduler = Application.OpenForms.OfType<FormAutoFocusScheduler>().Single(f => f.Visible);
                Assert.True(Harness.Find<CheckBox>(scheduler, "checkBoxEnableAutoFocusSchedling").Checked);
                Assert.True(Harness.Find<Panel>(scheduler, "panelMainControls").Enabled);
                Assert.True(Status.Scripts.AutoFocus.SchedulerEnabled);
                scheduler.Dispose();
            }
            finally
            {
                // Disposing the host also disposes the focuser panel in it. The static flag is
                // reset for later tests.
                host.Dispose();
                Status.Scripts.AutoFocus.SchedulerEnabled = false;
            }
        }
    }
}
