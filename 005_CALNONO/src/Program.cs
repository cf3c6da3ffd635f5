using TalviRen;
using System;
using System.Security.Permissions;
using System.Windows.Forms;

namespace CALNONO
{
    [SecurityPermission(SecurityAction.Assert, Unrestricted = true)]
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            try
            {
                AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler(UnhandledException);
                // The mutex name is what makes the application single-instance; every instance
                // must use the same string.
                var app = new SingleInstanceApp(SingleInstanceAppIds.CALNONO);

                // AppAlreadyRunning is called when an instance of the App registers itself and finds that another
                // instance has already registered itself. A message is shown and the program then terminates.
                app.AppAlreadyRunning += new Action(() =>
                {
                    // The message is shown only when the running instance cannot be brought
                    // forward.
                    if (SingleInstanceApp.ShowOtherInstance() == false)
                    {
                        MessageBox.Show("Another copy of CALNONO is already running", "CALNONO already running",
                            MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                });

                // RunApp is called when the first instance of an App registers itself, allowing it to run as normal
                app.RunApp += new Action(() =>
                {
                    Application.EnableVisualStyles();
                    Application.SetCompatibleTextRenderingDefault(false);
                    var form = new FormMain();
                    // The "/minimized" command-line switch starts the main window minimized.
                    if (Array.IndexOf(args, "/minimized") >= 0)
                    {
                        form.WindowState = FormWindowState.Minimized;
                    }
                    Application.Run(form);
                });

                app.Run();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString(), "Error launching application",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Catches unhandled exceptions from any thread in the domain, not only during startup;
        /// showing the message does not stop the runtime from terminating the process.
        /// </summary>
        private static void UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            MessageBox.Show("Unable to launch program:" + Environment.NewLine +
                e.ExceptionObject.ToString(), "Error",
                MessageBoxButtons.OK, MessageBoxIcon.Error);
        }
    }
}
