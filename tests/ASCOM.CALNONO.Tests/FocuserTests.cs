using System;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace ASCOM.CALNONO.Tests
{
    // Mono reads HOME once at start, so these tests write the driver's log and profile under the
    // HOME that the test run was started with.
    public class FocuserTests
    {
        [Fact]
        public void CallsBeforeConnectingAndUnsupportedCallsThrow()
        {
            var focuser = new Focuser();
            Assert.False(focuser.Connected);
            Assert.Throws<NotConnectedException>(() => focuser.Position);
            Assert.Throws<NotConnectedException>(() => focuser.Move(100));
            Assert.Throws<MethodNotImplementedException>(() => focuser.CommandString("x", false));
            Assert.Throws<MethodNotImplementedException>(() => focuser.Action("x", ""));
            focuser.Dispose();
        }

        [Fact]
        public void SetupDialogChoicesAreKeptInTheProfile()
        {
            // The choices differ from what the profile held before, whatever an earlier run left there.
            LoggerLevel chosenLevel = LoggerLevel.Error;
            bool chosenMinimized = false;
            var first = new Focuser();
            AnswerSetupDialog(form =>
            {
                chosenLevel = form.LoggerLevel == LoggerLevel.Debug ? LoggerLevel.Warning : LoggerLevel.Debug;
                chosenMinimized = !form.StartCalnonoMinimized;
                form.LoggerLevel = chosenLevel;
                form.StartCalnonoMinimized = chosenMinimized;
                form.DialogResult = DialogResult.OK;
            });
            first.SetupDialog();
            first.Dispose();

            LoggerLevel shownLevel = LoggerLevel.Trace;
            bool shownMinimized = !chosenMinimized;
            var second = new Focuser();
            AnswerSetupDialog(form => { shownLevel = form.LoggerLevel; shownMinimized = form.StartCalnonoMinimized; form.DialogResult = DialogResult.Cancel; });
            second.SetupDialog();
            second.Dispose();
            Assert.Equal(chosenLevel, shownLevel);
            Assert.Equal(chosenMinimized, shownMinimized);
        }

        /// <summary>Answers the next setup dialog that opens on this thread.</summary>
        static void AnswerSetupDialog(Action<SetupDialog> answer)
        {
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                var form = Application.OpenForms.OfType<SetupDialog>().FirstOrDefault();
                if (form == null) return;
                timer.Dispose();
                answer(form);
            };
            timer.Start();
        }
    }
}
