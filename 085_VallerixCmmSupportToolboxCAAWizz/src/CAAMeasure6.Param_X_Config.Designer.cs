namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard {
    partial class CAAMeasure6Param_X_Config {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.GroupBox gbCMMLaserOP;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ProgressBar prgSignalStrengthLinear;
        private System.Windows.Forms.Button btnDirLin;
        private System.Windows.Forms.Button btnSyncReadings;
        private System.Windows.Forms.Button btnTestMove;
        private System.Windows.Forms.TextBox txtStep;
        private System.Windows.Forms.TextBox txtEnd;
        private System.Windows.Forms.TextBox txtStart;
        private System.Windows.Forms.Label labelStep;
        private System.Windows.Forms.Label labelEndCoordinate;
        private System.Windows.Forms.Label labelStart;
        private System.Windows.Forms.Button btnClearLaserError;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.TextBox txtVelocity;
        private System.Windows.Forms.Label lblVelocity;
        private System.Windows.Forms.GroupBox gbMirrorOffset;
        private System.Windows.Forms.Label lblOffZ;
        private System.Windows.Forms.Label lblOffY;
        private System.Windows.Forms.Label lblOffX;
        private System.Windows.Forms.TextBox tbMirrorOffsetZ;
        private System.Windows.Forms.TextBox tbMirrorOffsetY;
        private System.Windows.Forms.TextBox tbMirrorOffsetX;
        private System.Windows.Forms.TextBox txtAlignmentEnd;
        private System.Windows.Forms.TextBox txtAlignmentStart;
        private System.Windows.Forms.GroupBox gbLaserAlignment;
        private System.Windows.Forms.TextBox txtVelocityAlign;
        private System.Windows.Forms.Label lblMagnifyErrors;
        private System.Windows.Forms.PictureBox pbErrorImage;
        private System.Windows.Forms.Button btnJoystick;
        private System.Windows.Forms.Label lblLaserError;
        private System.Windows.Forms.Label txtUnitCtrlC;
        private System.Windows.Forms.TextBox txtControllerReadingComp;
        private System.Windows.Forms.Panel panelLeft;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.ProgressBar prgSignalStrengthStraight;
        private System.Windows.Forms.ProgressBar prgSignalStrengthAngular;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.GroupBox gbXDLaserDirections;
        private System.Windows.Forms.Label lblDirLin;
        private System.Windows.Forms.Button btnDirStrXX;
        private System.Windows.Forms.TextBox txtDirLin;
        private System.Windows.Forms.Label lblDirStrXX;
        private System.Windows.Forms.Label lblDirStrYY;
        private System.Windows.Forms.TextBox txtDirStrXX;
        private System.Windows.Forms.Button btnDirStrYY;
        private System.Windows.Forms.TextBox txtDirStrYY;
        private System.Windows.Forms.Label lblDirAngleA;
        private System.Windows.Forms.Button btnDirAngleA;
        private System.Windows.Forms.TextBox txtDirAngleA;
        private System.Windows.Forms.Label lblDirAngleB;
        private System.Windows.Forms.TextBox txtDirAngleB;
        private System.Windows.Forms.Button btnDirAngleB;
        private System.Windows.Forms.Label lblDirAngleC;
        private System.Windows.Forms.Button btnDirAngleC;
        private System.Windows.Forms.TextBox txtDirAngleC;
        private System.Windows.Forms.Label lblDeadPath;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.TextBox txtDeadPath;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.GroupBox gbCMMCoordinates;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.gbCMMLaserOP = new System.Windows.Forms.GroupBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.btnClearLaserError = new System.Windows.Forms.Button();
            this.btnSyncReadings = new System.Windows.Forms.Button();
            this.gbCMMCoordinates = new System.Windows.Forms.GroupBox();
            this.txtControllerReadingComp = new System.Windows.Forms.TextBox();
            this.txtUnitCtrlC = new System.Windows.Forms.Label();
            this.gbLaserAlignment = new System.Windows.Forms.GroupBox();
            this.btnJoystick = new System.Windows.Forms.Button();
            this.txtVelocityAlign = new System.Windows.Forms.TextBox();
            this.btnTestMove = new System.Windows.Forms.Button();
            this.txtAlignmentEnd = new System.Windows.Forms.TextBox();
            this.txtAlignmentStart = new System.Windows.Forms.TextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.txtVelocity = new System.Windows.Forms.TextBox();
            this.lblVelocity = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.txtStep = new System.Windows.Forms.TextBox();
            this.txtEnd = new System.Windows.Forms.TextBox();
            this.txtStart = new System.Windows.Forms.TextBox();
            this.labelStep = new System.Windows.Forms.Label();
            this.labelEndCoordinate = new System.Windows.Forms.Label();
            this.labelStart = new System.Windows.Forms.Label();
            this.prgSignalStrengthAngular = new System.Windows.Forms.ProgressBar();
            this.label6 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.prgSignalStrengthStraight = new System.Windows.Forms.ProgressBar();
            this.lblLaserError = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.prgSignalStrengthLinear = new System.Windows.Forms.ProgressBar();
            this.btnDirLin = new System.Windows.Forms.Button();
            this.gbMirrorOffset = new System.Windows.Forms.GroupBox();
            this.lblOffZ = new System.Windows.Forms.Label();
            this.lblOffY = new System.Windows.Forms.Label();
            this.lblOffX = new System.Windows.Forms.Label();
            this.tbMirrorOffsetZ = new System.Windows.Forms.TextBox();
            this.tbMirrorOffsetY = new System.Windows.Forms.TextBox();
            this.tbMirrorOffsetX = new System.Windows.Forms.TextBox();
            this.gbXDLaserDirections = new System.Windows.Forms.GroupBox();
            this.label7 = new System.Windows.Forms.Label();
            this.txtDirAngleC = new System.Windows.Forms.TextBox();
            this.btnDirAngleC = new System.Windows.Forms.Button();
            this.txtDeadPath = new System.Windows.Forms.TextBox();
            this.lblDeadPath = new System.Windows.Forms.Label();
            this.lblDirAngleC = new System.Windows.Forms.Label();
            this.txtDirAngleB = new System.Windows.Forms.TextBox();
            this.btnDirAngleB = new System.Windows.Forms.Button();
            this.lblDirAngleB = new System.Windows.Forms.Label();
            this.txtDirAngleA = new System.Windows.Forms.TextBox();
            this.btnDirAngleA = new System.Windows.Forms.Button();
            this.lblDirAngleA = new System.Windows.Forms.Label();
            this.txtDirStrYY = new System.Windows.Forms.TextBox();
            this.lblDirStrYY = new System.Windows.Forms.Label();
            this.txtDirStrXX = new System.Windows.Forms.TextBox();
            this.btnDirStrYY = new System.Windows.Forms.Button();
            this.lblDirStrXX = new System.Windows.Forms.Label();
            this.txtDirLin = new System.Windows.Forms.TextBox();
            this.lblDirLin = new System.Windows.Forms.Label();
            this.btnDirStrXX = new System.Windows.Forms.Button();
            this.lblMagnifyErrors = new System.Windows.Forms.Label();
            this.pbErrorImage = new System.Windows.Forms.PictureBox();
            this.panelLeft = new System.Windows.Forms.Panel();
            this.GroupBoxTitle.SuspendLayout();
            this.gbCMMLaserOP.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.gbCMMCoordinates.SuspendLayout();
            this.gbLaserAlignment.SuspendLayout();
            this.gbMirrorOffset.SuspendLayout();
            this.gbXDLaserDirections.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbErrorImage)).BeginInit();
            this.panelLeft.SuspendLayout();
            this.SuspendLayout();
            // 
            // GroupBoxTitle
            // 
            this.GroupBoxTitle.Controls.Add(this.gbXDLaserDirections);
            this.GroupBoxTitle.Controls.Add(this.gbCMMLaserOP);
            this.GroupBoxTitle.Controls.Add(this.panelLeft);
            this.GroupBoxTitle.Size = new System.Drawing.Size(765, 612);
            // 
            // gbCMMLaserOP
            // 
            this.gbCMMLaserOP.Controls.Add(this.groupBox1);
            this.gbCMMLaserOP.Controls.Add(this.gbCMMCoordinates);
            this.gbCMMLaserOP.Controls.Add(this.gbLaserAlignment);
            this.gbCMMLaserOP.Controls.Add(this.label4);
            this.gbCMMLaserOP.Controls.Add(this.txtVelocity);
            this.gbCMMLaserOP.Controls.Add(this.lblVelocity);
            this.gbCMMLaserOP.Controls.Add(this.label3);
            this.gbCMMLaserOP.Controls.Add(this.label2);
            this.gbCMMLaserOP.Controls.Add(this.txtStep);
            this.gbCMMLaserOP.Controls.Add(this.txtEnd);
            this.gbCMMLaserOP.Controls.Add(this.txtStart);
            this.gbCMMLaserOP.Controls.Add(this.labelStep);
            this.gbCMMLaserOP.Controls.Add(this.labelEndCoordinate);
            this.gbCMMLaserOP.Controls.Add(this.labelStart);
            this.gbCMMLaserOP.Dock = System.Windows.Forms.DockStyle.Top;
            this.gbCMMLaserOP.Location = new System.Drawing.Point(168, 18);
            this.gbCMMLaserOP.Margin = new System.Windows.Forms.Padding(2);
            this.gbCMMLaserOP.Name = "gbCMMLaserOP";
            this.gbCMMLaserOP.Padding = new System.Windows.Forms.Padding(2);
            this.gbCMMLaserOP.Size = new System.Drawing.Size(594, 208);
            this.gbCMMLaserOP.TabIndex = 50;
            this.gbCMMLaserOP.TabStop = false;
            this.gbCMMLaserOP.Text = "Alignment";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.btnClearLaserError);
            this.groupBox1.Controls.Add(this.btnSyncReadings);
            this.groupBox1.Location = new System.Drawing.Point(358, 95);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(200, 95);
            this.groupBox1.TabIndex = 102;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Laser Control";
            // 
            // btnClearLaserError
            // 
            this.btnClearLaserError.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnClearLaserError.Location = new System.Drawing.Point(20, 23);
            this.btnClearLaserError.Name = "btnClearLaserError";
            this.btnClearLaserError.Size = new System.Drawing.Size(162, 27);
            this.btnClearLaserError.TabIndex = 39;
            this.btnClearLaserError.Text = "Clear Laser error";
            this.btnClearLaserError.UseVisualStyleBackColor = true;
            this.btnClearLaserError.Click += new System.EventHandler(this.btnClearLaserError_Click);
            // 
            // btnSyncReadings
            // 
            this.btnSyncReadings.Enabled = false;
            this.btnSyncReadings.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSyncReadings.Location = new System.Drawing.Point(20, 57);
            this.btnSyncReadings.Margin = new System.Windows.Forms.Padding(2);
            this.btnSyncReadings.Name = "btnSyncReadings";
            this.btnSyncReadings.Size = new System.Drawing.Size(162, 27);
            this.btnSyncReadings.TabIndex = 59;
            this.btnSyncReadings.Text = "Sync Laser readings";
            this.btnSyncReadings.UseVisualStyleBackColor = true;
            this.btnSyncReadings.Click += new System.EventHandler(this.btnSyncReadings_Click);
            // 
            // gbCMMCoordinates
            // 
            this.gbCMMCoordinates.Controls.Add(this.txtControllerReadingComp);
            this.gbCMMCoordinates.Controls.Add(this.txtUnitCtrlC);
            this.gbCMMCoordinates.Location = new System.Drawing.Point(358, 20);
            this.gbCMMCoordinates.Name = "gbCMMCoordinates";
            this.gbCMMCoordinates.Size = new System.Drawing.Size(200, 64);
            this.gbCMMCoordinates.TabIndex = 101;
            this.gbCMMCoordinates.TabStop = false;
            this.gbCMMCoordinates.Text = "CMM Position";
            //
            // txtControllerReadingComp
            // 
            this.txtControllerReadingComp.BackColor = System.Drawing.Color.WhiteSmoke;
            this.txtControllerReadingComp.Location = new System.Drawing.Point(12, 26);
            this.txtControllerReadingComp.Margin = new System.Windows.Forms.Padding(2);
            this.txtControllerReadingComp.Name = "txtControllerReadingComp";
            this.txtControllerReadingComp.ReadOnly = true;
            this.txtControllerReadingComp.Size = new System.Drawing.Size(136, 22);
            this.txtControllerReadingComp.TabIndex = 97;
            //
            // txtUnitCtrlC
            // 
            this.txtUnitCtrlC.AutoSize = true;
            this.txtUnitCtrlC.Location = new System.Drawing.Point(154, 28);
            this.txtUnitCtrlC.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.txtUnitCtrlC.Name = "txtUnitCtrlC";
            this.txtUnitCtrlC.Size = new System.Drawing.Size(30, 16);
            this.txtUnitCtrlC.TabIndex = 98;
            this.txtUnitCtrlC.Text = "mm";
            //
            // gbLaserAlignment
            // 
            this.gbLaserAlignment.Controls.Add(this.btnJoystick);
            this.gbLaserAlignment.Controls.Add(this.txtVelocityAlign);
            this.gbLaserAlignment.Controls.Add(this.btnTestMove);
            this.gbLaserAlignment.Controls.Add(this.txtAlignmentEnd);
            this.gbLaserAlignment.Controls.Add(this.txtAlignmentStart);
            this.gbLaserAlignment.Location = new System.Drawing.Point(230, 20);
            this.gbLaserAlignment.Name = "gbLaserAlignment";
            this.gbLaserAlignment.Size = new System.Drawing.Size(112, 170);
            this.gbLaserAlignment.TabIndex = 77;
            this.gbLaserAlignment.TabStop = false;
            this.gbLaserAlignment.Text = "Alignment";
            // 
            // btnJoystick
            // 
            this.btnJoystick.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnJoystick.Location = new System.Drawing.Point(6, 134);
            this.btnJoystick.Margin = new System.Windows.Forms.Padding(2);
            this.btnJoystick.Name = "btnJoystick";
            this.btnJoystick.Size = new System.Drawing.Size(98, 28);
            this.btnJoystick.TabIndex = 82;
            this.btnJoystick.Text = "Joystick Mode";
            this.btnJoystick.UseVisualStyleBackColor = true;
            this.btnJoystick.Click += new System.EventHandler(this.btnJoystick_Click);
            // 
            // txtVelocityAlign
            // 
            this.txtVelocityAlign.Location = new System.Drawing.Point(6, 71);
            this.txtVelocityAlign.Name = "txtVelocityAlign";
            this.txtVelocityAlign.Size = new System.Drawing.Size(60, 22);
            this.txtVelocityAlign.TabIndex = 77;
            this.txtVelocityAlign.Text = "50";
            // 
            // btnTestMove
            // 
            this.btnTestMove.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnTestMove.Location = new System.Drawing.Point(6, 102);
            this.btnTestMove.Margin = new System.Windows.Forms.Padding(2);
            this.btnTestMove.Name = "btnTestMove";
            this.btnTestMove.Size = new System.Drawing.Size(98, 28);
            this.btnTestMove.TabIndex = 56;
            this.btnTestMove.Text = "Move To End";
            this.btnTestMove.UseVisualStyleBackColor = true;
            // 
            // txtAlignmentEnd
            // 
            this.txtAlignmentEnd.Location = new System.Drawing.Point(6, 45);
            this.txtAlignmentEnd.Name = "txtAlignmentEnd";
            this.txtAlignmentEnd.Size = new System.Drawing.Size(60, 22);
            this.txtAlignmentEnd.TabIndex = 76;
            // 
            // txtAlignmentStart
            // 
            this.txtAlignmentStart.Location = new System.Drawing.Point(6, 23);
            this.txtAlignmentStart.Name = "txtAlignmentStart";
            this.txtAlignmentStart.Size = new System.Drawing.Size(60, 22);
            this.txtAlignmentStart.TabIndex = 75;
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(107, 94);
            this.label4.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(49, 16);
            this.label4.TabIndex = 73;
            this.label4.Text = "[mm/s]";
            // 
            // txtVelocity
            // 
            this.txtVelocity.Location = new System.Drawing.Point(160, 91);
            this.txtVelocity.Margin = new System.Windows.Forms.Padding(2);
            this.txtVelocity.Name = "txtVelocity";
            this.txtVelocity.Size = new System.Drawing.Size(60, 22);
            this.txtVelocity.TabIndex = 72;
            this.txtVelocity.Text = "25";
            // 
            // lblVelocity
            // 
            this.lblVelocity.AutoSize = true;
            this.lblVelocity.Location = new System.Drawing.Point(12, 95);
            this.lblVelocity.Name = "lblVelocity";
            this.lblVelocity.Size = new System.Drawing.Size(56, 16);
            this.lblVelocity.TabIndex = 71;
            this.lblVelocity.Text = "Velocity";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(118, 68);
            this.label3.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(38, 16);
            this.label3.TabIndex = 70;
            this.label3.Text = "[mm]";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(118, 46);
            this.label2.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(38, 16);
            this.label2.TabIndex = 69;
            this.label2.Text = "[mm]";
            // 
            // txtStep
            // 
            this.txtStep.BackColor = System.Drawing.Color.WhiteSmoke;
            this.txtStep.Location = new System.Drawing.Point(160, 126);
            this.txtStep.Margin = new System.Windows.Forms.Padding(2);
            this.txtStep.Name = "txtStep";
            this.txtStep.ReadOnly = true;
            this.txtStep.Size = new System.Drawing.Size(60, 22);
            this.txtStep.TabIndex = 43;
            this.txtStep.Text = "20";
            // 
            // txtEnd
            // 
            this.txtEnd.BackColor = System.Drawing.Color.WhiteSmoke;
            this.txtEnd.Location = new System.Drawing.Point(160, 65);
            this.txtEnd.Margin = new System.Windows.Forms.Padding(2);
            this.txtEnd.Name = "txtEnd";
            this.txtEnd.ReadOnly = true;
            this.txtEnd.Size = new System.Drawing.Size(60, 22);
            this.txtEnd.TabIndex = 42;
            this.txtEnd.Text = "-620";
            // 
            // txtStart
            // 
            this.txtStart.BackColor = System.Drawing.Color.WhiteSmoke;
            this.txtStart.Location = new System.Drawing.Point(160, 43);
            this.txtStart.Margin = new System.Windows.Forms.Padding(2);
            this.txtStart.Name = "txtStart";
            this.txtStart.ReadOnly = true;
            this.txtStart.Size = new System.Drawing.Size(60, 22);
            this.txtStart.TabIndex = 41;
            this.txtStart.Text = "0";
            // 
            // labelStep
            // 
            this.labelStep.AutoSize = true;
            this.labelStep.Location = new System.Drawing.Point(12, 129);
            this.labelStep.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.labelStep.Name = "labelStep";
            this.labelStep.Size = new System.Drawing.Size(72, 16);
            this.labelStep.TabIndex = 40;
            this.labelStep.Text = "Step [mm]:";
            // 
            // labelEndCoordinate
            // 
            this.labelEndCoordinate.AutoSize = true;
            this.labelEndCoordinate.Location = new System.Drawing.Point(12, 68);
            this.labelEndCoordinate.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.labelEndCoordinate.Name = "labelEndCoordinate";
            this.labelEndCoordinate.Size = new System.Drawing.Size(101, 16);
            this.labelEndCoordinate.TabIndex = 39;
            this.labelEndCoordinate.Text = "End Coordinate";
            // 
            // labelStart
            // 
            this.labelStart.AutoSize = true;
            this.labelStart.Location = new System.Drawing.Point(12, 46);
            this.labelStart.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.labelStart.Name = "labelStart";
            this.labelStart.Size = new System.Drawing.Size(104, 16);
            this.labelStart.TabIndex = 38;
            this.labelStart.Text = "Start Coordinate";
            // 
            // prgSignalStrengthAngular
            // 
            this.prgSignalStrengthAngular.Location = new System.Drawing.Point(381, 50);
            this.prgSignalStrengthAngular.Name = "prgSignalStrengthAngular";
            this.prgSignalStrengthAngular.Size = new System.Drawing.Size(172, 16);
            this.prgSignalStrengthAngular.TabIndex = 102;
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(378, 30);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(115, 16);
            this.label6.TabIndex = 101;
            this.label6.Text = "Intensity (angular):";
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(193, 30);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(123, 16);
            this.label5.TabIndex = 100;
            this.label5.Text = "Intensity (straightn.):";
            // 
            // prgSignalStrengthStraight
            // 
            this.prgSignalStrengthStraight.Location = new System.Drawing.Point(196, 50);
            this.prgSignalStrengthStraight.Name = "prgSignalStrengthStraight";
            this.prgSignalStrengthStraight.Size = new System.Drawing.Size(172, 16);
            this.prgSignalStrengthStraight.TabIndex = 99;
            // 
            // lblLaserError
            // 
            this.lblLaserError.AutoSize = true;
            this.lblLaserError.ForeColor = System.Drawing.Color.Red;
            this.lblLaserError.Location = new System.Drawing.Point(27, 251);
            this.lblLaserError.Name = "lblLaserError";
            this.lblLaserError.Size = new System.Drawing.Size(82, 16);
            this.lblLaserError.TabIndex = 95;
            this.lblLaserError.Text = "Laser Status";
            this.lblLaserError.Visible = false;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(8, 30);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(103, 16);
            this.label1.TabIndex = 68;
            this.label1.Text = "Intensity (linear):";
            // 
            // prgSignalStrengthLinear
            // 
            this.prgSignalStrengthLinear.Location = new System.Drawing.Point(11, 50);
            this.prgSignalStrengthLinear.Name = "prgSignalStrengthLinear";
            this.prgSignalStrengthLinear.Size = new System.Drawing.Size(172, 16);
            this.prgSignalStrengthLinear.TabIndex = 67;
            // 
            // btnDirLin
            // 
            this.btnDirLin.Location = new System.Drawing.Point(141, 102);
            this.btnDirLin.Margin = new System.Windows.Forms.Padding(2);
            this.btnDirLin.Name = "btnDirLin";
            this.btnDirLin.Size = new System.Drawing.Size(42, 44);
            this.btnDirLin.TabIndex = 66;
            this.btnDirLin.Text = "+/-";
            this.btnDirLin.UseVisualStyleBackColor = true;
            this.btnDirLin.Click += new System.EventHandler(this.btnReverse_Click);
            // 
            // gbMirrorOffset
            // 
            this.gbMirrorOffset.Controls.Add(this.lblOffZ);
            this.gbMirrorOffset.Controls.Add(this.lblOffY);
            this.gbMirrorOffset.Controls.Add(this.lblOffX);
            this.gbMirrorOffset.Controls.Add(this.tbMirrorOffsetZ);
            this.gbMirrorOffset.Controls.Add(this.tbMirrorOffsetY);
            this.gbMirrorOffset.Controls.Add(this.tbMirrorOffsetX);
            this.gbMirrorOffset.Location = new System.Drawing.Point(15, 11);
            this.gbMirrorOffset.Name = "gbMirrorOffset";
            this.gbMirrorOffset.Size = new System.Drawing.Size(140, 135);
            this.gbMirrorOffset.TabIndex = 77;
            this.gbMirrorOffset.TabStop = false;
            this.gbMirrorOffset.Text = "Offset of reflector to base of CMM quill:";
            // 
            // lblOffZ
            // 
            this.lblOffZ.AutoSize = true;
            this.lblOffZ.Location = new System.Drawing.Point(11, 102);
            this.lblOffZ.Name = "lblOffZ";
            this.lblOffZ.Size = new System.Drawing.Size(52, 16);
            this.lblOffZ.TabIndex = 5;
            this.lblOffZ.Text = "Z [mm]:";
            // 
            // lblOffY
            // 
            this.lblOffY.AutoSize = true;
            this.lblOffY.Location = new System.Drawing.Point(12, 75);
            this.lblOffY.Name = "lblOffY";
            this.lblOffY.Size = new System.Drawing.Size(53, 16);
            this.lblOffY.TabIndex = 4;
            this.lblOffY.Text = "Y [mm]:";
            // 
            // lblOffX
            // 
            this.lblOffX.AutoSize = true;
            this.lblOffX.Location = new System.Drawing.Point(12, 47);
            this.lblOffX.Name = "lblOffX";
            this.lblOffX.Size = new System.Drawing.Size(52, 16);
            this.lblOffX.TabIndex = 3;
            this.lblOffX.Text = "X [mm]:";
            // 
            // tbMirrorOffsetZ
            // 
            this.tbMirrorOffsetZ.Location = new System.Drawing.Point(68, 100);
            this.tbMirrorOffsetZ.Name = "tbMirrorOffsetZ";
            this.tbMirrorOffsetZ.Size = new System.Drawing.Size(54, 22);
            this.tbMirrorOffsetZ.TabIndex = 2;
            this.tbMirrorOffsetZ.Text = "0";
            this.tbMirrorOffsetZ.TextChanged += new System.EventHandler(this.tbMirrorOffset_TextChanged);
            // 
            // tbMirrorOffsetY
            // 
            this.tbMirrorOffsetY.Location = new System.Drawing.Point(68, 72);
            this.tbMirrorOffsetY.Name = "tbMirrorOffsetY";
            this.tbMirrorOffsetY.Size = new System.Drawing.Size(54, 22);
            this.tbMirrorOffsetY.TabIndex = 1;
            this.tbMirrorOffsetY.Text = "0";
            this.tbMirrorOffsetY.TextChanged += new System.EventHandler(this.tbMirrorOffset_TextChanged);
            // 
            // tbMirrorOffsetX
            // 
            this.tbMirrorOffsetX.Location = new System.Drawing.Point(68, 44);
            this.tbMirrorOffsetX.Name = "tbMirrorOffsetX";
            this.tbMirrorOffsetX.Size = new System.Drawing.Size(54, 22);
            this.tbMirrorOffsetX.TabIndex = 0;
            this.tbMirrorOffsetX.Text = "0";
            this.tbMirrorOffsetX.TextChanged += new System.EventHandler(this.tbMirrorOffset_TextChanged);
            // 
            // gbXDLaserDirections
            // 
            this.gbXDLaserDirections.Controls.Add(this.lblLaserError);
            this.gbXDLaserDirections.Controls.Add(this.label6);
            this.gbXDLaserDirections.Controls.Add(this.prgSignalStrengthAngular);
            this.gbXDLaserDirections.Controls.Add(this.label7);
            this.gbXDLaserDirections.Controls.Add(this.txtDirAngleC);
            this.gbXDLaserDirections.Controls.Add(this.btnDirAngleC);
            this.gbXDLaserDirections.Controls.Add(this.txtDeadPath);
            this.gbXDLaserDirections.Controls.Add(this.lblDeadPath);
            this.gbXDLaserDirections.Controls.Add(this.label5);
            this.gbXDLaserDirections.Controls.Add(this.lblDirAngleC);
            this.gbXDLaserDirections.Controls.Add(this.prgSignalStrengthStraight);
            this.gbXDLaserDirections.Controls.Add(this.txtDirAngleB);
            this.gbXDLaserDirections.Controls.Add(this.btnDirAngleB);
            this.gbXDLaserDirections.Controls.Add(this.lblDirAngleB);
            this.gbXDLaserDirections.Controls.Add(this.txtDirAngleA);
            this.gbXDLaserDirections.Controls.Add(this.btnDirAngleA);
            this.gbXDLaserDirections.Controls.Add(this.lblDirAngleA);
            this.gbXDLaserDirections.Controls.Add(this.txtDirStrYY);
            this.gbXDLaserDirections.Controls.Add(this.lblDirStrYY);
            this.gbXDLaserDirections.Controls.Add(this.txtDirStrXX);
            this.gbXDLaserDirections.Controls.Add(this.btnDirStrYY);
            this.gbXDLaserDirections.Controls.Add(this.lblDirStrXX);
            this.gbXDLaserDirections.Controls.Add(this.txtDirLin);
            this.gbXDLaserDirections.Controls.Add(this.label1);
            this.gbXDLaserDirections.Controls.Add(this.lblDirLin);
            this.gbXDLaserDirections.Controls.Add(this.prgSignalStrengthLinear);
            this.gbXDLaserDirections.Controls.Add(this.btnDirStrXX);
            this.gbXDLaserDirections.Controls.Add(this.btnDirLin);
            this.gbXDLaserDirections.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gbXDLaserDirections.Location = new System.Drawing.Point(168, 226);
            this.gbXDLaserDirections.Name = "gbXDLaserDirections";
            this.gbXDLaserDirections.Size = new System.Drawing.Size(594, 383);
            this.gbXDLaserDirections.TabIndex = 83;
            this.gbXDLaserDirections.TabStop = false;
            this.gbXDLaserDirections.Text = "Measurement Configuration";
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(253, 288);
            this.label7.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(30, 16);
            this.label7.TabIndex = 100;
            this.label7.Text = "mm";
            // 
            // txtDirAngleC
            // 
            this.txtDirAngleC.Font = new System.Drawing.Font("Microsoft Sans Serif", 24F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtDirAngleC.Location = new System.Drawing.Point(381, 251);
            this.txtDirAngleC.Name = "txtDirAngleC";
            this.txtDirAngleC.ReadOnly = true;
            this.txtDirAngleC.Size = new System.Drawing.Size(130, 44);
            this.txtDirAngleC.TabIndex = 83;
            // 
            // btnDirAngleC
            // 
            this.btnDirAngleC.Location = new System.Drawing.Point(511, 251);
            this.btnDirAngleC.Margin = new System.Windows.Forms.Padding(2);
            this.btnDirAngleC.Name = "btnDirAngleC";
            this.btnDirAngleC.Size = new System.Drawing.Size(42, 44);
            this.btnDirAngleC.TabIndex = 82;
            this.btnDirAngleC.Text = "+/-";
            this.btnDirAngleC.UseVisualStyleBackColor = true;
            this.btnDirAngleC.Click += new System.EventHandler(this.btnDirAngleC_Click);
            // 
            // txtDeadPath
            // 
            this.txtDeadPath.Location = new System.Drawing.Point(141, 285);
            this.txtDeadPath.Name = "txtDeadPath";
            this.txtDeadPath.Size = new System.Drawing.Size(107, 22);
            this.txtDeadPath.TabIndex = 6;
            this.txtDeadPath.Text = "0";
            // 
            // lblDeadPath
            // 
            this.lblDeadPath.AutoSize = true;
            this.lblDeadPath.Location = new System.Drawing.Point(27, 288);
            this.lblDeadPath.Name = "lblDeadPath";
            this.lblDeadPath.Size = new System.Drawing.Size(74, 16);
            this.lblDeadPath.TabIndex = 99;
            this.lblDeadPath.Text = "Dead path:";
            // 
            // lblDirAngleC
            // 
            this.lblDirAngleC.AutoSize = true;
            this.lblDirAngleC.Location = new System.Drawing.Point(381, 232);
            this.lblDirAngleC.Name = "lblDirAngleC";
            this.lblDirAngleC.Size = new System.Drawing.Size(118, 16);
            this.lblDirAngleC.TabIndex = 81;
            this.lblDirAngleC.Text = "Roll (XRX) [μ/mm]:";
            // 
            // txtDirAngleB
            // 
            this.txtDirAngleB.Font = new System.Drawing.Font("Microsoft Sans Serif", 24F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtDirAngleB.Location = new System.Drawing.Point(381, 176);
            this.txtDirAngleB.Name = "txtDirAngleB";
            this.txtDirAngleB.ReadOnly = true;
            this.txtDirAngleB.Size = new System.Drawing.Size(130, 44);
            this.txtDirAngleB.TabIndex = 80;
            // 
            // btnDirAngleB
            // 
            this.btnDirAngleB.Location = new System.Drawing.Point(511, 176);
            this.btnDirAngleB.Margin = new System.Windows.Forms.Padding(2);
            this.btnDirAngleB.Name = "btnDirAngleB";
            this.btnDirAngleB.Size = new System.Drawing.Size(42, 44);
            this.btnDirAngleB.TabIndex = 79;
            this.btnDirAngleB.Text = "+/-";
            this.btnDirAngleB.UseVisualStyleBackColor = true;
            this.btnDirAngleB.Click += new System.EventHandler(this.btnDirAngleB_Click);
            // 
            // lblDirAngleB
            // 
            this.lblDirAngleB.AutoSize = true;
            this.lblDirAngleB.Location = new System.Drawing.Point(381, 157);
            this.lblDirAngleB.Name = "lblDirAngleB";
            this.lblDirAngleB.Size = new System.Drawing.Size(122, 16);
            this.lblDirAngleB.TabIndex = 78;
            this.lblDirAngleB.Text = "Pitch (XRY) [μ/mm]:";
            // 
            // txtDirAngleA
            // 
            this.txtDirAngleA.Font = new System.Drawing.Font("Microsoft Sans Serif", 24F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtDirAngleA.Location = new System.Drawing.Point(381, 102);
            this.txtDirAngleA.Name = "txtDirAngleA";
            this.txtDirAngleA.ReadOnly = true;
            this.txtDirAngleA.Size = new System.Drawing.Size(130, 44);
            this.txtDirAngleA.TabIndex = 77;
            // 
            // btnDirAngleA
            // 
            this.btnDirAngleA.Location = new System.Drawing.Point(511, 102);
            this.btnDirAngleA.Margin = new System.Windows.Forms.Padding(2);
            this.btnDirAngleA.Name = "btnDirAngleA";
            this.btnDirAngleA.Size = new System.Drawing.Size(42, 44);
            this.btnDirAngleA.TabIndex = 76;
            this.btnDirAngleA.Text = "+/-";
            this.btnDirAngleA.UseVisualStyleBackColor = true;
            this.btnDirAngleA.Click += new System.EventHandler(this.btnDirAngleA_Click);
            // 
            // lblDirAngleA
            // 
            this.lblDirAngleA.AutoSize = true;
            this.lblDirAngleA.Location = new System.Drawing.Point(381, 83);
            this.lblDirAngleA.Name = "lblDirAngleA";
            this.lblDirAngleA.Size = new System.Drawing.Size(119, 16);
            this.lblDirAngleA.TabIndex = 75;
            this.lblDirAngleA.Text = "Yaw (XRZ) [μ/mm]:";
            // 
            // txtDirStrYY
            // 
            this.txtDirStrYY.Font = new System.Drawing.Font("Microsoft Sans Serif", 24F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtDirStrYY.Location = new System.Drawing.Point(196, 176);
            this.txtDirStrYY.Name = "txtDirStrYY";
            this.txtDirStrYY.ReadOnly = true;
            this.txtDirStrYY.Size = new System.Drawing.Size(130, 44);
            this.txtDirStrYY.TabIndex = 74;
            // 
            // lblDirStrYY
            // 
            this.lblDirStrYY.AutoSize = true;
            this.lblDirStrYY.Location = new System.Drawing.Point(194, 157);
            this.lblDirStrYY.Name = "lblDirStrYY";
            this.lblDirStrYY.Size = new System.Drawing.Size(141, 16);
            this.lblDirStrYY.TabIndex = 73;
            this.lblDirStrYY.Text = "Straightness (XDZ): [μ]";
            // 
            // txtDirStrXX
            // 
            this.txtDirStrXX.Font = new System.Drawing.Font("Microsoft Sans Serif", 24F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtDirStrXX.Location = new System.Drawing.Point(196, 102);
            this.txtDirStrXX.Name = "txtDirStrXX";
            this.txtDirStrXX.ReadOnly = true;
            this.txtDirStrXX.Size = new System.Drawing.Size(130, 44);
            this.txtDirStrXX.TabIndex = 72;
            // 
            // btnDirStrYY
            // 
            this.btnDirStrYY.Location = new System.Drawing.Point(326, 176);
            this.btnDirStrYY.Margin = new System.Windows.Forms.Padding(2);
            this.btnDirStrYY.Name = "btnDirStrYY";
            this.btnDirStrYY.Size = new System.Drawing.Size(42, 44);
            this.btnDirStrYY.TabIndex = 71;
            this.btnDirStrYY.Text = "+/-";
            this.btnDirStrYY.UseVisualStyleBackColor = true;
            this.btnDirStrYY.Click += new System.EventHandler(this.btnDirStrYY_Click);
            // 
            // lblDirStrXX
            // 
            this.lblDirStrXX.AutoSize = true;
            this.lblDirStrXX.Location = new System.Drawing.Point(194, 83);
            this.lblDirStrXX.Name = "lblDirStrXX";
            this.lblDirStrXX.Size = new System.Drawing.Size(141, 16);
            this.lblDirStrXX.TabIndex = 70;
            this.lblDirStrXX.Text = "Straightness (XDY) [μ]:";
            // 
            // txtDirLin
            // 
            this.txtDirLin.Font = new System.Drawing.Font("Microsoft Sans Serif", 24F);
            this.txtDirLin.Location = new System.Drawing.Point(11, 102);
            this.txtDirLin.Name = "txtDirLin";
            this.txtDirLin.ReadOnly = true;
            this.txtDirLin.Size = new System.Drawing.Size(130, 44);
            this.txtDirLin.TabIndex = 69;
            // 
            // lblDirLin
            // 
            this.lblDirLin.AutoSize = true;
            this.lblDirLin.Location = new System.Drawing.Point(11, 83);
            this.lblDirLin.Name = "lblDirLin";
            this.lblDirLin.Size = new System.Drawing.Size(105, 16);
            this.lblDirLin.TabIndex = 68;
            this.lblDirLin.Text = "Linear (XDX) [μ]:";
            // 
            // btnDirStrXX
            // 
            this.btnDirStrXX.Location = new System.Drawing.Point(326, 102);
            this.btnDirStrXX.Margin = new System.Windows.Forms.Padding(2);
            this.btnDirStrXX.Name = "btnDirStrXX";
            this.btnDirStrXX.Size = new System.Drawing.Size(42, 44);
            this.btnDirStrXX.TabIndex = 67;
            this.btnDirStrXX.Text = "+/-";
            this.btnDirStrXX.UseVisualStyleBackColor = true;
            this.btnDirStrXX.Click += new System.EventHandler(this.btnDirStrXX_Click);
            //
            // lblMagnifyErrors
            // 
            this.lblMagnifyErrors.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblMagnifyErrors.AutoSize = true;
            this.lblMagnifyErrors.Location = new System.Drawing.Point(13, 563);
            this.lblMagnifyErrors.Name = "lblMagnifyErrors";
            this.lblMagnifyErrors.Size = new System.Drawing.Size(101, 16);
            this.lblMagnifyErrors.TabIndex = 82;
            this.lblMagnifyErrors.Text = "Click to magnify";
            // 
            // pbErrorImage
            // 
            this.pbErrorImage.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.pbErrorImage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pbErrorImage.Image = global::Vallerix.Cmm.Support.Toolbox.CAAWizzard.Properties.Resources.Portal_Direction_Labels_s;
            this.pbErrorImage.Location = new System.Drawing.Point(15, 453);
            this.pbErrorImage.Name = "pbErrorImage";
            this.pbErrorImage.Size = new System.Drawing.Size(140, 107);
            this.pbErrorImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.pbErrorImage.TabIndex = 81;
            this.pbErrorImage.TabStop = false;
            this.pbErrorImage.Click += new System.EventHandler(this.pbErrorImage_Click);
            // 
            // panelLeft
            // 
            this.panelLeft.Controls.Add(this.pbErrorImage);
            this.panelLeft.Controls.Add(this.gbMirrorOffset);
            this.panelLeft.Controls.Add(this.lblMagnifyErrors);
            this.panelLeft.Dock = System.Windows.Forms.DockStyle.Left;
            this.panelLeft.Location = new System.Drawing.Point(3, 18);
            this.panelLeft.Name = "panelLeft";
            this.panelLeft.Size = new System.Drawing.Size(165, 591);
            this.panelLeft.TabIndex = 87;
            // 
            // CAAMeasure6Param_X_Config
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Name = "CAAMeasure6Param_X_Config";
            this.Size = new System.Drawing.Size(765, 612);
            this.GroupBoxTitle.ResumeLayout(false);
            this.gbCMMLaserOP.ResumeLayout(false);
            this.gbCMMLaserOP.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.gbCMMCoordinates.ResumeLayout(false);
            this.gbCMMCoordinates.PerformLayout();
            this.gbLaserAlignment.ResumeLayout(false);
            this.gbLaserAlignment.PerformLayout();
            this.gbMirrorOffset.ResumeLayout(false);
            this.gbMirrorOffset.PerformLayout();
            this.gbXDLaserDirections.ResumeLayout(false);
            this.gbXDLaserDirections.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbErrorImage)).EndInit();
            this.panelLeft.ResumeLayout(false);
            this.panelLeft.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
