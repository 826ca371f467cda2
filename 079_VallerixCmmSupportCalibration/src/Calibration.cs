using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using Vallerix.Cmm.Support.Services;
using Vallerix.Cmm.Driver.Devices;
using Vallerix.Cmm.Server.Devices.Interface;
using Dalnerel.Tangram;

namespace Vallerix.Cmm.Support.Calibration
{
    public class Calibration : ServiceUI
    {
        private const string helpFile = "Vallerix.Cmm.Support.Help.chm";
        /// <summary>
        /// Both static fields are filled from the executing assembly's name and version when the
        /// type is initialized.
        /// </summary>
        public static string source = Assembly.GetExecutingAssembly().GetName().Name;
        public static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        public static int baseId = 80000;

        /// <summary>
        /// Maps the display text of each module type to its CMM_PROBE_TYPE value.
        /// InitializeComponent binds it to cmbModuleType with Key as the display member and Value
        /// as the value member, so SelectedValue yields the enum. Field initializers run before the
        /// constructor body, so the dictionary exists when InitializeComponent binds it.
        /// </summary>
        public Dictionary<string, Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE> ProbeTypeDictionary =
                    new Dictionary<string, CMM_PROBE_TYPE>(){
                    { "Eagle.touch / TP20 / TP200", Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE.PROBE_TYPE_EAGLE_TOUCH},
                    { "Eagle.scan", Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE.PROBE_TYPE_EAGLE_SCAN},
                    { "SP25_SH25_1", Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE.PROBE_TYPE_SP25_SH25_1},
                    { "SP25_SH25_2", Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE.PROBE_TYPE_SP25_SH25_2},
                    { "SP25_SH25_3", Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE.PROBE_TYPE_SP25_SH25_3},
                    { "SP25_SH25_4", Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE.PROBE_TYPE_SP25_SH25_4},
                    { "SP600", Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE.PROBE_TYPE_SP600},
                    { "SP80", Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE.PROBE_TYPE_SP80}};

        #region Private Members

        /// <summary>
        /// Set by InitializeCalibrationServer and cleared by TerminateCalibrationServer. It keeps
        /// the server handlers from being added twice, and Calibrate refuses to start while it is
        /// false.
        /// </summary>
        private bool _IsOnline = false;
        /// <summary>
        /// Read from the controller property each time communication opens. It decides whether
        /// btnAlign is shown and whether a mismatch between requested and reported head angles
        /// blocks Calibrate and Qualify.
        /// </summary>
        private bool _IsProbeHeadConfigured = false;
        /// <summary>
        /// Set only by a successful o_Calibrated and cleared by Reset. Qualify refuses to run
        /// without it, and txtPh_ValueChanged uses it to switch between sphere center and tool
        /// offset mode.
        /// </summary>
        private bool _IsSphereCenterDetermined = false;
        /// <summary>
        /// Set by btnValidate_Click just before ValidateCalib. While it is set, o_Qualified does
        /// not ask to write polynomial coefficients; it is cleared at the end of each qualify
        /// result, on abort, on a failed start and by Reset.
        /// </summary>
        private bool _IsValidationActive = false;
        /// <summary>
        /// Set when a head angle changes after the sphere center is known. Calibrate then sends
        /// OffsetOnly with the center from the output boxes, and o_Calibrated copies the measured
        /// tool offset back into the offset inputs.
        /// </summary>
        private bool _IsComputeOffset = false;
        /// <summary>
        /// Built by Calibrate, given the measured sphere center by o_Calibrated, and reused by
        /// Qualify and ValidateCalib, which only change OffsetOnly and the center.
        /// </summary>
        private Vallerix.Cmm.Server.Devices.Interface.tCalibrationConfig _calib = default(Vallerix.Cmm.Server.Devices.Interface.tCalibrationConfig);
        /// <summary>
        /// Built by Calibrate, has its directions and matrix refreshed by Qualify and
        /// ValidateCalib, and may receive home offset and matrices from o_Qualified before
        /// i_SetTool sends it again.
        /// </summary>
        private Vallerix.Cmm.Server.Devices.Interface.tTool _tool = default(Vallerix.Cmm.Server.Devices.Interface.tTool);
        /// <summary>
        /// The requested head angles that PHAngles_Validate rebuilds from txtPhA and txtPhB.
        /// Calibrate and Qualify shift B by 90 degrees just around i_TransformMatrix and shift it
        /// back afterwards.
        /// </summary>
        private Vallerix.Cmm.Server.Devices.Interface.tAlignment _alignment = default(Vallerix.Cmm.Server.Devices.Interface.tAlignment);
        /// <summary>
        /// Last alignment reported through o_ActualAlignment; PHAngles_Validate compares the
        /// requested angles against it. It stays all zero until the first report.
        /// </summary>
        private Vallerix.Cmm.Server.Devices.Interface.tAlignment _CurrentAlignment = default(Vallerix.Cmm.Server.Devices.Interface.tAlignment);
        /// <summary>
        /// Probe mount directions; only Calibrate rebuilds them from the inputs, while Qualify and
        /// ValidateCalib reuse what Calibrate stored.
        /// </summary>
        private Vallerix.Cmm.Server.Devices.Interface.tProbeMount _mount = default(Vallerix.Cmm.Server.Devices.Interface.tProbeMount);
        /// <summary>
        /// Starts unhomed and is replaced by each o_HomeStatus report. Only CHS_HOMED_BY_SENSOR
        /// lets the calibrate, qualify and validate buttons proceed.
        /// </summary>
        private Vallerix.Cmm.Server.Devices.Interface.CMM_HOME_STATUS _IsHomed = Vallerix.Cmm.Server.Devices.Interface.CMM_HOME_STATUS.CHS_UNHOMED;
        #endregion

        #region Controls

        internal GroupBox GroupBox1;
        internal Forms.NumericUpDown txtVelScan;
        internal Label Label21;
        internal Label Label20;
        internal Forms.NumericUpDown txtVelMeas;
        internal Forms.NumericUpDown txtVelPos;
        internal Label Label17;
        internal ComboBox cmbStrategy;
        internal Label Label16;
        internal Forms.NumericUpDown txtAvoidance;
        internal Label Label11;
        internal Forms.NumericUpDown txtSphereStemDirK;
        internal Forms.NumericUpDown txtSphereStemDirJ;
        internal Forms.NumericUpDown txtSphereStemDirI;
        internal Label Label10;
        internal Forms.NumericUpDown txtBounding;
        internal Label Label9;
        internal Forms.NumericUpDown txtSphereDiameter;
        internal Label Label8;
        internal Forms.NumericUpDown txtToolOffsetK;
        internal Forms.NumericUpDown txtToolOffsetJ;
        internal Forms.NumericUpDown txtToolOffsetI;
        internal Label Label6;
        internal Forms.NumericUpDown txtToolTipDirK;
        internal Forms.NumericUpDown txtToolTipDirJ;
        internal Forms.NumericUpDown txtToolTipDirI;
        internal Label Label5;
        internal ComboBox cmbModuleType;
        internal Label Label4;
        internal Forms.NumericUpDown txtPhB;
        internal Forms.NumericUpDown txtPhA;
        internal Label Label3;
        internal Forms.NumericUpDown txtProbeMountSecondaryK;
        internal Forms.NumericUpDown txtProbeMountSecondaryJ;
        internal Forms.NumericUpDown txtProbeMountSecondaryI;
        internal Label Label2;
        internal Forms.NumericUpDown txtProbeMountPrimaryK;
        internal Forms.NumericUpDown txtProbeMountPrimaryJ;
        internal Forms.NumericUpDown txtProbeMountPrimaryI;
        internal Label Label1;
        internal GroupBox GroupBox2;
        internal TextBox txtPolynomialCoeff2;
        internal TextBox txtPolynomialCoeff1;
        internal TextBox txtPolynomialCoeff0;
        internal Label Label15;
        internal TextBox txtError;
        internal Label Label14;
        internal TextBox txtSigma;
        internal Label Label13;
        internal TextBox txtSphereCenterK;
        internal TextBox txtSphereCenterJ;
        internal TextBox txtSphereCenterI;
        internal Label Label12;
        internal TextBox txtToolTipRadius;
        internal Label Label7;
        internal PictureBox PictureBox1;
        internal Label Label18;
        internal Label Label19;
        internal PictureBox PictureBox2;
        internal Button btnCalibrate;
        internal Button btnQualify;
        internal Button btnValidate;
        internal Button btnHelp;
        /// <summary>
        /// Path of the help file opened by btnHelp_Click, built from the application's base
        /// directory.
        /// </summary>
        private string helpFilePath = AppDomain.CurrentDomain.BaseDirectory + "\\Help\\Vallerix.Cmm.Support.Help.chm";
        private Button btnAlign;
        private ProgressBar progressBarCalib;
        private Button btnHomeProbe;
        internal Button btnAbort;

        #endregion 

        #region Windows Form Designer generated code

