/*
 * Shows and edits the auto-focus scheduler settings held in Status.Scripts.AutoFocus: the enable
 * flag, the next countdown interval in minutes and the countdown that gates requests. The
 * constructor copies the stored values into the controls, and each control handler writes straight
 * back to that shared status rather than keeping its own copy. A designer timer calls RefreshGui
 * on each tick, so changes made by the buttons or elsewhere appear on the next tick instead of
 * immediately.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using TalviRen;


namespace CALNONO.Forms
{
	public class FormAutoFocusScheduler : SingleInstanceForm
	{
        private Panel panelMainControls;
        private CheckBox checkBoxEnableAutoFocusSchedling;
        private Button buttonStartCountdown;
        private System.Windows.Forms.Timer timerRefresh;
        private Button buttonClearCountdown;
        private Label labelAutoFocusCountdown;
        private Label labelAutoFocusPermitted;
        private Label label4;
        private NumericUpDown numericNextIntervalMinutes;
        private Label label3;
        private LinkLabel linkLabelAutoFocusScript;
        private Label label1;
        private IContainer components = null;
        public FormAutoFocusScheduler()
		{
			InitializeComponent();
            // Setting Checked raises CheckedChanged only when the value differs from the designer
            // default of false, and that handler then writes the same flag back and refreshes.
            this.checkBoxEnableAutoFocusSchedling.Checked = Status.Scripts.AutoFocus.SchedulerEnabled;
            RefreshGui();
            // Assigning Value raises ValueChanged, which stores the same number again; a stored
            // interval outside 0 to 99999 makes NumericUpDown throw here.
            this.numericNextIntervalMinutes.Value = (decimal)Status.Scripts.AutoFocus.NextCountdownIntervalMinutes;
        }

        Countdown NextRequestCountdown
        {
            get
            {
                return Status.Scripts.AutoFocus.CountdownUntilRequestAllowed;
            }
        }
        #region Gui

        /// <summary>
        /// When scheduling is off, the panel is disabled and the method returns early, so the
        /// countdown labels keep whatever they last showed.
        /// </summary>
        void RefreshGui()
        {
            if (this.checkBoxEnableAutoFocusSchedling.Checked)
            {
                this.panelMainControls.Enabled = true;
            }
            else
            {
                this.panelMainControls.Enabled = false;
                return;
            }

            if (NextRequestCountdown.Expired)
            {
                this.labelAutoFocusPermitted.Text = "Auto Focus will be performed on the next request";
                this.labelAutoFocusCountdown.Hide();
                buttonClearCountdown.Enabled = false;
            }
            else
            {
                this.labelAutoFocusPermitted.Text = "Auto Focus permitted in";
                this.labelAutoFocusCountdown.Show();
                this.labelAutoFocusCountdown.Text = NextRequestCountdown.TimeRemaining.ToStringMmSSs();
                buttonClearCountdown.Enabled = true;
            }
        }
        #endregion

        #region Event Handlers
        private void TimerRefresh_Tick(object sender, EventArgs e)
        {
            RefreshGui();
        }

        private void ButtonClearCountdown_Click(object sender, EventArgs e)
        {
            // Replacing the countdown with an expired one makes the next tick report that auto
            // focus will run on the next request and disable this button.
            Status.Scripts.AutoFocus.CountdownUntilRequestAllowed = Countdown.AlreadyExpired;
        }

        private void ButtonStartCountdown_Click(object sender, EventArgs e)
        {
            Status.Scripts.AutoFocus.StartNextCountdown();
        }

        private void LinkLabelAutoFocusScript_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            System.Diagnostics.Process.Start(FileUtilities.DocumentsScripts);
        }

        private void NumericNextIntervalMinutes_ValueChanged(object sender, EventArgs e)
        {
            Status.Scripts.AutoFocus.NextCountdownIntervalMinutes = (double)this.numericNextIntervalMinutes.Value;
        }

        private void CheckBoxEnableAutoFocusSchedling_CheckedChanged(object sender, EventArgs e)
        {
            Status.Scripts.AutoFocus.SchedulerEnabled = this.checkBoxEnableAutoFocusSchedling.Checked;
            RefreshGui();
        }
        #endregion


        #region Windows Form Designer generated code

        /// <summary>
        /// The timer was created in the components container, so disposing it here also stops
        /// further ticks.
        /// </summary>
        protected override void Dispose( bool disposing)
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormAutoFocusScheduler));
            this.label1 = new System.Windows.Forms.Label();
            this.linkLabelAutoFocusScript = new System.Windows.Forms.LinkLabel();
            this.label3 = new System.Windows.Forms.Label();
            this.numericNextIntervalMinutes = new System.Windows.Forms.NumericUpDown();
            this.label4 = new System.Windows.Forms.Label();
            this.labelAutoFocusPermitted = new System.Windows.Forms.Label();
            this.labelAutoFocusCountdown = new System.Windows.Forms.Label();
            this.buttonClearCountdown = new System.Windows.Forms.Button();
            this.timerRefresh = new System.Windows.Forms.Timer(this.components);
            this.buttonStartCountdown = new System.Windows.Forms.Button();
            this.checkBoxEnableAutoFocusSchedling = new System.Windows.Forms.CheckBox();
            this.panelMainControls = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.numericNextIntervalMinutes)).BeginInit();
            this.panelMainControls.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 129);
            this.label1.Margin = new System.Windows.Forms.Padding(3, 0, 0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(225, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "Auto Focus may be requested using the script:";
            // 
            // linkLabelAutoFocusScript
            // 
            this.linkLabelAutoFocusScript.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.linkLabelAutoFocusScript.AutoSize = true;
            this.linkLabelAutoFocusScript.Location = new System.Drawing.Point(237, 129);
            this.linkLabelAutoFocusScript.Margin = new System.Windows.Forms.Padding(0);
            this.linkLabelAutoFocusScript.Name = "linkLabelAutoFocusScript";
            this.linkLabelAutoFocusScript.Size = new System.Drawing.Size(84, 13);
            this.linkLabelAutoFocusScript.TabIndex = 1;
            this.linkLabelAutoFocusScript.TabStop = true;
            this.linkLabelAutoFocusScript.Text = "pw_autofocus.js";
            this.linkLabelAutoFocusScript.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.LinkLabelAutoFocusScript_LinkClicked);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(4, 37);
            this.label3.Margin = new System.Windows.Forms.Padding(0);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(69, 13);
            this.label3.TabIndex = 2;
            this.label3.Text = "Next interval:";
            // 
            // numericNextIntervalMinutes
            // 
            this.numericNextIntervalMinutes.DecimalPlaces = 1;
            this.numericNextIntervalMinutes.Location = new System.Drawing.Point(75, 35);
            this.numericNextIntervalMinutes.Margin = new System.Windows.Forms.Padding(0);
            this.numericNextIntervalMinutes.Maximum = new decimal(new int[] {
            99999,
            0,
            0,
            0});
            this.numericNextIntervalMinutes.Name = "numericNextIntervalMinutes";
            this.numericNextIntervalMinutes.Size = new System.Drawing.Size(51, 20);
            this.numericNextIntervalMinutes.TabIndex = 3;
            this.numericNextIntervalMinutes.ValueChanged += new System.EventHandler(this.NumericNextIntervalMinutes_ValueChanged);
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(128, 37);
            this.label4.Margin = new System.Windows.Forms.Padding(0);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(43, 13);
            this.label4.TabIndex = 2;
            this.label4.Text = "minutes";
            // 
            // labelAutoFocusPermitted
            // 
            this.labelAutoFocusPermitted.AutoSize = true;
            this.labelAutoFocusPermitted.Location = new System.Drawing.Point(4, 8);
            this.labelAutoFocusPermitted.Margin = new System.Windows.Forms.Padding(3, 0, 0, 0);
            this.labelAutoFocusPermitted.Name = "labelAutoFocusPermitted";
            this.labelAutoFocusPermitted.Size = new System.Drawing.Size(118, 13);
            this.labelAutoFocusPermitted.TabIndex = 2;
            this.labelAutoFocusPermitted.Text = "Auto Focus permitted in";
            // 
            // labelAutoFocusCountdown
            // 
            this.labelAutoFocusCountdown.AutoSize = true;
            this.labelAutoFocusCountdown.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelAutoFocusCountdown.Location = new System.Drawing.Point(122, 8);
            this.labelAutoFocusCountdown.Margin = new System.Windows.Forms.Padding(0, 0, 3, 0);
            this.labelAutoFocusCountdown.Name = "labelAutoFocusCountdown";
            this.labelAutoFocusCountdown.Size = new System.Drawing.Size(57, 13);
            this.labelAutoFocusCountdown.TabIndex = 2;
            this.labelAutoFocusCountdown.Text = "123m22s";
            // 
            // buttonClearCountdown
            // 
            this.buttonClearCountdown.Location = new System.Drawing.Point(263, 3);
            this.buttonClearCountdown.Name = "buttonClearCountdown";
            this.buttonClearCountdown.Size = new System.Drawing.Size(114, 23);
            this.buttonClearCountdown.TabIndex = 4;
            this.buttonClearCountdown.Text = "Clear";
            this.buttonClearCountdown.UseVisualStyleBackColor = true;
            this.buttonClearCountdown.Click += new System.EventHandler(this.ButtonClearCountdown_Click);
            // 
            // timerRefresh
            // 
            this.timerRefresh.Enabled = true;
            this.timerRefresh.Tick += new System.EventHandler(this.TimerRefresh_Tick);
            // 
            // buttonStartCountdown
            // 
            this.buttonStartCountdown.Location = new System.Drawing.Point(263, 32);
            this.buttonStartCountdown.Name = "buttonStartCountdown";
            this.buttonStartCountdown.Size = new System.Drawing.Size(114, 23);
            this.buttonStartCountdown.TabIndex = 4;
            this.buttonStartCountdown.Text = "Restart countdown";
            this.buttonStartCountdown.UseVisualStyleBackColor = true;
            this.buttonStartCountdown.Click += new System.EventHandler(this.ButtonStartCountdown_Click);
            // 
            // checkBoxEnableAutoFocusSchedling
            // 
            this.checkBoxEnableAutoFocusSchedling.AutoSize = true;
            this.checkBoxEnableAutoFocusSchedling.Location = new System.Drawing.Point(12, 12);
            this.checkBoxEnableAutoFocusSchedling.Name = "checkBoxEnableAutoFocusSchedling";
            this.checkBoxEnableAutoFocusSchedling.Size = new System.Drawing.Size(172, 17);
            this.checkBoxEnableAutoFocusSchedling.TabIndex = 5;
            this.checkBoxEnableAutoFocusSchedling.Text = "Enable Auto Focus Scheduling";
            this.checkBoxEnableAutoFocusSchedling.UseVisualStyleBackColor = true;
            this.checkBoxEnableAutoFocusSchedling.CheckedChanged += new System.EventHandler(this.CheckBoxEnableAutoFocusSchedling_CheckedChanged);
            // 
            // panelMainControls
            // 
            this.panelMainControls.Controls.Add(this.buttonStartCountdown);
            this.panelMainControls.Controls.Add(this.buttonClearCountdown);
            this.panelMainControls.Controls.Add(this.numericNextIntervalMinutes);
            this.panelMainControls.Controls.Add(this.label4);
            this.panelMainControls.Controls.Add(this.label3);
            this.panelMainControls.Controls.Add(this.labelAutoFocusCountdown);
            this.panelMainControls.Controls.Add(this.labelAutoFocusPermitted);
            this.panelMainControls.Location = new System.Drawing.Point(8, 40);
            this.panelMainControls.Name = "panelMainControls";
            this.panelMainControls.Size = new System.Drawing.Size(380, 72);
            this.panelMainControls.TabIndex = 6;
            // 
            // FormAutoFocusScheduler
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(400, 151);
            this.Controls.Add(this.panelMainControls);
            this.Controls.Add(this.checkBoxEnableAutoFocusSchedling);
            this.Controls.Add(this.linkLabelAutoFocusScript);
            this.Controls.Add(this.label1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "FormAutoFocusScheduler";
            this.Text = "Auto Focus Scheduler";
            ((System.ComponentModel.ISupportInitialize)(this.numericNextIntervalMinutes)).EndInit();
            this.panelMainControls.ResumeLayout(false);
            this.panelMainControls.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion
	}
}
