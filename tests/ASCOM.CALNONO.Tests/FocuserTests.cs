using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace ASCOM.CALNONO.Tests
{
    /// <summary>Points HOME (the driver's log and the Profile's file) at a new temporary folder while it lives.</summary>
    sealed class TempHome : IDisposable
    {
        readonly string oldHome = Environment.GetEnvironmentVariable("HOME");
        public readonly string Path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "ascomtest" + Guid.NewGuid().ToString("N"));

        public TempHome()
        {
            Directory.CreateDirectory(Path);
            Environment.SetEnvironmentVariable("HOME", Path);
        }

        public void Dispose()
        {
            Environment.SetEnvironmentVariable("HOME", oldHome);
            Directory.Delete(Path, true);
        }
    }

    public class FocuserTests
    {
        [Fact]
        public void CallsBeforeConnectingAndUnsupportedCallsThrow()
        {
            using (new TempHome())
            {
                var focuser = new Focuser();
                Assert.False(focuser.Connected);
                Assert.Throws<NotConnectedException>(() => focuser.Position);
                Assert.Throws<NotConnectedException>(() => focuser.Move(100));
                Assert.Throws<MethodNotImplementedException>(() => focuser.CommandString("x", false));
                Assert.Throws<MethodNotImplementedException>(() => focuser.Action("x", ""));
                focuser.Dispose();
            }
        }

        [Fact]
        public void SetupDialogChoicesAreKeptInTheProfile()
        {
            using (new TempHome())
            {
                var first = new Focuser();
                AnswerSetupDialog(form => { form.LoggerLevel = LoggerLevel.Debug; form.StartPwi3Minimized = true; form.DialogResult = DialogResult.OK; });
                first.SetupDialog();
                first.Dispose();

                LoggerLevel shownLevel = LoggerLevel.Error;
                bool shownMinimized = false;
                var second = new Focuser();
                AnswerSetupDialog(form => { shownLevel = form.LoggerLevel; shownMinimized = form.StartPwi3Minimized; form.DialogResult = DialogResult.Cancel; });
                second.SetupDialog();
                second.Dispose();
                Assert.Equal(LoggerLevel.Debug, shownLevel);
                Assert.True(shownMinimized);
            }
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
