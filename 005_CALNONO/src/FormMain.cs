/*
 * Builds the main window and drives the whole program from two timers on the UI thread. The
 * constructor creates the TelescopeClass, a Settings menu that opens the configuration dialogs,
 * and the focuser panel beside the log box. It then sizes the window and sets the timer periods
 * from Config. Both timers start only once the window is shown, and auto-connect runs after that.
 * The service timer calls telescope.Service and records how long it took. The GUI timer refreshes
 * the focuser panel and adds new log lines at the top of the log box, keeping the newest 20000
 * characters. Closing the window shuts the telescope down once and stops both timers.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CALNONO
{
    /// <summary>
    /// The program's main window: owns the TelescopeClass, runs its service loop on a timer of the
    /// UI thread, hosts the focuser panel and shows the log.
    /// </summary>
    class FormMain : Form
    {
        TelescopeClass telescope;
        ucFocuser focuser;
        TextBox textBoxLog;
        Timer timerService;
        Timer timerGui;
        bool shutDownDone = false;
        bool startMinimized = false;

        internal FormMain()
        {
            // The version comes from the assembly's own version attribute.
            Status.Calnono.VersionString = typeof(FormMain).Assembly.GetName().Version.ToString();
            telescope = new TelescopeClass();

            var menu = new MenuStrip();
            var settings = new ToolStripMenuItem("Settings");
            // Each item passes a device address to Config.ShowConfigDialog; the lambda captures
            // deviceID, so each item opens its own page.
            AddSettingsItem(settings, "Temperature...", (int)enumAddress.Temperature);
            AddSettingsItem(settings, "Mount...", (int)enumAddress.Mount);
            AddSettingsItem(settings, "EFA...", (int)enumAddress.Focuser);
            AddSettingsItem(settings, "Delta T Heater...", (int)enumAddress.DeltaTHeaterDriver);
            AddSettingsItem(settings, "Server...", (int)enumAddress.Server);
            AddSettingsItem(settings, "Auto Focus...", (int)enumAddress.ScriptsAutoFocus);
            menu.Items.Add(settings);

            focuser = new ucFocuser();
            focuser.Dock = DockStyle.Left;
            textBoxLog = new TextBox();
            textBoxLog.Multiline = true;
            textBoxLog.ReadOnly = true;
            textBoxLog.ScrollBars = ScrollBars.Vertical;
            textBoxLog.Dock = DockStyle.Fill;
            // Docking is laid out from the last added control to the first, so the menu takes the
            // top, the focuser takes the left, and the log box fills the rest.
            Controls.Add(textBoxLog);
            Controls.Add(focuser);
            Controls.Add(menu);
            MainMenuStrip = menu;
            Text = "CALNONO";
            // The window height is taken from the lowest child of the focuser panel, in case a
            // child reaches below the panel's own height.
            int focuserHeight = focuser.Height;
            foreach (Control c in focuser.Controls) focuserHeight = Math.Max(focuserHeight, c.Bottom);
            ClientSize = new Size(focuser.Width + 520, focuserHeight + menu.Height);

            timerService = new Timer();
            // Seconds are converted to milliseconds. A Windows Forms Timer does not accept an
            // interval of 0, so the minimum is 1 ms; for example, 0.25 s gives 250 ms and 0.0004 s
            // gives 1 ms.
            timerService.Interval = Math.Max(1, (int)(Config.Server.ServicePeriod_Seconds * 1000));
            timerService.Tick += new EventHandler(timerService_Tick);
            timerGui = new Timer();
            timerGui.Interval = Math.Max(1, (int)(Config.Log.DisplayTimeSeconds * 1000));
            timerGui.Tick += new EventHandler(timerGui_Tick);
        }

        void AddSettingsItem(ToolStripMenuItem menu, string text, int deviceID)
        {
            menu.DropDownItems.Add(text, null, (s, e) => Config.ShowConfigDialog(deviceID));
        }

        protected override void OnLoad(EventArgs e)
        {
            // Records the requested minimized state before the form is shown, for timerGui_Tick to
            // apply.
            startMinimized = WindowState == FormWindowState.Minimized;
            base.OnLoad(e);
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            // The timers start only after the window is shown; auto-connect follows, so servicing
            // is already running when devices connect.
            timerService.Start();
            timerGui.Start();
            telescope.ConnectAllAutoConnectDevices();
        }

        void timerService_Tick(object sender, EventArgs e)
        {
            // The time taken by one service pass is stored in Status together with the time the
            // pass ended.
            DateTime start = DateTime.Now;
            telescope.Service();
            DateTime end = DateTime.Now;
            Status.Server.DateTimeLastServiced = end;
            Status.Interface.DateTimeLastUpdateLoopCompleted = end;
            Status.Interface.secondRequiredForUpdateLoop = (end - start).TotalSeconds;
        }

        void timerGui_Tick(object sender, EventArgs e)
        {
            // Mono maps the window normal even when Program asked for it minimized: once it is
            // mapped, minimize it again.
            if (startMinimized)
            {
                startMinimized = false;
                WindowState = FormWindowState.Normal;
                WindowState = FormWindowState.Minimized;
            }
            focuser.ServiceGui();
            // New log lines are put at the top, so the newest appear first. Trimming with
            // Substring(0, 20000) keeps the newest text and drops the oldest.
            string lines = Log.ServiceString();
            if (lines != "" && Config.Log.IsDisplaying)
            {
                textBoxLog.Text = lines + textBoxLog.Text;
                if (textBoxLog.TextLength > 20000) textBoxLog.Text = textBoxLog.Text.Substring(0, 20000);
            }
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            // shutDownDone ensures that telescope.ShutDown runs only once, even if OnFormClosing
            // is called more than once.
            if (!shutDownDone)
            {
                shutDownDone = true;
                telescope.ShutDown();
            }
            timerService.Stop();
            timerGui.Stop();
            base.OnFormClosing(e);
        }
    }
}
