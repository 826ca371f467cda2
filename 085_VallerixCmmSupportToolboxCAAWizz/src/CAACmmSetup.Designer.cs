namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    partial class CAACmmSetup
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Komponentendesigner generierter Code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.cbCMMGeometry = new System.Windows.Forms.ComboBox();
            this.lblCMMGeometry = new System.Windows.Forms.Label();
            this.lblHomeWarning = new System.Windows.Forms.Label();
            this.lblZ = new System.Windows.Forms.Label();
            this.txtStartX = new System.Windows.Forms.TextBox();
            this.txtEndX = new System.Windows.Forms.TextBox();
            this.txtStepX = new System.Windows.Forms.TextBox();
            this.txtStartY = new System.Windows.Forms.TextBox();
            this.txtEndY = new System.Windows.Forms.TextBox();
            this.txtStepY = new System.Windows.Forms.TextBox();
            this.txtStartZ = new System.Windows.Forms.TextBox();
            this.txtEndZ = new System.Windows.Forms.TextBox();
            this.txtStepZ = new System.Windows.Forms.TextBox();
            this.lblX = new System.Windows.Forms.Label();
            this.lblY = new System.Windows.Forms.Label();
            this.label9 = new System.Windows.Forms.Label();
            this.label10 = new System.Windows.Forms.Label();
            this.label11 = new System.Windows.Forms.Label();
            this.lblDPRAMErr = new System.Windows.Forms.Label();
            this.lblToolOffset = new System.Windows.Forms.Label();
            this.tbToolOffsetX = new System.Windows.Forms.TextBox();
            this.tbToolOffsetY = new System.Windows.Forms.TextBox();
            this.tbToolOffsetZ = new System.Windows.Forms.TextBox();
            this.btnSetToolOffset = new System.Windows.Forms.Button();
            this.cbCMMPrimaryAxis = new System.Windows.Forms.ComboBox();
            this.lblPrimaryAxis = new System.Windows.Forms.Label();
            this.txtToolOffsetLength = new System.Windows.Forms.TextBox();
            this.lblVecLength = new System.Windows.Forms.Label();
            this.cbCMMSecondaryAxis = new System.Windows.Forms.ComboBox();
            this.lblSecondaryAxis = new System.Windows.Forms.Label();
            this.gbAxesConfiguration = new System.Windows.Forms.GroupBox();
            this.cbCMMTertiaryAxis = new System.Windows.Forms.ComboBox();
            this.lblTertiaryAxis = new System.Windows.Forms.Label();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.gbDefaultToolOffset = new System.Windows.Forms.GroupBox();
            this.gbCompVolume = new System.Windows.Forms.GroupBox();
            this.txtDimensionZ = new System.Windows.Forms.TextBox();
            this.txtDimensionY = new System.Windows.Forms.TextBox();
            this.txtDimensionX = new System.Windows.Forms.TextBox();
            this.lblDimension = new System.Windows.Forms.Label();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.GroupBoxTitle.SuspendLayout();
            this.gbAxesConfiguration.SuspendLayout();
            this.gbDefaultToolOffset.SuspendLayout();
            this.gbCompVolume.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // GroupBoxTitle
            // 
            this.GroupBoxTitle.AutoSize = true;
            this.GroupBoxTitle.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.GroupBoxTitle.Controls.Add(this.gbCompVolume);
            this.GroupBoxTitle.Controls.Add(this.gbDefaultToolOffset);
            this.GroupBoxTitle.Controls.Add(this.gbAxesConfiguration);
            this.GroupBoxTitle.Controls.Add(this.pictureBox1);
            this.GroupBoxTitle.Controls.Add(this.lblDPRAMErr);
            this.GroupBoxTitle.Controls.Add(this.lblHomeWarning);
            this.GroupBoxTitle.Controls.Add(this.lblCMMGeometry);
            this.GroupBoxTitle.Controls.Add(this.cbCMMGeometry);
            this.GroupBoxTitle.Size = new System.Drawing.Size(750, 617);
            // 
            // cbCMMGeometry
            // 
            this.cbCMMGeometry.FormattingEnabled = true;
            this.cbCMMGeometry.Location = new System.Drawing.Point(162, 83);
            this.cbCMMGeometry.Name = "cbCMMGeometry";
            this.cbCMMGeometry.Size = new System.Drawing.Size(209, 24);
            this.cbCMMGeometry.TabIndex = 0;
            // 
            // lblCMMGeometry
            // 
            this.lblCMMGeometry.AutoSize = true;
            this.lblCMMGeometry.Location = new System.Drawing.Point(21, 86);
            this.lblCMMGeometry.Name = "lblCMMGeometry";
            this.lblCMMGeometry.Size = new System.Drawing.Size(91, 16);
            this.lblCMMGeometry.TabIndex = 1;
            this.lblCMMGeometry.Text = "Machine type:";
            // 
            // lblHomeWarning
            // 
            this.lblHomeWarning.AutoSize = true;
            this.lblHomeWarning.ForeColor = System.Drawing.Color.Red;
            this.lblHomeWarning.Location = new System.Drawing.Point(30, 38);
            this.lblHomeWarning.Name = "lblHomeWarning";
            this.lblHomeWarning.Size = new System.Drawing.Size(350, 16);
            this.lblHomeWarning.TabIndex = 2;
            this.lblHomeWarning.Text = "Machine is not homed!    Please home before proceeding!";
            // 
            // lblZ
            // 
            this.lblZ.AutoSize = true;
            this.lblZ.Location = new System.Drawing.Point(536, 21);
            this.lblZ.Name = "lblZ";
            this.lblZ.Size = new System.Drawing.Size(44, 16);
            this.lblZ.TabIndex = 4;
            this.lblZ.Text = "Z Axis";
            // 
            // txtStartX
            // 
            this.txtStartX.Location = new System.Drawing.Point(301, 41);
            this.txtStartX.Name = "txtStartX";
            this.txtStartX.Size = new System.Drawing.Size(100, 22);
            this.txtStartX.TabIndex = 7;
            this.txtStartX.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtNode_KeyPress);
            this.txtStartX.LostFocus += new System.EventHandler(this.txtCoordinates_TextChanged);
            // 
            // txtEndX
            // 
            this.txtEndX.Location = new System.Drawing.Point(301, 64);
            this.txtEndX.Name = "txtEndX";
            this.txtEndX.Size = new System.Drawing.Size(100, 22);
            this.txtEndX.TabIndex = 8;
            this.txtEndX.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtNode_KeyPress);
            this.txtEndX.LostFocus += new System.EventHandler(this.txtCoordinates_TextChanged);
            // 
            // txtStepX
            // 
            this.txtStepX.Location = new System.Drawing.Point(301, 87);
            this.txtStepX.Name = "txtStepX";
            this.txtStepX.Size = new System.Drawing.Size(100, 22);
            this.txtStepX.TabIndex = 9;
            this.txtStepX.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtNode_KeyPress);
            this.txtStepX.LostFocus += new System.EventHandler(this.txtCoordinates_TextChanged);
            // 
            // txtStartY
            // 
            this.txtStartY.Location = new System.Drawing.Point(407, 41);
            this.txtStartY.Name = "txtStartY";
            this.txtStartY.Size = new System.Drawing.Size(100, 22);
            this.txtStartY.TabIndex = 10;
            this.txtStartY.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtNode_KeyPress);
            this.txtStartY.LostFocus += new System.EventHandler(this.txtCoordinates_TextChanged);
            // 
            // txtEndY
            // 
            this.txtEndY.Location = new System.Drawing.Point(407, 64);
            this.txtEndY.Name = "txtEndY";
            this.txtEndY.Size = new System.Drawing.Size(100, 22);
            this.txtEndY.TabIndex = 11;
            this.txtEndY.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtNode_KeyPress);
            this.txtEndY.LostFocus += new System.EventHandler(this.txtCoordinates_TextChanged);
            // 
            // txtStepY
            // 
            this.txtStepY.Location = new System.Drawing.Point(407, 87);
            this.txtStepY.Name = "txtStepY";
            this.txtStepY.Size = new System.Drawing.Size(100, 22);
            this.txtStepY.TabIndex = 12;
            this.txtStepY.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtNode_KeyPress);
            this.txtStepY.LostFocus += new System.EventHandler(this.txtCoordinates_TextChanged);
            // 
            // txtStartZ
            // 
            this.txtStartZ.Location = new System.Drawing.Point(513, 41);
            this.txtStartZ.Name = "txtStartZ";
            this.txtStartZ.Size = new System.Drawing.Size(100, 22);
            this.txtStartZ.TabIndex = 13;
            this.txtStartZ.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtNode_KeyPress);
            this.txtStartZ.LostFocus += new System.EventHandler(this.txtCoordinates_TextChanged);
            // 
            // txtEndZ
            // 
            this.txtEndZ.Location = new System.Drawing.Point(513, 64);
            this.txtEndZ.Name = "txtEndZ";
            this.txtEndZ.Size = new System.Drawing.Size(100, 22);
            this.txtEndZ.TabIndex = 14;
            this.txtEndZ.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtNode_KeyPress);
            this.txtEndZ.LostFocus += new System.EventHandler(this.txtCoordinates_TextChanged);
            // 
            // txtStepZ
            // 
            this.txtStepZ.Location = new System.Drawing.Point(513, 87);
            this.txtStepZ.Name = "txtStepZ";
            this.txtStepZ.Size = new System.Drawing.Size(100, 22);
            this.txtStepZ.TabIndex = 15;
            this.txtStepZ.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtNode_KeyPress);
            this.txtStepZ.LostFocus += new System.EventHandler(this.txtCoordinates_TextChanged);
            // 
            // lblX
            // 
            this.lblX.AutoSize = true;
            this.lblX.Location = new System.Drawing.Point(329, 21);
            this.lblX.Name = "lblX";
            this.lblX.Size = new System.Drawing.Size(44, 16);
            this.lblX.TabIndex = 16;
            this.lblX.Text = "X Axis";
            // 
            // lblY
            // 
            this.lblY.AutoSize = true;
            this.lblY.Location = new System.Drawing.Point(434, 20);
            this.lblY.Name = "lblY";
            this.lblY.Size = new System.Drawing.Size(45, 16);
            this.lblY.TabIndex = 17;
            this.lblY.Text = "Y Axis";
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Location = new System.Drawing.Point(160, 44);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(135, 16);
            this.label9.TabIndex = 18;
            this.label9.Text = "Start coordinate [mm]";
            // 
            // label10
            // 
            this.label10.AutoSize = true;
            this.label10.Location = new System.Drawing.Point(163, 67);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(132, 16);
            this.label10.TabIndex = 19;
            this.label10.Text = "End coordinate [mm]";
            // 
            // label11
            // 
            this.label11.AutoSize = true;
            this.label11.Location = new System.Drawing.Point(197, 90);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(96, 16);
            this.label11.TabIndex = 20;
            this.label11.Text = "Step size [mm]";
            // 
            // lblDPRAMErr
            // 
            this.lblDPRAMErr.AutoSize = true;
            this.lblDPRAMErr.ForeColor = System.Drawing.Color.Red;
            this.lblDPRAMErr.Location = new System.Drawing.Point(30, 61);
            this.lblDPRAMErr.Name = "lblDPRAMErr";
            this.lblDPRAMErr.Size = new System.Drawing.Size(304, 16);
            this.lblDPRAMErr.TabIndex = 21;
            this.lblDPRAMErr.Text = "DPRAM buffers disabled => CAA cannot be used! ";
            // 
            // lblToolOffset
            // 
            this.lblToolOffset.AutoSize = true;
            this.lblToolOffset.Location = new System.Drawing.Point(21, 30);
            this.lblToolOffset.Name = "lblToolOffset";
            this.lblToolOffset.Size = new System.Drawing.Size(162, 16);
            this.lblToolOffset.TabIndex = 22;
            this.lblToolOffset.Text = "Default tool offset for GEC:";
            // 
            // tbToolOffsetX
            // 
            this.tbToolOffsetX.Location = new System.Drawing.Point(301, 27);
            this.tbToolOffsetX.Name = "tbToolOffsetX";
            this.tbToolOffsetX.Size = new System.Drawing.Size(100, 22);
            this.tbToolOffsetX.TabIndex = 23;
            this.tbToolOffsetX.Text = "0";
            this.tbToolOffsetX.TextChanged += new System.EventHandler(this.tbToolOffset_TextChanged);
            // 
            // tbToolOffsetY
            // 
            this.tbToolOffsetY.Location = new System.Drawing.Point(407, 27);
            this.tbToolOffsetY.Name = "tbToolOffsetY";
            this.tbToolOffsetY.Size = new System.Drawing.Size(100, 22);
            this.tbToolOffsetY.TabIndex = 24;
            this.tbToolOffsetY.Text = "0";
            this.tbToolOffsetY.TextChanged += new System.EventHandler(this.tbToolOffset_TextChanged);
            // 
            // tbToolOffsetZ
            // 
            this.tbToolOffsetZ.Location = new System.Drawing.Point(513, 27);
            this.tbToolOffsetZ.Name = "tbToolOffsetZ";
            this.tbToolOffsetZ.Size = new System.Drawing.Size(100, 22);
            this.tbToolOffsetZ.TabIndex = 25;
            this.tbToolOffsetZ.Text = "0";
            this.tbToolOffsetZ.TextChanged += new System.EventHandler(this.tbToolOffset_TextChanged);
            // 
            // btnSetToolOffset
            // 
            this.btnSetToolOffset.Location = new System.Drawing.Point(631, 27);
            this.btnSetToolOffset.Name = "btnSetToolOffset";
            this.btnSetToolOffset.Size = new System.Drawing.Size(75, 23);
            this.btnSetToolOffset.TabIndex = 26;
            this.btnSetToolOffset.Text = "Set";
            this.btnSetToolOffset.UseVisualStyleBackColor = true;
            this.btnSetToolOffset.Click += new System.EventHandler(this.btnSetToolOffset_Click);
            // 
            // cbCMMPrimaryAxis
            // 
            this.cbCMMPrimaryAxis.FormattingEnabled = true;
            this.cbCMMPrimaryAxis.Location = new System.Drawing.Point(146, 25);
            this.cbCMMPrimaryAxis.Name = "cbCMMPrimaryAxis";
            this.cbCMMPrimaryAxis.Size = new System.Drawing.Size(147, 24);
            this.cbCMMPrimaryAxis.TabIndex = 27;
            this.cbCMMPrimaryAxis.SelectedIndexChanged += new System.EventHandler(this.cbCMMPrimaryAxis_SelectedIndexChanged);
            // 
            // lblPrimaryAxis
            // 
            this.lblPrimaryAxis.AutoSize = true;
            this.lblPrimaryAxis.Location = new System.Drawing.Point(15, 28);
            this.lblPrimaryAxis.Name = "lblPrimaryAxis";
            this.lblPrimaryAxis.Size = new System.Drawing.Size(84, 16);
            this.lblPrimaryAxis.TabIndex = 28;
            this.lblPrimaryAxis.Text = "Primary axis:";
            this.toolTip1.SetToolTip(this.lblPrimaryAxis, "The primary axis is the one that moves all other axes");
            // 
            // txtToolOffsetLength
            // 
            this.txtToolOffsetLength.BackColor = System.Drawing.Color.WhiteSmoke;
            this.txtToolOffsetLength.Location = new System.Drawing.Point(301, 51);
            this.txtToolOffsetLength.Name = "txtToolOffsetLength";
            this.txtToolOffsetLength.ReadOnly = true;
            this.txtToolOffsetLength.Size = new System.Drawing.Size(100, 22);
            this.txtToolOffsetLength.TabIndex = 30;
            // 
            // lblVecLength
            // 
            this.lblVecLength.AutoSize = true;
            this.lblVecLength.Location = new System.Drawing.Point(140, 54);
            this.lblVecLength.Name = "lblVecLength";
            this.lblVecLength.Size = new System.Drawing.Size(155, 16);
            this.lblVecLength.TabIndex = 29;
            this.lblVecLength.Text = "Length of tool offset [mm]";
            // 
            // cbCMMSecondaryAxis
            // 
            this.cbCMMSecondaryAxis.Enabled = false;
            this.cbCMMSecondaryAxis.FormattingEnabled = true;
            this.cbCMMSecondaryAxis.Location = new System.Drawing.Point(146, 51);
            this.cbCMMSecondaryAxis.Name = "cbCMMSecondaryAxis";
            this.cbCMMSecondaryAxis.Size = new System.Drawing.Size(147, 24);
            this.cbCMMSecondaryAxis.TabIndex = 33;
            this.cbCMMSecondaryAxis.SelectedIndexChanged += new System.EventHandler(this.cbCMMSecondaryAxis_SelectedIndexChanged);
            // 
            // lblSecondaryAxis
            // 
            this.lblSecondaryAxis.AutoSize = true;
            this.lblSecondaryAxis.Location = new System.Drawing.Point(15, 54);
            this.lblSecondaryAxis.Name = "lblSecondaryAxis";
            this.lblSecondaryAxis.Size = new System.Drawing.Size(104, 16);
            this.lblSecondaryAxis.TabIndex = 32;
            this.lblSecondaryAxis.Text = "Secondary axis:";
            this.toolTip1.SetToolTip(this.lblSecondaryAxis, "The second axis is only moved by the first axis");
            // 
            // gbAxesConfiguration
            // 
            this.gbAxesConfiguration.Controls.Add(this.cbCMMSecondaryAxis);
            this.gbAxesConfiguration.Controls.Add(this.cbCMMTertiaryAxis);
            this.gbAxesConfiguration.Controls.Add(this.cbCMMPrimaryAxis);
            this.gbAxesConfiguration.Controls.Add(this.lblTertiaryAxis);
            this.gbAxesConfiguration.Controls.Add(this.lblPrimaryAxis);
            this.gbAxesConfiguration.Controls.Add(this.lblSecondaryAxis);
            this.gbAxesConfiguration.Location = new System.Drawing.Point(16, 124);
            this.gbAxesConfiguration.Name = "gbAxesConfiguration";
            this.gbAxesConfiguration.Size = new System.Drawing.Size(309, 114);
            this.gbAxesConfiguration.TabIndex = 36;
            this.gbAxesConfiguration.TabStop = false;
            this.gbAxesConfiguration.Text = "Machine Configuration";
            // 
            // cbCMMTertiaryAxis
            // 
            this.cbCMMTertiaryAxis.Enabled = false;
            this.cbCMMTertiaryAxis.FormattingEnabled = true;
            this.cbCMMTertiaryAxis.Location = new System.Drawing.Point(146, 77);
            this.cbCMMTertiaryAxis.Name = "cbCMMTertiaryAxis";
            this.cbCMMTertiaryAxis.Size = new System.Drawing.Size(147, 24);
            this.cbCMMTertiaryAxis.TabIndex = 35;
            // 
            // lblTertiaryAxis
            // 
            this.lblTertiaryAxis.AutoSize = true;
            this.lblTertiaryAxis.Location = new System.Drawing.Point(15, 80);
            this.lblTertiaryAxis.Name = "lblTertiaryAxis";
            this.lblTertiaryAxis.Size = new System.Drawing.Size(84, 16);
            this.lblTertiaryAxis.TabIndex = 34;
            this.lblTertiaryAxis.Text = "Tertiary axis:";
            this.toolTip1.SetToolTip(this.lblTertiaryAxis, "The third axis is moved by the first and second axis");
            // 
            // gbDefaultToolOffset
            // 
            this.gbDefaultToolOffset.Controls.Add(this.lblToolOffset);
            this.gbDefaultToolOffset.Controls.Add(this.tbToolOffsetX);
            this.gbDefaultToolOffset.Controls.Add(this.tbToolOffsetY);
            this.gbDefaultToolOffset.Controls.Add(this.txtToolOffsetLength);
            this.gbDefaultToolOffset.Controls.Add(this.tbToolOffsetZ);
            this.gbDefaultToolOffset.Controls.Add(this.lblVecLength);
            this.gbDefaultToolOffset.Controls.Add(this.btnSetToolOffset);
            this.gbDefaultToolOffset.Location = new System.Drawing.Point(16, 509);
            this.gbDefaultToolOffset.Name = "gbDefaultToolOffset";
            this.gbDefaultToolOffset.Size = new System.Drawing.Size(728, 87);
            this.gbDefaultToolOffset.TabIndex = 37;
            this.gbDefaultToolOffset.TabStop = false;
            this.gbDefaultToolOffset.Text = "Default Tool Offset";
            // 
            // gbCompVolume
            // 
            this.gbCompVolume.Controls.Add(this.txtDimensionZ);
            this.gbCompVolume.Controls.Add(this.txtDimensionY);
            this.gbCompVolume.Controls.Add(this.txtDimensionX);
            this.gbCompVolume.Controls.Add(this.lblDimension);
            this.gbCompVolume.Controls.Add(this.label9);
            this.gbCompVolume.Controls.Add(this.lblZ);
            this.gbCompVolume.Controls.Add(this.txtStartX);
            this.gbCompVolume.Controls.Add(this.txtEndX);
            this.gbCompVolume.Controls.Add(this.txtStepX);
            this.gbCompVolume.Controls.Add(this.label11);
            this.gbCompVolume.Controls.Add(this.txtStartY);
            this.gbCompVolume.Controls.Add(this.label10);
            this.gbCompVolume.Controls.Add(this.txtEndY);
            this.gbCompVolume.Controls.Add(this.txtStepY);
            this.gbCompVolume.Controls.Add(this.lblY);
            this.gbCompVolume.Controls.Add(this.txtStartZ);
            this.gbCompVolume.Controls.Add(this.lblX);
            this.gbCompVolume.Controls.Add(this.txtEndZ);
            this.gbCompVolume.Controls.Add(this.txtStepZ);
            this.gbCompVolume.Location = new System.Drawing.Point(16, 360);
            this.gbCompVolume.Name = "gbCompVolume";
            this.gbCompVolume.Size = new System.Drawing.Size(728, 143);
            this.gbCompVolume.TabIndex = 38;
            this.gbCompVolume.TabStop = false;
            this.gbCompVolume.Text = "Volume to be compensated";
            // 
            // txtDimensionZ
            // 
            this.txtDimensionZ.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(248)))), ((int)(((byte)(248)))), ((int)(((byte)(248)))));
            this.txtDimensionZ.Enabled = false;
            this.txtDimensionZ.Location = new System.Drawing.Point(513, 110);
            this.txtDimensionZ.Name = "txtDimensionZ";
            this.txtDimensionZ.Size = new System.Drawing.Size(100, 22);
            this.txtDimensionZ.TabIndex = 24;
            this.txtDimensionZ.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtNode_KeyPress);
            this.txtDimensionZ.LostFocus += new System.EventHandler(this.txtCoordinates_TextChanged);
            // 
            // txtDimensionY
            // 
            this.txtDimensionY.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(248)))), ((int)(((byte)(248)))), ((int)(((byte)(248)))));
            this.txtDimensionY.Enabled = false;
            this.txtDimensionY.Location = new System.Drawing.Point(407, 110);
            this.txtDimensionY.Name = "txtDimensionY";
            this.txtDimensionY.Size = new System.Drawing.Size(100, 22);
            this.txtDimensionY.TabIndex = 23;
            this.txtDimensionY.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtNode_KeyPress);
            this.txtDimensionY.LostFocus += new System.EventHandler(this.txtCoordinates_TextChanged);
            // 
            // txtDimensionX
            // 
            this.txtDimensionX.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(248)))), ((int)(((byte)(248)))), ((int)(((byte)(248)))));
            this.txtDimensionX.Enabled = false;
            this.txtDimensionX.Location = new System.Drawing.Point(301, 110);
            this.txtDimensionX.Name = "txtDimensionX";
            this.txtDimensionX.Size = new System.Drawing.Size(100, 22);
            this.txtDimensionX.TabIndex = 22;
            this.txtDimensionX.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtNode_KeyPress);
            this.txtDimensionX.LostFocus += new System.EventHandler(this.txtCoordinates_TextChanged);
            // 
            // lblDimension
            // 
            this.lblDimension.AutoSize = true;
            this.lblDimension.Location = new System.Drawing.Point(179, 113);
            this.lblDimension.Name = "lblDimension";
            this.lblDimension.Size = new System.Drawing.Size(114, 16);
            this.lblDimension.TabIndex = 21;
            this.lblDimension.Text = "Number of Nodes";
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = global::Vallerix.Cmm.Support.Toolbox.CAAWizzard.Properties.Resources.Portal_Rotation_Labels_s;
            this.pictureBox1.Location = new System.Drawing.Point(394, 21);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(350, 320);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.pictureBox1.TabIndex = 31;
            this.pictureBox1.TabStop = false;
            // 
            // CAACmmSetup
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.Name = "CAACmmSetup";
            this.Size = new System.Drawing.Size(750, 617);
            this.GroupBoxTitle.ResumeLayout(false);
            this.GroupBoxTitle.PerformLayout();
            this.gbAxesConfiguration.ResumeLayout(false);
            this.gbAxesConfiguration.PerformLayout();
            this.gbDefaultToolOffset.ResumeLayout(false);
            this.gbDefaultToolOffset.PerformLayout();
            this.gbCompVolume.ResumeLayout(false);
            this.gbCompVolume.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.Button btnHome;
        private System.Windows.Forms.ComboBox cbCMMGeometry;
        private System.Windows.Forms.Label lblCMMGeometry;
        private System.Windows.Forms.Label lblHomeWarning;
        private System.Windows.Forms.Label lblZ;
        private System.Windows.Forms.TextBox txtStepZ;
        private System.Windows.Forms.TextBox txtEndZ;
        private System.Windows.Forms.TextBox txtStartZ;
        private System.Windows.Forms.TextBox txtStepY;
        private System.Windows.Forms.TextBox txtEndY;
        private System.Windows.Forms.TextBox txtStartY;
        private System.Windows.Forms.TextBox txtStepX;
        private System.Windows.Forms.TextBox txtEndX;
        private System.Windows.Forms.TextBox txtStartX;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.Label lblY;
        private System.Windows.Forms.Label lblX;
        private System.Windows.Forms.Label lblDPRAMErr;
        private System.Windows.Forms.TextBox tbToolOffsetZ;
        private System.Windows.Forms.TextBox tbToolOffsetY;
        private System.Windows.Forms.TextBox tbToolOffsetX;
        private System.Windows.Forms.Label lblToolOffset;
        private System.Windows.Forms.Button btnSetToolOffset;
        private System.Windows.Forms.Label lblPrimaryAxis;
        private System.Windows.Forms.ComboBox cbCMMPrimaryAxis;
        private System.Windows.Forms.TextBox txtToolOffsetLength;
        private System.Windows.Forms.Label lblVecLength;
        private System.Windows.Forms.ComboBox cbCMMSecondaryAxis;
        private System.Windows.Forms.Label lblSecondaryAxis;
        private System.Windows.Forms.GroupBox gbAxesConfiguration;
        private System.Windows.Forms.ComboBox cbCMMTertiaryAxis;
        private System.Windows.Forms.Label lblTertiaryAxis;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.GroupBox gbDefaultToolOffset;
        private System.Windows.Forms.GroupBox gbCompVolume;
        private System.Windows.Forms.Label lblDimension;
        private System.Windows.Forms.TextBox txtDimensionX;
        private System.Windows.Forms.TextBox txtDimensionZ;
        private System.Windows.Forms.TextBox txtDimensionY;
        private System.Windows.Forms.PictureBox pictureBox1;
    }
}
