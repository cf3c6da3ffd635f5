namespace CALNONO
{
    partial class ucFocuser
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.buttonAutoFocusSchedule = new System.Windows.Forms.Button();
            this.labelAutoFocusLastResult = new System.Windows.Forms.Label();
            this.labelAutoFocusSettings = new System.Windows.Forms.Label();
            this.buttonAutoFocusConfig = new System.Windows.Forms.Button();
            this.buttonAutoFocusStop = new System.Windows.Forms.Button();
            this.buttonAutoFocusStart = new System.Windows.Forms.Button();
            this.buttonGoto = new System.Windows.Forms.Button();
            this.textBoxGoto = new System.Windows.Forms.TextBox();
            this.groupBoxMove = new System.Windows.Forms.GroupBox();
            this.label2 = new System.Windows.Forms.Label();
            this.labelIncrementUnit = new System.Windows.Forms.Label();
            this.buttonFocMoveIn = new System.Windows.Forms.Button();
            this.buttonFocMoveOut = new System.Windows.Forms.Button();
            this.buttonStop = new System.Windows.Forms.Button();
            this.textBoxIncrement = new System.Windows.Forms.TextBox();
            this.comboBoxButtonSpeed = new System.Windows.Forms.ComboBox();
            this.label41 = new System.Windows.Forms.Label();
            this.labelPositionMicron = new System.Windows.Forms.Label();
            this.groupBoxStatus = new System.Windows.Forms.GroupBox();
            this.label4 = new System.Windows.Forms.Label();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.buttonHomeStart = new System.Windows.Forms.Button();
            this.labelHomingState = new System.Windows.Forms.Label();
            this.buttonHomeStop = new System.Windows.Forms.Button();
            this.ucConnect1 = new ucConnect();
            this.panelControl = new System.Windows.Forms.Panel();
            this.labelAutoFocusSchedulerStatus = new System.Windows.Forms.Label();
            this.groupBox1.SuspendLayout();
            this.groupBoxMove.SuspendLayout();
            this.groupBoxStatus.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.panelControl.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.labelAutoFocusSchedulerStatus);
            this.groupBox1.Controls.Add(this.buttonAutoFocusSchedule);
            this.groupBox1.Controls.Add(this.labelAutoFocusLastResult);
            this.groupBox1.Controls.Add(this.labelAutoFocusSettings);
            this.groupBox1.Controls.Add(this.buttonAutoFocusConfig);
            this.groupBox1.Controls.Add(this.buttonAutoFocusStop);
            this.groupBox1.Controls.Add(this.buttonAutoFocusStart);
            this.groupBox1.Location = new System.Drawing.Point(8, 201);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(269, 120);
            this.groupBox1.TabIndex = 195;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Auto Focus";
            // 
            // buttonAutoFocusSchedule
            // 
            this.buttonAutoFocusSchedule.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonAutoFocusSchedule.Location = new System.Drawing.Point(9, 86);
            this.buttonAutoFocusSchedule.Name = "buttonAutoFocusSchedule";
            this.buttonAutoFocusSchedule.Size = new System.Drawing.Size(110, 24);
            this.buttonAutoFocusSchedule.TabIndex = 195;
            this.buttonAutoFocusSchedule.Text = "SCHEDULE...";
            this.buttonAutoFocusSchedule.UseVisualStyleBackColor = true;
            this.buttonAutoFocusSchedule.Click += new System.EventHandler(this.ButtonAutoFocusSchedule_Click);
            // 
            // labelAutoFocusLastResult
            // 
            this.labelAutoFocusLastResult.BackColor = System.Drawing.SystemColors.ControlLight;
            this.labelAutoFocusLastResult.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelAutoFocusLastResult.Location = new System.Drawing.Point(9, 66);
            this.labelAutoFocusLastResult.Name = "labelAutoFocusLastResult";
            this.labelAutoFocusLastResult.Size = new System.Drawing.Size(249, 17);
            this.labelAutoFocusLastResult.TabIndex = 199;
            this.labelAutoFocusLastResult.Text = "Previous AutoFocus";
            // 
            // labelAutoFocusSettings
            // 
            this.labelAutoFocusSettings.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelAutoFocusSettings.Location = new System.Drawing.Point(9, 47);
            this.labelAutoFocusSettings.Name = "labelAutoFocusSettings";
            this.labelAutoFocusSettings.Size = new System.Drawing.Size(249, 17);
            this.labelAutoFocusSettings.TabIndex = 198;
            this.labelAutoFocusSettings.Text = "Settings Summary";
            // 
            // buttonAutoFocusConfig
            // 
            this.buttonAutoFocusConfig.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonAutoFocusConfig.Location = new System.Drawing.Point(7, 16);
            this.buttonAutoFocusConfig.Name = "buttonAutoFocusConfig";
            this.buttonAutoFocusConfig.Size = new System.Drawing.Size(91, 24);
            this.buttonAutoFocusConfig.TabIndex = 197;
            this.buttonAutoFocusConfig.Text = "AF CONFIG";
            this.buttonAutoFocusConfig.UseVisualStyleBackColor = true;
            this.buttonAutoFocusConfig.Click += new System.EventHandler(this.buttonAutoFocusConfig_Click);
            // 
            // buttonAutoFocusStop
            // 
            this.buttonAutoFocusStop.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonAutoFocusStop.Location = new System.Drawing.Point(183, 16);
            this.buttonAutoFocusStop.Name = "buttonAutoFocusStop";
            this.buttonAutoFocusStop.Size = new System.Drawing.Size(80, 24);
            this.buttonAutoFocusStop.TabIndex = 195;
            this.buttonAutoFocusStop.Text = "STOP AF";
            this.buttonAutoFocusStop.UseVisualStyleBackColor = true;
            this.buttonAutoFocusStop.Click += new System.EventHandler(this.buttonAutoFocusStop_Click);
            // 
            // buttonAutoFocusStart
            // 
            this.buttonAutoFocusStart.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonAutoFocusStart.Location = new System.Drawing.Point(100, 16);
            this.buttonAutoFocusStart.Name = "buttonAutoFocusStart";
            this.buttonAutoFocusStart.Size = new System.Drawing.Size(80, 24);
            this.buttonAutoFocusStart.TabIndex = 33;
            this.buttonAutoFocusStart.Text = "START AF";
            this.buttonAutoFocusStart.UseVisualStyleBackColor = true;
            this.buttonAutoFocusStart.Click += new System.EventHandler(this.buttonAutoFocusStart_Click);
            // 
            // buttonGoto
            // 
            this.buttonGoto.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonGoto.Location = new System.Drawing.Point(6, 97);
            this.buttonGoto.Name = "buttonGoto";
            this.buttonGoto.Size = new System.Drawing.Size(75, 32);
            this.buttonGoto.TabIndex = 33;
            this.buttonGoto.Text = "GOTO";
            this.buttonGoto.UseVisualStyleBackColor = true;
            this.buttonGoto.Click += new System.EventHandler(this.buttonGoto_Click);
            // 
            // textBoxGoto
            // 
            this.textBoxGoto.BackColor = System.Drawing.Color.Black;
            this.textBoxGoto.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.textBoxGoto.ForeColor = System.Drawing.Color.White;
            this.textBoxGoto.Location = new System.Drawing.Point(87, 100);
            this.textBoxGoto.Name = "textBoxGoto";
            this.textBoxGoto.Size = new System.Drawing.Size(72, 29);
            this.textBoxGoto.TabIndex = 17;
            // 
            // groupBoxMove
            // 
            this.groupBoxMove.Controls.Add(this.label2);
            this.groupBoxMove.Controls.Add(this.labelIncrementUnit);
            this.groupBoxMove.Controls.Add(this.buttonGoto);
            this.groupBoxMove.Controls.Add(this.textBoxGoto);
            this.groupBoxMove.Controls.Add(this.buttonFocMoveIn);
            this.groupBoxMove.Controls.Add(this.buttonFocMoveOut);
            this.groupBoxMove.Controls.Add(this.buttonStop);
            this.groupBoxMove.Controls.Add(this.textBoxIncrement);
            this.groupBoxMove.Controls.Add(this.comboBoxButtonSpeed);
            this.groupBoxMove.Location = new System.Drawing.Point(8, 60);
            this.groupBoxMove.Name = "groupBoxMove";
            this.groupBoxMove.Size = new System.Drawing.Size(269, 135);
            this.groupBoxMove.TabIndex = 193;
            this.groupBoxMove.TabStop = false;
            this.groupBoxMove.Text = "Move";
            // 
            // label2
            // 
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label2.Location = new System.Drawing.Point(161, 103);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(73, 25);
            this.label2.TabIndex = 193;
            this.label2.Text = "Micron";
            // 
            // labelIncrementUnit
            // 
            this.labelIncrementUnit.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelIncrementUnit.Location = new System.Drawing.Point(161, 56);
            this.labelIncrementUnit.Name = "labelIncrementUnit";
            this.labelIncrementUnit.Size = new System.Drawing.Size(73, 25);
            this.labelIncrementUnit.TabIndex = 192;
            this.labelIncrementUnit.Text = "Micron";
            // 
            // buttonFocMoveIn
            // 
            this.buttonFocMoveIn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.buttonFocMoveIn.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonFocMoveIn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.buttonFocMoveIn.Location = new System.Drawing.Point(6, 19);
            this.buttonFocMoveIn.Name = "buttonFocMoveIn";
            this.buttonFocMoveIn.Size = new System.Drawing.Size(75, 32);
            this.buttonFocMoveIn.TabIndex = 187;
            this.buttonFocMoveIn.Text = "IN";
            this.buttonFocMoveIn.UseVisualStyleBackColor = false;
            this.buttonFocMoveIn.MouseDown += new System.Windows.Forms.MouseEventHandler(this.buttonFocMoveIn_MouseDown);
            this.buttonFocMoveIn.MouseUp += new System.Windows.Forms.MouseEventHandler(this.buttonFocMoveIn_MouseUp);
            // 
            // buttonFocMoveOut
            // 
            this.buttonFocMoveOut.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.buttonFocMoveOut.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonFocMoveOut.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.buttonFocMoveOut.Location = new System.Drawing.Point(84, 19);
            this.buttonFocMoveOut.Name = "buttonFocMoveOut";
            this.buttonFocMoveOut.Size = new System.Drawing.Size(75, 32);
            this.buttonFocMoveOut.TabIndex = 188;
            this.buttonFocMoveOut.Text = "OUT";
            this.buttonFocMoveOut.UseVisualStyleBackColor = false;
            this.buttonFocMoveOut.MouseDown += new System.Windows.Forms.MouseEventHandler(this.buttonFocMoveOut_MouseDown);
            this.buttonFocMoveOut.MouseUp += new System.Windows.Forms.MouseEventHandler(this.buttonFocMoveOut_MouseUp);
            // 
            // buttonStop
            // 
            this.buttonStop.BackColor = System.Drawing.Color.Red;
            this.buttonStop.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonStop.ForeColor = System.Drawing.Color.White;
            this.buttonStop.Location = new System.Drawing.Point(176, 19);
            this.buttonStop.Name = "buttonStop";
            this.buttonStop.Size = new System.Drawing.Size(85, 32);
            this.buttonStop.TabIndex = 189;
            this.buttonStop.Text = "STOP";
            this.buttonStop.UseVisualStyleBackColor = false;
            this.buttonStop.Click += new System.EventHandler(this.buttonStop_Click);
            // 
            // textBoxIncrement
            // 
            this.textBoxIncrement.BackColor = System.Drawing.Color.Black;
            this.textBoxIncrement.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.textBoxIncrement.ForeColor = System.Drawing.Color.White;
            this.textBoxIncrement.Location = new System.Drawing.Point(87, 53);
            this.textBoxIncrement.Name = "textBoxIncrement";
            this.textBoxIncrement.Size = new System.Drawing.Size(72, 29);
            this.textBoxIncrement.TabIndex = 191;
            this.textBoxIncrement.Text = "300";
            this.textBoxIncrement.Visible = false;
            // 
            // comboBoxButtonSpeed
            // 
            this.comboBoxButtonSpeed.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxButtonSpeed.FormattingEnabled = true;
            this.comboBoxButtonSpeed.Items.AddRange(new object[] {
            "Fast",
            "Slow",
            "Increment"});
            this.comboBoxButtonSpeed.Location = new System.Drawing.Point(6, 57);
            this.comboBoxButtonSpeed.Name = "comboBoxButtonSpeed";
            this.comboBoxButtonSpeed.Size = new System.Drawing.Size(75, 21);
            this.comboBoxButtonSpeed.TabIndex = 190;
            this.comboBoxButtonSpeed.SelectedIndexChanged += new System.EventHandler(this.comboBoxButtonSpeed_SelectedIndexChanged);
            // 
            // label41
            // 
            this.label41.BackColor = System.Drawing.Color.Transparent;
            this.label41.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label41.Location = new System.Drawing.Point(6, 14);
            this.label41.Name = "label41";
            this.label41.Size = new System.Drawing.Size(85, 24);
            this.label41.TabIndex = 51;
            this.label41.Text = "Position";
            // 
            // labelPositionMicron
            // 
            this.labelPositionMicron.BackColor = System.Drawing.Color.Transparent;
            this.labelPositionMicron.Font = new System.Drawing.Font("Courier New", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelPositionMicron.ForeColor = System.Drawing.Color.Black;
            this.labelPositionMicron.Location = new System.Drawing.Point(92, 18);
            this.labelPositionMicron.Name = "labelPositionMicron";
            this.labelPositionMicron.Size = new System.Drawing.Size(100, 24);
            this.labelPositionMicron.TabIndex = 31;
            this.labelPositionMicron.Text = "OFF";
            this.labelPositionMicron.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // groupBoxStatus
            // 
            this.groupBoxStatus.Controls.Add(this.label4);
            this.groupBoxStatus.Controls.Add(this.label41);
            this.groupBoxStatus.Controls.Add(this.labelPositionMicron);
            this.groupBoxStatus.Location = new System.Drawing.Point(8, 7);
            this.groupBoxStatus.Name = "groupBoxStatus";
            this.groupBoxStatus.Size = new System.Drawing.Size(269, 45);
            this.groupBoxStatus.TabIndex = 192;
            this.groupBoxStatus.TabStop = false;
            this.groupBoxStatus.Text = "Focus Status";
            // 
            // label4
            // 
            this.label4.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label4.Location = new System.Drawing.Point(192, 16);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(73, 25);
            this.label4.TabIndex = 55;
            this.label4.Text = "Micron";
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.buttonHomeStart);
            this.groupBox2.Controls.Add(this.labelHomingState);
            this.groupBox2.Controls.Add(this.buttonHomeStop);
            this.groupBox2.Location = new System.Drawing.Point(8, 327);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(269, 48);
            this.groupBox2.TabIndex = 196;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Find Home and Reset";
            // 
            // buttonHomeStart
            // 
            this.buttonHomeStart.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonHomeStart.Location = new System.Drawing.Point(122, 18);
            this.buttonHomeStart.Name = "buttonHomeStart";
            this.buttonHomeStart.Size = new System.Drawing.Size(66, 24);
            this.buttonHomeStart.TabIndex = 33;
            this.buttonHomeStart.Text = "HOME";
            this.buttonHomeStart.UseVisualStyleBackColor = true;
            this.buttonHomeStart.Click += new System.EventHandler(this.buttonStartHome_Click);
            // 
            // labelHomingState
            // 
            this.labelHomingState.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelHomingState.Location = new System.Drawing.Point(6, 19);
            this.labelHomingState.Name = "labelHomingState";
            this.labelHomingState.Size = new System.Drawing.Size(122, 17);
            this.labelHomingState.TabIndex = 195;
            this.labelHomingState.Text = "Not Active";
            // 
            // buttonHomeStop
            // 
            this.buttonHomeStop.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonHomeStop.Location = new System.Drawing.Point(192, 18);
            this.buttonHomeStop.Name = "buttonHomeStop";
            this.buttonHomeStop.Size = new System.Drawing.Size(71, 24);
            this.buttonHomeStop.TabIndex = 194;
            this.buttonHomeStop.Text = "STOP";
            this.buttonHomeStop.UseVisualStyleBackColor = true;
            this.buttonHomeStop.Click += new System.EventHandler(this.buttonHomeStop_Click);
            // 
            // ucConnect1
            // 
            this.ucConnect1.Dock = System.Windows.Forms.DockStyle.Top;
            this.ucConnect1.Location = new System.Drawing.Point(0, 0);
            this.ucConnect1.Name = "ucConnect1";
            this.ucConnect1.Size = new System.Drawing.Size(284, 48);
            this.ucConnect1.TabIndex = 197;
            // 
            // panelControl
            // 
            this.panelControl.Controls.Add(this.groupBoxStatus);
            this.panelControl.Controls.Add(this.groupBoxMove);
            this.panelControl.Controls.Add(this.groupBox2);
            this.panelControl.Controls.Add(this.groupBox1);
            this.panelControl.Location = new System.Drawing.Point(0, 47);
            this.panelControl.Name = "panelControl";
            this.panelControl.Size = new System.Drawing.Size(284, 383);
            this.panelControl.TabIndex = 198;
            // 
            // labelAutoFocusSchedulerStatus
            // 
            this.labelAutoFocusSchedulerStatus.AutoSize = true;
            this.labelAutoFocusSchedulerStatus.Location = new System.Drawing.Point(125, 92);
            this.labelAutoFocusSchedulerStatus.Name = "labelAutoFocusSchedulerStatus";
            this.labelAutoFocusSchedulerStatus.Size = new System.Drawing.Size(97, 13);
            this.labelAutoFocusSchedulerStatus.TabIndex = 200;
            this.labelAutoFocusSchedulerStatus.Text = "Scheduler disabled";
            // 
            // ucFocuser
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panelControl);
            this.Controls.Add(this.ucConnect1);
            this.Name = "ucFocuser";
            this.Size = new System.Drawing.Size(284, 449);
            this.Load += new System.EventHandler(this.ucFocuser_Load);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.groupBoxMove.ResumeLayout(false);
            this.groupBoxMove.PerformLayout();
            this.groupBoxStatus.ResumeLayout(false);
            this.groupBox2.ResumeLayout(false);
            this.panelControl.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.Label labelAutoFocusSchedulerStatus;
        private System.Windows.Forms.Button buttonAutoFocusSchedule;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Button buttonAutoFocusStart;
        private System.Windows.Forms.Button buttonGoto;
        private System.Windows.Forms.TextBox textBoxGoto;
        private System.Windows.Forms.GroupBox groupBoxMove;
        private System.Windows.Forms.Button buttonFocMoveIn;
        private System.Windows.Forms.Label label41;
        private System.Windows.Forms.Label labelPositionMicron;
        private System.Windows.Forms.GroupBox groupBoxStatus;
        private System.Windows.Forms.TextBox textBoxIncrement;
        private System.Windows.Forms.ComboBox comboBoxButtonSpeed;
        private System.Windows.Forms.Button buttonStop;
        private System.Windows.Forms.Button buttonFocMoveOut;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.Button buttonHomeStart;
        private System.Windows.Forms.Button buttonHomeStop;
        private System.Windows.Forms.Button buttonAutoFocusStop;
        private System.Windows.Forms.Label labelHomingState;
        private System.Windows.Forms.Label labelAutoFocusSettings;
        private System.Windows.Forms.Button buttonAutoFocusConfig;
        private System.Windows.Forms.Label labelAutoFocusLastResult;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label labelIncrementUnit;
        private ucConnect ucConnect1;
        private System.Windows.Forms.Panel panelControl;
    }
}
