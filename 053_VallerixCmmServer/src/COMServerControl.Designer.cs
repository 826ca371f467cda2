namespace Vallerix.Cmm.Server
{
    partial class COMServerControl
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

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.buttonStart = new System.Windows.Forms.CheckBox();
            this.labelStatus = new System.Windows.Forms.Label();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.textBoxMsg = new System.Windows.Forms.TextBox();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.labelTipRadius = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.labelEOffsetZ = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.labelEOffsetY = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.labelEOffsetX = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.groupBox4 = new System.Windows.Forms.GroupBox();
            this.labelZ = new System.Windows.Forms.Label();
            this.label10 = new System.Windows.Forms.Label();
            this.labelY = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.labelLastError = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.labelX = new System.Windows.Forms.Label();
            this.label12 = new System.Windows.Forms.Label();
            this.groupBox1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.groupBox4.SuspendLayout();
            // 
            // buttonStart
            // 
            this.buttonStart.Appearance = System.Windows.Forms.Appearance.Button;
            this.buttonStart.Location = new System.Drawing.Point(12, 12);
            this.buttonStart.Name = "buttonStart";
            this.buttonStart.Size = new System.Drawing.Size(85, 48);
            this.buttonStart.TabIndex = 0;
            this.buttonStart.Text = "Start Server";
            this.buttonStart.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.buttonStart.UseVisualStyleBackColor = true;
            this.buttonStart.Click += new System.EventHandler(this.buttonStart_Click);
            // 
            // labelStatus
            // 
            this.labelStatus.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelStatus.Location = new System.Drawing.Point(3, 16);
            this.labelStatus.Name = "labelStatus";
            this.labelStatus.Size = new System.Drawing.Size(381, 29);
            this.labelStatus.TabIndex = 1;
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Controls.Add(this.labelStatus);
            this.groupBox1.Location = new System.Drawing.Point(103, 12);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(387, 48);
            this.groupBox1.TabIndex = 2;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Connection Status";
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.textBoxMsg);
            this.groupBox2.Location = new System.Drawing.Point(12, 66);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(478, 190);
            this.groupBox2.TabIndex = 3;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Trace Messages Monitor";
            // 
            // textBoxMsg
            // 
            this.textBoxMsg.BackColor = System.Drawing.SystemColors.Window;
            this.textBoxMsg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxMsg.Location = new System.Drawing.Point(3, 16);
            this.textBoxMsg.Multiline = true;
            this.textBoxMsg.Name = "textBoxMsg";
            this.textBoxMsg.ReadOnly = true;
            this.textBoxMsg.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.textBoxMsg.Size = new System.Drawing.Size(472, 171);
            this.textBoxMsg.TabIndex = 0;
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.labelTipRadius);
            this.groupBox3.Controls.Add(this.label4);
            this.groupBox3.Controls.Add(this.labelEOffsetZ);
            this.groupBox3.Controls.Add(this.label5);
            this.groupBox3.Controls.Add(this.labelEOffsetY);
            this.groupBox3.Controls.Add(this.label3);
            this.groupBox3.Controls.Add(this.labelEOffsetX);
            this.groupBox3.Controls.Add(this.label1);
            this.groupBox3.Location = new System.Drawing.Point(12, 262);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Size = new System.Drawing.Size(478, 109);
            this.groupBox3.TabIndex = 4;
            this.groupBox3.TabStop = false;
            this.groupBox3.Text = "Current Tool";
            // 
            // labelTipRadius
            // 
            this.labelTipRadius.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.labelTipRadius.Location = new System.Drawing.Point(264, 25);
            this.labelTipRadius.Name = "labelTipRadius";
            this.labelTipRadius.Size = new System.Drawing.Size(100, 23);
            this.labelTipRadius.TabIndex = 7;
            this.labelTipRadius.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(196, 25);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(62, 23);
            this.label4.TabIndex = 6;
            this.label4.Text = "Tip Radius:";
            this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // labelEOffsetZ
            // 
            this.labelEOffsetZ.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.labelEOffsetZ.Location = new System.Drawing.Point(74, 71);
            this.labelEOffsetZ.Name = "labelEOffsetZ";
            this.labelEOffsetZ.Size = new System.Drawing.Size(100, 23);
            this.labelEOffsetZ.TabIndex = 5;
            this.labelEOffsetZ.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(6, 71);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(62, 23);
            this.label5.TabIndex = 4;
            this.label5.Text = "EOffsetZ:";
            this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // labelEOffsetY
            // 
            this.labelEOffsetY.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.labelEOffsetY.Location = new System.Drawing.Point(74, 48);
            this.labelEOffsetY.Name = "labelEOffsetY";
            this.labelEOffsetY.Size = new System.Drawing.Size(100, 23);
            this.labelEOffsetY.TabIndex = 3;
            this.labelEOffsetY.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(6, 48);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(62, 23);
            this.label3.TabIndex = 2;
            this.label3.Text = "EOffsetY:";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // labelEOffsetX
            // 
            this.labelEOffsetX.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.labelEOffsetX.Location = new System.Drawing.Point(74, 25);
            this.labelEOffsetX.Name = "labelEOffsetX";
            this.labelEOffsetX.Size = new System.Drawing.Size(100, 23);
            this.labelEOffsetX.TabIndex = 1;
            this.labelEOffsetX.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(6, 25);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(62, 23);
            this.label1.TabIndex = 0;
            this.label1.Text = "EOffsetX:";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // groupBox4
            // 
            this.groupBox4.Controls.Add(this.labelZ);
            this.groupBox4.Controls.Add(this.label10);
            this.groupBox4.Controls.Add(this.labelY);
            this.groupBox4.Controls.Add(this.label8);
            this.groupBox4.Controls.Add(this.labelLastError);
            this.groupBox4.Controls.Add(this.label6);
            this.groupBox4.Controls.Add(this.labelX);
            this.groupBox4.Controls.Add(this.label12);
            this.groupBox4.Location = new System.Drawing.Point(12, 377);
            this.groupBox4.Name = "groupBox4";
            this.groupBox4.Size = new System.Drawing.Size(478, 102);
            this.groupBox4.TabIndex = 5;
            this.groupBox4.TabStop = false;
            this.groupBox4.Text = "Other Info";
            // 
            // labelZ
            // 
            this.labelZ.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.labelZ.Location = new System.Drawing.Point(372, 25);
            this.labelZ.Name = "labelZ";
            this.labelZ.Size = new System.Drawing.Size(100, 23);
            this.labelZ.TabIndex = 11;
            this.labelZ.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label10
            // 
            this.label10.Location = new System.Drawing.Point(344, 25);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(22, 23);
            this.label10.TabIndex = 10;
            this.label10.Text = "Z:";
            this.label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // labelY
            // 
            this.labelY.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.labelY.Location = new System.Drawing.Point(199, 25);
            this.labelY.Name = "labelY";
            this.labelY.Size = new System.Drawing.Size(100, 23);
            this.labelY.TabIndex = 9;
            this.labelY.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label8
            // 
            this.label8.Location = new System.Drawing.Point(171, 25);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(22, 23);
            this.label8.TabIndex = 8;
            this.label8.Text = "Y:";
            this.label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // labelLastError
            // 
            this.labelLastError.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.labelLastError.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.labelLastError.Location = new System.Drawing.Point(3, 76);
            this.labelLastError.Name = "labelLastError";
            this.labelLastError.Size = new System.Drawing.Size(472, 23);
            this.labelLastError.TabIndex = 7;
            this.labelLastError.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label6
            // 
            this.label6.Location = new System.Drawing.Point(6, 53);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(62, 23);
            this.label6.TabIndex = 6;
            this.label6.Text = "Last Error:";
            this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // labelX
            // 
            this.labelX.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.labelX.Location = new System.Drawing.Point(38, 25);
            this.labelX.Name = "labelX";
            this.labelX.Size = new System.Drawing.Size(100, 23);
            this.labelX.TabIndex = 1;
            this.labelX.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label12
            // 
            this.label12.Location = new System.Drawing.Point(10, 25);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(22, 23);
            this.label12.TabIndex = 0;
            this.label12.Text = "X:";
            this.label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // COMServerControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(502, 491);
            this.Controls.Add(this.groupBox4);
            this.Controls.Add(this.groupBox3);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.buttonStart);
            this.groupBox1.ResumeLayout(false);
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.groupBox3.ResumeLayout(false);
            this.groupBox4.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.CheckBox buttonStart;
        private System.Windows.Forms.Label labelStatus;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.TextBox textBoxMsg;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.Label labelTipRadius;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label labelEOffsetZ;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label labelEOffsetY;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label labelEOffsetX;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.GroupBox groupBox4;
        private System.Windows.Forms.Label labelZ;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.Label labelY;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Label labelLastError;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label labelX;
        private System.Windows.Forms.Label label12;
    }
}