        /// <summary>
        /// Designer code that builds the Input and Output groups, the pictures and the action
        /// buttons, and wires their events. Each decimal array holds low, middle and high value
        /// words, then a flags word whose bit 31 is the sign and whose bits 16 to 23 are the scale,
        /// so {1,0,0,-2147483648} is -1 and an increment of {75,0,0,65536} is 7.5. Direction boxes
        /// span -1 to 1 in steps of 1, the head angles span -360 to 360 in steps of 7.5, and the
        /// remaining inputs span -10000 to 10000. Defaults include a tool tip direction of
        /// (0,0,-1), a primary mount direction of (0,0,-1), a secondary mount direction of
        /// (0,-1,0), a stem direction of (0,0,1) and an avoidance zone of 35.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Calibration));
            this.GroupBox1 = new System.Windows.Forms.GroupBox();
            this.btnAlign = new System.Windows.Forms.Button();
            this.txtVelScan = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.Label21 = new System.Windows.Forms.Label();
            this.Label20 = new System.Windows.Forms.Label();
            this.txtVelMeas = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.txtVelPos = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.Label17 = new System.Windows.Forms.Label();
            this.cmbStrategy = new System.Windows.Forms.ComboBox();
            this.Label16 = new System.Windows.Forms.Label();
            this.txtAvoidance = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.Label11 = new System.Windows.Forms.Label();
            this.txtSphereStemDirK = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.txtSphereStemDirJ = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.txtSphereStemDirI = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.Label10 = new System.Windows.Forms.Label();
            this.txtBounding = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.Label9 = new System.Windows.Forms.Label();
            this.txtSphereDiameter = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.Label8 = new System.Windows.Forms.Label();
            this.txtToolOffsetK = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.txtToolOffsetJ = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.txtToolOffsetI = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.Label6 = new System.Windows.Forms.Label();
            this.txtToolTipDirK = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.txtToolTipDirJ = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.txtToolTipDirI = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.Label5 = new System.Windows.Forms.Label();
            this.cmbModuleType = new System.Windows.Forms.ComboBox();
            this.Label4 = new System.Windows.Forms.Label();
            this.txtPhB = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.txtPhA = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.Label3 = new System.Windows.Forms.Label();
            this.txtProbeMountSecondaryK = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.txtProbeMountSecondaryJ = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.txtProbeMountSecondaryI = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.Label2 = new System.Windows.Forms.Label();
            this.txtProbeMountPrimaryK = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.txtProbeMountPrimaryJ = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.txtProbeMountPrimaryI = new Vallerix.Cmm.Support.Forms.NumericUpDown();
            this.Label1 = new System.Windows.Forms.Label();
            this.GroupBox2 = new System.Windows.Forms.GroupBox();
            this.txtPolynomialCoeff2 = new System.Windows.Forms.TextBox();
            this.txtPolynomialCoeff1 = new System.Windows.Forms.TextBox();
            this.txtPolynomialCoeff0 = new System.Windows.Forms.TextBox();
            this.Label15 = new System.Windows.Forms.Label();
            this.txtError = new System.Windows.Forms.TextBox();
            this.Label14 = new System.Windows.Forms.Label();
            this.txtSigma = new System.Windows.Forms.TextBox();
            this.Label13 = new System.Windows.Forms.Label();
            this.txtSphereCenterK = new System.Windows.Forms.TextBox();
            this.txtSphereCenterJ = new System.Windows.Forms.TextBox();
            this.txtSphereCenterI = new System.Windows.Forms.TextBox();
            this.Label12 = new System.Windows.Forms.Label();
            this.txtToolTipRadius = new System.Windows.Forms.TextBox();
            this.Label7 = new System.Windows.Forms.Label();
            this.Label18 = new System.Windows.Forms.Label();
            this.Label19 = new System.Windows.Forms.Label();
            this.btnCalibrate = new System.Windows.Forms.Button();
            this.btnQualify = new System.Windows.Forms.Button();
            this.btnValidate = new System.Windows.Forms.Button();
            this.btnAbort = new System.Windows.Forms.Button();
            this.PictureBox2 = new System.Windows.Forms.PictureBox();
            this.PictureBox1 = new System.Windows.Forms.PictureBox();
            this.progressBarCalib = new System.Windows.Forms.ProgressBar();
            this.btnHomeProbe = new System.Windows.Forms.Button();
            this.btnHelp = new System.Windows.Forms.Button();
            this.GroupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtVelScan)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtVelMeas)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtVelPos)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtAvoidance)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtSphereStemDirK)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtSphereStemDirJ)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtSphereStemDirI)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtBounding)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtSphereDiameter)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtToolOffsetK)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtToolOffsetJ)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtToolOffsetI)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtToolTipDirK)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtToolTipDirJ)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtToolTipDirI)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtPhB)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtPhA)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtProbeMountSecondaryK)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtProbeMountSecondaryJ)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtProbeMountSecondaryI)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtProbeMountPrimaryK)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtProbeMountPrimaryJ)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtProbeMountPrimaryI)).BeginInit();
            this.GroupBox2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // GroupBox1
            // 
            this.GroupBox1.Controls.Add(this.btnHomeProbe);
            this.GroupBox1.Controls.Add(this.btnAlign);
            this.GroupBox1.Controls.Add(this.txtVelScan);
            this.GroupBox1.Controls.Add(this.Label21);
            this.GroupBox1.Controls.Add(this.Label20);
            this.GroupBox1.Controls.Add(this.txtVelMeas);
            this.GroupBox1.Controls.Add(this.txtVelPos);
            this.GroupBox1.Controls.Add(this.Label17);
            this.GroupBox1.Controls.Add(this.cmbStrategy);
            this.GroupBox1.Controls.Add(this.Label16);
            this.GroupBox1.Controls.Add(this.txtAvoidance);
            this.GroupBox1.Controls.Add(this.Label11);
            this.GroupBox1.Controls.Add(this.txtSphereStemDirK);
            this.GroupBox1.Controls.Add(this.txtSphereStemDirJ);
            this.GroupBox1.Controls.Add(this.txtSphereStemDirI);
            this.GroupBox1.Controls.Add(this.Label10);
            this.GroupBox1.Controls.Add(this.txtBounding);
            this.GroupBox1.Controls.Add(this.Label9);
            this.GroupBox1.Controls.Add(this.txtSphereDiameter);
            this.GroupBox1.Controls.Add(this.Label8);
            this.GroupBox1.Controls.Add(this.txtToolOffsetK);
            this.GroupBox1.Controls.Add(this.txtToolOffsetJ);
            this.GroupBox1.Controls.Add(this.txtToolOffsetI);
            this.GroupBox1.Controls.Add(this.Label6);
            this.GroupBox1.Controls.Add(this.txtToolTipDirK);
            this.GroupBox1.Controls.Add(this.txtToolTipDirJ);
            this.GroupBox1.Controls.Add(this.txtToolTipDirI);
            this.GroupBox1.Controls.Add(this.Label5);
            this.GroupBox1.Controls.Add(this.cmbModuleType);
            this.GroupBox1.Controls.Add(this.Label4);
            this.GroupBox1.Controls.Add(this.txtPhB);
            this.GroupBox1.Controls.Add(this.txtPhA);
            this.GroupBox1.Controls.Add(this.Label3);
            this.GroupBox1.Controls.Add(this.txtProbeMountSecondaryK);
            this.GroupBox1.Controls.Add(this.txtProbeMountSecondaryJ);
            this.GroupBox1.Controls.Add(this.txtProbeMountSecondaryI);
            this.GroupBox1.Controls.Add(this.Label2);
            this.GroupBox1.Controls.Add(this.txtProbeMountPrimaryK);
            this.GroupBox1.Controls.Add(this.txtProbeMountPrimaryJ);
            this.GroupBox1.Controls.Add(this.txtProbeMountPrimaryI);
            this.GroupBox1.Controls.Add(this.Label1);
            this.GroupBox1.Location = new System.Drawing.Point(12, 12);
            this.GroupBox1.Name = "GroupBox1";
            this.GroupBox1.Size = new System.Drawing.Size(515, 408);
            this.GroupBox1.TabIndex = 58;
            this.GroupBox1.TabStop = false;
            this.GroupBox1.Text = "Input";
            // 
            // btnAlign
            // 
            this.btnAlign.Location = new System.Drawing.Point(410, 69);
            this.btnAlign.Name = "btnAlign";
            this.btnAlign.Size = new System.Drawing.Size(96, 20);
            this.btnAlign.TabIndex = 60;
            this.btnAlign.Text = "Rotate";
            this.btnAlign.UseVisualStyleBackColor = true;
            this.btnAlign.Click += new System.EventHandler(this.btnAlign_Click);
            // 
            // txtVelScan
            // 
            this.txtVelScan.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtVelScan.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtVelScan.Location = new System.Drawing.Point(206, 381);
            this.txtVelScan.Maximum = new decimal(new int[] { 10000, 0, 0, 0 });
            this.txtVelScan.Minimum = new decimal(new int[] { 10000, 0, 0, -2147483648 });
            this.txtVelScan.Name = "txtVelScan";
            this.txtVelScan.Size = new System.Drawing.Size(96, 20);
            this.txtVelScan.TabIndex = 59;
            this.txtVelScan.Value = new decimal(new int[] { 0, 0, 0, 0 });
            // 
            // Label21
            // 
            this.Label21.AutoSize = true;
            this.Label21.Location = new System.Drawing.Point(2, 383);
            this.Label21.Name = "Label21";
            this.Label21.Size = new System.Drawing.Size(110, 13);
            this.Label21.TabIndex = 58;
            this.Label21.Text = "Scan Velocity [mm/s]:";
            // 
            // Label20
            // 
            this.Label20.AutoSize = true;
            this.Label20.Location = new System.Drawing.Point(2, 358);
            this.Label20.Name = "Label20";
            this.Label20.Size = new System.Drawing.Size(134, 13);
            this.Label20.TabIndex = 57;
            this.Label20.Text = "Measuring Velocity [mm/s]:";
            // 
            // txtVelMeas
            // 
            this.txtVelMeas.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtVelMeas.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtVelMeas.Location = new System.Drawing.Point(206, 356);
            this.txtVelMeas.Maximum = new decimal(new int[] { 10000, 0, 0, 0 });
            this.txtVelMeas.Minimum = new decimal(new int[] { 10000, 0, 0, -2147483648 });
            this.txtVelMeas.Name = "txtVelMeas";
            this.txtVelMeas.Size = new System.Drawing.Size(96, 20);
            this.txtVelMeas.TabIndex = 56;
            this.txtVelMeas.Value = new decimal(new int[] { 0, 0, 0, 0 });
            // 
            // txtVelPos
            // 
            this.txtVelPos.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtVelPos.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtVelPos.Location = new System.Drawing.Point(206, 331);
            this.txtVelPos.Maximum = new decimal(new int[] { 10000, 0, 0, 0 });
            this.txtVelPos.Minimum = new decimal(new int[] { 10000, 0, 0, -2147483648 });
            this.txtVelPos.Name = "txtVelPos";
            this.txtVelPos.Size = new System.Drawing.Size(96, 20);
            this.txtVelPos.TabIndex = 55;
            this.txtVelPos.Value = new decimal(new int[] { 0, 0, 0, 0 });
            // 
            // Label17
            // 
            this.Label17.AutoSize = true;
            this.Label17.Location = new System.Drawing.Point(2, 334);
            this.Label17.Name = "Label17";
            this.Label17.Size = new System.Drawing.Size(136, 13);
            this.Label17.TabIndex = 54;
            this.Label17.Text = "Positioning Velocity [mm/s]:";
            // 
            // cmbStrategy
            // 
            this.cmbStrategy.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmbStrategy.FormattingEnabled = true;
            this.cmbStrategy.Items.AddRange(new object[] {
            "5 points",
            "9 points"});
            this.cmbStrategy.Location = new System.Drawing.Point(206, 300);
            this.cmbStrategy.Name = "cmbStrategy";
            this.cmbStrategy.Size = new System.Drawing.Size(198, 21);
            this.cmbStrategy.TabIndex = 53;
            this.cmbStrategy.Text = "5 points";
            // 
            // Label16
            // 
            this.Label16.AutoSize = true;
            this.Label16.Location = new System.Drawing.Point(2, 303);
            this.Label16.Name = "Label16";
            this.Label16.Size = new System.Drawing.Size(89, 13);
            this.Label16.TabIndex = 52;
            this.Label16.Text = "Measure method:";
            // 
            // txtAvoidance
            // 
            this.txtAvoidance.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtAvoidance.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtAvoidance.Location = new System.Drawing.Point(206, 267);
            this.txtAvoidance.Maximum = new decimal(new int[] { 10000, 0, 0, 0 });
            this.txtAvoidance.Minimum = new decimal(new int[] { 10000, 0, 0, -2147483648 });
            this.txtAvoidance.Name = "txtAvoidance";
            this.txtAvoidance.Size = new System.Drawing.Size(198, 20);
            this.txtAvoidance.TabIndex = 32;
            this.txtAvoidance.Value = new decimal(new int[] { 35, 0, 0, 0 });
            // 
            // Label11
            // 
            this.Label11.AutoSize = true;
            this.Label11.Location = new System.Drawing.Point(2, 270);
            this.Label11.Name = "Label11";
            this.Label11.Size = new System.Drawing.Size(126, 13);
            this.Label11.TabIndex = 31;
            this.Label11.Text = "Stem avoidance zone [°]:";
            // 
            // txtSphereStemDirK
            // 
            this.txtSphereStemDirK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSphereStemDirK.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtSphereStemDirK.Location = new System.Drawing.Point(410, 241);
            this.txtSphereStemDirK.Maximum = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtSphereStemDirK.Minimum = new decimal(new int[] { 1, 0, 0, -2147483648 });
            this.txtSphereStemDirK.Name = "txtSphereStemDirK";
            this.txtSphereStemDirK.Size = new System.Drawing.Size(96, 20);
            this.txtSphereStemDirK.TabIndex = 30;
            this.txtSphereStemDirK.Value = new decimal(new int[] { 1, 0, 0, 0 });
            // 
            // txtSphereStemDirJ
            // 
            this.txtSphereStemDirJ.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSphereStemDirJ.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtSphereStemDirJ.Location = new System.Drawing.Point(308, 241);
            this.txtSphereStemDirJ.Maximum = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtSphereStemDirJ.Minimum = new decimal(new int[] { 1, 0, 0, -2147483648 });
            this.txtSphereStemDirJ.Name = "txtSphereStemDirJ";
            this.txtSphereStemDirJ.Size = new System.Drawing.Size(96, 20);
            this.txtSphereStemDirJ.TabIndex = 29;
            this.txtSphereStemDirJ.Value = new decimal(new int[] { 0, 0, 0, 0 });
            // 
            // txtSphereStemDirI
            // 
            this.txtSphereStemDirI.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSphereStemDirI.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtSphereStemDirI.Location = new System.Drawing.Point(206, 241);
            this.txtSphereStemDirI.Maximum = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtSphereStemDirI.Minimum = new decimal(new int[] { 1, 0, 0, -2147483648 });
            this.txtSphereStemDirI.Name = "txtSphereStemDirI";
            this.txtSphereStemDirI.Size = new System.Drawing.Size(96, 20);
            this.txtSphereStemDirI.TabIndex = 28;
            this.txtSphereStemDirI.Value = new decimal(new int[] { 0, 0, 0, 0 });
            // 
            // Label10
            // 
            this.Label10.AutoSize = true;
            this.Label10.Location = new System.Drawing.Point(2, 244);
            this.Label10.Name = "Label10";
            this.Label10.Size = new System.Drawing.Size(92, 13);
            this.Label10.TabIndex = 27;
            this.Label10.Text = "Sphere stem i/j/k:";
            // 
            // txtBounding
            // 
            this.txtBounding.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtBounding.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtBounding.Location = new System.Drawing.Point(206, 215);
            this.txtBounding.Maximum = new decimal(new int[] { 10000, 0, 0, 0 });
            this.txtBounding.Minimum = new decimal(new int[] { 10000, 0, 0, -2147483648 });
            this.txtBounding.Name = "txtBounding";
            this.txtBounding.Size = new System.Drawing.Size(198, 20);
            this.txtBounding.TabIndex = 26;
            this.txtBounding.Value = new decimal(new int[] { 0, 0, 0, 0 });
            // 
            // Label9
            // 
            this.Label9.AutoSize = true;
            this.Label9.Location = new System.Drawing.Point(2, 218);
            this.Label9.Name = "Label9";
            this.Label9.Size = new System.Drawing.Size(116, 13);
            this.Label9.TabIndex = 25;
            this.Label9.Text = "Sphere bounding [mm]:";
            // 
            // txtSphereDiameter
            // 
            this.txtSphereDiameter.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSphereDiameter.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtSphereDiameter.Location = new System.Drawing.Point(206, 189);
            this.txtSphereDiameter.Maximum = new decimal(new int[] { 10000, 0, 0, 0 });
            this.txtSphereDiameter.Minimum = new decimal(new int[] { 10000, 0, 0, -2147483648 });
            this.txtSphereDiameter.Name = "txtSphereDiameter";
            this.txtSphereDiameter.Size = new System.Drawing.Size(198, 20);
            this.txtSphereDiameter.TabIndex = 24;
            this.txtSphereDiameter.Value = new decimal(new int[] { 0, 0, 0, 0 });
            // 
            // Label8
            // 
            this.Label8.AutoSize = true;
            this.Label8.Location = new System.Drawing.Point(2, 192);
            this.Label8.Name = "Label8";
            this.Label8.Size = new System.Drawing.Size(112, 13);
            this.Label8.TabIndex = 23;
            this.Label8.Text = "Sphere diameter [mm]:";
            // 
            // txtToolOffsetK
            // 
            this.txtToolOffsetK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtToolOffsetK.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtToolOffsetK.Location = new System.Drawing.Point(410, 156);
            this.txtToolOffsetK.Maximum = new decimal(new int[] { 10000, 0, 0, 0 });
            this.txtToolOffsetK.Minimum = new decimal(new int[] { 10000, 0, 0, -2147483648 });
            this.txtToolOffsetK.Name = "txtToolOffsetK";
            this.txtToolOffsetK.Size = new System.Drawing.Size(96, 20);
            this.txtToolOffsetK.TabIndex = 20;
            this.txtToolOffsetK.Value = new decimal(new int[] { 0, 0, 0, 0 });
            // 
            // txtToolOffsetJ
            // 
            this.txtToolOffsetJ.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtToolOffsetJ.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtToolOffsetJ.Location = new System.Drawing.Point(308, 156);
            this.txtToolOffsetJ.Maximum = new decimal(new int[] { 10000, 0, 0, 0 });
            this.txtToolOffsetJ.Minimum = new decimal(new int[] { 10000, 0, 0, -2147483648 });
            this.txtToolOffsetJ.Name = "txtToolOffsetJ";
            this.txtToolOffsetJ.Size = new System.Drawing.Size(96, 20);
            this.txtToolOffsetJ.TabIndex = 19;
            this.txtToolOffsetJ.Value = new decimal(new int[] { 0, 0, 0, 0 });
            // 
            // txtToolOffsetI
            // 
            this.txtToolOffsetI.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtToolOffsetI.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtToolOffsetI.Location = new System.Drawing.Point(206, 156);
            this.txtToolOffsetI.Maximum = new decimal(new int[] { 10000, 0, 0, 0 });
            this.txtToolOffsetI.Minimum = new decimal(new int[] { 10000, 0, 0, -2147483648 });
            this.txtToolOffsetI.Name = "txtToolOffsetI";
            this.txtToolOffsetI.Size = new System.Drawing.Size(96, 20);
            this.txtToolOffsetI.TabIndex = 18;
            this.txtToolOffsetI.Value = new decimal(new int[] { 0, 0, 0, 0 });
            // 
            // Label6
            // 
            this.Label6.AutoSize = true;
            this.Label6.Location = new System.Drawing.Point(2, 159);
            this.Label6.Name = "Label6";
            this.Label6.Size = new System.Drawing.Size(113, 13);
            this.Label6.TabIndex = 17;
            this.Label6.Text = "Tool offset x/y/z [mm]:";
            // 
            // txtToolTipDirK
            // 
            this.txtToolTipDirK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtToolTipDirK.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtToolTipDirK.Location = new System.Drawing.Point(410, 130);
            this.txtToolTipDirK.Maximum = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtToolTipDirK.Minimum = new decimal(new int[] { 1, 0, 0, -2147483648 });
            this.txtToolTipDirK.Name = "txtToolTipDirK";
            this.txtToolTipDirK.Size = new System.Drawing.Size(96, 20);
            this.txtToolTipDirK.TabIndex = 16;
            this.txtToolTipDirK.Value = new decimal(new int[] { 1, 0, 0, -2147483648 });
            // 
            // txtToolTipDirJ
            // 
            this.txtToolTipDirJ.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtToolTipDirJ.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtToolTipDirJ.Location = new System.Drawing.Point(308, 130);
            this.txtToolTipDirJ.Maximum = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtToolTipDirJ.Minimum = new decimal(new int[] { 1, 0, 0, -2147483648 });
            this.txtToolTipDirJ.Name = "txtToolTipDirJ";
            this.txtToolTipDirJ.Size = new System.Drawing.Size(96, 20);
            this.txtToolTipDirJ.TabIndex = 15;
            this.txtToolTipDirJ.Value = new decimal(new int[] { 0, 0, 0, 0 });
            // 
            // txtToolTipDirI
            // 
            this.txtToolTipDirI.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtToolTipDirI.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtToolTipDirI.Location = new System.Drawing.Point(206, 130);
            this.txtToolTipDirI.Maximum = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtToolTipDirI.Minimum = new decimal(new int[] { 1, 0, 0, -2147483648 });
            this.txtToolTipDirI.Name = "txtToolTipDirI";
            this.txtToolTipDirI.Size = new System.Drawing.Size(96, 20);
            this.txtToolTipDirI.TabIndex = 14;
            this.txtToolTipDirI.Value = new decimal(new int[] { 0, 0, 0, 0 });
            // 
            // Label5
            // 
            this.Label5.AutoSize = true;
            this.Label5.Location = new System.Drawing.Point(2, 133);
            this.Label5.Name = "Label5";
            this.Label5.Size = new System.Drawing.Size(117, 13);
            this.Label5.TabIndex = 13;
            this.Label5.Text = "Tool Tip Direction i/j/k:";
            // 
            // cmbModuleType
            // 
            this.cmbModuleType.DataSource = new System.Windows.Forms.BindingSource(this.ProbeTypeDictionary, null);
            this.cmbModuleType.DisplayMember = "Key";
            this.cmbModuleType.ValueMember = "Value";
            this.cmbModuleType.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmbModuleType.FormattingEnabled = true;
            this.cmbModuleType.Location = new System.Drawing.Point(206, 103);
            this.cmbModuleType.Name = "cmbModuleType";
            this.cmbModuleType.Size = new System.Drawing.Size(198, 21);
            this.cmbModuleType.TabIndex = 12;
            this.cmbModuleType.SelectedIndexChanged += new System.EventHandler(this.cmbModuleType_SelectedIndexChanged);
            // 
            // Label4
            // 
            this.Label4.AutoSize = true;
            this.Label4.Location = new System.Drawing.Point(2, 106);
            this.Label4.Name = "Label4";
            this.Label4.Size = new System.Drawing.Size(72, 13);
            this.Label4.TabIndex = 11;
            this.Label4.Text = "Module Type:";
            // 
            // txtPhB
            // 
            this.txtPhB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPhB.Increment = new decimal(new int[] { 75, 0, 0, 65536 });
            this.txtPhB.Location = new System.Drawing.Point(308, 69);
            this.txtPhB.Maximum = new decimal(new int[] { 360, 0, 0, 0 });
            this.txtPhB.Minimum = new decimal(new int[] { 360, 0, 0, -2147483648 });
            this.txtPhB.Name = "txtPhB";
            this.txtPhB.Size = new System.Drawing.Size(96, 20);
            this.txtPhB.TabIndex = 10;
            this.txtPhB.Value = new decimal(new int[] { 0, 0, 0, 0 });
            this.txtPhB.ValueChanged += new System.EventHandler(this.txtPh_ValueChanged);
            // 
            // txtPhA
            // 
            this.txtPhA.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPhA.Increment = new decimal(new int[] { 75, 0, 0, 65536 });
            this.txtPhA.Location = new System.Drawing.Point(206, 69);
            this.txtPhA.Maximum = new decimal(new int[] { 360, 0, 0, 0 });
            this.txtPhA.Minimum = new decimal(new int[] { 360, 0, 0, -2147483648 });
            this.txtPhA.Name = "txtPhA";
            this.txtPhA.Size = new System.Drawing.Size(96, 20);
            this.txtPhA.TabIndex = 9;
            this.txtPhA.Value = new decimal(new int[] { 0, 0, 0, 0 });
            this.txtPhA.ValueChanged += new System.EventHandler(this.txtPh_ValueChanged);
            // 
            // Label3
            // 
            this.Label3.AutoSize = true;
            this.Label3.Location = new System.Drawing.Point(2, 72);
            this.Label3.Name = "Label3";
            this.Label3.Size = new System.Drawing.Size(155, 13);
            this.Label3.TabIndex = 8;
            this.Label3.Text = "Probe Head position [deg] A/B:";
            // 
            // txtProbeMountSecondaryK
            // 
            this.txtProbeMountSecondaryK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtProbeMountSecondaryK.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtProbeMountSecondaryK.Location = new System.Drawing.Point(410, 43);
            this.txtProbeMountSecondaryK.Maximum = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtProbeMountSecondaryK.Minimum = new decimal(new int[] { 1, 0, 0, -2147483648 });
            this.txtProbeMountSecondaryK.Name = "txtProbeMountSecondaryK";
            this.txtProbeMountSecondaryK.Size = new System.Drawing.Size(96, 20);
            this.txtProbeMountSecondaryK.TabIndex = 7;
            this.txtProbeMountSecondaryK.Value = new decimal(new int[] { 0, 0, 0, 0 });
            // 
            // txtProbeMountSecondaryJ
            // 
            this.txtProbeMountSecondaryJ.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtProbeMountSecondaryJ.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtProbeMountSecondaryJ.Location = new System.Drawing.Point(308, 43);
            this.txtProbeMountSecondaryJ.Maximum = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtProbeMountSecondaryJ.Minimum = new decimal(new int[] { 1, 0, 0, -2147483648 });
            this.txtProbeMountSecondaryJ.Name = "txtProbeMountSecondaryJ";
            this.txtProbeMountSecondaryJ.Size = new System.Drawing.Size(96, 20);
            this.txtProbeMountSecondaryJ.TabIndex = 6;
            this.txtProbeMountSecondaryJ.Value = new decimal(new int[] { 1, 0, 0, -2147483648 });
            // 
            // txtProbeMountSecondaryI
            // 
            this.txtProbeMountSecondaryI.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtProbeMountSecondaryI.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtProbeMountSecondaryI.Location = new System.Drawing.Point(206, 43);
            this.txtProbeMountSecondaryI.Maximum = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtProbeMountSecondaryI.Minimum = new decimal(new int[] { 1, 0, 0, -2147483648 });
            this.txtProbeMountSecondaryI.Name = "txtProbeMountSecondaryI";
            this.txtProbeMountSecondaryI.Size = new System.Drawing.Size(96, 20);
            this.txtProbeMountSecondaryI.TabIndex = 5;
            this.txtProbeMountSecondaryI.Value = new decimal(new int[] { 0, 0, 0, 0 });
            // 
            // Label2
            // 
            this.Label2.AutoSize = true;
            this.Label2.Location = new System.Drawing.Point(2, 46);
            this.Label2.Name = "Label2";
            this.Label2.Size = new System.Drawing.Size(193, 13);
            this.Label2.TabIndex = 4;
            this.Label2.Text = "Probe Mount Secondary Direction i/j/k:";
            // 
            // txtProbeMountPrimaryK
            // 
            this.txtProbeMountPrimaryK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtProbeMountPrimaryK.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtProbeMountPrimaryK.Location = new System.Drawing.Point(410, 17);
            this.txtProbeMountPrimaryK.Maximum = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtProbeMountPrimaryK.Minimum = new decimal(new int[] { 1, 0, 0, -2147483648 });
            this.txtProbeMountPrimaryK.Name = "txtProbeMountPrimaryK";
            this.txtProbeMountPrimaryK.Size = new System.Drawing.Size(96, 20);
            this.txtProbeMountPrimaryK.TabIndex = 3;
            this.txtProbeMountPrimaryK.Value = new decimal(new int[] { 1, 0, 0, -2147483648 });
            // 
            // txtProbeMountPrimaryJ
            // 
            this.txtProbeMountPrimaryJ.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtProbeMountPrimaryJ.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtProbeMountPrimaryJ.Location = new System.Drawing.Point(308, 17);
            this.txtProbeMountPrimaryJ.Maximum = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtProbeMountPrimaryJ.Minimum = new decimal(new int[] { 1, 0, 0, -2147483648 });
            this.txtProbeMountPrimaryJ.Name = "txtProbeMountPrimaryJ";
            this.txtProbeMountPrimaryJ.Size = new System.Drawing.Size(96, 20);
            this.txtProbeMountPrimaryJ.TabIndex = 2;
            this.txtProbeMountPrimaryJ.Value = new decimal(new int[] { 0, 0, 0, 0 });
            // 
            // txtProbeMountPrimaryI
            // 
            this.txtProbeMountPrimaryI.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtProbeMountPrimaryI.Increment = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtProbeMountPrimaryI.Location = new System.Drawing.Point(206, 17);
            this.txtProbeMountPrimaryI.Maximum = new decimal(new int[] { 1, 0, 0, 0 });
            this.txtProbeMountPrimaryI.Minimum = new decimal(new int[] { 1, 0, 0, -2147483648 });
            this.txtProbeMountPrimaryI.Name = "txtProbeMountPrimaryI";
            this.txtProbeMountPrimaryI.Size = new System.Drawing.Size(96, 20);
            this.txtProbeMountPrimaryI.TabIndex = 1;
            this.txtProbeMountPrimaryI.Value = new decimal(new int[] { 0, 0, 0, 0 });
            // 
            // Label1
            // 
            this.Label1.AutoSize = true;
            this.Label1.Location = new System.Drawing.Point(2, 20);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(176, 13);
            this.Label1.TabIndex = 0;
            this.Label1.Text = "Probe Mount Primary Direction i/j/k:";
            // 
            // GroupBox2
            // 
            this.GroupBox2.Controls.Add(this.txtPolynomialCoeff2);
            this.GroupBox2.Controls.Add(this.txtPolynomialCoeff1);
            this.GroupBox2.Controls.Add(this.txtPolynomialCoeff0);
            this.GroupBox2.Controls.Add(this.Label15);
            this.GroupBox2.Controls.Add(this.txtError);
            this.GroupBox2.Controls.Add(this.Label14);
            this.GroupBox2.Controls.Add(this.txtSigma);
            this.GroupBox2.Controls.Add(this.Label13);
            this.GroupBox2.Controls.Add(this.txtSphereCenterK);
            this.GroupBox2.Controls.Add(this.txtSphereCenterJ);
            this.GroupBox2.Controls.Add(this.txtSphereCenterI);
            this.GroupBox2.Controls.Add(this.Label12);
            this.GroupBox2.Controls.Add(this.txtToolTipRadius);
            this.GroupBox2.Controls.Add(this.Label7);
            this.GroupBox2.Location = new System.Drawing.Point(12, 426);
            this.GroupBox2.Name = "GroupBox2";
            this.GroupBox2.Size = new System.Drawing.Size(515, 320);
            this.GroupBox2.TabIndex = 59;
            this.GroupBox2.TabStop = false;
            this.GroupBox2.Text = "Output";
            // 
            // txtPolynomialCoeff2
            // 
            this.txtPolynomialCoeff2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPolynomialCoeff2.Location = new System.Drawing.Point(209, 120);
            this.txtPolynomialCoeff2.Multiline = true;
            this.txtPolynomialCoeff2.Name = "txtPolynomialCoeff2";
            this.txtPolynomialCoeff2.ReadOnly = true;
            this.txtPolynomialCoeff2.Size = new System.Drawing.Size(96, 164);
            this.txtPolynomialCoeff2.TabIndex = 44;
            this.txtPolynomialCoeff2.Text = "0";
            this.txtPolynomialCoeff2.WordWrap = false;
            // 
            // txtPolynomialCoeff1
            // 
            this.txtPolynomialCoeff1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPolynomialCoeff1.Location = new System.Drawing.Point(311, 120);
            this.txtPolynomialCoeff1.Multiline = true;
            this.txtPolynomialCoeff1.Name = "txtPolynomialCoeff1";
            this.txtPolynomialCoeff1.ReadOnly = true;
            this.txtPolynomialCoeff1.Size = new System.Drawing.Size(96, 164);
            this.txtPolynomialCoeff1.TabIndex = 43;
            this.txtPolynomialCoeff1.Text = "0";
            this.txtPolynomialCoeff1.WordWrap = false;
            // 
            // txtPolynomialCoeff0
            // 
            this.txtPolynomialCoeff0.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPolynomialCoeff0.Location = new System.Drawing.Point(413, 120);
            this.txtPolynomialCoeff0.Multiline = true;
            this.txtPolynomialCoeff0.Name = "txtPolynomialCoeff0";
            this.txtPolynomialCoeff0.ReadOnly = true;
            this.txtPolynomialCoeff0.Size = new System.Drawing.Size(96, 164);
            this.txtPolynomialCoeff0.TabIndex = 42;
            this.txtPolynomialCoeff0.Text = "0";
            this.txtPolynomialCoeff0.WordWrap = false;
            // 
            // Label15
            // 
            this.Label15.AutoSize = true;
            this.Label15.Location = new System.Drawing.Point(2, 123);
            this.Label15.Name = "Label15";
            this.Label15.Size = new System.Drawing.Size(155, 13);
            this.Label15.TabIndex = 41;
            this.Label15.Text = "Polynomial coefficients α/ β/ γ:";
            // 
            // txtError
            // 
            this.txtError.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtError.Location = new System.Drawing.Point(209, 94);
            this.txtError.Name = "txtError";
            this.txtError.ReadOnly = true;
            this.txtError.Size = new System.Drawing.Size(198, 20);
            this.txtError.TabIndex = 40;
            this.txtError.Text = "0";
            // 
            // Label14
            // 
            this.Label14.AutoSize = true;
            this.Label14.Location = new System.Drawing.Point(2, 97);
            this.Label14.Name = "Label14";
            this.Label14.Size = new System.Drawing.Size(57, 13);
            this.Label14.TabIndex = 39;
            this.Label14.Text = "Form error:";
            // 
            // txtSigma
            // 
            this.txtSigma.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSigma.Location = new System.Drawing.Point(209, 68);
            this.txtSigma.Name = "txtSigma";
            this.txtSigma.ReadOnly = true;
            this.txtSigma.Size = new System.Drawing.Size(198, 20);
            this.txtSigma.TabIndex = 38;
            this.txtSigma.Text = "0";
            // 
            // Label13
            // 
            this.Label13.AutoSize = true;
            this.Label13.Location = new System.Drawing.Point(2, 71);
            this.Label13.Name = "Label13";
            this.Label13.Size = new System.Drawing.Size(68, 13);
            this.Label13.TabIndex = 37;
            this.Label13.Text = "Sigma value:";
            // 
            // txtSphereCenterK
            // 
            this.txtSphereCenterK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSphereCenterK.Location = new System.Drawing.Point(413, 42);
            this.txtSphereCenterK.Name = "txtSphereCenterK";
            this.txtSphereCenterK.ReadOnly = true;
            this.txtSphereCenterK.Size = new System.Drawing.Size(96, 20);
            this.txtSphereCenterK.TabIndex = 36;
            this.txtSphereCenterK.Text = "0";
            // 
            // txtSphereCenterJ
            // 
            this.txtSphereCenterJ.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSphereCenterJ.Location = new System.Drawing.Point(311, 42);
            this.txtSphereCenterJ.Name = "txtSphereCenterJ";
            this.txtSphereCenterJ.ReadOnly = true;
            this.txtSphereCenterJ.Size = new System.Drawing.Size(96, 20);
            this.txtSphereCenterJ.TabIndex = 35;
            this.txtSphereCenterJ.Text = "0";
            // 
            // txtSphereCenterI
            // 
            this.txtSphereCenterI.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSphereCenterI.Location = new System.Drawing.Point(209, 42);
            this.txtSphereCenterI.Name = "txtSphereCenterI";
            this.txtSphereCenterI.ReadOnly = true;
            this.txtSphereCenterI.Size = new System.Drawing.Size(96, 20);
            this.txtSphereCenterI.TabIndex = 34;
            this.txtSphereCenterI.Text = "0";
            // 
            // Label12
            // 
            this.Label12.AutoSize = true;
            this.Label12.Location = new System.Drawing.Point(2, 45);
            this.Label12.Name = "Label12";
            this.Label12.Size = new System.Drawing.Size(136, 13);
            this.Label12.TabIndex = 33;
            this.Label12.Text = "Sphere center X/Y/Z [mm]:";
            // 
            // txtToolTipRadius
            // 
            this.txtToolTipRadius.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtToolTipRadius.Location = new System.Drawing.Point(209, 16);
            this.txtToolTipRadius.Name = "txtToolTipRadius";
            this.txtToolTipRadius.ReadOnly = true;
            this.txtToolTipRadius.Size = new System.Drawing.Size(198, 20);
            this.txtToolTipRadius.TabIndex = 22;
            this.txtToolTipRadius.Text = "0";
            // 
            // Label7
            // 
            this.Label7.AutoSize = true;
            this.Label7.Location = new System.Drawing.Point(2, 19);
            this.Label7.Name = "Label7";
            this.Label7.Size = new System.Drawing.Size(101, 13);
            this.Label7.TabIndex = 21;
            this.Label7.Text = "Tool tip radius [mm]:";
            // 
            // Label18
            // 
            this.Label18.AutoSize = true;
            this.Label18.Location = new System.Drawing.Point(539, 11);
            this.Label18.Name = "Label18";
            this.Label18.Size = new System.Drawing.Size(118, 13);
            this.Label18.TabIndex = 62;
            this.Label18.Text = "Probe mount directions:";
            // 
            // Label19
            // 
            this.Label19.AutoSize = true;
            this.Label19.Location = new System.Drawing.Point(549, 358);
            this.Label19.Name = "Label19";
            this.Label19.Size = new System.Drawing.Size(95, 13);
            this.Label19.TabIndex = 63;
            this.Label19.Text = "Tool tip definitions:";
            // 
            // btnCalibrate
            // 
            this.btnCalibrate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCalibrate.Location = new System.Drawing.Point(657, 660);
            this.btnCalibrate.Name = "btnCalibrate";
            this.btnCalibrate.Size = new System.Drawing.Size(180, 23);
            this.btnCalibrate.TabIndex = 66;
            this.btnCalibrate.Text = "Determine sphere center";
            this.btnCalibrate.UseVisualStyleBackColor = true;
            this.btnCalibrate.Click += new System.EventHandler(this.btnCalibrate_Click);
            // 
            // btnQualify
            // 
            this.btnQualify.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnQualify.Enabled = false;
            this.btnQualify.Location = new System.Drawing.Point(657, 688);
            this.btnQualify.Name = "btnQualify";
            this.btnQualify.Size = new System.Drawing.Size(180, 23);
            this.btnQualify.TabIndex = 65;
            this.btnQualify.Text = "Qualify";
            this.btnQualify.UseVisualStyleBackColor = true;
            this.btnQualify.Click += new System.EventHandler(this.btnQualify_Click);
            // 
            // btnValidate
            // 
            this.btnValidate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnValidate.Enabled = false;
            this.btnValidate.Location = new System.Drawing.Point(657, 716);
            this.btnValidate.Name = "btnValidate";
            this.btnValidate.Size = new System.Drawing.Size(180, 23);
            this.btnValidate.TabIndex = 65;
            this.btnValidate.Text = "Validate";
            this.btnValidate.UseVisualStyleBackColor = true;
            this.btnValidate.Click += new System.EventHandler(this.btnValidate_Click);
            // 
            // btnAbort
            // 
            this.btnAbort.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnAbort.Location = new System.Drawing.Point(540, 716);
            this.btnAbort.Name = "btnAbort";
            this.btnAbort.Size = new System.Drawing.Size(100, 23);
            this.btnAbort.TabIndex = 67;
            this.btnAbort.Text = "Abort";
            this.btnAbort.UseVisualStyleBackColor = true;
            this.btnAbort.Click += new System.EventHandler(this.btnAbort_Click);
            // 
            // PictureBox2
            // 
            this.PictureBox2.Image = Properties.Resources.ToolTip2;
            this.PictureBox2.Location = new System.Drawing.Point(534, 375);
            this.PictureBox2.Name = "PictureBox2";
            this.PictureBox2.Size = new System.Drawing.Size(306, 273);
            this.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.PictureBox2.TabIndex = 64;
            this.PictureBox2.TabStop = false;
            // 
            // PictureBox1
            // 
            this.PictureBox1.BackColor = System.Drawing.Color.Transparent;
            this.PictureBox1.Image = Properties.Resources.PH10Bearbeitet;
            this.PictureBox1.Location = new System.Drawing.Point(533, 28);
            this.PictureBox1.Name = "PictureBox1";
            this.PictureBox1.Size = new System.Drawing.Size(307, 327);
            this.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.PictureBox1.TabIndex = 60;
            this.PictureBox1.TabStop = false;
            // 
            // progressBarCalib
            // 
            this.progressBarCalib.Location = new System.Drawing.Point(540, 688);
            this.progressBarCalib.Name = "progressBarCalib";
            this.progressBarCalib.Size = new System.Drawing.Size(100, 23);
            this.progressBarCalib.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
            this.progressBarCalib.TabIndex = 68;
            // 
            // btnHomeProbe
            // 
            this.btnHomeProbe.Location = new System.Drawing.Point(410, 103);
            this.btnHomeProbe.Name = "btnHomeProbe";
            this.btnHomeProbe.Size = new System.Drawing.Size(96, 20);
            this.btnHomeProbe.TabIndex = 61;
            this.btnHomeProbe.Text = "Home Probe";
            this.btnHomeProbe.UseVisualStyleBackColor = true;
            this.btnHomeProbe.Click += new System.EventHandler(this.btnHomeProbe_Click);
            // 
            // btnHelp
            // 
            this.btnHelp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.btnHelp.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("Help.ico")));
            this.btnHelp.Location = new System.Drawing.Point(495, 80);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(24, 24);
            this.btnHelp.TabIndex = 61;
            this.btnHelp.Text = "?";
            this.btnHelp.UseVisualStyleBackColor = true;
            this.btnHelp.Visible = false;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // Calibration
            // 
            this.ClientSize = new System.Drawing.Size(849, 750);
            this.Controls.Add(this.progressBarCalib);
            this.Controls.Add(this.btnCalibrate);
            this.Controls.Add(this.btnQualify);
            this.Controls.Add(this.btnValidate);
            this.Controls.Add(this.btnHelp);
            this.Controls.Add(this.btnAbort);
            this.Controls.Add(this.PictureBox2);
            this.Controls.Add(this.Label19);
            this.Controls.Add(this.Label18);
            this.Controls.Add(this.PictureBox1);
            this.Controls.Add(this.GroupBox2);
            this.Controls.Add(this.GroupBox1);
            this.Location = new System.Drawing.Point(649, 277);
            this.Name = "Calibration";
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Calibration";
            this.GroupBox1.ResumeLayout(false);
            this.GroupBox1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtVelScan)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtVelMeas)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtVelPos)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtAvoidance)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtSphereStemDirK)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtSphereStemDirJ)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtSphereStemDirI)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtBounding)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtSphereDiameter)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtToolOffsetK)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtToolOffsetJ)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtToolOffsetI)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtToolTipDirK)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtToolTipDirJ)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtToolTipDirI)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtPhB)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtPhA)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtProbeMountSecondaryK)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtProbeMountSecondaryJ)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtProbeMountSecondaryI)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtProbeMountPrimaryK)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtProbeMountPrimaryJ)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtProbeMountPrimaryI)).EndInit();
            this.GroupBox2.ResumeLayout(false);
            this.GroupBox2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        #region ServiceUI

        /// <summary>
        /// Hooks Load and FormClosing, builds the controls, then configures the inherited tsb and
        /// tsmi items shown for this service.
        /// </summary>
        public Calibration()
        {
            Load += ToolBoxCalibration_Load;
            FormClosing += ToolBoxCalibration_FormClosing;

            InitializeComponent();

            // The abort button and marquee bar are shown only while a calibration or qualify job
            // is running, and the job methods and result handlers toggle them.
            btnAbort.Visible = false;
            progressBarCalib.Visible = false;

            #region ToolStripMenuItem

            tsb.Image = Properties.Resources.Calibration;
            tsb.ImageTransparentColor = System.Drawing.Color.Silver;
            // Item names come from Service_Name, so this one becomes "tsbProbe Calibration".
            tsb.Name = "tsb" + this.Service_Name;
            tsb.Size = new System.Drawing.Size(23, 22);
            tsb.ToolTipText = this.Service_Name;

            tsmi.Image = Properties.Resources.Calibration;
            tsmi.ImageTransparentColor = System.Drawing.Color.Silver;
            tsmi.Name = "tsmi" + this.Service_Name;
            tsmi.ShortcutKeyDisplayString = "";
            // F10 opens the window through the menu entry's click handler.
            tsmi.ShortcutKeys = Keys.F10;
            tsmi.Size = new System.Drawing.Size(157, 22);
            tsmi.Text = this.Service_Name;

            // This service has no settings page, so the inherited settings entry stays hidden.
            tsmiSettings.Visible = false;
            #endregion
        }

        /// <summary>
        /// Restores the saved window position from ServiceSettings and uses the service name as the
        /// title.
        /// </summary>
        private void ToolBoxCalibration_Load(object sender, System.EventArgs e)
        {
            this.Location = ServiceSettings.Default.Location;
            this.Text = Service_Name;
        }

        /// <summary>
        /// A close by the user is cancelled and the window is only hidden, so the instance and its
        /// server subscriptions stay alive. Closes for other reasons go through. In every case the
        /// current position is saved for the next Load.
        /// </summary>
        private void ToolBoxCalibration_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (e.CloseReason == CloseReason.UserClosing)
            {
                e.Cancel = true;
                this.Hide();
            }
            ServiceSettings.Default.Location = this.Location;
        } 
        #endregion

        #region TapeCalibration

        /// <summary>
        /// Used as the window title and as the suffix of the tsb and tsmi names.
        /// </summary>
        public override string Service_Name
        {
            get { return "Probe Calibration"; }
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
        }

        public override void Service_OnDispatchThread()
        {
        }

        public override long Service_DispatchThreadTime
        {
            get
            {
                return 0;
            }
        }

        public override int Service_Priority
        {
            get
            {
                return 1000;
            }
        }

        /// <summary>
        /// Returns the same settings object that Load and FormClosing use for the window location.
        /// </summary>
        public override System.Configuration.ApplicationSettingsBase Service_Settings
        {
            get
            {
                return ServiceSettings.Default;
            }
        }

        /// <summary>
        /// Runs when the menu or toolbar entry is used. Without sensor homing it shows a warning
        /// but still opens the window. It copies the controller's velocity settings into the three
        /// velocity boxes, preselects a module type that matches the controller's first probe type,
        /// and then lets the base class show the window.
        /// </summary>
        protected override void Service_TsmiOnClick(object sender, EventArgs e)
        {
            if (_IsHomed != Vallerix.Cmm.Server.Devices.Interface.CMM_HOME_STATUS.CHS_HOMED_BY_SENSOR)
                ShowMessage("Machine needs to be homed before calibration!");

            try
            {
                // An exception on any of the three reads or assignments sends all three boxes to
                // 0, including the ones that were already filled.
                txtVelPos.Value = Convert.ToDecimal(TalkCmc.Modes.CNC.PositioningVelocityDesired);
                txtVelMeas.Value = Convert.ToDecimal(TalkCmc.Modes.CNC.MeasuringVelocityDesired);
                txtVelScan.Value = Convert.ToDecimal(TalkCmc.Modes.Scan.VelocityDesired);
            }
            catch (System.Exception)
            {
                txtVelPos.Value = 0;
                txtVelMeas.Value = 0;
                txtVelScan.Value = 0;
            }

            // Setting SelectedValue changes the combo selection, which runs
            // cmbModuleType_SelectedIndexChanged and, through it, Reset. An SP25 preselects the
            // SH25_2 entry, and both SP600 variants share one entry.
            switch (TalkCmc.Options.ProbeType1)
            {
                case ProbeType.TP2:
                case ProbeType.TP6:
                case ProbeType.TP20:
                case ProbeType.TP200:
                    cmbModuleType.SelectedValue = Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE.PROBE_TYPE_EAGLE_TOUCH;
                    break;
                case ProbeType.SP25:
                    cmbModuleType.SelectedValue = Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE.PROBE_TYPE_SP25_SH25_2;
                    break;
                case ProbeType.SP80:
                    cmbModuleType.SelectedValue = Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE.PROBE_TYPE_SP80;
                    break;
                case ProbeType.SP600_1mm:
                case (ProbeType.SP600_2mm):
                    cmbModuleType.SelectedValue = Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE.PROBE_TYPE_SP600;
                    break;
                // Unlisted probe types leave the current selection unchanged.
                default:
                    // Nothing to do...
                    break;
            }

            base.Service_TsmiOnClick(sender, e);
        }

        /// <summary>
        /// Server events are hooked before the communication events, so the home, alignment and
        /// result handlers are in place before a connection handler can run.
        /// </summary>
        protected override void Service_OnLoad()
        {
            InitializeCalibrationServer();
            TalkCmc.CommunicationOpened += Controller_CommunicationOpened;
            TalkCmc.CommunicationClosed += Controller_CommunicationClosed;
        }

        /// <summary>
        /// Unhooks in reverse order of Service_OnLoad, then forces a garbage collection.
        /// </summary>
        protected override void Service_OnUnload()
        {
            TalkCmc.CommunicationOpened -= Controller_CommunicationOpened;
            TalkCmc.CommunicationClosed -= Controller_CommunicationClosed;
            TerminateCalibrationServer();
            System.GC.Collect();
        }

        private void Controller_CommunicationOpened(object sender, Vallerix.Services.CommunicationOpenedEventArgs e)
        {
            // Controllers with a CPU older than Turbo PMAC get neither the menu entry nor the toolbar
            // button, and an open window is hidden.
            if (e.CpuType < Vallerix.BrileLin.Driver.PmacTypes.TURBO1)
            {
                Hide();
                tsb.Visible = false;
                tsmi.Visible = false;
            }
            else
            {
                tsb.Visible = true;
                tsmi.Visible = true;
            }

            // The ref value starts as "false", which parses to false if the call leaves it
            // unchanged. Convert.ToBoolean accepts only "True" or "False" in any letter case; any
            // other text, such as "1", throws and is treated as not configured.
            string value = "false";
            CmcServer.i_GetProp("Configuration.Devices.ProbeHead.IsConfigured", ref value);
            try
            {
                _IsProbeHeadConfigured = Convert.ToBoolean(value);
            }
            catch (System.Exception)
            {
                _IsProbeHeadConfigured = false;
            }
            // The Rotate button is offered only when a probe head is configured, matching the
            // check at the top of btnAlign_Click.
            if (_IsProbeHeadConfigured)
                btnAlign.Visible = true;
            else
                btnAlign.Visible = false;
        }

        private void Controller_CommunicationClosed(object sender, System.EventArgs e)
        {
        }

        #endregion

        #region CalibrationServer

        #region Init

        /// <summary>
        /// The _IsOnline guard keeps a repeated call from adding the same handlers twice, which
        /// would make every result be handled twice.
        /// </summary>
        private void InitializeCalibrationServer()
        {
            if (_IsOnline)
                return;

            CmcServer.o_Calibrated += cmmServer_o_Calibrated;
            CmcServer.o_Qualified += cmmServer_o_Qualified;

            CmcServer.o_ActualAlignment += cmmServer_o_ActualAlignment;
            CmcServer.o_HomeStatus += CmcServer_o_HomeStatus;
            CmcServer.o_AlignStatus += CmcServer_o_AlignStatus;

            _IsOnline = true;
        }

        /// <summary>
        /// Removes the same five handlers that InitializeCalibrationServer adds and marks the
        /// service offline, so Calibrate refuses to start until it is initialized again.
        /// </summary>
        private void TerminateCalibrationServer()
        {
            CmcServer.o_Calibrated -= cmmServer_o_Calibrated;
            CmcServer.o_Qualified -= cmmServer_o_Qualified;

            CmcServer.o_ActualAlignment -= cmmServer_o_ActualAlignment;
            CmcServer.o_HomeStatus -= CmcServer_o_HomeStatus;
            CmcServer.o_AlignStatus -= CmcServer_o_AlignStatus;

            _IsOnline = false;
        }
        #endregion

        #region Events
        
        /// <summary>
        /// Reacts only to CAS_FINISHED: it waits 500 ms on the calling thread and then switches the
        /// controller to CalibrationMatrix mode. Other statuses and the error value are ignored.
        /// </summary>
        private void CmcServer_o_AlignStatus(
            Vallerix.Cmm.Server.Devices.Interface.CMM_ALIGN_STATUS status,
            Vallerix.Cmm.Server.Devices.Interface.PH_ERROR error)
        {
            if (status == Vallerix.Cmm.Server.Devices.Interface.CMM_ALIGN_STATUS.CAS_FINISHED)
            {
                System.Threading.Thread.Sleep(500);
                TalkCmc.Mode = CmcModes.CalibrationMatrix;
            }
        }

        /// <summary>
        /// Stores the latest homing state; the button handlers read it before starting any job.
        /// </summary>
        private void CmcServer_o_HomeStatus(Vallerix.Cmm.Server.Devices.Interface.CMM_HOME_STATUS status)
        {
            _IsHomed = status;
        }

        /// <summary>
        /// The alignment is stored before Invoke so PHAngles_Validate compares against it. Invoke
        /// waits until the UI thread has written the angle boxes. Writing a changed value raises
        /// txtPh_ValueChanged, so a reported angle change after a sphere center is known switches
        /// the window into tool offset mode.
        /// </summary>
        private void cmmServer_o_ActualAlignment(Vallerix.Cmm.Server.Devices.Interface.tAlignment alignment)
        {
            _CurrentAlignment = alignment;
            this.Invoke(new MethodInvoker(() =>
            {
                txtPhA.Value = Convert.ToDecimal(_CurrentAlignment.A);
                txtPhB.Value = Convert.ToDecimal(_CurrentAlignment.B);
            }));
        }
        
        /// <summary>
        /// Rebuilds _alignment from the angle boxes with C set to 0 and returns false, after a
        /// message, when a value cannot be read or is not a multiple of 7.5. For example, A = 22.5
        /// passes and A = 10 fails because 10 % 7.5 is 2.5. It sets rotationRequired when A or B
        /// differs from the last reported alignment by more than 0.01 degrees. Callers decide
        /// whether that blocks them, and _alignment is already replaced even when the method
        /// returns false.
        /// </summary>
        private bool PHAngles_Validate(ref bool rotationRequired)
        {
            rotationRequired = false;
            this._alignment = new Vallerix.Cmm.Server.Devices.Interface.tAlignment();
            try
            {
                this._alignment.A = Convert.ToDouble(txtPhA.Value);
                this._alignment.B = Convert.ToDouble(txtPhB.Value);
                this._alignment.C = 0;
            }
            catch (System.Exception)
            {
                ShowMessage("Incomprehensible value in probe head alignment!");
                return false;
            }

            if ((_alignment.A % 7.5 != 0) || (_alignment.B % 7.5 != 0))
            {
                ShowMessage("Probe head alignment: only multiples of 7.5 degrees allowed!");
                return false;
            }

            if ((System.Math.Abs(_alignment.A - _CurrentAlignment.A) > 0.01) ||
                (System.Math.Abs(_alignment.B - _CurrentAlignment.B) > 0.01))
                rotationRequired = true;

            return true;
        }

        /// <summary>
        /// Writes the box value to the controller's desired positioning velocity, then shows
        /// whatever the property returns after the write. Any exception is swallowed and leaves the
        /// box as typed. The two methods below do the same for the measuring and scan velocities.
        /// </summary>
        private void txtVelPos_Validate()
        {
            try
            {
                TalkCmc.Modes.CNC.PositioningVelocityDesired = Convert.ToDouble(txtVelPos.Value);
                txtVelPos.Value = Convert.ToDecimal(TalkCmc.Modes.CNC.PositioningVelocityDesired);
            }
            catch (System.Exception) { }
        }
        private void txtVelMeas_Validate()
        {
            try
            {
                TalkCmc.Modes.CNC.MeasuringVelocityDesired = Convert.ToDouble(txtVelMeas.Value);
                txtVelMeas.Value = Convert.ToDecimal(TalkCmc.Modes.CNC.MeasuringVelocityDesired);
            }
            catch (System.Exception) { }
        }
        private void txtVelScan_Validate()
        {
            try
            {
                TalkCmc.Modes.Scan.VelocityDesired = Convert.ToDouble(txtVelScan.Value);
                txtVelScan.Value = Convert.ToDecimal(TalkCmc.Modes.Scan.VelocityDesired);
            }
            catch (System.Exception) { }
        }

        #endregion
        #endregion

        #region Actions

        /// <summary>
        /// Aborting is also possible while a job runs, because the abort button is shown only then.
        /// </summary>
        private void btnAbort_Click(System.Object sender, System.EventArgs ev)
        {
            AbortCalibration();
        }

        /// <summary>
        /// Pushes the three velocity boxes to the controller before the job, so the measurement
        /// uses the values shown. Qualify and Validate below follow the same homing check and
        /// order.
        /// </summary>
        private void btnCalibrate_Click(object sender, System.EventArgs ev)
        {
            if (_IsHomed != Vallerix.Cmm.Server.Devices.Interface.CMM_HOME_STATUS.CHS_HOMED_BY_SENSOR)
            {
                ShowMessage("Machine needs to be homed before calibration!");
                return;
            }
            this.txtVelPos_Validate();
            this.txtVelMeas_Validate();
            this.txtVelScan_Validate();
            Calibrate();
        }

        private void btnQualify_Click(System.Object sender, System.EventArgs e)
        {
            if (_IsHomed != Vallerix.Cmm.Server.Devices.Interface.CMM_HOME_STATUS.CHS_HOMED_BY_SENSOR)
            {
                ShowMessage("Machine needs to be homed before calibration!");
                return;
            }
            this.txtVelPos_Validate();
            this.txtVelMeas_Validate();
            this.txtVelScan_Validate();
            Qualify();
        }
        
        private void btnValidate_Click(System.Object sender, System.EventArgs e)
        {
            if (_IsHomed != Vallerix.Cmm.Server.Devices.Interface.CMM_HOME_STATUS.CHS_HOMED_BY_SENSOR)
            {
                ShowMessage("Machine needs to be homed before calibration!");
                return;
            }
            this.txtVelPos_Validate();
            this.txtVelMeas_Validate();
            this.txtVelScan_Validate();
            // The flag must be set before the job starts, because o_Qualified reads it to skip the
            // prompt for writing polynomial coefficients.
            _IsValidationActive = true;
            this.ValidateCalib();
        }

        /// <summary>
        /// On a failed abort the buttons stay locked as they are. On success it restores passive
        /// mode and unlocks all three buttons. Qualify still checks _IsSphereCenterDetermined
        /// itself.
        /// </summary>
        private void AbortCalibration()
        {
            RETURN_CODE ret = CmcServer.i_Abort();
            if (ret != RETURN_CODE.INF_NO_ERROR)
            {
                ShowMessage("Failed to abort!");
                return;
            }
            CmcServer.SetPassiveMode(true);
            btnAbort.Visible = false;
            progressBarCalib.Visible =  false;
            btnCalibrate.Enabled = true;
            btnQualify.Enabled = true;
            btnValidate.Enabled = true;
            _IsValidationActive = false;
        }

        /// <summary>
        /// Starts a sphere center run, or a tool offset run when _IsComputeOffset is set, and fills
        /// _mount, _alignment, _tool and _calib along the way. It returns once i_Calibrate has
        /// accepted or refused the request, and the measured result is handled later in
        /// cmmServer_o_Calibrated.
        /// </summary>
        private void Calibrate()
        {
            RETURN_CODE ret = RETURN_CODE.INF_NO_ERROR;
            if (!_IsOnline)
            {
                ShowMessage("CalibrationServer was not properly initialized!");
                return;
            }

            // Leaves passive mode and switches the controller to Manual mode before any input is
            // read. Several of the exits below switch passive mode back on.
            CmcServer.SetPassiveMode(false);
            TalkCmc.Mode = CmcModes.Manual;

            #region Get Tool & Probe Data

            // The only place where _mount is rebuilt from the mount direction boxes; Qualify and
            // ValidateCalib reuse what is stored here.
            this._mount = new Vallerix.Cmm.Server.Devices.Interface.tProbeMount();
            try
            {
                this._mount.PrimaryDirection.I = Convert.ToDouble(txtProbeMountPrimaryI.Value);
                this._mount.PrimaryDirection.J = Convert.ToDouble(txtProbeMountPrimaryJ.Value);
                this._mount.PrimaryDirection.K = Convert.ToDouble(txtProbeMountPrimaryK.Value);
                this._mount.SecondaryDirection.I = Convert.ToDouble(txtProbeMountSecondaryI.Value);
                this._mount.SecondaryDirection.J = Convert.ToDouble(txtProbeMountSecondaryJ.Value);
                this._mount.SecondaryDirection.K = Convert.ToDouble(txtProbeMountSecondaryK.Value);
            }
            catch (System.Exception)
            {
                ShowMessage("Incomprehensible value in mount directions!");
                return;
            }

            Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE retCode;
            var RotationRequired = false;
            if (!PHAngles_Validate(ref RotationRequired))
            {
                CmcServer.SetPassiveMode(true);
                return;
            }
            // Without a configured probe head, a mismatch between requested and reported angles
            // does not block the run.
            if (_IsProbeHeadConfigured)
            {
                if (RotationRequired)
                {
                    ShowMessage("Please rotate the head before starting the calibration!");
                    CmcServer.SetPassiveMode(true);
                    return;
                }
            }

            this._tool = new Vallerix.Cmm.Server.Devices.Interface.tTool();
            // Unboxes the bound CMM_PROBE_TYPE value that the combo gets from ProbeTypeDictionary.
            _tool.ModuleType = (Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE)cmbModuleType.SelectedValue;

            // Eagle.scan requires a TalkCmc.SoftwareVersion of at least 31.45.
            if ((_tool.ModuleType == Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE.PROBE_TYPE_EAGLE_SCAN) &&
               (TalkCmc.SoftwareVersion < 31.45))
            {
                ShowMessage("Your controller firmware does not support Eagle.scan! Please upgrade.");
                return;
            }

            try
            {
                this._tool.PrimaryDirection.I = Convert.ToDouble(txtToolTipDirI.Value);
                this._tool.PrimaryDirection.J = Convert.ToDouble(txtToolTipDirJ.Value);
                this._tool.PrimaryDirection.K = Convert.ToDouble(txtToolTipDirK.Value);

                this._tool.Offset.I = Convert.ToDouble(txtToolOffsetI.Value);
                this._tool.Offset.J = Convert.ToDouble(txtToolOffsetJ.Value);
                this._tool.Offset.K = Convert.ToDouble(txtToolOffsetK.Value);
            }
            catch (System.Exception)
            {
                ShowMessage("Incomprehensible value in tool direction!");
                return;
            }

            Vallerix.Cmm.Server.Devices.Interface.tPolynomialCoefficients pcDefault;
            Vallerix.Cmm.Server.Devices.Interface.tPolynomialCoefficients pcRotated;

            // For every module except Eagle.touch, a default matrix is fetched, rotated into the
            // current mount and head angles, and stored as the tool's machine matrix. Eagle.touch
            // keeps the matrix of a freshly created tTool.
            if (_tool.ModuleType != CMM_PROBE_TYPE.PROBE_TYPE_EAGLE_TOUCH)
            {
                pcDefault = Vallerix.Cmm.Server.Devices.Interface.tPolynomialCoefficients.Empty();
                // When P781 is 1600, 1601 or 1602 and P1470 is 1, the default matrix for
                // Eagle.scan is requested whatever module is selected. For example, P781 = 1601
                // with an SP25 module still fetches the Eagle.scan matrix, while P781 = 1603
                // fetches the SP25 matrix.
                int pl = TalkCmc.Controller.SendQueryInt("P781");
                if (pl >= 1600 && pl < 1603 && TalkCmc.Controller.SendQueryInt("P1470") == 1)
                {
                    retCode = CmcServer.i_GetDefaultMatrix(CMM_PROBE_TYPE.PROBE_TYPE_EAGLE_SCAN, ref pcDefault);
                }
                else
                {
                    retCode = CmcServer.i_GetDefaultMatrix(_tool.ModuleType, ref pcDefault);
                }

                if (retCode != Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INF_NO_ERROR)
                {
                    ShowMessage("Failed to get default matrix! (" + retCode + ")");
                    CmcServer.SetPassiveMode(true);
                    return;
                }

                if (this._mount.SecondaryDirection.I == -1)
                    this._alignment.B -= 90;
                if (this._mount.SecondaryDirection.I == 1)
                    this._alignment.B += 90;

                pcRotated = Vallerix.Cmm.Server.Devices.Interface.tPolynomialCoefficients.Empty();
                retCode = CmcServer.i_TransformMatrix(_tool.ModuleType, pcDefault, _mount, _alignment, ref pcRotated);
                if (retCode != Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INF_NO_ERROR)
                {
                    ShowMessage("Failed to get rotated matrix! (" + retCode + ")");
                    CmcServer.SetPassiveMode(true);
                    return;
                }

                if (this._mount.SecondaryDirection.I == -1)
                    this._alignment.B += 90;
                if (this._mount.SecondaryDirection.I == 1)
                    this._alignment.B -= 90;

                this._tool.MachineMatrix = pcRotated;
            }

            // Replaces the tool tip direction from the boxes with its transform through the mount
            // and head angles.
            Vallerix.Cmm.Server.Devices.Interface.tVector vector = new Vallerix.Cmm.Server.Devices.Interface.tVector();
            retCode = CmcServer.i_TransformVector(_tool.PrimaryDirection, _mount, _alignment, ref vector);
            if (retCode != Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INF_NO_ERROR)
            {
                ShowMessage("Failed to get rotated vector! (" + retCode + ")");
                CmcServer.SetPassiveMode(true);
                return;
            }
            this._tool.PrimaryDirection = vector;

            // For Eagle.scan the secondary direction always starts from (0,-1,0) before it is
            // transformed, because the stored value is overwritten by its transformed form.
            if (this._tool.ModuleType == Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE.PROBE_TYPE_EAGLE_SCAN)
            {
                this._tool.SecondaryDirection.I = 0;
                this._tool.SecondaryDirection.J = -1;
                this._tool.SecondaryDirection.K = 0;

                vector = new Vallerix.Cmm.Server.Devices.Interface.tVector();
                retCode = CmcServer.i_TransformVector(_tool.SecondaryDirection, _mount, _alignment, ref vector);
                if (retCode != Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INF_NO_ERROR)
                {
                    ShowMessage("Failed to get rotated vector! (" + retCode + ")");
                    CmcServer.SetPassiveMode(true);
                    return;
                }
                this._tool.SecondaryDirection = vector;
            }
            #endregion
            #region Get Calibration Data

            // _calib is rebuilt on every run. The sphere center is marked undefined here and is
            // marked defined only by a successful o_Calibrated.
            this._calib = new Vallerix.Cmm.Server.Devices.Interface.tCalibrationConfig();
            this._calib.CalibID = 1;
            this._calib.OffsetOnly = _IsComputeOffset;
            try
            {
                this._calib.Sphere.AvoidanceZone = (float)Convert.ToDouble(txtAvoidance.Value);
                this._calib.Sphere.Bounding = (float)Convert.ToDouble(txtBounding.Value);
                this._calib.Sphere.Diameter = Convert.ToDouble(txtSphereDiameter.Value);
                this._calib.Sphere.IsSphereCenterDefined = false;
                this._calib.Sphere.StemDirection.I = Convert.ToDouble(txtSphereStemDirI.Value);
                this._calib.Sphere.StemDirection.J = Convert.ToDouble(txtSphereStemDirJ.Value);
                this._calib.Sphere.StemDirection.K = Convert.ToDouble(txtSphereStemDirK.Value);
                // The first combo entry, "5 points", gives strategy 1 and "9 points" gives 2. No
                // selection gives 0.
                this._calib.Sphere.Strategy = this.cmbStrategy.SelectedIndex + 1;
                // In offset mode the sphere center comes from the output boxes that the last
                // successful calibration filled and made editable.
                if (_IsComputeOffset)
                {
                    this._calib.Sphere.Center.I = Convert.ToDouble(txtSphereCenterI.Text);
                    this._calib.Sphere.Center.J = Convert.ToDouble(txtSphereCenterJ.Text);
                    this._calib.Sphere.Center.K = Convert.ToDouble(txtSphereCenterK.Text);
                }
            }
            catch (System.Exception)
            {
                ShowMessage("Incomprehensible value in sphere parameters!");
                CmcServer.SetPassiveMode(true);
                return;
            }

            // The diameter box starts at 0, so a value must be entered before the first run.
            if (this._calib.Sphere.Diameter <= 0)
            {
                ShowMessage("Sphere diameter is not a valid number!");
                CmcServer.SetPassiveMode(true);
                return;
            }
            #endregion

            // The controls are locked before the requests are sent. o_Calibrated unlocks them
            // again, as does the refusal branch below.
            btnAbort.Visible = true;
            progressBarCalib.Visible = true;
            btnCalibrate.Enabled = false;
            btnQualify.Enabled = false;
            btnValidate.Enabled = false;

            // Failures from i_SetTool and i_AlignTool are only reported, and the calibration is
            // still requested.
            ret = CmcServer.i_SetTool(_tool);
            if (ret != Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INF_NO_ERROR)
                ShowMessage("Failed to set tool! (" + ret + ")");

            ret = CmcServer.i_AlignTool(_alignment);
            if (ret != Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INF_NO_ERROR)
                ShowMessage("Failed to align tool! (" + ret + ")");

            // If the server refuses to start, Calibrate is re-enabled and Qualify and Validate
            // stay disabled.
            ret = CmcServer.i_Calibrate(_calib);
            if (ret != Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INF_NO_ERROR)
            {
                ShowMessage("Calibrate failed! (" + ret + ")");
                btnAbort.Visible = false;
                progressBarCalib.Visible = false;
                btnCalibrate.Enabled = true;
                btnQualify.Enabled = false;
                btnValidate.Enabled = false;
                return;
            }
        }

        /// <summary>
        /// Handles the result of a Calibrate run. Passive mode is restored first. On success it
        /// shows radius, center, sigma and form error, makes the center boxes editable, copies the
        /// tool offset in offset mode, clears the coefficient boxes, and records the center in
        /// _calib and the radius in _tool. Other codes only show a message and change no state.
        /// </summary>
        private void cmmServer_o_Calibrated(Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE returnCode, Vallerix.Cmm.Server.Devices.Interface.tCalibrationResult calibrationResult)
        {
            CmcServer.SetPassiveMode(true);
            switch (returnCode)
            {
                case Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE.CAL_CALIBRATION_SUCCESS:
                    this.Invoke(new MethodInvoker(() =>
                    {
                        txtToolTipRadius.Text = calibrationResult.TipRadius.ToString();
                        txtSphereCenterI.Text = calibrationResult.SphereCenter.I.ToString();
                        txtSphereCenterJ.Text = calibrationResult.SphereCenter.J.ToString();
                        txtSphereCenterK.Text = calibrationResult.SphereCenter.K.ToString();
                        this.txtSphereCenterI.ReadOnly = false;
                        this.txtSphereCenterJ.ReadOnly = false;
                        this.txtSphereCenterK.ReadOnly = false;
                        if (_IsComputeOffset)
                        {
                            txtToolOffsetI.Value = Convert.ToDecimal(calibrationResult.ToolOffset.I);
                            txtToolOffsetJ.Value = Convert.ToDecimal(calibrationResult.ToolOffset.J);
                            txtToolOffsetK.Value = Convert.ToDecimal(calibrationResult.ToolOffset.K);
                        }
                        txtSigma.Text = calibrationResult.SigmaValue.ToString();
                        txtError.Text = calibrationResult.FormError.ToString();
                        txtPolynomialCoeff0.Text = "";
                        txtPolynomialCoeff1.Text = "";
                        txtPolynomialCoeff2.Text = "";
                    }));
                    // These assignments run on the event's thread after Invoke has returned, and
                    // they are what later lets Qualify run.
                    this._calib.Sphere.Center = calibrationResult.SphereCenter;
                    this._calib.Sphere.IsSphereCenterDefined = true;
                    this._tool.TipRadius = calibrationResult.TipRadius;

                    _IsSphereCenterDetermined = true;
                    break;

                case Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE.CAL_ABORT:
                    this.Invoke(new MethodInvoker(() =>
                    {
                        ShowMessage("Calibration aborted!");
                    }));
                    break;

                case Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE.CAL_BUSY:
                    this.Invoke(new MethodInvoker(() =>
                    {
                        ShowMessage("Calibration already in progress!");
                    }));
                    break;

                case Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE.CAL_WORK_FAILED:
                    this.Invoke(new MethodInvoker(() =>
                    {
                        ShowMessage("Calibration failed!");
                    }));
                    break;
                default:
                    this.Invoke(new MethodInvoker(() =>
                    {
                        ShowMessage("Calibration error: " + returnCode);
                    }));
                    break;
            }
            this.Invoke(new MethodInvoker(() =>
            {
                btnAbort.Visible = false;
                progressBarCalib.Visible = false;
                btnCalibrate.Enabled = true;
                btnQualify.Enabled = true;
                // After a calibration, Validate is offered only for Eagle.touch, whether or not
                // the run succeeded. Other modules must go through Qualify first.
                btnValidate.Enabled = _tool.ModuleType == Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE.PROBE_TYPE_EAGLE_TOUCH;
            }));
            // The do-while waits at least 100 ms and keeps polling in 100 ms steps while M950
            // reads 1, then switches to CNC mode.
            do { System.Threading.Thread.Sleep(100); } while (TalkCmc.Controller.SendQueryInt("M950") == 1);
            TalkCmc.Mode = CmcModes.CNC;
        }
        
        /// <summary>
        /// Qualifies the tool, or finds the calibration matrix, using the _tool, _mount and _calib
        /// left by Calibrate. Picking another module type calls Reset, which clears
        /// _IsSphereCenterDetermined, so the module type in _tool matches the one last calibrated.
        /// Unlike Calibrate, the default matrix here is always requested for _tool.ModuleType, with
        /// no P781 or P1470 query.
        /// </summary>
        private void Qualify()
        {
            if (!_IsSphereCenterDetermined)
            {
                ShowMessage("Please perform a calibration first!");
                return;
            }

            Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE retCode;
            var RotationRequired = false;
            if (!PHAngles_Validate(ref RotationRequired))
            {
                return;
            }
            // As in Calibrate, the angle mismatch blocks only when a probe head is configured.
            // Both checks come before passive mode is left, so these exits leave it as it was.
            if (_IsProbeHeadConfigured)
            {
                if (RotationRequired)
                {
                    ShowMessage("Please rotate the head before starting the calibration!");
                    return;
                }
            }

            CmcServer.SetPassiveMode(false);
            TalkCmc.Mode = CmcModes.Manual;

            #region Get Tool & Probe Data

            Vallerix.Cmm.Server.Devices.Interface.tPolynomialCoefficients pcDefault;
            Vallerix.Cmm.Server.Devices.Interface.tPolynomialCoefficients pcRotated;

            if (_tool.ModuleType != Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE.PROBE_TYPE_EAGLE_TOUCH)
            {
                pcDefault = Vallerix.Cmm.Server.Devices.Interface.tPolynomialCoefficients.Empty();
                retCode = CmcServer.i_GetDefaultMatrix(_tool.ModuleType, ref pcDefault);
                if (retCode != Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INF_NO_ERROR)
                {
                    ShowMessage("Failed to get default matrix! (" + retCode + ")");
                    CmcServer.SetPassiveMode(true);
                    return;
                }

                // Applies the same temporary 90 degree shift of B around the matrix transform as
                // Calibrate, and reverses it afterwards.
                if (this._mount.SecondaryDirection.I == -1)
                    this._alignment.B -= 90;
                if (this._mount.SecondaryDirection.I == 1)
                    this._alignment.B += 90;

                pcRotated = Vallerix.Cmm.Server.Devices.Interface.tPolynomialCoefficients.Empty();
                retCode = CmcServer.i_TransformMatrix(_tool.ModuleType, pcDefault, _mount, _alignment, ref pcRotated);
                if (retCode != Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INF_NO_ERROR)
                {
                    ShowMessage("Failed to get rotated matrix! (" + retCode + ")");
                    CmcServer.SetPassiveMode(true);
                    return;
                }

                if (this._mount.SecondaryDirection.I == -1)
                    this._alignment.B += 90;
                if (this._mount.SecondaryDirection.I == 1)
                    this._alignment.B -= 90;

                this._tool.MachineMatrix = pcRotated;
            }

            // The tool tip direction is read again from the boxes and transformed, so an edited
            // direction is used. Mount and sphere settings are not re-read.
            try
            {
                this._tool.PrimaryDirection.I = Convert.ToDouble(txtToolTipDirI.Value);
                this._tool.PrimaryDirection.J = Convert.ToDouble(txtToolTipDirJ.Value);
                this._tool.PrimaryDirection.K = Convert.ToDouble(txtToolTipDirK.Value);
            }
            catch (System.Exception)
            {
                ShowMessage("Incomprehensible value in tool direction!");
                CmcServer.SetPassiveMode(true);
                return;
            }

            Vallerix.Cmm.Server.Devices.Interface.tVector vector = new Vallerix.Cmm.Server.Devices.Interface.tVector();
            retCode = CmcServer.i_TransformVector(_tool.PrimaryDirection, _mount, _alignment, ref vector);
            if (retCode != Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INF_NO_ERROR)
            {
                ShowMessage("Failed to get rotated vector! (" + retCode + ")");
                CmcServer.SetPassiveMode(true);
                return;
            }
            this._tool.PrimaryDirection = vector;

            if (this._tool.ModuleType == Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE.PROBE_TYPE_EAGLE_SCAN)
            {
                this._tool.SecondaryDirection.I = 0;
                this._tool.SecondaryDirection.J = -1;
                this._tool.SecondaryDirection.K = 0;

                vector = new Vallerix.Cmm.Server.Devices.Interface.tVector();
                retCode = CmcServer.i_TransformVector(_tool.SecondaryDirection, _mount, _alignment, ref vector);
                if (retCode != Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INF_NO_ERROR)
                {
                    ShowMessage("Failed to get rotated vector! (" + retCode + ")");
                    CmcServer.SetPassiveMode(true);
                    return;
                }
                this._tool.SecondaryDirection = vector;
            }

            retCode = CmcServer.i_SetTool(_tool);
            if (retCode != Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INF_NO_ERROR)
                ShowMessage("Failed to update tool!");

            retCode = CmcServer.i_AlignTool(_alignment);
            if (retCode != Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INF_NO_ERROR)
                ShowMessage("Failed to align tool! (" + retCode + ")");
            #endregion
            #region Get Calibration Data

            // Only the center is refreshed from the output boxes. Diameter, bounding, stem and
            // strategy remain those of the last Calibrate, and offset mode is turned off for the
            // qualify request.
            this._calib.OffsetOnly = false;
            try
            {
                this._calib.Sphere.Center.I = Convert.ToDouble(txtSphereCenterI.Text);
                this._calib.Sphere.Center.J = Convert.ToDouble(txtSphereCenterJ.Text);
                this._calib.Sphere.Center.K = Convert.ToDouble(txtSphereCenterK.Text);
            }
            catch (System.Exception)
            {
                ShowMessage("Incomprehensible value in tool direction!");
                CmcServer.SetPassiveMode(true);
                return;
            }
            #endregion
            btnAbort.Visible = true;
            progressBarCalib.Visible = true;
            btnCalibrate.Enabled = false;
            btnQualify.Enabled = false;
            btnValidate.Enabled = false;

            // On refusal, Calibrate and Qualify are re-enabled and Validate stays disabled. The
            // result of an accepted request arrives in cmmServer_o_Qualified.
            retCode = CmcServer.i_Qualify(_calib);
            if (retCode != Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INF_NO_ERROR)
            {
                ShowMessage("Qualify failed! (" + retCode + ")");
                btnAbort.Visible = false;
                progressBarCalib.Visible = false;
                btnCalibrate.Enabled = true;
                btnQualify.Enabled = true;
                btnValidate.Enabled = false;
                return;
            }
        }
        
        /// <summary>
        /// Handles the result of both Qualify and ValidateCalib. On success it shows the results
        /// and, for modules other than Eagle.touch, lists the coefficients and may write them to
        /// the controller. It then writes the tools file. Every outcome ends with all three buttons
        /// unlocked, the validation flag cleared, the M950 wait and a switch to CNC mode.
        /// </summary>
        private void cmmServer_o_Qualified(CALIB_RETURN_CODE returnCode, tCalibrationResult calibrationResult)
        {
            CmcServer.SetPassiveMode(true);
            switch (returnCode)
            {
                case CALIB_RETURN_CODE.CAL_CALIBRATION_SUCCESS:
                    this.Invoke(new MethodInvoker(() =>
                    {
                        txtToolTipRadius.Text = calibrationResult.TipRadius.ToString();
                        txtSphereCenterI.Text = calibrationResult.SphereCenter.I.ToString();
                        txtSphereCenterJ.Text = calibrationResult.SphereCenter.J.ToString();
                        txtSphereCenterK.Text = calibrationResult.SphereCenter.K.ToString();
                        // The offset boxes are set through their Text, not their Value as in
                        // o_Calibrated.
                        this.txtToolOffsetI.Text = calibrationResult.ToolOffset.I.ToString();
                        this.txtToolOffsetJ.Text = calibrationResult.ToolOffset.J.ToString();
                        this.txtToolOffsetK.Text = calibrationResult.ToolOffset.K.ToString();
                        txtSigma.Text = calibrationResult.SigmaValue.ToString();
                        txtError.Text = calibrationResult.FormError.ToString();
                        txtPolynomialCoeff0.Text = "";
                        txtPolynomialCoeff1.Text = "";
                        txtPolynomialCoeff2.Text = "";
                        if (this._tool.ModuleType != CMM_PROBE_TYPE.PROBE_TYPE_EAGLE_TOUCH)
                        {
                            if (calibrationResult.PolynomialCoefficients.IsNonZero)
                            {
                                // Lists 20 rows, with column 2 in txtPolynomialCoeff0, which sits
                                // rightmost, and column 0 in txtPolynomialCoeff2, which sits
                                // leftmost. Read left to right, the three boxes show columns 0, 1
                                // and 2.
                                for (int index = 0; index < 20; index++)
                                {
                                    txtPolynomialCoeff0.Text += calibrationResult.PolynomialCoefficients[index, 2] + Environment.NewLine;
                                    txtPolynomialCoeff1.Text += calibrationResult.PolynomialCoefficients[index, 1] + Environment.NewLine;
                                    txtPolynomialCoeff2.Text += calibrationResult.PolynomialCoefficients[index, 0] + Environment.NewLine;
                                }
                            }

                            // Outside a validation run the user decides whether to store the home
                            // deflection, machine matrix and compensation matrix in _tool and send
                            // it with i_SetTool, whose return code is not checked. During a
                            // validation run the flag is cleared instead.
                            if (!_IsValidationActive)
                            {
                                var dr = MessageBox.Show(this, "Write polynomial coefficients to controller?", "Calibration", MessageBoxButtons.YesNo);
                                if (dr == System.Windows.Forms.DialogResult.Yes)
                                {
                                    this._tool.HomeOffset = calibrationResult.HomeDeflection;
                                    this._tool.MachineMatrix = calibrationResult.MachineCoefficients;
                                    this._tool.CompensationMatrix = calibrationResult.PolynomialCoefficients;
                                    CmcServer.i_SetTool(this._tool);
                                }
                            }
                            else
                                _IsValidationActive = false;
                        }
                    }));
                    // Runs after Invoke returns, so the file gets the _tool as possibly updated by
                    // the user's choice, together with the mount, head angles, sphere settings and
                    // raw result. It runs for every module type on success. Any failure while
                    // building the path or writing the file is swallowed.
                    try
                    {
                        var destPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData, System.Environment.SpecialFolderOption.Create) + @"\Vallerix\Vallerix.Cmm.Server\Config\VallerixMT\";
                        TConfigFileFactory.CreateToolsFile(destPath + "Tools.xthead", this._mount, this._tool, this._alignment, this._calib.Sphere, calibrationResult);
                    }
                    catch (System.Exception) { }
                    break;

                case CALIB_RETURN_CODE.CAL_ABORT:
                    this.Invoke(new MethodInvoker(() =>
                    {
                        ShowMessage("Calibration aborted!");
                    }));
                    break;

                case CALIB_RETURN_CODE.CAL_BUSY:
                    this.Invoke(new MethodInvoker(() =>
                    {
                        ShowMessage("Calibration already in progress!");
                    }));
                    break;

                case CALIB_RETURN_CODE.CAL_WORK_FAILED:
                    this.Invoke(new MethodInvoker(() =>
                    {
                        ShowMessage("Calibration failed!");
                    }));
                    break;
                default:
                    this.Invoke(new MethodInvoker(() =>
                    {
                        ShowMessage("Calibration error: " + returnCode);
                    }));
                    break;
            }
            // Unlocks every action button and clears the validation flag whatever the outcome, so
            // Validate becomes available after any qualify result.
            this.Invoke(new MethodInvoker(() =>
            {
                btnAbort.Visible = false;
                progressBarCalib.Visible = false;
                btnCalibrate.Enabled = true;
                btnQualify.Enabled = true;
                btnValidate.Enabled = true;
                _IsValidationActive = false;
            }));

            do { System.Threading.Thread.Sleep(100); } while (TalkCmc.Controller.SendQueryInt("M950") == 1);
            TalkCmc.Mode = CmcModes.CNC;
        }

        /// <summary>
        /// Repeats the last qualify request with no new input: it skips the sphere center and head
        /// angle checks and reuses _tool, _mount, _alignment and _calib as they are. For Eagle.scan
        /// the secondary direction is reset and transformed again, because the stored one is
        /// already transformed. The result goes to cmmServer_o_Qualified, where _IsValidationActive
        /// suppresses the write prompt.
        /// </summary>
        private void ValidateCalib()
        {
            CmcServer.SetPassiveMode(false);
            TalkCmc.Mode = CmcModes.Manual;

            Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE retCode;
            if (_tool.ModuleType == Vallerix.Cmm.Server.Devices.Interface.CMM_PROBE_TYPE.PROBE_TYPE_EAGLE_SCAN)
            {
                this._tool.SecondaryDirection.I = 0;
                this._tool.SecondaryDirection.J = -1;
                this._tool.SecondaryDirection.K = 0;

                Vallerix.Cmm.Server.Devices.Interface.tVector vector = new Vallerix.Cmm.Server.Devices.Interface.tVector();
                retCode = CmcServer.i_TransformVector(_tool.SecondaryDirection, _mount, _alignment, ref vector);
                if (retCode != Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INF_NO_ERROR)
                {
                    ShowMessage("Failed to get rotated vector! (" + retCode + ")");
                    // This exit clears the validation flag itself, because no o_Qualified result
                    // will follow to clear it.
                    _IsValidationActive = false;
                    CmcServer.SetPassiveMode(true);
                    return;
                }
                this._tool.SecondaryDirection = vector;
            }

            retCode = CmcServer.i_SetTool(_tool);
            if (retCode != Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INF_NO_ERROR)
                ShowMessage("Failed to update tool!");

            retCode = CmcServer.i_AlignTool(_alignment);
            if (retCode != Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INF_NO_ERROR)
                ShowMessage("Failed to align tool! (" + retCode + ")");

            this._calib.OffsetOnly = false;
            btnAbort.Visible = true;
            progressBarCalib.Visible = true;
            btnCalibrate.Enabled = false;
            btnQualify.Enabled = false;
            btnValidate.Enabled = false;
            retCode = CmcServer.i_Qualify(_calib);
            if (retCode != Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INF_NO_ERROR)
            {
                ShowMessage("Qualify failed! (" + retCode + ")");
                btnAbort.Visible = false;
                progressBarCalib.Visible = false;
                btnCalibrate.Enabled = true;
                btnQualify.Enabled = true;
                btnValidate.Enabled = true;
                _IsValidationActive = false;
                return;
            }
        }

        #endregion
        /// <summary>
        /// Rotates the probe head to the angles in txtPhA and txtPhB. A finished alignment is
        /// reported through CmcServer_o_AlignStatus.
        /// </summary>
        private void btnAlign_Click(object sender, EventArgs e)
        {
            if (!_IsProbeHeadConfigured)
            {
                ShowMessage("No probe head configured!");
                return;
            }

            if (CmcServer == null)
                return;

            // The initial value does not matter, because PHAngles_Validate first sets it to false.
            // The rotation result is not used here, since rotating is the purpose.
            var b = true;
            if (!PHAngles_Validate(ref b))
                return;

            var retCode = CmcServer.i_AlignTool(_alignment);
            if (retCode != RETURN_CODE.INF_NO_ERROR)
                ShowMessage("Align ProbeHead returned error (" + retCode.ToString() + ")!");
        }


        /// <summary>
        /// Returns the window to its state before any calibration: flags cleared, tool offset
        /// inputs set to 0, output boxes emptied, and only Calibrate enabled. _tool, _mount,
        /// _alignment and _calib keep their contents, but Qualify stays blocked because
        /// _IsSphereCenterDetermined is false.
        /// </summary>
        private void Reset()
        {
            this._IsSphereCenterDetermined = false;
            this._IsValidationActive = false;
            this._IsComputeOffset = false;
            this.txtToolOffsetI.Value = 0;
            this.txtToolOffsetJ.Value = 0;
            this.txtToolOffsetK.Value = 0;
            this.txtToolTipRadius.Text = "0";
            this.txtSphereCenterI.Text = "0";
            this.txtSphereCenterJ.Text = "0";
            this.txtSphereCenterK.Text = "0";
            this.txtPolynomialCoeff0.Text = "";
            this.txtPolynomialCoeff1.Text = "";
            this.txtPolynomialCoeff2.Text = "";
            this.txtSigma.Text = "";
            this.txtError.Text = "";
            btnCalibrate.Enabled = true;
            btnQualify.Enabled = false;
            btnValidate.Enabled = false;
        }

        /// <summary>
        /// Shows a modal box owned by this window with the caption "Calibration". The result
        /// handlers call it inside Invoke, so it runs on the UI thread.
        /// </summary>
        private void ShowMessage(string text)
        {
            MessageBox.Show(this, text, "Calibration");
        }

        /// <summary>
        /// Shared by the A and B angle boxes, so either one switches modes. Once a sphere center is
        /// known, any angle change selects tool offset mode and disables Qualify and Validate until
        /// a new calibration result. For example, calibrating at A = 0, then setting A = 7.5 and
        /// calibrating again sends an OffsetOnly run and fills the offset boxes. Before a center is
        /// known, a change keeps sphere center mode.
        /// </summary>
        private void txtPh_ValueChanged(object sender, EventArgs e)
        {
            if (this._IsSphereCenterDetermined)
            {
                this._IsComputeOffset = true;
                this.btnCalibrate.Text = "Determine tool offset";
                this.btnQualify.Enabled = false;
                this.btnValidate.Enabled = false;
            }
            else
            {
                this._IsComputeOffset = false;
                this.btnCalibrate.Text = "Determine sphere center";
            }
        }

        /// <summary>
        /// Any change of module type relabels Qualify and Validate (calibration matrix wording for
        /// every module but Eagle.touch) and calls Reset. Earlier results therefore cannot be
        /// qualified with a different module type.
        /// </summary>
        private void cmbModuleType_SelectedIndexChanged(object sender, EventArgs e)
        {
            var val = (CMM_PROBE_TYPE)this.cmbModuleType.SelectedValue;
            if (val == CMM_PROBE_TYPE.PROBE_TYPE_EAGLE_TOUCH)
            {
                this.btnQualify.Text = "Qualify";
                this.btnValidate.Text = "Validate";
            }
            else
            {
                this.btnQualify.Text = "Determine calibration matrix";
                this.btnValidate.Text = "Validate calibration matrix";
            }
            Reset();
        }

        /// <summary>
        /// Only switches the controller to CalibrationMatrix mode, the same mode
        /// CmcServer_o_AlignStatus selects after a finished alignment.
        /// </summary>
        private void btnHomeProbe_Click(object sender, EventArgs e)
        {
            TalkCmc.Mode = CmcModes.CalibrationMatrix;
        }

        /// <summary>
        /// Opens the help file's keyword index at "Calibration". The designer hides this button, so
        /// it has no effect unless it is shown elsewhere.
        /// </summary>
        private void btnHelp_Click(object sender, EventArgs e)
        {
            Help.ShowHelp(this, helpFilePath, HelpNavigator.KeywordIndex, "Calibration");
        }
    }
}
