/*
 * Builds the tabbed configuration dialog with its controls, default values and event wiring.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace CALNONO
{
    public partial class FormConfig : Form
    {
        /// <summary>
        /// Layout is suspended until every control is added and placed, then resumed once.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormConfig));
            panelConnectEFA = new System.Windows.Forms.Panel();
            buttonEFASelectComPort = new System.Windows.Forms.Button();
            label48 = new System.Windows.Forms.Label();
            checkBoxControllerEFAAutoConnect = new System.Windows.Forms.CheckBox();
            labelEFAComPort = new System.Windows.Forms.Label();
            panelFocuserEFA = new System.Windows.Forms.Panel();
            comboBoxFocuserSelect = new System.Windows.Forms.ComboBox();
            buttonRotatorConfig = new System.Windows.Forms.Button();
            buttonFocuserConfig = new System.Windows.Forms.Button();
            label50 = new System.Windows.Forms.Label();
            buttonCancel = new System.Windows.Forms.Button();
            buttonSave = new System.Windows.Forms.Button();
            panel1 = new System.Windows.Forms.Panel();
            tabPageLog = new System.Windows.Forms.TabPage();
            buttonLogDefault = new System.Windows.Forms.Button();
            label39 = new System.Windows.Forms.Label();
            panel9 = new System.Windows.Forms.Panel();
            linkLabelOpenFolder = new System.Windows.Forms.LinkLabel();
            textBoxLogFolder = new System.Windows.Forms.TextBox();
            textBoxLogWriteTempPeriodSeconds = new System.Windows.Forms.TextBox();
            buttonSetLogFolder = new System.Windows.Forms.Button();
            label44 = new System.Windows.Forms.Label();
            checkBoxLogWriteDeltaTComm = new System.Windows.Forms.CheckBox();
            checkBoxLogWriteEfaComm = new System.Windows.Forms.CheckBox();
            checkBoxLogWriteTemperature = new System.Windows.Forms.CheckBox();
            label45 = new System.Windows.Forms.Label();
            checkBoxLogWrite = new System.Windows.Forms.CheckBox();
            label38 = new System.Windows.Forms.Label();
            tabPageHeater = new System.Windows.Forms.TabPage();
            checkBoxEnableDeltaT = new System.Windows.Forms.CheckBox();
            buttonDeltaTHeaterDefault = new System.Windows.Forms.Button();
            panelDeltaT = new System.Windows.Forms.Panel();
            panel2 = new System.Windows.Forms.Panel();
            buttonHeaterSelectComPort = new System.Windows.Forms.Button();
            labelDeltaTComPort = new System.Windows.Forms.Label();
            label25 = new System.Windows.Forms.Label();
            checkBoxControllerDeltaTAutoConnect = new System.Windows.Forms.CheckBox();
            checkBoxHeaterPowerOffUponExit = new System.Windows.Forms.CheckBox();
            panel4 = new System.Windows.Forms.Panel();
            label65 = new System.Windows.Forms.Label();
            textBoxHeaterPrimBackplateAmbientLessThanPowerPercent = new System.Windows.Forms.TextBox();
            label63 = new System.Windows.Forms.Label();
            label64 = new System.Windows.Forms.Label();
            textBoxHeaterPrimBackplateAmbientLessThan = new System.Windows.Forms.TextBox();
            radioButtonHeaterOnWhenPrimaryBackplateLessThan = new System.Windows.Forms.RadioButton();
            label9 = new System.Windows.Forms.Label();
            label18 = new System.Windows.Forms.Label();
            label33 = new System.Windows.Forms.Label();
            textBoxHeaterPrimBackplateMinusAmbient = new System.Windows.Forms.TextBox();
            label2 = new System.Windows.Forms.Label();
            radioButtonHeaterPrimOff = new System.Windows.Forms.RadioButton();
            label3 = new System.Windows.Forms.Label();
            radioButtonHeaterPrimOn = new System.Windows.Forms.RadioButton();
            textBoxHeaterManualPowerPercentPrim = new System.Windows.Forms.TextBox();
            radioButtonHeaterPrimControl = new System.Windows.Forms.RadioButton();
            panel15 = new System.Windows.Forms.Panel();
            dateTimeHighPowerEnd = new System.Windows.Forms.DateTimePicker();
            dateTimeHeaterOffEnd = new System.Windows.Forms.DateTimePicker();
            dateTimeHighPowerBegin = new System.Windows.Forms.DateTimePicker();
            dateTimeHeaterOffBegin = new System.Windows.Forms.DateTimePicker();
            labelCurrentTime = new System.Windows.Forms.Label();
            label32 = new System.Windows.Forms.Label();
            label49 = new System.Windows.Forms.Label();
            label8 = new System.Windows.Forms.Label();
            label46 = new System.Windows.Forms.Label();
            checkBoxHighPowerBasedOnTimes = new System.Windows.Forms.CheckBox();
            label7 = new System.Windows.Forms.Label();
            textBoxBackplateMinusAmbientHighPower = new System.Windows.Forms.TextBox();
            checkBoxDisableHeatersBasedOnTimes = new System.Windows.Forms.CheckBox();
            label47 = new System.Windows.Forms.Label();
            panel5 = new System.Windows.Forms.Panel();
            label61 = new System.Windows.Forms.Label();
            textBoxHeaterSecAmbientLessThanPowerPercent = new System.Windows.Forms.TextBox();
            label59 = new System.Windows.Forms.Label();
            label60 = new System.Windows.Forms.Label();
            textBoxHeaterSecAmbientLessThan = new System.Windows.Forms.TextBox();
            radioButtonHeaterSecOnWhenAmbientLessThan = new System.Windows.Forms.RadioButton();
            label19 = new System.Windows.Forms.Label();
            label20 = new System.Windows.Forms.Label();
            label22 = new System.Windows.Forms.Label();
            textBoxHeaterSecMinusAmbient = new System.Windows.Forms.TextBox();
            label24 = new System.Windows.Forms.Label();
            radioButtonHeaterSecOff = new System.Windows.Forms.RadioButton();
            label34 = new System.Windows.Forms.Label();
            radioButtonHeaterSecOn = new System.Windows.Forms.RadioButton();
            textBoxHeaterManualPowerPercentSec = new System.Windows.Forms.TextBox();
            radioButtonHeaterSecControl = new System.Windows.Forms.RadioButton();
            label1 = new System.Windows.Forms.Label();
            tabPageEFA = new System.Windows.Forms.TabPage();
            checkBoxEnableEFA = new System.Windows.Forms.CheckBox();
            buttonEfaDefault = new System.Windows.Forms.Button();
            panelEfa = new System.Windows.Forms.Panel();
            panel6 = new System.Windows.Forms.Panel();
            labelFansConfig = new System.Windows.Forms.Label();
            buttonFanConfig = new System.Windows.Forms.Button();
            label36 = new System.Windows.Forms.Label();
            label35 = new System.Windows.Forms.Label();
            tabControl = new System.Windows.Forms.TabControl();
            tabPageSitech = new System.Windows.Forms.TabPage();
            checkBoxEnableSitech = new System.Windows.Forms.CheckBox();
            panelSitech = new System.Windows.Forms.Panel();
            panel16 = new System.Windows.Forms.Panel();
            checkBoxControllerSitechSimulator = new System.Windows.Forms.CheckBox();
            buttonSitechSelectComPort = new System.Windows.Forms.Button();
            label21 = new System.Windows.Forms.Label();
            checkBoxControllerSitechAutoConnect = new System.Windows.Forms.CheckBox();
            labelSitechComPort = new System.Windows.Forms.Label();
            panel18 = new System.Windows.Forms.Panel();
            label62 = new System.Windows.Forms.Label();
            tabPageAutoFocus = new System.Windows.Forms.TabPage();
            labelAutoFocusIsActive = new System.Windows.Forms.Label();
            panelAutoFocus = new System.Windows.Forms.Panel();
            panel17 = new System.Windows.Forms.Panel();
            label10 = new System.Windows.Forms.Label();
            textBoxClosePlateSolveAfterSeconds = new System.Windows.Forms.TextBox();
            checkBoxAutoClosePlateSolve = new System.Windows.Forms.CheckBox();
            panel11 = new System.Windows.Forms.Panel();
            label40 = new System.Windows.Forms.Label();
            label16 = new System.Windows.Forms.Label();
            textBoxAutoFocusRepeat = new System.Windows.Forms.TextBox();
            label12 = new System.Windows.Forms.Label();
            panel10 = new System.Windows.Forms.Panel();
            buttonShowReadoutModes = new System.Windows.Forms.Button();
            label14 = new System.Windows.Forms.Label();
            checkBoxUseCameraReadoutMode = new System.Windows.Forms.CheckBox();
            checkBoxAutoFocusMoveFilter = new System.Windows.Forms.CheckBox();
            textBoxAutoFocusReadoutMode = new System.Windows.Forms.TextBox();
            textBoxAutoFocusFilterNumber = new System.Windows.Forms.TextBox();
            panel8 = new System.Windows.Forms.Panel();
            buttonAutoFocusSelectFolder = new System.Windows.Forms.Button();
            label37 = new System.Windows.Forms.Label();
            labelAutoFocusFolder = new System.Windows.Forms.TextBox();
            checkBoxAutoFocusSaveAllImages = new System.Windows.Forms.CheckBox();
            panel7 = new System.Windows.Forms.Panel();
            checkBoxAutoFocusSimulate = new System.Windows.Forms.CheckBox();
            label15 = new System.Windows.Forms.Label();
            label23 = new System.Windows.Forms.Label();
            textBoxAutoFocusStepSizeMicrons = new System.Windows.Forms.TextBox();
            label11 = new System.Windows.Forms.Label();
            textBoxAutoFocusExposureSecond = new System.Windows.Forms.TextBox();
            checkBoxAutoFocusSubFrame = new System.Windows.Forms.CheckBox();
            label17 = new System.Windows.Forms.Label();
            label13 = new System.Windows.Forms.Label();
            textBoxAutoFocusSteps = new System.Windows.Forms.TextBox();
            textBoxAutoFocusBin = new System.Windows.Forms.TextBox();
            buttonAutoFocusDefault = new System.Windows.Forms.Button();
            tabPageTelescope = new System.Windows.Forms.TabPage();
            panel12 = new System.Windows.Forms.Panel();
            groupBoxDerotationMount = new System.Windows.Forms.GroupBox();
            radioButtonDerotateWithPwi4 = new System.Windows.Forms.RadioButton();
            radioButtonDerotateWithAscom = new System.Windows.Forms.RadioButton();
            buttonSelectAscomMount = new System.Windows.Forms.Button();
            groupBoxDerotationSlew = new System.Windows.Forms.GroupBox();
            panelMaintainPAOptions = new System.Windows.Forms.Panel();
            numericTargetPosAngleDegs = new System.Windows.Forms.NumericUpDown();
            checkBoxOffsetPA180IfNorth = new System.Windows.Forms.CheckBox();
            radioButtonUseTargetPA = new System.Windows.Forms.RadioButton();
            radioButtonUseLastSpecifiedPA = new System.Windows.Forms.RadioButton();
            radioButtonWhenSlewingDontMoveRotator = new System.Windows.Forms.RadioButton();
            radioButtonWhenSlewingMoveRotator = new System.Windows.Forms.RadioButton();
            checkBoxWriteDerotationStatusToLog = new System.Windows.Forms.CheckBox();
            checkBoxActivateDerotationAtStartup = new System.Windows.Forms.CheckBox();
            checkBoxSiderealTechnologyDerotate = new System.Windows.Forms.CheckBox();
            label75 = new System.Windows.Forms.Label();
            label42 = new System.Windows.Forms.Label();
            panel13 = new System.Windows.Forms.Panel();
            labelPlateSolveFile = new System.Windows.Forms.Label();
            buttonPlateSolveSetFile = new System.Windows.Forms.Button();
            label41 = new System.Windows.Forms.Label();
            ucConfig_Location1 = new ucConfig_Location();
            tabPageTemperature = new System.Windows.Forms.TabPage();
            panel14 = new System.Windows.Forms.Panel();
            radioButtonAscomTemperatureAmbient = new System.Windows.Forms.RadioButton();
            radioButtonAscomTemperaturePrimary = new System.Windows.Forms.RadioButton();
            label5 = new System.Windows.Forms.Label();
            label4 = new System.Windows.Forms.Label();
            label26 = new System.Windows.Forms.Label();
            panel3 = new System.Windows.Forms.Panel();
            comboBoxMultipleAmbientHandling = new System.Windows.Forms.ComboBox();
            label31 = new System.Windows.Forms.Label();
            label30 = new System.Windows.Forms.Label();
            label29 = new System.Windows.Forms.Label();
            label28 = new System.Windows.Forms.Label();
            label27 = new System.Windows.Forms.Label();
            textBoxTempOffset_PrimBackplate = new System.Windows.Forms.TextBox();
            label70 = new System.Windows.Forms.Label();
            label71 = new System.Windows.Forms.Label();
            label72 = new System.Windows.Forms.Label();
            label73 = new System.Windows.Forms.Label();
            textBoxTempOffset_SecMirror = new System.Windows.Forms.TextBox();
            textBoxTempOffset_Ambient = new System.Windows.Forms.TextBox();
            textBoxTempOffset_PrimMirror = new System.Windows.Forms.TextBox();
            label6 = new System.Windows.Forms.Label();
            label43 = new System.Windows.Forms.Label();
            label51 = new System.Windows.Forms.Label();
            textBoxDeltaTSensorAvgTime = new System.Windows.Forms.TextBox();
            timerRefresh = new System.Windows.Forms.Timer(components);
            checkBoxLogHeatersFans = new System.Windows.Forms.CheckBox();
            panelConnectEFA.SuspendLayout();
            panelFocuserEFA.SuspendLayout();
            panel1.SuspendLayout();
            tabPageLog.SuspendLayout();
            panel9.SuspendLayout();
            tabPageHeater.SuspendLayout();
            panelDeltaT.SuspendLayout();
            panel2.SuspendLayout();
            panel4.SuspendLayout();
            panel15.SuspendLayout();
            panel5.SuspendLayout();
            tabPageEFA.SuspendLayout();
            panelEfa.SuspendLayout();
            panel6.SuspendLayout();
            tabControl.SuspendLayout();
            tabPageSitech.SuspendLayout();
            panelSitech.SuspendLayout();
            panel16.SuspendLayout();
            tabPageAutoFocus.SuspendLayout();
            panelAutoFocus.SuspendLayout();
            panel17.SuspendLayout();
            panel11.SuspendLayout();
            panel10.SuspendLayout();
            panel8.SuspendLayout();
            panel7.SuspendLayout();
            tabPageTelescope.SuspendLayout();
            panel12.SuspendLayout();
            groupBoxDerotationMount.SuspendLayout();
            groupBoxDerotationSlew.SuspendLayout();
            panelMaintainPAOptions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(numericTargetPosAngleDegs)).BeginInit();
            panel13.SuspendLayout();
            tabPageTemperature.SuspendLayout();
            panel14.SuspendLayout();
            panel3.SuspendLayout();
            SuspendLayout();
            // 
            // panelConnectEFA
            // 
            panelConnectEFA.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panelConnectEFA.Controls.Add(buttonEFASelectComPort);
            panelConnectEFA.Controls.Add(label48);
            panelConnectEFA.Controls.Add(checkBoxControllerEFAAutoConnect);
            panelConnectEFA.Controls.Add(labelEFAComPort);
            panelConnectEFA.Location = new System.Drawing.Point(6, 6);
            panelConnectEFA.Name = "panelConnectEFA";
            panelConnectEFA.Size = new System.Drawing.Size(470, 65);
            panelConnectEFA.TabIndex = 338;
            // 
            // buttonEFASelectComPort
            // 
            buttonEFASelectComPort.BackColor = System.Drawing.SystemColors.Control;
            buttonEFASelectComPort.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
            buttonEFASelectComPort.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            buttonEFASelectComPort.ForeColor = System.Drawing.SystemColors.ControlText;
            buttonEFASelectComPort.Location = new System.Drawing.Point(100, 28);
            buttonEFASelectComPort.Name = "buttonEFASelectComPort";
            buttonEFASelectComPort.Size = new System.Drawing.Size(132, 23);
            buttonEFASelectComPort.TabIndex = 332;
            buttonEFASelectComPort.Text = "SELECT COM PORT";
            buttonEFASelectComPort.UseVisualStyleBackColor = false;
            buttonEFASelectComPort.Click += buttonEFASelectComPort_Click;
            // 
            // label48
            // 
            label48.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label48.ForeColor = System.Drawing.Color.FromArgb(128, 128, 255);
            label48.Location = new System.Drawing.Point(13, 7);
            label48.Name = "label48";
            label48.Size = new System.Drawing.Size(135, 18);
            label48.TabIndex = 330;
            label48.Text = "Conection";
            label48.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxControllerEFAAutoConnect
            // 
            checkBoxControllerEFAAutoConnect.AutoSize = true;
            checkBoxControllerEFAAutoConnect.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxControllerEFAAutoConnect.Location = new System.Drawing.Point(287, 30);
            checkBoxControllerEFAAutoConnect.Name = "checkBoxControllerEFAAutoConnect";
            checkBoxControllerEFAAutoConnect.Size = new System.Drawing.Size(171, 19);
            checkBoxControllerEFAAutoConnect.TabIndex = 331;
            checkBoxControllerEFAAutoConnect.Text = "Auto Connect upon Startup";
            checkBoxControllerEFAAutoConnect.UseVisualStyleBackColor = true;
            // 
            // labelEFAComPort
            // 
            labelEFAComPort.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            labelEFAComPort.ForeColor = System.Drawing.Color.White;
            labelEFAComPort.Location = new System.Drawing.Point(17, 30);
            labelEFAComPort.Name = "labelEFAComPort";
            labelEFAComPort.Size = new System.Drawing.Size(76, 18);
            labelEFAComPort.TabIndex = 329;
            labelEFAComPort.Text = "COM Port";
            labelEFAComPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // panelFocuserEFA
            // 
            panelFocuserEFA.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panelFocuserEFA.Controls.Add(comboBoxFocuserSelect);
            panelFocuserEFA.Controls.Add(buttonRotatorConfig);
            panelFocuserEFA.Controls.Add(buttonFocuserConfig);
            panelFocuserEFA.Controls.Add(label50);
            panelFocuserEFA.Location = new System.Drawing.Point(6, 155);
            panelFocuserEFA.Name = "panelFocuserEFA";
            panelFocuserEFA.Size = new System.Drawing.Size(470, 65);
            panelFocuserEFA.TabIndex = 337;
            // 
            // comboBoxFocuserSelect
            // 
            comboBoxFocuserSelect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            comboBoxFocuserSelect.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            comboBoxFocuserSelect.FormattingEnabled = true;
            comboBoxFocuserSelect.Items.AddRange(new object[] { "Hedrick Focuser", "Rotating Focuser IRF90" });
            comboBoxFocuserSelect.Location = new System.Drawing.Point(189, 7);
            comboBoxFocuserSelect.Name = "comboBoxFocuserSelect";
            comboBoxFocuserSelect.Size = new System.Drawing.Size(269, 23);
            comboBoxFocuserSelect.TabIndex = 337;
            comboBoxFocuserSelect.SelectedIndexChanged += comboBoxFocuserSelect_SelectedIndexChanged;
            // 
            // buttonRotatorConfig
            // 
            buttonRotatorConfig.BackColor = System.Drawing.SystemColors.Control;
            buttonRotatorConfig.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            buttonRotatorConfig.ForeColor = System.Drawing.SystemColors.ControlText;
            buttonRotatorConfig.Location = new System.Drawing.Point(326, 36);
            buttonRotatorConfig.Name = "buttonRotatorConfig";
            buttonRotatorConfig.Size = new System.Drawing.Size(131, 23);
            buttonRotatorConfig.TabIndex = 335;
            buttonRotatorConfig.Text = "ROTATOR CONFIG";
            buttonRotatorConfig.UseVisualStyleBackColor = false;
            buttonRotatorConfig.Click += buttonRotatorConfig_Click;
            // 
            // buttonFocuserConfig
            // 
            buttonFocuserConfig.BackColor = System.Drawing.SystemColors.Control;
            buttonFocuserConfig.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            buttonFocuserConfig.ForeColor = System.Drawing.SystemColors.ControlText;
            buttonFocuserConfig.Location = new System.Drawing.Point(189, 36);
            buttonFocuserConfig.Name = "buttonFocuserConfig";
            buttonFocuserConfig.Size = new System.Drawing.Size(131, 23);
            buttonFocuserConfig.TabIndex = 334;
            buttonFocuserConfig.Text = "FOCUSER CONFIG";
            buttonFocuserConfig.UseVisualStyleBackColor = false;
            buttonFocuserConfig.Click += buttonFocuserConfig_Click;
            // 
            // label50
            // 
            label50.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label50.ForeColor = System.Drawing.Color.FromArgb(128, 128, 255);
            label50.Location = new System.Drawing.Point(13, 7);
            label50.Name = "label50";
            label50.Size = new System.Drawing.Size(148, 18);
            label50.TabIndex = 326;
            label50.Text = "Selected Focuser";
            // 
            // buttonCancel
            // 
            buttonCancel.BackColor = System.Drawing.SystemColors.Control;
            buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            buttonCancel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            buttonCancel.Location = new System.Drawing.Point(104, 11);
            buttonCancel.Name = "buttonCancel";
            buttonCancel.Size = new System.Drawing.Size(86, 23);
            buttonCancel.TabIndex = 93;
            buttonCancel.Text = "CANCEL";
            buttonCancel.UseVisualStyleBackColor = false;
            // 
            // buttonSave
            // 
            buttonSave.BackColor = System.Drawing.SystemColors.Control;
            buttonSave.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            buttonSave.Location = new System.Drawing.Point(12, 11);
            buttonSave.Name = "buttonSave";
            buttonSave.Size = new System.Drawing.Size(86, 23);
            buttonSave.TabIndex = 92;
            buttonSave.Text = "SAVE";
            buttonSave.UseVisualStyleBackColor = false;
            buttonSave.Click += buttonSave_Click;
            // 
            // panel1
            // 
            panel1.Controls.Add(buttonCancel);
            panel1.Controls.Add(buttonSave);
            panel1.Dock = System.Windows.Forms.DockStyle.Top;
            panel1.Location = new System.Drawing.Point(0, 0);
            panel1.Name = "panel1";
            panel1.Size = new System.Drawing.Size(505, 44);
            panel1.TabIndex = 3;
            // 
            // tabPageLog
            // 
            tabPageLog.BackColor = System.Drawing.Color.FromArgb(0, 0, 64);
            tabPageLog.Controls.Add(buttonLogDefault);
            tabPageLog.Controls.Add(label39);
            tabPageLog.Controls.Add(panel9);
            tabPageLog.ForeColor = System.Drawing.Color.White;
            tabPageLog.Location = new System.Drawing.Point(4, 22);
            tabPageLog.Name = "tabPageLog";
            tabPageLog.Padding = new System.Windows.Forms.Padding(3);
            tabPageLog.Size = new System.Drawing.Size(497, 587);
            tabPageLog.TabIndex = 3;
            tabPageLog.Text = "Log";
            // 
            // buttonLogDefault
            // 
            buttonLogDefault.BackColor = System.Drawing.SystemColors.Control;
            buttonLogDefault.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            buttonLogDefault.ForeColor = System.Drawing.SystemColors.ControlText;
            buttonLogDefault.Location = new System.Drawing.Point(400, 6);
            buttonLogDefault.Name = "buttonLogDefault";
            buttonLogDefault.Size = new System.Drawing.Size(75, 23);
            buttonLogDefault.TabIndex = 334;
            buttonLogDefault.Text = "DEFAULT";
            buttonLogDefault.UseVisualStyleBackColor = false;
            buttonLogDefault.Click += buttonLogDefault_Click;
            // 
            // label39
            // 
            label39.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label39.ForeColor = System.Drawing.Color.White;
            label39.Location = new System.Drawing.Point(19, 13);
            label39.Name = "label39";
            label39.Size = new System.Drawing.Size(227, 18);
            label39.TabIndex = 339;
            label39.Text = "Log Configuration";
            // 
            // panel9
            // 
            panel9.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panel9.Controls.Add(linkLabelOpenFolder);
            panel9.Controls.Add(textBoxLogFolder);
            panel9.Controls.Add(textBoxLogWriteTempPeriodSeconds);
            panel9.Controls.Add(buttonSetLogFolder);
            panel9.Controls.Add(label44);
            panel9.Controls.Add(checkBoxLogWriteDeltaTComm);
            panel9.Controls.Add(checkBoxLogWriteEfaComm);
            panel9.Controls.Add(checkBoxLogHeatersFans);
            panel9.Controls.Add(checkBoxLogWriteTemperature);
            panel9.Controls.Add(label45);
            panel9.Controls.Add(checkBoxLogWrite);
            panel9.Controls.Add(label38);
            panel9.Location = new System.Drawing.Point(12, 44);
            panel9.Name = "panel9";
            panel9.Size = new System.Drawing.Size(470, 279);
            panel9.TabIndex = 337;
            // 
            // linkLabelOpenFolder
            // 
            linkLabelOpenFolder.AutoSize = true;
            linkLabelOpenFolder.LinkColor = System.Drawing.Color.SkyBlue;
            linkLabelOpenFolder.Location = new System.Drawing.Point(15, 57);
            linkLabelOpenFolder.Name = "linkLabelOpenFolder";
            linkLabelOpenFolder.Size = new System.Drawing.Size(74, 13);
            linkLabelOpenFolder.TabIndex = 333;
            linkLabelOpenFolder.TabStop = true;
            linkLabelOpenFolder.Text = "Open Folder...";
            linkLabelOpenFolder.LinkClicked += linkLabelOpenFolder_LinkClicked;
            // 
            // textBoxLogFolder
            // 
            textBoxLogFolder.BackColor = System.Drawing.Color.Black;
            textBoxLogFolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxLogFolder.ForeColor = System.Drawing.Color.White;
            textBoxLogFolder.Location = new System.Drawing.Point(16, 34);
            textBoxLogFolder.Name = "textBoxLogFolder";
            textBoxLogFolder.Size = new System.Drawing.Size(352, 20);
            textBoxLogFolder.TabIndex = 332;
            // 
            // textBoxLogWriteTempPeriodSeconds
            // 
            textBoxLogWriteTempPeriodSeconds.BackColor = System.Drawing.Color.Black;
            textBoxLogWriteTempPeriodSeconds.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxLogWriteTempPeriodSeconds.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxLogWriteTempPeriodSeconds.ForeColor = System.Drawing.Color.White;
            textBoxLogWriteTempPeriodSeconds.Location = new System.Drawing.Point(308, 150);
            textBoxLogWriteTempPeriodSeconds.Name = "textBoxLogWriteTempPeriodSeconds";
            textBoxLogWriteTempPeriodSeconds.Size = new System.Drawing.Size(55, 22);
            textBoxLogWriteTempPeriodSeconds.TabIndex = 220;
            // 
            // buttonSetLogFolder
            // 
            buttonSetLogFolder.BackColor = System.Drawing.SystemColors.Control;
            buttonSetLogFolder.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            buttonSetLogFolder.ForeColor = System.Drawing.SystemColors.ControlText;
            buttonSetLogFolder.Location = new System.Drawing.Point(374, 32);
            buttonSetLogFolder.Name = "buttonSetLogFolder";
            buttonSetLogFolder.Size = new System.Drawing.Size(89, 23);
            buttonSetLogFolder.TabIndex = 331;
            buttonSetLogFolder.Text = "Browse...";
            buttonSetLogFolder.UseVisualStyleBackColor = false;
            buttonSetLogFolder.Click += buttonSelectLogFileLocation_Click;
            // 
            // label44
            // 
            label44.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label44.ForeColor = System.Drawing.Color.White;
            label44.Location = new System.Drawing.Point(369, 150);
            label44.Name = "label44";
            label44.Size = new System.Drawing.Size(60, 20);
            label44.TabIndex = 229;
            label44.Text = "second";
            label44.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxLogWriteDeltaTComm
            // 
            checkBoxLogWriteDeltaTComm.AutoSize = true;
            checkBoxLogWriteDeltaTComm.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxLogWriteDeltaTComm.ForeColor = System.Drawing.Color.White;
            checkBoxLogWriteDeltaTComm.Location = new System.Drawing.Point(18, 232);
            checkBoxLogWriteDeltaTComm.Name = "checkBoxLogWriteDeltaTComm";
            checkBoxLogWriteDeltaTComm.RightToLeft = System.Windows.Forms.RightToLeft.No;
            checkBoxLogWriteDeltaTComm.Size = new System.Drawing.Size(227, 20);
            checkBoxLogWriteDeltaTComm.TabIndex = 232;
            checkBoxLogWriteDeltaTComm.Text = "Write Delta-T Communication Log";
            checkBoxLogWriteDeltaTComm.UseVisualStyleBackColor = true;
            // 
            // checkBoxLogWriteEfaComm
            // 
            checkBoxLogWriteEfaComm.AutoSize = true;
            checkBoxLogWriteEfaComm.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxLogWriteEfaComm.ForeColor = System.Drawing.Color.White;
            checkBoxLogWriteEfaComm.Location = new System.Drawing.Point(18, 206);
            checkBoxLogWriteEfaComm.Name = "checkBoxLogWriteEfaComm";
            checkBoxLogWriteEfaComm.RightToLeft = System.Windows.Forms.RightToLeft.No;
            checkBoxLogWriteEfaComm.Size = new System.Drawing.Size(208, 20);
            checkBoxLogWriteEfaComm.TabIndex = 232;
            checkBoxLogWriteEfaComm.Text = "Write EFA Communication Log";
            checkBoxLogWriteEfaComm.UseVisualStyleBackColor = true;
            // 
            // checkBoxLogWriteTemperature
            // 
            checkBoxLogWriteTemperature.AutoSize = true;
            checkBoxLogWriteTemperature.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxLogWriteTemperature.ForeColor = System.Drawing.Color.White;
            checkBoxLogWriteTemperature.Location = new System.Drawing.Point(18, 150);
            checkBoxLogWriteTemperature.Name = "checkBoxLogWriteTemperature";
            checkBoxLogWriteTemperature.RightToLeft = System.Windows.Forms.RightToLeft.No;
            checkBoxLogWriteTemperature.Size = new System.Drawing.Size(207, 20);
            checkBoxLogWriteTemperature.TabIndex = 232;
            checkBoxLogWriteTemperature.Text = "Write Temperature to Text File";
            checkBoxLogWriteTemperature.UseVisualStyleBackColor = true;
            // 
            // label45
            // 
            label45.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label45.ForeColor = System.Drawing.Color.White;
            label45.Location = new System.Drawing.Point(250, 150);
            label45.Name = "label45";
            label45.Size = new System.Drawing.Size(53, 20);
            label45.TabIndex = 222;
            label45.Text = "Period";
            label45.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // checkBoxLogWrite
            // 
            checkBoxLogWrite.AutoSize = true;
            checkBoxLogWrite.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxLogWrite.ForeColor = System.Drawing.Color.White;
            checkBoxLogWrite.Location = new System.Drawing.Point(18, 124);
            checkBoxLogWrite.Name = "checkBoxLogWrite";
            checkBoxLogWrite.RightToLeft = System.Windows.Forms.RightToLeft.No;
            checkBoxLogWrite.Size = new System.Drawing.Size(152, 20);
            checkBoxLogWrite.TabIndex = 231;
            checkBoxLogWrite.Text = "Write Log to Text File";
            checkBoxLogWrite.UseVisualStyleBackColor = true;
            // 
            // label38
            // 
            label38.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label38.ForeColor = System.Drawing.Color.FromArgb(128, 128, 255);
            label38.Location = new System.Drawing.Point(13, 7);
            label38.Name = "label38";
            label38.Size = new System.Drawing.Size(179, 18);
            label38.TabIndex = 330;
            label38.Text = "Write Logs To Folder";
            // 
            // tabPageHeater
            // 
            tabPageHeater.BackColor = System.Drawing.Color.FromArgb(0, 0, 64);
            tabPageHeater.Controls.Add(checkBoxEnableDeltaT);
            tabPageHeater.Controls.Add(buttonDeltaTHeaterDefault);
            tabPageHeater.Controls.Add(panelDeltaT);
            tabPageHeater.Controls.Add(label1);
            tabPageHeater.ForeColor = System.Drawing.Color.White;
            tabPageHeater.Location = new System.Drawing.Point(4, 22);
            tabPageHeater.Name = "tabPageHeater";
            tabPageHeater.Padding = new System.Windows.Forms.Padding(3);
            tabPageHeater.Size = new System.Drawing.Size(497, 587);
            tabPageHeater.TabIndex = 11;
            tabPageHeater.Text = "Delta T Heater";
            // 
            // checkBoxEnableDeltaT
            // 
            checkBoxEnableDeltaT.AutoSize = true;
            checkBoxEnableDeltaT.Checked = true;
            checkBoxEnableDeltaT.CheckState = System.Windows.Forms.CheckState.Checked;
            checkBoxEnableDeltaT.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxEnableDeltaT.ForeColor = System.Drawing.Color.White;
            checkBoxEnableDeltaT.Location = new System.Drawing.Point(409, 10);
            checkBoxEnableDeltaT.Name = "checkBoxEnableDeltaT";
            checkBoxEnableDeltaT.Size = new System.Drawing.Size(78, 20);
            checkBoxEnableDeltaT.TabIndex = 345;
            checkBoxEnableDeltaT.Text = "Enabled";
            checkBoxEnableDeltaT.UseVisualStyleBackColor = true;
            checkBoxEnableDeltaT.CheckedChanged += checkBoxEnableDeltaT_CheckedChanged;
            // 
            // buttonDeltaTHeaterDefault
            // 
            buttonDeltaTHeaterDefault.BackColor = System.Drawing.SystemColors.Control;
            buttonDeltaTHeaterDefault.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            buttonDeltaTHeaterDefault.ForeColor = System.Drawing.SystemColors.ControlText;
            buttonDeltaTHeaterDefault.Location = new System.Drawing.Point(279, 8);
            buttonDeltaTHeaterDefault.Name = "buttonDeltaTHeaterDefault";
            buttonDeltaTHeaterDefault.Size = new System.Drawing.Size(75, 23);
            buttonDeltaTHeaterDefault.TabIndex = 344;
            buttonDeltaTHeaterDefault.Text = "DEFAULT";
            buttonDeltaTHeaterDefault.UseVisualStyleBackColor = false;
            buttonDeltaTHeaterDefault.Click += buttonDeltaTHeaterDefault_Click;
            // 
            // panelDeltaT
            // 
            panelDeltaT.Controls.Add(panel2);
            panelDeltaT.Controls.Add(panel4);
            panelDeltaT.Controls.Add(panel15);
            panelDeltaT.Controls.Add(panel5);
            panelDeltaT.Location = new System.Drawing.Point(6, 38);
            panelDeltaT.Name = "panelDeltaT";
            panelDeltaT.Size = new System.Drawing.Size(484, 560);
            panelDeltaT.TabIndex = 343;
            // 
            // panel2
            // 
            panel2.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panel2.Controls.Add(buttonHeaterSelectComPort);
            panel2.Controls.Add(labelDeltaTComPort);
            panel2.Controls.Add(label25);
            panel2.Controls.Add(checkBoxControllerDeltaTAutoConnect);
            panel2.Controls.Add(checkBoxHeaterPowerOffUponExit);
            panel2.Location = new System.Drawing.Point(6, 6);
            panel2.Name = "panel2";
            panel2.Size = new System.Drawing.Size(470, 80);
            panel2.TabIndex = 335;
            // 
            // buttonHeaterSelectComPort
            // 
            buttonHeaterSelectComPort.BackColor = System.Drawing.SystemColors.Control;
            buttonHeaterSelectComPort.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            buttonHeaterSelectComPort.ForeColor = System.Drawing.SystemColors.ControlText;
            buttonHeaterSelectComPort.Location = new System.Drawing.Point(100, 28);
            buttonHeaterSelectComPort.Name = "buttonHeaterSelectComPort";
            buttonHeaterSelectComPort.Size = new System.Drawing.Size(132, 23);
            buttonHeaterSelectComPort.TabIndex = 334;
            buttonHeaterSelectComPort.Text = "SELECT COM PORT";
            buttonHeaterSelectComPort.UseVisualStyleBackColor = false;
            buttonHeaterSelectComPort.Click += buttonHeaterSelectComPort_Click;
            // 
            // labelDeltaTComPort
            // 
            labelDeltaTComPort.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            labelDeltaTComPort.ForeColor = System.Drawing.Color.White;
            labelDeltaTComPort.Location = new System.Drawing.Point(17, 30);
            labelDeltaTComPort.Name = "labelDeltaTComPort";
            labelDeltaTComPort.Size = new System.Drawing.Size(91, 18);
            labelDeltaTComPort.TabIndex = 333;
            labelDeltaTComPort.Text = "COM Port";
            // 
            // label25
            // 
            label25.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label25.ForeColor = System.Drawing.Color.FromArgb(128, 128, 255);
            label25.Location = new System.Drawing.Point(13, 7);
            label25.Name = "label25";
            label25.Size = new System.Drawing.Size(135, 18);
            label25.TabIndex = 330;
            label25.Text = "Conection";
            // 
            // checkBoxControllerDeltaTAutoConnect
            // 
            checkBoxControllerDeltaTAutoConnect.AutoSize = true;
            checkBoxControllerDeltaTAutoConnect.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxControllerDeltaTAutoConnect.Location = new System.Drawing.Point(258, 28);
            checkBoxControllerDeltaTAutoConnect.Name = "checkBoxControllerDeltaTAutoConnect";
            checkBoxControllerDeltaTAutoConnect.Size = new System.Drawing.Size(171, 19);
            checkBoxControllerDeltaTAutoConnect.TabIndex = 331;
            checkBoxControllerDeltaTAutoConnect.Text = "Auto Connect upon Startup";
            checkBoxControllerDeltaTAutoConnect.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            checkBoxControllerDeltaTAutoConnect.UseVisualStyleBackColor = true;
            // 
            // checkBoxHeaterPowerOffUponExit
            // 
            checkBoxHeaterPowerOffUponExit.AutoSize = true;
            checkBoxHeaterPowerOffUponExit.Checked = true;
            checkBoxHeaterPowerOffUponExit.CheckState = System.Windows.Forms.CheckState.Checked;
            checkBoxHeaterPowerOffUponExit.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxHeaterPowerOffUponExit.Location = new System.Drawing.Point(258, 53);
            checkBoxHeaterPowerOffUponExit.Name = "checkBoxHeaterPowerOffUponExit";
            checkBoxHeaterPowerOffUponExit.Size = new System.Drawing.Size(200, 19);
            checkBoxHeaterPowerOffUponExit.TabIndex = 278;
            checkBoxHeaterPowerOffUponExit.Text = "Heater OFF when Disconnecing";
            checkBoxHeaterPowerOffUponExit.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            checkBoxHeaterPowerOffUponExit.UseVisualStyleBackColor = true;
            // 
            // panel4
            // 
            panel4.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panel4.Controls.Add(label65);
            panel4.Controls.Add(textBoxHeaterPrimBackplateAmbientLessThanPowerPercent);
            panel4.Controls.Add(label63);
            panel4.Controls.Add(label64);
            panel4.Controls.Add(textBoxHeaterPrimBackplateAmbientLessThan);
            panel4.Controls.Add(radioButtonHeaterOnWhenPrimaryBackplateLessThan);
            panel4.Controls.Add(label9);
            panel4.Controls.Add(label18);
            panel4.Controls.Add(label33);
            panel4.Controls.Add(textBoxHeaterPrimBackplateMinusAmbient);
            panel4.Controls.Add(label2);
            panel4.Controls.Add(radioButtonHeaterPrimOff);
            panel4.Controls.Add(label3);
            panel4.Controls.Add(radioButtonHeaterPrimOn);
            panel4.Controls.Add(textBoxHeaterManualPowerPercentPrim);
            panel4.Controls.Add(radioButtonHeaterPrimControl);
            panel4.Location = new System.Drawing.Point(6, 92);
            panel4.Name = "panel4";
            panel4.Size = new System.Drawing.Size(470, 140);
            panel4.TabIndex = 334;
            // 
            // label65
            // 
            label65.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label65.ForeColor = System.Drawing.Color.White;
            label65.Location = new System.Drawing.Point(436, 112);
            label65.Name = "label65";
            label65.Size = new System.Drawing.Size(31, 20);
            label65.TabIndex = 337;
            label65.Text = "%";
            // 
            // textBoxHeaterPrimBackplateAmbientLessThanPowerPercent
            // 
            textBoxHeaterPrimBackplateAmbientLessThanPowerPercent.BackColor = System.Drawing.Color.Black;
            textBoxHeaterPrimBackplateAmbientLessThanPowerPercent.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxHeaterPrimBackplateAmbientLessThanPowerPercent.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxHeaterPrimBackplateAmbientLessThanPowerPercent.ForeColor = System.Drawing.Color.White;
            textBoxHeaterPrimBackplateAmbientLessThanPowerPercent.Location = new System.Drawing.Point(383, 110);
            textBoxHeaterPrimBackplateAmbientLessThanPowerPercent.Name = "textBoxHeaterPrimBackplateAmbientLessThanPowerPercent";
            textBoxHeaterPrimBackplateAmbientLessThanPowerPercent.Size = new System.Drawing.Size(50, 22);
            textBoxHeaterPrimBackplateAmbientLessThanPowerPercent.TabIndex = 336;
            textBoxHeaterPrimBackplateAmbientLessThanPowerPercent.Text = "100";
            // 
            // label63
            // 
            label63.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label63.ForeColor = System.Drawing.Color.White;
            label63.Location = new System.Drawing.Point(124, 111);
            label63.Name = "label63";
            label63.Size = new System.Drawing.Size(162, 20);
            label63.TabIndex = 335;
            label63.Text = "Ambient <";
            label63.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // label64
            // 
            label64.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label64.ForeColor = System.Drawing.Color.White;
            label64.Location = new System.Drawing.Point(351, 113);
            label64.Name = "label64";
            label64.Size = new System.Drawing.Size(31, 20);
            label64.TabIndex = 334;
            label64.Text = "C";
            // 
            // textBoxHeaterPrimBackplateAmbientLessThan
            // 
            textBoxHeaterPrimBackplateAmbientLessThan.BackColor = System.Drawing.Color.Black;
            textBoxHeaterPrimBackplateAmbientLessThan.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxHeaterPrimBackplateAmbientLessThan.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxHeaterPrimBackplateAmbientLessThan.ForeColor = System.Drawing.Color.White;
            textBoxHeaterPrimBackplateAmbientLessThan.Location = new System.Drawing.Point(295, 110);
            textBoxHeaterPrimBackplateAmbientLessThan.Name = "textBoxHeaterPrimBackplateAmbientLessThan";
            textBoxHeaterPrimBackplateAmbientLessThan.Size = new System.Drawing.Size(50, 22);
            textBoxHeaterPrimBackplateAmbientLessThan.TabIndex = 333;
            textBoxHeaterPrimBackplateAmbientLessThan.Text = "20";
            // 
            // radioButtonHeaterOnWhenPrimaryBackplateLessThan
            // 
            radioButtonHeaterOnWhenPrimaryBackplateLessThan.AutoSize = true;
            radioButtonHeaterOnWhenPrimaryBackplateLessThan.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            radioButtonHeaterOnWhenPrimaryBackplateLessThan.Location = new System.Drawing.Point(30, 111);
            radioButtonHeaterOnWhenPrimaryBackplateLessThan.Name = "radioButtonHeaterOnWhenPrimaryBackplateLessThan";
            radioButtonHeaterOnWhenPrimaryBackplateLessThan.Size = new System.Drawing.Size(83, 20);
            radioButtonHeaterOnWhenPrimaryBackplateLessThan.TabIndex = 332;
            radioButtonHeaterOnWhenPrimaryBackplateLessThan.Text = "ON when ";
            radioButtonHeaterOnWhenPrimaryBackplateLessThan.UseVisualStyleBackColor = true;
            // 
            // label9
            // 
            label9.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label9.ForeColor = System.Drawing.Color.White;
            label9.Location = new System.Drawing.Point(127, 85);
            label9.Name = "label9";
            label9.Size = new System.Drawing.Size(162, 20);
            label9.TabIndex = 291;
            label9.Text = "(Backplate - Ambient) = ";
            label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // label18
            // 
            label18.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label18.ForeColor = System.Drawing.Color.White;
            label18.Location = new System.Drawing.Point(352, 87);
            label18.Name = "label18";
            label18.Size = new System.Drawing.Size(31, 20);
            label18.TabIndex = 290;
            label18.Text = "C";
            // 
            // label33
            // 
            label33.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label33.ForeColor = System.Drawing.Color.FromArgb(128, 128, 255);
            label33.Location = new System.Drawing.Point(13, 7);
            label33.Name = "label33";
            label33.Size = new System.Drawing.Size(254, 18);
            label33.TabIndex = 326;
            label33.Text = "Primary Backplate Heater";
            // 
            // textBoxHeaterPrimBackplateMinusAmbient
            // 
            textBoxHeaterPrimBackplateMinusAmbient.BackColor = System.Drawing.Color.Black;
            textBoxHeaterPrimBackplateMinusAmbient.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxHeaterPrimBackplateMinusAmbient.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxHeaterPrimBackplateMinusAmbient.ForeColor = System.Drawing.Color.White;
            textBoxHeaterPrimBackplateMinusAmbient.Location = new System.Drawing.Point(296, 84);
            textBoxHeaterPrimBackplateMinusAmbient.Name = "textBoxHeaterPrimBackplateMinusAmbient";
            textBoxHeaterPrimBackplateMinusAmbient.Size = new System.Drawing.Size(50, 22);
            textBoxHeaterPrimBackplateMinusAmbient.TabIndex = 289;
            textBoxHeaterPrimBackplateMinusAmbient.Text = "3";
            // 
            // label2
            // 
            label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label2.ForeColor = System.Drawing.Color.White;
            label2.Location = new System.Drawing.Point(127, 58);
            label2.Name = "label2";
            label2.Size = new System.Drawing.Size(162, 20);
            label2.TabIndex = 288;
            label2.Text = "Power = ";
            label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // radioButtonHeaterPrimOff
            // 
            radioButtonHeaterPrimOff.AutoSize = true;
            radioButtonHeaterPrimOff.Checked = true;
            radioButtonHeaterPrimOff.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            radioButtonHeaterPrimOff.Location = new System.Drawing.Point(30, 31);
            radioButtonHeaterPrimOff.Name = "radioButtonHeaterPrimOff";
            radioButtonHeaterPrimOff.Size = new System.Drawing.Size(52, 20);
            radioButtonHeaterPrimOff.TabIndex = 282;
            radioButtonHeaterPrimOff.TabStop = true;
            radioButtonHeaterPrimOff.Text = "OFF";
            radioButtonHeaterPrimOff.UseVisualStyleBackColor = true;
            // 
            // label3
            // 
            label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label3.ForeColor = System.Drawing.Color.White;
            label3.Location = new System.Drawing.Point(352, 58);
            label3.Name = "label3";
            label3.Size = new System.Drawing.Size(31, 20);
            label3.TabIndex = 287;
            label3.Text = "%";
            // 
            // radioButtonHeaterPrimOn
            // 
            radioButtonHeaterPrimOn.AutoSize = true;
            radioButtonHeaterPrimOn.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            radioButtonHeaterPrimOn.Location = new System.Drawing.Point(30, 58);
            radioButtonHeaterPrimOn.Name = "radioButtonHeaterPrimOn";
            radioButtonHeaterPrimOn.Size = new System.Drawing.Size(46, 20);
            radioButtonHeaterPrimOn.TabIndex = 281;
            radioButtonHeaterPrimOn.Text = "ON";
            radioButtonHeaterPrimOn.UseVisualStyleBackColor = true;
            radioButtonHeaterPrimOn.CheckedChanged += radioButtonHeaterPrimOn_CheckedChanged;
            // 
            // textBoxHeaterManualPowerPercentPrim
            // 
            textBoxHeaterManualPowerPercentPrim.BackColor = System.Drawing.Color.Black;
            textBoxHeaterManualPowerPercentPrim.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxHeaterManualPowerPercentPrim.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxHeaterManualPowerPercentPrim.ForeColor = System.Drawing.Color.White;
            textBoxHeaterManualPowerPercentPrim.Location = new System.Drawing.Point(296, 57);
            textBoxHeaterManualPowerPercentPrim.Name = "textBoxHeaterManualPowerPercentPrim";
            textBoxHeaterManualPowerPercentPrim.Size = new System.Drawing.Size(50, 22);
            textBoxHeaterManualPowerPercentPrim.TabIndex = 286;
            textBoxHeaterManualPowerPercentPrim.Text = "100";
            // 
            // radioButtonHeaterPrimControl
            // 
            radioButtonHeaterPrimControl.AutoSize = true;
            radioButtonHeaterPrimControl.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            radioButtonHeaterPrimControl.Location = new System.Drawing.Point(30, 85);
            radioButtonHeaterPrimControl.Name = "radioButtonHeaterPrimControl";
            radioButtonHeaterPrimControl.Size = new System.Drawing.Size(91, 20);
            radioButtonHeaterPrimControl.TabIndex = 283;
            radioButtonHeaterPrimControl.Text = "CONTROL";
            radioButtonHeaterPrimControl.UseVisualStyleBackColor = true;
            radioButtonHeaterPrimControl.CheckedChanged += radioButtonHeaterPrimControl_CheckedChanged;
            // 
            // panel15
            // 
            panel15.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panel15.Controls.Add(dateTimeHighPowerEnd);
            panel15.Controls.Add(dateTimeHeaterOffEnd);
            panel15.Controls.Add(dateTimeHighPowerBegin);
            panel15.Controls.Add(dateTimeHeaterOffBegin);
            panel15.Controls.Add(labelCurrentTime);
            panel15.Controls.Add(label32);
            panel15.Controls.Add(label49);
            panel15.Controls.Add(label8);
            panel15.Controls.Add(label46);
            panel15.Controls.Add(checkBoxHighPowerBasedOnTimes);
            panel15.Controls.Add(label7);
            panel15.Controls.Add(textBoxBackplateMinusAmbientHighPower);
            panel15.Controls.Add(checkBoxDisableHeatersBasedOnTimes);
            panel15.Controls.Add(label47);
            panel15.Location = new System.Drawing.Point(6, 385);
            panel15.Name = "panel15";
            panel15.Size = new System.Drawing.Size(470, 136);
            panel15.TabIndex = 335;
            // 
            // dateTimeHighPowerEnd
            // 
            dateTimeHighPowerEnd.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            dateTimeHighPowerEnd.Location = new System.Drawing.Point(347, 70);
            dateTimeHighPowerEnd.Margin = new System.Windows.Forms.Padding(0);
            dateTimeHighPowerEnd.Name = "dateTimeHighPowerEnd";
            dateTimeHighPowerEnd.ShowUpDown = true;
            dateTimeHighPowerEnd.Size = new System.Drawing.Size(87, 20);
            dateTimeHighPowerEnd.TabIndex = 328;
            // 
            // dateTimeHeaterOffEnd
            // 
            dateTimeHeaterOffEnd.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            dateTimeHeaterOffEnd.Location = new System.Drawing.Point(347, 41);
            dateTimeHeaterOffEnd.Margin = new System.Windows.Forms.Padding(0);
            dateTimeHeaterOffEnd.Name = "dateTimeHeaterOffEnd";
            dateTimeHeaterOffEnd.ShowUpDown = true;
            dateTimeHeaterOffEnd.Size = new System.Drawing.Size(87, 20);
            dateTimeHeaterOffEnd.TabIndex = 328;
            // 
            // dateTimeHighPowerBegin
            // 
            dateTimeHighPowerBegin.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            dateTimeHighPowerBegin.Location = new System.Drawing.Point(223, 70);
            dateTimeHighPowerBegin.Margin = new System.Windows.Forms.Padding(0);
            dateTimeHighPowerBegin.Name = "dateTimeHighPowerBegin";
            dateTimeHighPowerBegin.ShowUpDown = true;
            dateTimeHighPowerBegin.Size = new System.Drawing.Size(87, 20);
            dateTimeHighPowerBegin.TabIndex = 328;
            // 
            // dateTimeHeaterOffBegin
            // 
            dateTimeHeaterOffBegin.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            dateTimeHeaterOffBegin.Location = new System.Drawing.Point(223, 41);
            dateTimeHeaterOffBegin.Margin = new System.Windows.Forms.Padding(0);
            dateTimeHeaterOffBegin.Name = "dateTimeHeaterOffBegin";
            dateTimeHeaterOffBegin.ShowUpDown = true;
            dateTimeHeaterOffBegin.Size = new System.Drawing.Size(87, 20);
            dateTimeHeaterOffBegin.TabIndex = 328;
            // 
            // labelCurrentTime
            // 
            labelCurrentTime.AutoSize = true;
            labelCurrentTime.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F);
            labelCurrentTime.Location = new System.Drawing.Point(276, 8);
            labelCurrentTime.Name = "labelCurrentTime";
            labelCurrentTime.Size = new System.Drawing.Size(79, 16);
            labelCurrentTime.TabIndex = 333;
            labelCurrentTime.Text = "00:00:00 AM";
            // 
            // label32
            // 
            label32.AutoSize = true;
            label32.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F);
            label32.Location = new System.Drawing.Point(313, 72);
            label32.Name = "label32";
            label32.Size = new System.Drawing.Size(31, 16);
            label32.TabIndex = 333;
            label32.Text = "and";
            // 
            // label49
            // 
            label49.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label49.ForeColor = System.Drawing.Color.White;
            label49.Location = new System.Drawing.Point(180, 93);
            label49.Name = "label49";
            label49.Size = new System.Drawing.Size(162, 20);
            label49.TabIndex = 291;
            label49.Text = "(Backplate - Ambient) = ";
            label49.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // label8
            // 
            label8.AutoSize = true;
            label8.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F);
            label8.Location = new System.Drawing.Point(196, 8);
            label8.Name = "label8";
            label8.Size = new System.Drawing.Size(81, 16);
            label8.TabIndex = 333;
            label8.Text = "Current time:";
            // 
            // label46
            // 
            label46.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label46.ForeColor = System.Drawing.Color.White;
            label46.Location = new System.Drawing.Point(405, 95);
            label46.Name = "label46";
            label46.Size = new System.Drawing.Size(31, 20);
            label46.TabIndex = 290;
            label46.Text = "C";
            // 
            // checkBoxHighPowerBasedOnTimes
            // 
            checkBoxHighPowerBasedOnTimes.AutoSize = true;
            checkBoxHighPowerBasedOnTimes.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F);
            checkBoxHighPowerBasedOnTimes.Location = new System.Drawing.Point(29, 70);
            checkBoxHighPowerBasedOnTimes.Name = "checkBoxHighPowerBasedOnTimes";
            checkBoxHighPowerBasedOnTimes.Size = new System.Drawing.Size(191, 20);
            checkBoxHighPowerBasedOnTimes.TabIndex = 327;
            checkBoxHighPowerBasedOnTimes.Text = "Heat aggressively between";
            checkBoxHighPowerBasedOnTimes.UseVisualStyleBackColor = true;
            checkBoxHighPowerBasedOnTimes.CheckedChanged += checkBoxHighPowerBasedOnTimes_CheckedChanged;
            // 
            // label7
            // 
            label7.AutoSize = true;
            label7.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F);
            label7.Location = new System.Drawing.Point(313, 43);
            label7.Name = "label7";
            label7.Size = new System.Drawing.Size(31, 16);
            label7.TabIndex = 333;
            label7.Text = "and";
            // 
            // textBoxBackplateMinusAmbientHighPower
            // 
            textBoxBackplateMinusAmbientHighPower.BackColor = System.Drawing.Color.Black;
            textBoxBackplateMinusAmbientHighPower.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxBackplateMinusAmbientHighPower.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxBackplateMinusAmbientHighPower.ForeColor = System.Drawing.Color.White;
            textBoxBackplateMinusAmbientHighPower.Location = new System.Drawing.Point(349, 92);
            textBoxBackplateMinusAmbientHighPower.Name = "textBoxBackplateMinusAmbientHighPower";
            textBoxBackplateMinusAmbientHighPower.Size = new System.Drawing.Size(50, 22);
            textBoxBackplateMinusAmbientHighPower.TabIndex = 289;
            textBoxBackplateMinusAmbientHighPower.Text = "3";
            // 
            // checkBoxDisableHeatersBasedOnTimes
            // 
            checkBoxDisableHeatersBasedOnTimes.AutoSize = true;
            checkBoxDisableHeatersBasedOnTimes.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F);
            checkBoxDisableHeatersBasedOnTimes.Location = new System.Drawing.Point(29, 41);
            checkBoxDisableHeatersBasedOnTimes.Name = "checkBoxDisableHeatersBasedOnTimes";
            checkBoxDisableHeatersBasedOnTimes.Size = new System.Drawing.Size(173, 20);
            checkBoxDisableHeatersBasedOnTimes.TabIndex = 327;
            checkBoxDisableHeatersBasedOnTimes.Text = "Turn off heaters between";
            checkBoxDisableHeatersBasedOnTimes.UseVisualStyleBackColor = true;
            checkBoxDisableHeatersBasedOnTimes.CheckedChanged += CheckBoxDisableHeatersBasedOnTime_CheckedChanged;
            // 
            // label47
            // 
            label47.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label47.ForeColor = System.Drawing.Color.FromArgb(128, 128, 255);
            label47.Location = new System.Drawing.Point(13, 7);
            label47.Name = "label47";
            label47.Size = new System.Drawing.Size(254, 18);
            label47.TabIndex = 326;
            label47.Text = "Timed Heater Control";
            // 
            // panel5
            // 
            panel5.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panel5.Controls.Add(label61);
            panel5.Controls.Add(textBoxHeaterSecAmbientLessThanPowerPercent);
            panel5.Controls.Add(label59);
            panel5.Controls.Add(label60);
            panel5.Controls.Add(textBoxHeaterSecAmbientLessThan);
            panel5.Controls.Add(radioButtonHeaterSecOnWhenAmbientLessThan);
            panel5.Controls.Add(label19);
            panel5.Controls.Add(label20);
            panel5.Controls.Add(label22);
            panel5.Controls.Add(textBoxHeaterSecMinusAmbient);
            panel5.Controls.Add(label24);
            panel5.Controls.Add(radioButtonHeaterSecOff);
            panel5.Controls.Add(label34);
            panel5.Controls.Add(radioButtonHeaterSecOn);
            panel5.Controls.Add(textBoxHeaterManualPowerPercentSec);
            panel5.Controls.Add(radioButtonHeaterSecControl);
            panel5.Location = new System.Drawing.Point(6, 239);
            panel5.Name = "panel5";
            panel5.Size = new System.Drawing.Size(470, 140);
            panel5.TabIndex = 335;
            // 
            // label61
            // 
            label61.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label61.ForeColor = System.Drawing.Color.White;
            label61.Location = new System.Drawing.Point(438, 110);
            label61.Name = "label61";
            label61.Size = new System.Drawing.Size(31, 20);
            label61.TabIndex = 332;
            label61.Text = "%";
            // 
            // textBoxHeaterSecAmbientLessThanPowerPercent
            // 
            textBoxHeaterSecAmbientLessThanPowerPercent.BackColor = System.Drawing.Color.Black;
            textBoxHeaterSecAmbientLessThanPowerPercent.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxHeaterSecAmbientLessThanPowerPercent.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxHeaterSecAmbientLessThanPowerPercent.ForeColor = System.Drawing.Color.White;
            textBoxHeaterSecAmbientLessThanPowerPercent.Location = new System.Drawing.Point(382, 109);
            textBoxHeaterSecAmbientLessThanPowerPercent.Name = "textBoxHeaterSecAmbientLessThanPowerPercent";
            textBoxHeaterSecAmbientLessThanPowerPercent.Size = new System.Drawing.Size(50, 22);
            textBoxHeaterSecAmbientLessThanPowerPercent.TabIndex = 331;
            textBoxHeaterSecAmbientLessThanPowerPercent.Text = "100";
            // 
            // label59
            // 
            label59.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label59.ForeColor = System.Drawing.Color.White;
            label59.Location = new System.Drawing.Point(123, 110);
            label59.Name = "label59";
            label59.Size = new System.Drawing.Size(162, 20);
            label59.TabIndex = 330;
            label59.Text = "Ambient <";
            label59.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // label60
            // 
            label60.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label60.ForeColor = System.Drawing.Color.White;
            label60.Location = new System.Drawing.Point(350, 112);
            label60.Name = "label60";
            label60.Size = new System.Drawing.Size(31, 20);
            label60.TabIndex = 329;
            label60.Text = "C";
            // 
            // textBoxHeaterSecAmbientLessThan
            // 
            textBoxHeaterSecAmbientLessThan.BackColor = System.Drawing.Color.Black;
            textBoxHeaterSecAmbientLessThan.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxHeaterSecAmbientLessThan.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxHeaterSecAmbientLessThan.ForeColor = System.Drawing.Color.White;
            textBoxHeaterSecAmbientLessThan.Location = new System.Drawing.Point(294, 109);
            textBoxHeaterSecAmbientLessThan.Name = "textBoxHeaterSecAmbientLessThan";
            textBoxHeaterSecAmbientLessThan.Size = new System.Drawing.Size(50, 22);
            textBoxHeaterSecAmbientLessThan.TabIndex = 328;
            textBoxHeaterSecAmbientLessThan.Text = "20";
            // 
            // radioButtonHeaterSecOnWhenAmbientLessThan
            // 
            radioButtonHeaterSecOnWhenAmbientLessThan.AutoSize = true;
            radioButtonHeaterSecOnWhenAmbientLessThan.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            radioButtonHeaterSecOnWhenAmbientLessThan.Location = new System.Drawing.Point(29, 110);
            radioButtonHeaterSecOnWhenAmbientLessThan.Name = "radioButtonHeaterSecOnWhenAmbientLessThan";
            radioButtonHeaterSecOnWhenAmbientLessThan.Size = new System.Drawing.Size(83, 20);
            radioButtonHeaterSecOnWhenAmbientLessThan.TabIndex = 327;
            radioButtonHeaterSecOnWhenAmbientLessThan.Text = "ON when ";
            radioButtonHeaterSecOnWhenAmbientLessThan.UseVisualStyleBackColor = true;
            // 
            // label19
            // 
            label19.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label19.ForeColor = System.Drawing.Color.White;
            label19.Location = new System.Drawing.Point(125, 84);
            label19.Name = "label19";
            label19.Size = new System.Drawing.Size(162, 20);
            label19.TabIndex = 291;
            label19.Text = "(Secondary - Ambient) = ";
            label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // label20
            // 
            label20.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label20.ForeColor = System.Drawing.Color.White;
            label20.Location = new System.Drawing.Point(350, 86);
            label20.Name = "label20";
            label20.Size = new System.Drawing.Size(31, 20);
            label20.TabIndex = 290;
            label20.Text = "C";
            // 
            // label22
            // 
            label22.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label22.ForeColor = System.Drawing.Color.FromArgb(128, 128, 255);
            label22.Location = new System.Drawing.Point(13, 7);
            label22.Name = "label22";
            label22.Size = new System.Drawing.Size(254, 18);
            label22.TabIndex = 326;
            label22.Text = "Secondary Mirror Heater";
            // 
            // textBoxHeaterSecMinusAmbient
            // 
            textBoxHeaterSecMinusAmbient.BackColor = System.Drawing.Color.Black;
            textBoxHeaterSecMinusAmbient.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxHeaterSecMinusAmbient.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxHeaterSecMinusAmbient.ForeColor = System.Drawing.Color.White;
            textBoxHeaterSecMinusAmbient.Location = new System.Drawing.Point(294, 83);
            textBoxHeaterSecMinusAmbient.Name = "textBoxHeaterSecMinusAmbient";
            textBoxHeaterSecMinusAmbient.Size = new System.Drawing.Size(50, 22);
            textBoxHeaterSecMinusAmbient.TabIndex = 289;
            textBoxHeaterSecMinusAmbient.Text = "3";
            // 
            // label24
            // 
            label24.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label24.ForeColor = System.Drawing.Color.White;
            label24.Location = new System.Drawing.Point(125, 57);
            label24.Name = "label24";
            label24.Size = new System.Drawing.Size(162, 20);
            label24.TabIndex = 288;
            label24.Text = "Power = ";
            label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // radioButtonHeaterSecOff
            // 
            radioButtonHeaterSecOff.AutoSize = true;
            radioButtonHeaterSecOff.Checked = true;
            radioButtonHeaterSecOff.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            radioButtonHeaterSecOff.Location = new System.Drawing.Point(29, 30);
            radioButtonHeaterSecOff.Name = "radioButtonHeaterSecOff";
            radioButtonHeaterSecOff.Size = new System.Drawing.Size(52, 20);
            radioButtonHeaterSecOff.TabIndex = 282;
            radioButtonHeaterSecOff.TabStop = true;
            radioButtonHeaterSecOff.Text = "OFF";
            radioButtonHeaterSecOff.UseVisualStyleBackColor = true;
            // 
            // label34
            // 
            label34.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label34.ForeColor = System.Drawing.Color.White;
            label34.Location = new System.Drawing.Point(350, 57);
            label34.Name = "label34";
            label34.Size = new System.Drawing.Size(31, 20);
            label34.TabIndex = 287;
            label34.Text = "%";
            // 
            // radioButtonHeaterSecOn
            // 
            radioButtonHeaterSecOn.AutoSize = true;
            radioButtonHeaterSecOn.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            radioButtonHeaterSecOn.Location = new System.Drawing.Point(29, 57);
            radioButtonHeaterSecOn.Name = "radioButtonHeaterSecOn";
            radioButtonHeaterSecOn.Size = new System.Drawing.Size(46, 20);
            radioButtonHeaterSecOn.TabIndex = 281;
            radioButtonHeaterSecOn.Text = "ON";
            radioButtonHeaterSecOn.UseVisualStyleBackColor = true;
            radioButtonHeaterSecOn.CheckedChanged += radioButtonHeaterSecOn_CheckedChanged;
            // 
            // textBoxHeaterManualPowerPercentSec
            // 
            textBoxHeaterManualPowerPercentSec.BackColor = System.Drawing.Color.Black;
            textBoxHeaterManualPowerPercentSec.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxHeaterManualPowerPercentSec.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxHeaterManualPowerPercentSec.ForeColor = System.Drawing.Color.White;
            textBoxHeaterManualPowerPercentSec.Location = new System.Drawing.Point(294, 56);
            textBoxHeaterManualPowerPercentSec.Name = "textBoxHeaterManualPowerPercentSec";
            textBoxHeaterManualPowerPercentSec.Size = new System.Drawing.Size(50, 22);
            textBoxHeaterManualPowerPercentSec.TabIndex = 286;
            textBoxHeaterManualPowerPercentSec.Text = "100";
            // 
            // radioButtonHeaterSecControl
            // 
            radioButtonHeaterSecControl.AutoSize = true;
            radioButtonHeaterSecControl.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            radioButtonHeaterSecControl.Location = new System.Drawing.Point(29, 84);
            radioButtonHeaterSecControl.Name = "radioButtonHeaterSecControl";
            radioButtonHeaterSecControl.Size = new System.Drawing.Size(91, 20);
            radioButtonHeaterSecControl.TabIndex = 283;
            radioButtonHeaterSecControl.Text = "CONTROL";
            radioButtonHeaterSecControl.UseVisualStyleBackColor = true;
            radioButtonHeaterSecControl.CheckedChanged += radioButtonHeaterSecControl_CheckedChanged;
            // 
            // label1
            // 
            label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label1.ForeColor = System.Drawing.Color.White;
            label1.Location = new System.Drawing.Point(19, 13);
            label1.Name = "label1";
            label1.Size = new System.Drawing.Size(227, 18);
            label1.TabIndex = 338;
            label1.Text = "Delta T Dew Heater Control";
            // 
            // tabPageEFA
            // 
            tabPageEFA.BackColor = System.Drawing.Color.FromArgb(0, 0, 64);
            tabPageEFA.Controls.Add(checkBoxEnableEFA);
            tabPageEFA.Controls.Add(buttonEfaDefault);
            tabPageEFA.Controls.Add(panelEfa);
            tabPageEFA.Controls.Add(label35);
            tabPageEFA.ForeColor = System.Drawing.Color.White;
            tabPageEFA.Location = new System.Drawing.Point(4, 22);
            tabPageEFA.Name = "tabPageEFA";
            tabPageEFA.Padding = new System.Windows.Forms.Padding(3);
            tabPageEFA.Size = new System.Drawing.Size(497, 587);
            tabPageEFA.TabIndex = 10;
            tabPageEFA.Text = "EFA";
            // 
            // checkBoxEnableEFA
            // 
            checkBoxEnableEFA.AutoSize = true;
            checkBoxEnableEFA.Checked = true;
            checkBoxEnableEFA.CheckState = System.Windows.Forms.CheckState.Checked;
            checkBoxEnableEFA.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxEnableEFA.ForeColor = System.Drawing.Color.White;
            checkBoxEnableEFA.Location = new System.Drawing.Point(409, 10);
            checkBoxEnableEFA.Name = "checkBoxEnableEFA";
            checkBoxEnableEFA.Size = new System.Drawing.Size(78, 20);
            checkBoxEnableEFA.TabIndex = 346;
            checkBoxEnableEFA.Text = "Enabled";
            checkBoxEnableEFA.UseVisualStyleBackColor = true;
            checkBoxEnableEFA.CheckedChanged += checkBoxEnableEFA_CheckedChanged;
            // 
            // buttonEfaDefault
            // 
            buttonEfaDefault.BackColor = System.Drawing.SystemColors.Control;
            buttonEfaDefault.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            buttonEfaDefault.ForeColor = System.Drawing.SystemColors.ControlText;
            buttonEfaDefault.Location = new System.Drawing.Point(279, 8);
            buttonEfaDefault.Name = "buttonEfaDefault";
            buttonEfaDefault.Size = new System.Drawing.Size(75, 23);
            buttonEfaDefault.TabIndex = 345;
            buttonEfaDefault.Text = "DEFAULT";
            buttonEfaDefault.UseVisualStyleBackColor = false;
            buttonEfaDefault.Click += buttonEfaDefault_Click;
            // 
            // panelEfa
            // 
            panelEfa.Controls.Add(panelConnectEFA);
            panelEfa.Controls.Add(panel6);
            panelEfa.Controls.Add(panelFocuserEFA);
            panelEfa.Location = new System.Drawing.Point(6, 38);
            panelEfa.Name = "panelEfa";
            panelEfa.Size = new System.Drawing.Size(484, 402);
            panelEfa.TabIndex = 344;
            // 
            // panel6
            // 
            panel6.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panel6.Controls.Add(labelFansConfig);
            panel6.Controls.Add(buttonFanConfig);
            panel6.Controls.Add(label36);
            panel6.Location = new System.Drawing.Point(6, 76);
            panel6.Name = "panel6";
            panel6.Size = new System.Drawing.Size(470, 73);
            panel6.TabIndex = 340;
            // 
            // labelFansConfig
            // 
            labelFansConfig.BackColor = System.Drawing.Color.Black;
            labelFansConfig.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            labelFansConfig.ForeColor = System.Drawing.Color.White;
            labelFansConfig.Location = new System.Drawing.Point(143, 8);
            labelFansConfig.Name = "labelFansConfig";
            labelFansConfig.Size = new System.Drawing.Size(318, 56);
            labelFansConfig.TabIndex = 335;
            labelFansConfig.Text = "Auto Config Text";
            // 
            // buttonFanConfig
            // 
            buttonFanConfig.BackColor = System.Drawing.SystemColors.Control;
            buttonFanConfig.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            buttonFanConfig.ForeColor = System.Drawing.SystemColors.ControlText;
            buttonFanConfig.Location = new System.Drawing.Point(17, 41);
            buttonFanConfig.Name = "buttonFanConfig";
            buttonFanConfig.Size = new System.Drawing.Size(100, 23);
            buttonFanConfig.TabIndex = 333;
            buttonFanConfig.Text = "FAN CONFIG";
            buttonFanConfig.UseVisualStyleBackColor = false;
            buttonFanConfig.Click += buttonFanConfig_Click;
            // 
            // label36
            // 
            label36.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label36.ForeColor = System.Drawing.Color.FromArgb(128, 128, 255);
            label36.Location = new System.Drawing.Point(16, 9);
            label36.Name = "label36";
            label36.Size = new System.Drawing.Size(135, 18);
            label36.TabIndex = 330;
            label36.Text = "Fans";
            // 
            // label35
            // 
            label35.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label35.ForeColor = System.Drawing.Color.White;
            label35.Location = new System.Drawing.Point(19, 13);
            label35.Name = "label35";
            label35.Size = new System.Drawing.Size(227, 18);
            label35.TabIndex = 339;
            label35.Text = "Electronic Focuser Assembly";
            // 
            // tabControl
            // 
            tabControl.Controls.Add(tabPageSitech);
            tabControl.Controls.Add(tabPageEFA);
            tabControl.Controls.Add(tabPageHeater);
            tabControl.Controls.Add(tabPageAutoFocus);
            tabControl.Controls.Add(tabPageLog);
            tabControl.Controls.Add(tabPageTelescope);
            tabControl.Controls.Add(tabPageTemperature);
            tabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            tabControl.Location = new System.Drawing.Point(0, 44);
            tabControl.Name = "tabControl";
            tabControl.SelectedIndex = 0;
            tabControl.Size = new System.Drawing.Size(505, 613);
            tabControl.TabIndex = 4;
            // 
            // tabPageSitech
            // 
            tabPageSitech.BackColor = System.Drawing.Color.FromArgb(0, 0, 64);
            tabPageSitech.Controls.Add(checkBoxEnableSitech);
            tabPageSitech.Controls.Add(panelSitech);
            tabPageSitech.Controls.Add(label62);
            tabPageSitech.Location = new System.Drawing.Point(4, 22);
            tabPageSitech.Name = "tabPageSitech";
            tabPageSitech.Padding = new System.Windows.Forms.Padding(3);
            tabPageSitech.Size = new System.Drawing.Size(497, 587);
            tabPageSitech.TabIndex = 14;
            tabPageSitech.Text = "Sitech";
            // 
            // checkBoxEnableSitech
            // 
            checkBoxEnableSitech.AutoSize = true;
            checkBoxEnableSitech.Checked = true;
            checkBoxEnableSitech.CheckState = System.Windows.Forms.CheckState.Checked;
            checkBoxEnableSitech.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxEnableSitech.ForeColor = System.Drawing.Color.White;
            checkBoxEnableSitech.Location = new System.Drawing.Point(409, 10);
            checkBoxEnableSitech.Name = "checkBoxEnableSitech";
            checkBoxEnableSitech.Size = new System.Drawing.Size(78, 20);
            checkBoxEnableSitech.TabIndex = 347;
            checkBoxEnableSitech.Text = "Enabled";
            checkBoxEnableSitech.UseVisualStyleBackColor = true;
            checkBoxEnableSitech.CheckedChanged += checkBoxEnableSitech_CheckedChanged;
            // 
            // panelSitech
            // 
            panelSitech.Controls.Add(panel16);
            panelSitech.Controls.Add(panel18);
            panelSitech.Location = new System.Drawing.Point(6, 38);
            panelSitech.Name = "panelSitech";
            panelSitech.Size = new System.Drawing.Size(484, 402);
            panelSitech.TabIndex = 346;
            // 
            // panel16
            // 
            panel16.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panel16.Controls.Add(checkBoxControllerSitechSimulator);
            panel16.Controls.Add(buttonSitechSelectComPort);
            panel16.Controls.Add(label21);
            panel16.Controls.Add(checkBoxControllerSitechAutoConnect);
            panel16.Controls.Add(labelSitechComPort);
            panel16.Location = new System.Drawing.Point(6, 6);
            panel16.Name = "panel16";
            panel16.Size = new System.Drawing.Size(470, 65);
            panel16.TabIndex = 338;
            // 
            // checkBoxControllerSitechSimulator
            // 
            checkBoxControllerSitechSimulator.AutoSize = true;
            checkBoxControllerSitechSimulator.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxControllerSitechSimulator.ForeColor = System.Drawing.Color.White;
            checkBoxControllerSitechSimulator.Location = new System.Drawing.Point(287, 8);
            checkBoxControllerSitechSimulator.Name = "checkBoxControllerSitechSimulator";
            checkBoxControllerSitechSimulator.Size = new System.Drawing.Size(79, 19);
            checkBoxControllerSitechSimulator.TabIndex = 333;
            checkBoxControllerSitechSimulator.Text = "Simulator";
            checkBoxControllerSitechSimulator.UseVisualStyleBackColor = true;
            checkBoxControllerSitechSimulator.CheckedChanged += checkBoxControllerSitechSimulator_CheckedChanged;
            // 
            // buttonSitechSelectComPort
            // 
            buttonSitechSelectComPort.BackColor = System.Drawing.SystemColors.Control;
            buttonSitechSelectComPort.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            buttonSitechSelectComPort.ForeColor = System.Drawing.SystemColors.ControlText;
            buttonSitechSelectComPort.Location = new System.Drawing.Point(100, 28);
            buttonSitechSelectComPort.Name = "buttonSitechSelectComPort";
            buttonSitechSelectComPort.Size = new System.Drawing.Size(132, 23);
            buttonSitechSelectComPort.TabIndex = 332;
            buttonSitechSelectComPort.Text = "SELECT COM PORT";
            buttonSitechSelectComPort.UseVisualStyleBackColor = false;
            buttonSitechSelectComPort.Click += buttonSitechSelectComPort_Click;
            // 
            // label21
            // 
            label21.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label21.ForeColor = System.Drawing.Color.FromArgb(128, 128, 255);
            label21.Location = new System.Drawing.Point(13, 7);
            label21.Name = "label21";
            label21.Size = new System.Drawing.Size(135, 18);
            label21.TabIndex = 330;
            label21.Text = "Conection";
            // 
            // checkBoxControllerSitechAutoConnect
            // 
            checkBoxControllerSitechAutoConnect.AutoSize = true;
            checkBoxControllerSitechAutoConnect.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxControllerSitechAutoConnect.ForeColor = System.Drawing.Color.White;
            checkBoxControllerSitechAutoConnect.Location = new System.Drawing.Point(287, 30);
            checkBoxControllerSitechAutoConnect.Name = "checkBoxControllerSitechAutoConnect";
            checkBoxControllerSitechAutoConnect.Size = new System.Drawing.Size(171, 19);
            checkBoxControllerSitechAutoConnect.TabIndex = 331;
            checkBoxControllerSitechAutoConnect.Text = "Auto Connect upon Startup";
            checkBoxControllerSitechAutoConnect.UseVisualStyleBackColor = true;
            // 
            // labelSitechComPort
            // 
            labelSitechComPort.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            labelSitechComPort.ForeColor = System.Drawing.Color.White;
            labelSitechComPort.Location = new System.Drawing.Point(17, 30);
            labelSitechComPort.Name = "labelSitechComPort";
            labelSitechComPort.Size = new System.Drawing.Size(76, 18);
            labelSitechComPort.TabIndex = 329;
            labelSitechComPort.Text = "COM Port";
            // 
            // panel18
            // 
            panel18.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panel18.Location = new System.Drawing.Point(6, 77);
            panel18.Name = "panel18";
            panel18.Size = new System.Drawing.Size(470, 204);
            panel18.TabIndex = 339;
            // 
            // label62
            // 
            label62.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label62.ForeColor = System.Drawing.Color.White;
            label62.Location = new System.Drawing.Point(19, 13);
            label62.Name = "label62";
            label62.Size = new System.Drawing.Size(227, 18);
            label62.TabIndex = 345;
            label62.Text = "Sitech Motor Controller";
            // 
            // tabPageAutoFocus
            // 
            tabPageAutoFocus.BackColor = System.Drawing.Color.FromArgb(0, 0, 64);
            tabPageAutoFocus.Controls.Add(labelAutoFocusIsActive);
            tabPageAutoFocus.Controls.Add(panelAutoFocus);
            tabPageAutoFocus.Controls.Add(buttonAutoFocusDefault);
            tabPageAutoFocus.Location = new System.Drawing.Point(4, 22);
            tabPageAutoFocus.Name = "tabPageAutoFocus";
            tabPageAutoFocus.Padding = new System.Windows.Forms.Padding(3);
            tabPageAutoFocus.Size = new System.Drawing.Size(497, 587);
            tabPageAutoFocus.TabIndex = 12;
            tabPageAutoFocus.Text = "Auto Focus";
            // 
            // labelAutoFocusIsActive
            // 
            labelAutoFocusIsActive.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            labelAutoFocusIsActive.ForeColor = System.Drawing.Color.Yellow;
            labelAutoFocusIsActive.Location = new System.Drawing.Point(19, 13);
            labelAutoFocusIsActive.Name = "labelAutoFocusIsActive";
            labelAutoFocusIsActive.Size = new System.Drawing.Size(375, 19);
            labelAutoFocusIsActive.TabIndex = 345;
            labelAutoFocusIsActive.Text = "You cannot make chages while Auto Focus is Active";
            labelAutoFocusIsActive.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // panelAutoFocus
            // 
            panelAutoFocus.Controls.Add(panel17);
            panelAutoFocus.Controls.Add(panel11);
            panelAutoFocus.Controls.Add(label12);
            panelAutoFocus.Controls.Add(panel10);
            panelAutoFocus.Controls.Add(panel8);
            panelAutoFocus.Controls.Add(panel7);
            panelAutoFocus.Location = new System.Drawing.Point(6, 38);
            panelAutoFocus.Name = "panelAutoFocus";
            panelAutoFocus.Size = new System.Drawing.Size(480, 543);
            panelAutoFocus.TabIndex = 344;
            // 
            // panel17
            // 
            panel17.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panel17.Controls.Add(label10);
            panel17.Controls.Add(textBoxClosePlateSolveAfterSeconds);
            panel17.Controls.Add(checkBoxAutoClosePlateSolve);
            panel17.Location = new System.Drawing.Point(6, 270);
            panel17.Name = "panel17";
            panel17.Size = new System.Drawing.Size(470, 60);
            panel17.TabIndex = 349;
            // 
            // label10
            // 
            label10.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label10.ForeColor = System.Drawing.Color.FromArgb(128, 128, 255);
            label10.Location = new System.Drawing.Point(8, 6);
            label10.Name = "label10";
            label10.Size = new System.Drawing.Size(184, 22);
            label10.TabIndex = 343;
            label10.Text = "Auto Focus Results";
            label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // textBoxClosePlateSolveAfterSeconds
            // 
            textBoxClosePlateSolveAfterSeconds.BackColor = System.Drawing.Color.Black;
            textBoxClosePlateSolveAfterSeconds.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxClosePlateSolveAfterSeconds.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxClosePlateSolveAfterSeconds.ForeColor = System.Drawing.Color.White;
            textBoxClosePlateSolveAfterSeconds.Location = new System.Drawing.Point(379, 31);
            textBoxClosePlateSolveAfterSeconds.Name = "textBoxClosePlateSolveAfterSeconds";
            textBoxClosePlateSolveAfterSeconds.Size = new System.Drawing.Size(74, 22);
            textBoxClosePlateSolveAfterSeconds.TabIndex = 337;
            textBoxClosePlateSolveAfterSeconds.Text = "1";
            textBoxClosePlateSolveAfterSeconds.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // checkBoxAutoClosePlateSolve
            // 
            checkBoxAutoClosePlateSolve.AutoSize = true;
            checkBoxAutoClosePlateSolve.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxAutoClosePlateSolve.ForeColor = System.Drawing.Color.White;
            checkBoxAutoClosePlateSolve.Location = new System.Drawing.Point(147, 31);
            checkBoxAutoClosePlateSolve.Name = "checkBoxAutoClosePlateSolve";
            checkBoxAutoClosePlateSolve.Size = new System.Drawing.Size(222, 20);
            checkBoxAutoClosePlateSolve.TabIndex = 154;
            checkBoxAutoClosePlateSolve.Text = "Auto-close PlateSolve after (sec)";
            checkBoxAutoClosePlateSolve.UseVisualStyleBackColor = true;
            checkBoxAutoClosePlateSolve.CheckedChanged += CheckBoxAutoClosePlateSolve_CheckedChanged;
            // 
            // panel11
            // 
            panel11.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panel11.Controls.Add(label40);
            panel11.Controls.Add(label16);
            panel11.Controls.Add(textBoxAutoFocusRepeat);
            panel11.Location = new System.Drawing.Point(6, 336);
            panel11.Name = "panel11";
            panel11.Size = new System.Drawing.Size(470, 58);
            panel11.TabIndex = 349;
            // 
            // label40
            // 
            label40.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label40.ForeColor = System.Drawing.Color.FromArgb(128, 128, 255);
            label40.Location = new System.Drawing.Point(8, 6);
            label40.Name = "label40";
            label40.Size = new System.Drawing.Size(184, 22);
            label40.TabIndex = 343;
            label40.Text = "Auto Focus Repeat";
            label40.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label16
            // 
            label16.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label16.ForeColor = System.Drawing.Color.White;
            label16.Location = new System.Drawing.Point(201, 30);
            label16.Name = "label16";
            label16.Size = new System.Drawing.Size(168, 19);
            label16.TabIndex = 338;
            label16.Text = "Repeat Auto Focus";
            label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // textBoxAutoFocusRepeat
            // 
            textBoxAutoFocusRepeat.BackColor = System.Drawing.Color.Black;
            textBoxAutoFocusRepeat.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxAutoFocusRepeat.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxAutoFocusRepeat.ForeColor = System.Drawing.Color.White;
            textBoxAutoFocusRepeat.Location = new System.Drawing.Point(379, 28);
            textBoxAutoFocusRepeat.Name = "textBoxAutoFocusRepeat";
            textBoxAutoFocusRepeat.Size = new System.Drawing.Size(74, 22);
            textBoxAutoFocusRepeat.TabIndex = 337;
            textBoxAutoFocusRepeat.Text = "1";
            textBoxAutoFocusRepeat.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label12
            // 
            label12.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label12.ForeColor = System.Drawing.Color.White;
            label12.Location = new System.Drawing.Point(211, 524);
            label12.Name = "label12";
            label12.Size = new System.Drawing.Size(272, 19);
            label12.TabIndex = 343;
            label12.Text = "Auto Focus Requires Maxim DL";
            label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // panel10
            // 
            panel10.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panel10.Controls.Add(buttonShowReadoutModes);
            panel10.Controls.Add(label14);
            panel10.Controls.Add(checkBoxUseCameraReadoutMode);
            panel10.Controls.Add(checkBoxAutoFocusMoveFilter);
            panel10.Controls.Add(textBoxAutoFocusReadoutMode);
            panel10.Controls.Add(textBoxAutoFocusFilterNumber);
            panel10.Location = new System.Drawing.Point(6, 401);
            panel10.Name = "panel10";
            panel10.Size = new System.Drawing.Size(470, 120);
            panel10.TabIndex = 348;
            // 
            // buttonShowReadoutModes
            // 
            buttonShowReadoutModes.Location = new System.Drawing.Point(309, 90);
            buttonShowReadoutModes.Name = "buttonShowReadoutModes";
            buttonShowReadoutModes.Size = new System.Drawing.Size(146, 23);
            buttonShowReadoutModes.TabIndex = 344;
            buttonShowReadoutModes.Text = "Show Readout Modes...";
            buttonShowReadoutModes.UseVisualStyleBackColor = true;
            buttonShowReadoutModes.Click += buttonShowReadoutModes_Click;
            // 
            // label14
            // 
            label14.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label14.ForeColor = System.Drawing.Color.FromArgb(128, 128, 255);
            label14.Location = new System.Drawing.Point(8, 6);
            label14.Name = "label14";
            label14.Size = new System.Drawing.Size(184, 22);
            label14.TabIndex = 343;
            label14.Text = "Additional Settings";
            label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxUseCameraReadoutMode
            // 
            checkBoxUseCameraReadoutMode.AutoSize = true;
            checkBoxUseCameraReadoutMode.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxUseCameraReadoutMode.ForeColor = System.Drawing.Color.White;
            checkBoxUseCameraReadoutMode.Location = new System.Drawing.Point(178, 63);
            checkBoxUseCameraReadoutMode.Name = "checkBoxUseCameraReadoutMode";
            checkBoxUseCameraReadoutMode.RightToLeft = System.Windows.Forms.RightToLeft.No;
            checkBoxUseCameraReadoutMode.Size = new System.Drawing.Size(191, 20);
            checkBoxUseCameraReadoutMode.TabIndex = 342;
            checkBoxUseCameraReadoutMode.Text = "Set Camera Readout Mode";
            checkBoxUseCameraReadoutMode.UseVisualStyleBackColor = true;
            checkBoxUseCameraReadoutMode.CheckedChanged += checkBoxUseCameraReadoutMode_CheckedChanged;
            // 
            // checkBoxAutoFocusMoveFilter
            // 
            checkBoxAutoFocusMoveFilter.AutoSize = true;
            checkBoxAutoFocusMoveFilter.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxAutoFocusMoveFilter.ForeColor = System.Drawing.Color.White;
            checkBoxAutoFocusMoveFilter.Location = new System.Drawing.Point(73, 37);
            checkBoxAutoFocusMoveFilter.Name = "checkBoxAutoFocusMoveFilter";
            checkBoxAutoFocusMoveFilter.RightToLeft = System.Windows.Forms.RightToLeft.No;
            checkBoxAutoFocusMoveFilter.Size = new System.Drawing.Size(297, 20);
            checkBoxAutoFocusMoveFilter.TabIndex = 342;
            checkBoxAutoFocusMoveFilter.Text = "Move Filter Before Auto Focus  (First Filter = 1)";
            checkBoxAutoFocusMoveFilter.UseVisualStyleBackColor = true;
            // 
            // textBoxAutoFocusReadoutMode
            // 
            textBoxAutoFocusReadoutMode.BackColor = System.Drawing.Color.Black;
            textBoxAutoFocusReadoutMode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxAutoFocusReadoutMode.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxAutoFocusReadoutMode.ForeColor = System.Drawing.Color.White;
            textBoxAutoFocusReadoutMode.Location = new System.Drawing.Point(381, 63);
            textBoxAutoFocusReadoutMode.Name = "textBoxAutoFocusReadoutMode";
            textBoxAutoFocusReadoutMode.Size = new System.Drawing.Size(74, 22);
            textBoxAutoFocusReadoutMode.TabIndex = 340;
            textBoxAutoFocusReadoutMode.Text = "-1";
            textBoxAutoFocusReadoutMode.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // textBoxAutoFocusFilterNumber
            // 
            textBoxAutoFocusFilterNumber.BackColor = System.Drawing.Color.Black;
            textBoxAutoFocusFilterNumber.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxAutoFocusFilterNumber.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxAutoFocusFilterNumber.ForeColor = System.Drawing.Color.White;
            textBoxAutoFocusFilterNumber.Location = new System.Drawing.Point(381, 35);
            textBoxAutoFocusFilterNumber.Name = "textBoxAutoFocusFilterNumber";
            textBoxAutoFocusFilterNumber.Size = new System.Drawing.Size(74, 22);
            textBoxAutoFocusFilterNumber.TabIndex = 340;
            textBoxAutoFocusFilterNumber.Text = "1";
            textBoxAutoFocusFilterNumber.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // panel8
            // 
            panel8.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panel8.Controls.Add(buttonAutoFocusSelectFolder);
            panel8.Controls.Add(label37);
            panel8.Controls.Add(labelAutoFocusFolder);
            panel8.Controls.Add(checkBoxAutoFocusSaveAllImages);
            panel8.Location = new System.Drawing.Point(6, 173);
            panel8.Name = "panel8";
            panel8.Size = new System.Drawing.Size(470, 91);
            panel8.TabIndex = 347;
            // 
            // buttonAutoFocusSelectFolder
            // 
            buttonAutoFocusSelectFolder.BackColor = System.Drawing.SystemColors.Control;
            buttonAutoFocusSelectFolder.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            buttonAutoFocusSelectFolder.ForeColor = System.Drawing.SystemColors.ControlText;
            buttonAutoFocusSelectFolder.Location = new System.Drawing.Point(340, 29);
            buttonAutoFocusSelectFolder.Name = "buttonAutoFocusSelectFolder";
            buttonAutoFocusSelectFolder.Size = new System.Drawing.Size(101, 23);
            buttonAutoFocusSelectFolder.TabIndex = 348;
            buttonAutoFocusSelectFolder.Text = "BROWSE";
            buttonAutoFocusSelectFolder.UseVisualStyleBackColor = false;
            buttonAutoFocusSelectFolder.Visible = false;
            buttonAutoFocusSelectFolder.Click += buttonAutoFocusSelectFolder_Click;
            // 
            // label37
            // 
            label37.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label37.ForeColor = System.Drawing.Color.FromArgb(128, 128, 255);
            label37.Location = new System.Drawing.Point(8, 10);
            label37.Name = "label37";
            label37.Size = new System.Drawing.Size(227, 22);
            label37.TabIndex = 347;
            label37.Text = "Save Auto Focus Images";
            label37.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelAutoFocusFolder
            // 
            labelAutoFocusFolder.BackColor = System.Drawing.Color.Black;
            labelAutoFocusFolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            labelAutoFocusFolder.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            labelAutoFocusFolder.ForeColor = System.Drawing.Color.White;
            labelAutoFocusFolder.Location = new System.Drawing.Point(12, 59);
            labelAutoFocusFolder.Name = "labelAutoFocusFolder";
            labelAutoFocusFolder.ReadOnly = true;
            labelAutoFocusFolder.Size = new System.Drawing.Size(443, 22);
            labelAutoFocusFolder.TabIndex = 346;
            labelAutoFocusFolder.Visible = false;
            // 
            // checkBoxAutoFocusSaveAllImages
            // 
            checkBoxAutoFocusSaveAllImages.AutoSize = true;
            checkBoxAutoFocusSaveAllImages.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxAutoFocusSaveAllImages.ForeColor = System.Drawing.Color.White;
            checkBoxAutoFocusSaveAllImages.Location = new System.Drawing.Point(12, 35);
            checkBoxAutoFocusSaveAllImages.Name = "checkBoxAutoFocusSaveAllImages";
            checkBoxAutoFocusSaveAllImages.RightToLeft = System.Windows.Forms.RightToLeft.No;
            checkBoxAutoFocusSaveAllImages.Size = new System.Drawing.Size(191, 17);
            checkBoxAutoFocusSaveAllImages.TabIndex = 336;
            checkBoxAutoFocusSaveAllImages.Text = "Save All Images during Auto Focus";
            checkBoxAutoFocusSaveAllImages.UseVisualStyleBackColor = true;
            checkBoxAutoFocusSaveAllImages.CheckedChanged += checkBoxAutoFocusSaveAllImages_CheckedChanged;
            // 
            // panel7
            // 
            panel7.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panel7.Controls.Add(checkBoxAutoFocusSimulate);
            panel7.Controls.Add(label15);
            panel7.Controls.Add(label23);
            panel7.Controls.Add(textBoxAutoFocusStepSizeMicrons);
            panel7.Controls.Add(label11);
            panel7.Controls.Add(textBoxAutoFocusExposureSecond);
            panel7.Controls.Add(checkBoxAutoFocusSubFrame);
            panel7.Controls.Add(label17);
            panel7.Controls.Add(label13);
            panel7.Controls.Add(textBoxAutoFocusSteps);
            panel7.Controls.Add(textBoxAutoFocusBin);
            panel7.Location = new System.Drawing.Point(6, 7);
            panel7.Name = "panel7";
            panel7.Size = new System.Drawing.Size(470, 160);
            panel7.TabIndex = 346;
            // 
            // checkBoxAutoFocusSimulate
            // 
            checkBoxAutoFocusSimulate.AutoSize = true;
            checkBoxAutoFocusSimulate.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxAutoFocusSimulate.ForeColor = System.Drawing.Color.White;
            checkBoxAutoFocusSimulate.Location = new System.Drawing.Point(12, 125);
            checkBoxAutoFocusSimulate.Name = "checkBoxAutoFocusSimulate";
            checkBoxAutoFocusSimulate.Size = new System.Drawing.Size(146, 20);
            checkBoxAutoFocusSimulate.TabIndex = 156;
            checkBoxAutoFocusSimulate.Text = "Simulate AutoFocus";
            checkBoxAutoFocusSimulate.UseVisualStyleBackColor = true;
            checkBoxAutoFocusSimulate.Visible = false;
            // 
            // label15
            // 
            label15.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label15.ForeColor = System.Drawing.Color.White;
            label15.Location = new System.Drawing.Point(251, 31);
            label15.Name = "label15";
            label15.Size = new System.Drawing.Size(119, 19);
            label15.TabIndex = 147;
            label15.Text = "Step Size (micron)";
            label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // label23
            // 
            label23.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label23.ForeColor = System.Drawing.Color.White;
            label23.Location = new System.Drawing.Point(194, 55);
            label23.Name = "label23";
            label23.Size = new System.Drawing.Size(176, 19);
            label23.TabIndex = 149;
            label23.Text = "Steps (Image Count)";
            label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // textBoxAutoFocusStepSizeMicrons
            // 
            textBoxAutoFocusStepSizeMicrons.BackColor = System.Drawing.Color.Black;
            textBoxAutoFocusStepSizeMicrons.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxAutoFocusStepSizeMicrons.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxAutoFocusStepSizeMicrons.ForeColor = System.Drawing.Color.White;
            textBoxAutoFocusStepSizeMicrons.Location = new System.Drawing.Point(381, 29);
            textBoxAutoFocusStepSizeMicrons.Name = "textBoxAutoFocusStepSizeMicrons";
            textBoxAutoFocusStepSizeMicrons.Size = new System.Drawing.Size(72, 22);
            textBoxAutoFocusStepSizeMicrons.TabIndex = 146;
            textBoxAutoFocusStepSizeMicrons.Text = "500";
            textBoxAutoFocusStepSizeMicrons.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label11
            // 
            label11.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label11.ForeColor = System.Drawing.Color.FromArgb(128, 128, 255);
            label11.Location = new System.Drawing.Point(8, 10);
            label11.Name = "label11";
            label11.Size = new System.Drawing.Size(184, 22);
            label11.TabIndex = 155;
            label11.Text = "Auto Focus Settings";
            label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // textBoxAutoFocusExposureSecond
            // 
            textBoxAutoFocusExposureSecond.BackColor = System.Drawing.Color.Black;
            textBoxAutoFocusExposureSecond.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxAutoFocusExposureSecond.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxAutoFocusExposureSecond.ForeColor = System.Drawing.Color.White;
            textBoxAutoFocusExposureSecond.Location = new System.Drawing.Point(381, 77);
            textBoxAutoFocusExposureSecond.Name = "textBoxAutoFocusExposureSecond";
            textBoxAutoFocusExposureSecond.Size = new System.Drawing.Size(72, 22);
            textBoxAutoFocusExposureSecond.TabIndex = 150;
            textBoxAutoFocusExposureSecond.Text = "5";
            textBoxAutoFocusExposureSecond.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // checkBoxAutoFocusSubFrame
            // 
            checkBoxAutoFocusSubFrame.AutoSize = true;
            checkBoxAutoFocusSubFrame.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxAutoFocusSubFrame.ForeColor = System.Drawing.Color.White;
            checkBoxAutoFocusSubFrame.Location = new System.Drawing.Point(223, 125);
            checkBoxAutoFocusSubFrame.Name = "checkBoxAutoFocusSubFrame";
            checkBoxAutoFocusSubFrame.Size = new System.Drawing.Size(231, 20);
            checkBoxAutoFocusSubFrame.TabIndex = 154;
            checkBoxAutoFocusSubFrame.Text = "Use a Subframe, Central 1/4 pixels";
            checkBoxAutoFocusSubFrame.UseVisualStyleBackColor = true;
            // 
            // label17
            // 
            label17.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label17.ForeColor = System.Drawing.Color.White;
            label17.Location = new System.Drawing.Point(191, 79);
            label17.Name = "label17";
            label17.Size = new System.Drawing.Size(178, 19);
            label17.TabIndex = 151;
            label17.Text = "Exposure length (sec)";
            label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // label13
            // 
            label13.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label13.ForeColor = System.Drawing.Color.White;
            label13.Location = new System.Drawing.Point(306, 103);
            label13.Name = "label13";
            label13.Size = new System.Drawing.Size(63, 19);
            label13.TabIndex = 153;
            label13.Text = "Bin";
            label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // textBoxAutoFocusSteps
            // 
            textBoxAutoFocusSteps.BackColor = System.Drawing.Color.Black;
            textBoxAutoFocusSteps.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxAutoFocusSteps.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxAutoFocusSteps.ForeColor = System.Drawing.Color.White;
            textBoxAutoFocusSteps.Location = new System.Drawing.Point(381, 53);
            textBoxAutoFocusSteps.Name = "textBoxAutoFocusSteps";
            textBoxAutoFocusSteps.Size = new System.Drawing.Size(72, 22);
            textBoxAutoFocusSteps.TabIndex = 148;
            textBoxAutoFocusSteps.Text = "5";
            textBoxAutoFocusSteps.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // textBoxAutoFocusBin
            // 
            textBoxAutoFocusBin.BackColor = System.Drawing.Color.Black;
            textBoxAutoFocusBin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxAutoFocusBin.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxAutoFocusBin.ForeColor = System.Drawing.Color.White;
            textBoxAutoFocusBin.Location = new System.Drawing.Point(381, 101);
            textBoxAutoFocusBin.Name = "textBoxAutoFocusBin";
            textBoxAutoFocusBin.Size = new System.Drawing.Size(72, 22);
            textBoxAutoFocusBin.TabIndex = 152;
            textBoxAutoFocusBin.Text = "1";
            textBoxAutoFocusBin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // buttonAutoFocusDefault
            // 
            buttonAutoFocusDefault.BackColor = System.Drawing.SystemColors.Control;
            buttonAutoFocusDefault.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            buttonAutoFocusDefault.ForeColor = System.Drawing.SystemColors.ControlText;
            buttonAutoFocusDefault.Location = new System.Drawing.Point(400, 6);
            buttonAutoFocusDefault.Name = "buttonAutoFocusDefault";
            buttonAutoFocusDefault.Size = new System.Drawing.Size(75, 23);
            buttonAutoFocusDefault.TabIndex = 333;
            buttonAutoFocusDefault.Text = "DEFAULT";
            buttonAutoFocusDefault.UseVisualStyleBackColor = false;
            buttonAutoFocusDefault.Click += buttonAutoFocusDefault_Click;
            // 
            // tabPageTelescope
            // 
            tabPageTelescope.BackColor = System.Drawing.Color.FromArgb(0, 0, 64);
            tabPageTelescope.Controls.Add(panel12);
            tabPageTelescope.Controls.Add(label42);
            tabPageTelescope.Controls.Add(panel13);
            tabPageTelescope.Location = new System.Drawing.Point(4, 22);
            tabPageTelescope.Name = "tabPageTelescope";
            tabPageTelescope.Padding = new System.Windows.Forms.Padding(3);
            tabPageTelescope.Size = new System.Drawing.Size(497, 587);
            tabPageTelescope.TabIndex = 13;
            tabPageTelescope.Text = "Telescope";
            // 
            // panel12
            // 
            panel12.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panel12.Controls.Add(groupBoxDerotationMount);
            panel12.Controls.Add(groupBoxDerotationSlew);
            panel12.Controls.Add(checkBoxWriteDerotationStatusToLog);
            panel12.Controls.Add(checkBoxActivateDerotationAtStartup);
            panel12.Controls.Add(checkBoxSiderealTechnologyDerotate);
            panel12.Controls.Add(label75);
            panel12.Location = new System.Drawing.Point(13, 44);
            panel12.Name = "panel12";
            panel12.Size = new System.Drawing.Size(470, 422);
            panel12.TabIndex = 344;
            // 
            // groupBoxDerotationMount
            // 
            groupBoxDerotationMount.Controls.Add(radioButtonDerotateWithPwi4);
            groupBoxDerotationMount.Controls.Add(radioButtonDerotateWithAscom);
            groupBoxDerotationMount.Controls.Add(buttonSelectAscomMount);
            groupBoxDerotationMount.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            groupBoxDerotationMount.ForeColor = System.Drawing.Color.White;
            groupBoxDerotationMount.Location = new System.Drawing.Point(16, 98);
            groupBoxDerotationMount.Name = "groupBoxDerotationMount";
            groupBoxDerotationMount.Size = new System.Drawing.Size(439, 89);
            groupBoxDerotationMount.TabIndex = 338;
            groupBoxDerotationMount.TabStop = false;
            groupBoxDerotationMount.Text = "Connect to mount using";
            // 
            // radioButtonDerotateWithPwi4
            // 
            radioButtonDerotateWithPwi4.AutoSize = true;
            radioButtonDerotateWithPwi4.Checked = true;
            radioButtonDerotateWithPwi4.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            radioButtonDerotateWithPwi4.ForeColor = System.Drawing.Color.White;
            radioButtonDerotateWithPwi4.Location = new System.Drawing.Point(6, 21);
            radioButtonDerotateWithPwi4.Name = "radioButtonDerotateWithPwi4";
            radioButtonDerotateWithPwi4.Size = new System.Drawing.Size(345, 20);
            radioButtonDerotateWithPwi4.TabIndex = 335;
            radioButtonDerotateWithPwi4.TabStop = true;
            radioButtonDerotateWithPwi4.Text = "ZenbeTro Interface 4 (requires version 4.0.5 or later!)";
            radioButtonDerotateWithPwi4.UseVisualStyleBackColor = true;
            // 
            // radioButtonDerotateWithAscom
            // 
            radioButtonDerotateWithAscom.AutoSize = true;
            radioButtonDerotateWithAscom.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            radioButtonDerotateWithAscom.ForeColor = System.Drawing.Color.White;
            radioButtonDerotateWithAscom.Location = new System.Drawing.Point(6, 47);
            radioButtonDerotateWithAscom.Name = "radioButtonDerotateWithAscom";
            radioButtonDerotateWithAscom.Size = new System.Drawing.Size(113, 20);
            radioButtonDerotateWithAscom.TabIndex = 335;
            radioButtonDerotateWithAscom.Text = "ASCOM Driver";
            radioButtonDerotateWithAscom.UseVisualStyleBackColor = true;
            radioButtonDerotateWithAscom.CheckedChanged += radioButtonDerotateWithAscom_CheckedChanged;
            // 
            // buttonSelectAscomMount
            // 
            buttonSelectAscomMount.ForeColor = System.Drawing.Color.Black;
            buttonSelectAscomMount.Location = new System.Drawing.Point(125, 46);
            buttonSelectAscomMount.Name = "buttonSelectAscomMount";
            buttonSelectAscomMount.Size = new System.Drawing.Size(232, 23);
            buttonSelectAscomMount.TabIndex = 337;
            buttonSelectAscomMount.Text = "SiTech.Telescope";
            buttonSelectAscomMount.UseVisualStyleBackColor = true;
            buttonSelectAscomMount.Visible = false;
            buttonSelectAscomMount.Click += buttonSelectAscomMount_Click;
            // 
            // groupBoxDerotationSlew
            // 
            groupBoxDerotationSlew.Controls.Add(panelMaintainPAOptions);
            groupBoxDerotationSlew.Controls.Add(radioButtonWhenSlewingDontMoveRotator);
            groupBoxDerotationSlew.Controls.Add(radioButtonWhenSlewingMoveRotator);
            groupBoxDerotationSlew.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            groupBoxDerotationSlew.ForeColor = System.Drawing.Color.White;
            groupBoxDerotationSlew.Location = new System.Drawing.Point(16, 193);
            groupBoxDerotationSlew.Name = "groupBoxDerotationSlew";
            groupBoxDerotationSlew.Size = new System.Drawing.Size(439, 189);
            groupBoxDerotationSlew.TabIndex = 338;
            groupBoxDerotationSlew.TabStop = false;
            groupBoxDerotationSlew.Text = "When slewing mount";
            // 
            // panelMaintainPAOptions
            // 
            panelMaintainPAOptions.Controls.Add(numericTargetPosAngleDegs);
            panelMaintainPAOptions.Controls.Add(checkBoxOffsetPA180IfNorth);
            panelMaintainPAOptions.Controls.Add(radioButtonUseTargetPA);
            panelMaintainPAOptions.Controls.Add(radioButtonUseLastSpecifiedPA);
            panelMaintainPAOptions.Location = new System.Drawing.Point(11, 46);
            panelMaintainPAOptions.Name = "panelMaintainPAOptions";
            panelMaintainPAOptions.Size = new System.Drawing.Size(419, 87);
            panelMaintainPAOptions.TabIndex = 338;
            // 
            // numericTargetPosAngleDegs
            // 
            numericTargetPosAngleDegs.Location = new System.Drawing.Point(219, 29);
            numericTargetPosAngleDegs.Maximum = new decimal(new int[] { 999, 0, 0, 0 });
            numericTargetPosAngleDegs.Minimum = new decimal(new int[] { 999, 0, 0, int.MinValue });
            numericTargetPosAngleDegs.Name = "numericTargetPosAngleDegs";
            numericTargetPosAngleDegs.Size = new System.Drawing.Size(76, 22);
            numericTargetPosAngleDegs.TabIndex = 337;
            // 
            // checkBoxOffsetPA180IfNorth
            // 
            checkBoxOffsetPA180IfNorth.AutoSize = true;
            checkBoxOffsetPA180IfNorth.Location = new System.Drawing.Point(12, 57);
            checkBoxOffsetPA180IfNorth.Name = "checkBoxOffsetPA180IfNorth";
            checkBoxOffsetPA180IfNorth.Size = new System.Drawing.Size(372, 20);
            checkBoxOffsetPA180IfNorth.TabIndex = 336;
            checkBoxOffsetPA180IfNorth.Text = "Offset PA by 180 for northern targets (minimize unwrapping)";
            checkBoxOffsetPA180IfNorth.UseVisualStyleBackColor = true;
            // 
            // radioButtonUseTargetPA
            // 
            radioButtonUseTargetPA.AutoSize = true;
            radioButtonUseTargetPA.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            radioButtonUseTargetPA.ForeColor = System.Drawing.Color.White;
            radioButtonUseTargetPA.Location = new System.Drawing.Point(12, 29);
            radioButtonUseTargetPA.Name = "radioButtonUseTargetPA";
            radioButtonUseTargetPA.Size = new System.Drawing.Size(201, 20);
            radioButtonUseTargetPA.TabIndex = 335;
            radioButtonUseTargetPA.Text = "Move to target position angle:";
            radioButtonUseTargetPA.UseVisualStyleBackColor = true;
            radioButtonUseTargetPA.CheckedChanged += RadioButtonUseTargetPA_CheckedChanged;
            // 
            // radioButtonUseLastSpecifiedPA
            // 
            radioButtonUseLastSpecifiedPA.AutoSize = true;
            radioButtonUseLastSpecifiedPA.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            radioButtonUseLastSpecifiedPA.ForeColor = System.Drawing.Color.White;
            radioButtonUseLastSpecifiedPA.Location = new System.Drawing.Point(12, 3);
            radioButtonUseLastSpecifiedPA.Name = "radioButtonUseLastSpecifiedPA";
            radioButtonUseLastSpecifiedPA.Size = new System.Drawing.Size(264, 20);
            radioButtonUseLastSpecifiedPA.TabIndex = 335;
            radioButtonUseLastSpecifiedPA.Text = "Move to last commanded position angle";
            radioButtonUseLastSpecifiedPA.UseVisualStyleBackColor = true;
            // 
            // radioButtonWhenSlewingDontMoveRotator
            // 
            radioButtonWhenSlewingDontMoveRotator.AutoSize = true;
            radioButtonWhenSlewingDontMoveRotator.Checked = true;
            radioButtonWhenSlewingDontMoveRotator.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            radioButtonWhenSlewingDontMoveRotator.ForeColor = System.Drawing.Color.White;
            radioButtonWhenSlewingDontMoveRotator.Location = new System.Drawing.Point(6, 153);
            radioButtonWhenSlewingDontMoveRotator.Name = "radioButtonWhenSlewingDontMoveRotator";
            radioButtonWhenSlewingDontMoveRotator.Size = new System.Drawing.Size(373, 20);
            radioButtonWhenSlewingDontMoveRotator.TabIndex = 335;
            radioButtonWhenSlewingDontMoveRotator.TabStop = true;
            radioButtonWhenSlewingDontMoveRotator.Text = "Keep rotator at same mechanical position (minimal waiting)";
            radioButtonWhenSlewingDontMoveRotator.UseVisualStyleBackColor = true;
            // 
            // radioButtonWhenSlewingMoveRotator
            // 
            radioButtonWhenSlewingMoveRotator.AutoSize = true;
            radioButtonWhenSlewingMoveRotator.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            radioButtonWhenSlewingMoveRotator.ForeColor = System.Drawing.Color.White;
            radioButtonWhenSlewingMoveRotator.Location = new System.Drawing.Point(6, 21);
            radioButtonWhenSlewingMoveRotator.Name = "radioButtonWhenSlewingMoveRotator";
            radioButtonWhenSlewingMoveRotator.Size = new System.Drawing.Size(408, 20);
            radioButtonWhenSlewingMoveRotator.TabIndex = 335;
            radioButtonWhenSlewingMoveRotator.Text = "Move rotator to maintain position angle on sky (EQ-like behavior)";
            radioButtonWhenSlewingMoveRotator.UseVisualStyleBackColor = true;
            radioButtonWhenSlewingMoveRotator.CheckedChanged += RadioButtonWhenSlewingMoveRotator_CheckedChanged;
            // 
            // checkBoxWriteDerotationStatusToLog
            // 
            checkBoxWriteDerotationStatusToLog.AutoSize = true;
            checkBoxWriteDerotationStatusToLog.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxWriteDerotationStatusToLog.ForeColor = System.Drawing.Color.White;
            checkBoxWriteDerotationStatusToLog.Location = new System.Drawing.Point(16, 388);
            checkBoxWriteDerotationStatusToLog.Name = "checkBoxWriteDerotationStatusToLog";
            checkBoxWriteDerotationStatusToLog.RightToLeft = System.Windows.Forms.RightToLeft.No;
            checkBoxWriteDerotationStatusToLog.Size = new System.Drawing.Size(199, 20);
            checkBoxWriteDerotationStatusToLog.TabIndex = 334;
            checkBoxWriteDerotationStatusToLog.Text = "Write de-rotation status to log";
            checkBoxWriteDerotationStatusToLog.UseVisualStyleBackColor = true;
            // 
            // checkBoxActivateDerotationAtStartup
            // 
            checkBoxActivateDerotationAtStartup.AutoSize = true;
            checkBoxActivateDerotationAtStartup.Enabled = false;
            checkBoxActivateDerotationAtStartup.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxActivateDerotationAtStartup.ForeColor = System.Drawing.Color.White;
            checkBoxActivateDerotationAtStartup.Location = new System.Drawing.Point(22, 72);
            checkBoxActivateDerotationAtStartup.Name = "checkBoxActivateDerotationAtStartup";
            checkBoxActivateDerotationAtStartup.RightToLeft = System.Windows.Forms.RightToLeft.No;
            checkBoxActivateDerotationAtStartup.Size = new System.Drawing.Size(199, 20);
            checkBoxActivateDerotationAtStartup.TabIndex = 334;
            checkBoxActivateDerotationAtStartup.Text = "Activate de-rotation at startup";
            checkBoxActivateDerotationAtStartup.UseVisualStyleBackColor = true;
            // 
            // checkBoxSiderealTechnologyDerotate
            // 
            checkBoxSiderealTechnologyDerotate.AutoSize = true;
            checkBoxSiderealTechnologyDerotate.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxSiderealTechnologyDerotate.ForeColor = System.Drawing.Color.White;
            checkBoxSiderealTechnologyDerotate.Location = new System.Drawing.Point(22, 46);
            checkBoxSiderealTechnologyDerotate.Name = "checkBoxSiderealTechnologyDerotate";
            checkBoxSiderealTechnologyDerotate.RightToLeft = System.Windows.Forms.RightToLeft.No;
            checkBoxSiderealTechnologyDerotate.Size = new System.Drawing.Size(238, 20);
            checkBoxSiderealTechnologyDerotate.TabIndex = 333;
            checkBoxSiderealTechnologyDerotate.Text = "Enable de-rotation for Alt-Az mounts";
            checkBoxSiderealTechnologyDerotate.UseVisualStyleBackColor = true;
            checkBoxSiderealTechnologyDerotate.CheckedChanged += checkBoxSiderealTechnologyDerotate_CheckedChanged;
            // 
            // label75
            // 
            label75.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label75.ForeColor = System.Drawing.Color.FromArgb(128, 128, 255);
            label75.Location = new System.Drawing.Point(13, 7);
            label75.Name = "label75";
            label75.Size = new System.Drawing.Size(161, 18);
            label75.TabIndex = 330;
            label75.Text = "Alt-Az Telescope";
            // 
            // label42
            // 
            label42.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label42.ForeColor = System.Drawing.Color.White;
            label42.Location = new System.Drawing.Point(19, 13);
            label42.Name = "label42";
            label42.Size = new System.Drawing.Size(286, 18);
            label42.TabIndex = 340;
            label42.Text = "Telescope General Configuration";
            // 
            // panel13
            // 
            panel13.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panel13.Controls.Add(labelPlateSolveFile);
            panel13.Controls.Add(buttonPlateSolveSetFile);
            panel13.Controls.Add(label41);
            panel13.Controls.Add(ucConfig_Location1);
            panel13.Location = new System.Drawing.Point(13, 540);
            panel13.Name = "panel13";
            panel13.Size = new System.Drawing.Size(470, 152);
            panel13.TabIndex = 338;
            panel13.Visible = false;
            // 
            // labelPlateSolveFile
            // 
            labelPlateSolveFile.ForeColor = System.Drawing.Color.White;
            labelPlateSolveFile.Location = new System.Drawing.Point(10, 69);
            labelPlateSolveFile.Name = "labelPlateSolveFile";
            labelPlateSolveFile.Size = new System.Drawing.Size(437, 63);
            labelPlateSolveFile.TabIndex = 332;
            // 
            // buttonPlateSolveSetFile
            // 
            buttonPlateSolveSetFile.BackColor = System.Drawing.SystemColors.Control;
            buttonPlateSolveSetFile.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            buttonPlateSolveSetFile.ForeColor = System.Drawing.SystemColors.ControlText;
            buttonPlateSolveSetFile.Location = new System.Drawing.Point(13, 32);
            buttonPlateSolveSetFile.Name = "buttonPlateSolveSetFile";
            buttonPlateSolveSetFile.Size = new System.Drawing.Size(192, 23);
            buttonPlateSolveSetFile.TabIndex = 331;
            buttonPlateSolveSetFile.Text = "SET PLATESOLVE LOCATION";
            buttonPlateSolveSetFile.UseVisualStyleBackColor = false;
            buttonPlateSolveSetFile.Click += buttonPlateSolveSetFile_Click;
            // 
            // label41
            // 
            label41.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label41.ForeColor = System.Drawing.Color.FromArgb(128, 128, 255);
            label41.Location = new System.Drawing.Point(13, 7);
            label41.Name = "label41";
            label41.Size = new System.Drawing.Size(107, 18);
            label41.TabIndex = 330;
            label41.Text = "PlateSolve";
            // 
            // ucConfig_Location1
            // 
            ucConfig_Location1.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            ucConfig_Location1.Location = new System.Drawing.Point(103, 0);
            ucConfig_Location1.Name = "ucConfig_Location1";
            ucConfig_Location1.Size = new System.Drawing.Size(470, 192);
            ucConfig_Location1.TabIndex = 343;
            // 
            // tabPageTemperature
            // 
            tabPageTemperature.BackColor = System.Drawing.Color.FromArgb(0, 0, 64);
            tabPageTemperature.Controls.Add(panel14);
            tabPageTemperature.Controls.Add(label26);
            tabPageTemperature.Controls.Add(panel3);
            tabPageTemperature.Location = new System.Drawing.Point(4, 22);
            tabPageTemperature.Name = "tabPageTemperature";
            tabPageTemperature.Padding = new System.Windows.Forms.Padding(3);
            tabPageTemperature.Size = new System.Drawing.Size(497, 587);
            tabPageTemperature.TabIndex = 15;
            tabPageTemperature.Text = "Temperature";
            // 
            // panel14
            // 
            panel14.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panel14.Controls.Add(radioButtonAscomTemperatureAmbient);
            panel14.Controls.Add(radioButtonAscomTemperaturePrimary);
            panel14.Controls.Add(label5);
            panel14.Controls.Add(label4);
            panel14.ForeColor = System.Drawing.Color.White;
            panel14.Location = new System.Drawing.Point(12, 274);
            panel14.Name = "panel14";
            panel14.Size = new System.Drawing.Size(470, 73);
            panel14.TabIndex = 342;
            // 
            // radioButtonAscomTemperatureAmbient
            // 
            radioButtonAscomTemperatureAmbient.AutoSize = true;
            radioButtonAscomTemperatureAmbient.Location = new System.Drawing.Point(287, 39);
            radioButtonAscomTemperatureAmbient.Name = "radioButtonAscomTemperatureAmbient";
            radioButtonAscomTemperatureAmbient.Size = new System.Drawing.Size(63, 17);
            radioButtonAscomTemperatureAmbient.TabIndex = 331;
            radioButtonAscomTemperatureAmbient.Text = "Ambient";
            radioButtonAscomTemperatureAmbient.UseVisualStyleBackColor = true;
            // 
            // radioButtonAscomTemperaturePrimary
            // 
            radioButtonAscomTemperaturePrimary.AutoSize = true;
            radioButtonAscomTemperaturePrimary.Checked = true;
            radioButtonAscomTemperaturePrimary.Location = new System.Drawing.Point(189, 40);
            radioButtonAscomTemperaturePrimary.Name = "radioButtonAscomTemperaturePrimary";
            radioButtonAscomTemperaturePrimary.Size = new System.Drawing.Size(88, 17);
            radioButtonAscomTemperaturePrimary.TabIndex = 331;
            radioButtonAscomTemperaturePrimary.TabStop = true;
            radioButtonAscomTemperaturePrimary.Text = "Primary Mirror";
            radioButtonAscomTemperaturePrimary.UseVisualStyleBackColor = true;
            // 
            // label5
            // 
            label5.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label5.ForeColor = System.Drawing.Color.FromArgb(128, 128, 255);
            label5.Location = new System.Drawing.Point(16, 9);
            label5.Name = "label5";
            label5.Size = new System.Drawing.Size(225, 18);
            label5.TabIndex = 330;
            label5.Text = "ASCOM Focus Driver";
            // 
            // label4
            // 
            label4.AutoSize = true;
            label4.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label4.ForeColor = System.Drawing.Color.White;
            label4.Location = new System.Drawing.Point(17, 40);
            label4.Name = "label4";
            label4.Size = new System.Drawing.Size(164, 16);
            label4.TabIndex = 329;
            label4.Text = "Reported temperature:";
            // 
            // label26
            // 
            label26.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label26.ForeColor = System.Drawing.Color.White;
            label26.Location = new System.Drawing.Point(19, 13);
            label26.Name = "label26";
            label26.Size = new System.Drawing.Size(286, 18);
            label26.TabIndex = 341;
            label26.Text = "Temperature Sensor Configuration";
            // 
            // panel3
            // 
            panel3.BackColor = System.Drawing.Color.FromArgb(32, 32, 32);
            panel3.Controls.Add(comboBoxMultipleAmbientHandling);
            panel3.Controls.Add(label31);
            panel3.Controls.Add(label30);
            panel3.Controls.Add(label29);
            panel3.Controls.Add(label28);
            panel3.Controls.Add(label27);
            panel3.Controls.Add(textBoxTempOffset_PrimBackplate);
            panel3.Controls.Add(label70);
            panel3.Controls.Add(label71);
            panel3.Controls.Add(label72);
            panel3.Controls.Add(label73);
            panel3.Controls.Add(textBoxTempOffset_SecMirror);
            panel3.Controls.Add(textBoxTempOffset_Ambient);
            panel3.Controls.Add(textBoxTempOffset_PrimMirror);
            panel3.Controls.Add(label6);
            panel3.Controls.Add(label43);
            panel3.Controls.Add(label51);
            panel3.Controls.Add(textBoxDeltaTSensorAvgTime);
            panel3.Location = new System.Drawing.Point(12, 44);
            panel3.Name = "panel3";
            panel3.Size = new System.Drawing.Size(470, 224);
            panel3.TabIndex = 337;
            // 
            // comboBoxMultipleAmbientHandling
            // 
            comboBoxMultipleAmbientHandling.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            comboBoxMultipleAmbientHandling.FormattingEnabled = true;
            comboBoxMultipleAmbientHandling.Items.AddRange(new object[] { "Show one (prefer Delta-T)", "Show one (prefer EFA)", "Show both EFA and Delta-T" });
            comboBoxMultipleAmbientHandling.Location = new System.Drawing.Point(275, 192);
            comboBoxMultipleAmbientHandling.Name = "comboBoxMultipleAmbientHandling";
            comboBoxMultipleAmbientHandling.Size = new System.Drawing.Size(177, 21);
            comboBoxMultipleAmbientHandling.TabIndex = 364;
            // 
            // label31
            // 
            label31.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label31.ForeColor = System.Drawing.Color.White;
            label31.Location = new System.Drawing.Point(124, 154);
            label31.Name = "label31";
            label31.Size = new System.Drawing.Size(147, 21);
            label31.TabIndex = 363;
            label31.Text = "Primary Backplate";
            // 
            // label30
            // 
            label30.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label30.ForeColor = System.Drawing.Color.White;
            label30.Location = new System.Drawing.Point(124, 132);
            label30.Name = "label30";
            label30.Size = new System.Drawing.Size(128, 21);
            label30.TabIndex = 362;
            label30.Text = "Secondary Mirror";
            // 
            // label29
            // 
            label29.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label29.ForeColor = System.Drawing.Color.White;
            label29.Location = new System.Drawing.Point(125, 109);
            label29.Name = "label29";
            label29.Size = new System.Drawing.Size(128, 21);
            label29.TabIndex = 361;
            label29.Text = "Primary Mirror";
            // 
            // label28
            // 
            label28.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label28.ForeColor = System.Drawing.Color.White;
            label28.Location = new System.Drawing.Point(125, 86);
            label28.Name = "label28";
            label28.Size = new System.Drawing.Size(128, 21);
            label28.TabIndex = 360;
            label28.Text = "Ambient";
            // 
            // label27
            // 
            label27.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label27.ForeColor = System.Drawing.Color.White;
            label27.Location = new System.Drawing.Point(330, 155);
            label27.Name = "label27";
            label27.Size = new System.Drawing.Size(20, 18);
            label27.TabIndex = 359;
            label27.Text = "C";
            // 
            // textBoxTempOffset_PrimBackplate
            // 
            textBoxTempOffset_PrimBackplate.BackColor = System.Drawing.Color.Black;
            textBoxTempOffset_PrimBackplate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxTempOffset_PrimBackplate.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxTempOffset_PrimBackplate.ForeColor = System.Drawing.Color.White;
            textBoxTempOffset_PrimBackplate.Location = new System.Drawing.Point(275, 155);
            textBoxTempOffset_PrimBackplate.Name = "textBoxTempOffset_PrimBackplate";
            textBoxTempOffset_PrimBackplate.Size = new System.Drawing.Size(47, 21);
            textBoxTempOffset_PrimBackplate.TabIndex = 358;
            textBoxTempOffset_PrimBackplate.WordWrap = false;
            // 
            // label70
            // 
            label70.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label70.ForeColor = System.Drawing.Color.White;
            label70.Location = new System.Drawing.Point(330, 132);
            label70.Name = "label70";
            label70.Size = new System.Drawing.Size(20, 18);
            label70.TabIndex = 355;
            label70.Text = "C";
            // 
            // label71
            // 
            label71.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label71.ForeColor = System.Drawing.Color.White;
            label71.Location = new System.Drawing.Point(330, 109);
            label71.Name = "label71";
            label71.Size = new System.Drawing.Size(23, 18);
            label71.TabIndex = 356;
            label71.Text = "C";
            // 
            // label72
            // 
            label72.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label72.ForeColor = System.Drawing.Color.White;
            label72.Location = new System.Drawing.Point(330, 87);
            label72.Name = "label72";
            label72.Size = new System.Drawing.Size(26, 18);
            label72.TabIndex = 357;
            label72.Text = "C";
            // 
            // label73
            // 
            label73.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label73.ForeColor = System.Drawing.Color.White;
            label73.Location = new System.Drawing.Point(250, 66);
            label73.Name = "label73";
            label73.Size = new System.Drawing.Size(116, 18);
            label73.TabIndex = 352;
            label73.Text = "Optional Offset";
            // 
            // textBoxTempOffset_SecMirror
            // 
            textBoxTempOffset_SecMirror.BackColor = System.Drawing.Color.Black;
            textBoxTempOffset_SecMirror.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxTempOffset_SecMirror.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxTempOffset_SecMirror.ForeColor = System.Drawing.Color.White;
            textBoxTempOffset_SecMirror.Location = new System.Drawing.Point(275, 132);
            textBoxTempOffset_SecMirror.Name = "textBoxTempOffset_SecMirror";
            textBoxTempOffset_SecMirror.Size = new System.Drawing.Size(47, 21);
            textBoxTempOffset_SecMirror.TabIndex = 353;
            textBoxTempOffset_SecMirror.WordWrap = false;
            // 
            // textBoxTempOffset_Ambient
            // 
            textBoxTempOffset_Ambient.BackColor = System.Drawing.Color.Black;
            textBoxTempOffset_Ambient.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxTempOffset_Ambient.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxTempOffset_Ambient.ForeColor = System.Drawing.Color.White;
            textBoxTempOffset_Ambient.Location = new System.Drawing.Point(275, 87);
            textBoxTempOffset_Ambient.Name = "textBoxTempOffset_Ambient";
            textBoxTempOffset_Ambient.Size = new System.Drawing.Size(47, 21);
            textBoxTempOffset_Ambient.TabIndex = 354;
            textBoxTempOffset_Ambient.WordWrap = false;
            // 
            // textBoxTempOffset_PrimMirror
            // 
            textBoxTempOffset_PrimMirror.BackColor = System.Drawing.Color.Black;
            textBoxTempOffset_PrimMirror.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxTempOffset_PrimMirror.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxTempOffset_PrimMirror.ForeColor = System.Drawing.Color.White;
            textBoxTempOffset_PrimMirror.Location = new System.Drawing.Point(275, 109);
            textBoxTempOffset_PrimMirror.Name = "textBoxTempOffset_PrimMirror";
            textBoxTempOffset_PrimMirror.Size = new System.Drawing.Size(47, 21);
            textBoxTempOffset_PrimMirror.TabIndex = 351;
            textBoxTempOffset_PrimMirror.WordWrap = false;
            // 
            // label6
            // 
            label6.AutoSize = true;
            label6.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label6.ForeColor = System.Drawing.Color.White;
            label6.Location = new System.Drawing.Point(67, 185);
            label6.Name = "label6";
            label6.Size = new System.Drawing.Size(202, 32);
            label6.TabIndex = 339;
            label6.Text = "If multiple ambient readings \r\nare available:";
            // 
            // label43
            // 
            label43.AutoSize = true;
            label43.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label43.ForeColor = System.Drawing.Color.White;
            label43.Location = new System.Drawing.Point(36, 25);
            label43.Name = "label43";
            label43.Size = new System.Drawing.Size(233, 16);
            label43.TabIndex = 339;
            label43.Text = "Averaging Time Range   1 -120 s";
            // 
            // label51
            // 
            label51.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            label51.ForeColor = System.Drawing.Color.White;
            label51.Location = new System.Drawing.Point(346, 23);
            label51.Name = "label51";
            label51.Size = new System.Drawing.Size(26, 18);
            label51.TabIndex = 336;
            label51.Text = "s";
            // 
            // textBoxDeltaTSensorAvgTime
            // 
            textBoxDeltaTSensorAvgTime.BackColor = System.Drawing.Color.Black;
            textBoxDeltaTSensorAvgTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            textBoxDeltaTSensorAvgTime.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            textBoxDeltaTSensorAvgTime.ForeColor = System.Drawing.Color.White;
            textBoxDeltaTSensorAvgTime.Location = new System.Drawing.Point(275, 23);
            textBoxDeltaTSensorAvgTime.Name = "textBoxDeltaTSensorAvgTime";
            textBoxDeltaTSensorAvgTime.Size = new System.Drawing.Size(63, 21);
            textBoxDeltaTSensorAvgTime.TabIndex = 333;
            textBoxDeltaTSensorAvgTime.WordWrap = false;
            // 
            // timerRefresh
            // 
            timerRefresh.Enabled = true;
            timerRefresh.Tick += TimerRefresh_Tick;
            // 
            // checkBoxLogHeatersFans
            // 
            checkBoxLogHeatersFans.AutoSize = true;
            checkBoxLogHeatersFans.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            checkBoxLogHeatersFans.ForeColor = System.Drawing.Color.White;
            checkBoxLogHeatersFans.Location = new System.Drawing.Point(49, 176);
            checkBoxLogHeatersFans.Name = "checkBoxLogHeatersFans";
            checkBoxLogHeatersFans.RightToLeft = System.Windows.Forms.RightToLeft.No;
            checkBoxLogHeatersFans.Size = new System.Drawing.Size(306, 20);
            checkBoxLogHeatersFans.TabIndex = 232;
            checkBoxLogHeatersFans.Text = "Include heater and fan status in temperature log";
            checkBoxLogHeatersFans.UseVisualStyleBackColor = true;
            // 
            // FormConfig
            // 
            AcceptButton = buttonSave;
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            BackColor = System.Drawing.Color.Silver;
            CancelButton = buttonCancel;
            ClientSize = new System.Drawing.Size(505, 657);
            Controls.Add(tabControl);
            Controls.Add(panel1);
            Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            Name = "FormConfig";
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = "Configuration";
            Load += FormConfig_Load;
            panelConnectEFA.ResumeLayout(false);
            panelConnectEFA.PerformLayout();
            panelFocuserEFA.ResumeLayout(false);
            panel1.ResumeLayout(false);
            tabPageLog.ResumeLayout(false);
            panel9.ResumeLayout(false);
            panel9.PerformLayout();
            tabPageHeater.ResumeLayout(false);
            tabPageHeater.PerformLayout();
            panelDeltaT.ResumeLayout(false);
            panel2.ResumeLayout(false);
            panel2.PerformLayout();
            panel4.ResumeLayout(false);
            panel4.PerformLayout();
            panel15.ResumeLayout(false);
            panel15.PerformLayout();
            panel5.ResumeLayout(false);
            panel5.PerformLayout();
            tabPageEFA.ResumeLayout(false);
            tabPageEFA.PerformLayout();
            panelEfa.ResumeLayout(false);
            panel6.ResumeLayout(false);
            tabControl.ResumeLayout(false);
            tabPageSitech.ResumeLayout(false);
            tabPageSitech.PerformLayout();
            panelSitech.ResumeLayout(false);
            panel16.ResumeLayout(false);
            panel16.PerformLayout();
            tabPageAutoFocus.ResumeLayout(false);
            panelAutoFocus.ResumeLayout(false);
            panel17.ResumeLayout(false);
            panel17.PerformLayout();
            panel11.ResumeLayout(false);
            panel11.PerformLayout();
            panel10.ResumeLayout(false);
            panel10.PerformLayout();
            panel8.ResumeLayout(false);
            panel8.PerformLayout();
            panel7.ResumeLayout(false);
            panel7.PerformLayout();
            tabPageTelescope.ResumeLayout(false);
            panel12.ResumeLayout(false);
            panel12.PerformLayout();
            groupBoxDerotationMount.ResumeLayout(false);
            groupBoxDerotationMount.PerformLayout();
            groupBoxDerotationSlew.ResumeLayout(false);
            groupBoxDerotationSlew.PerformLayout();
            panelMaintainPAOptions.ResumeLayout(false);
            panelMaintainPAOptions.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(numericTargetPosAngleDegs)).EndInit();
            panel13.ResumeLayout(false);
            tabPageTemperature.ResumeLayout(false);
            panel14.ResumeLayout(false);
            panel14.PerformLayout();
            panel3.ResumeLayout(false);
            panel3.PerformLayout();
            ResumeLayout(false);
        }
    }
}
