namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    partial class DataScalerDialog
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
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.tbVerticalStretch = new System.Windows.Forms.TextBox();
            this.tbVerticalTranslation = new System.Windows.Forms.TextBox();
            this.rbSlopeCorrection = new System.Windows.Forms.RadioButton();
            this.rbShiftVertical = new System.Windows.Forms.RadioButton();
            this.rbStretchVertical = new System.Windows.Forms.RadioButton();
            this.SuspendLayout();
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(236, 124);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(84, 24);
            this.btnCancel.TabIndex = 0;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Location = new System.Drawing.Point(136, 124);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(87, 24);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            // 
            // tbVerticalStretch
            // 
            this.tbVerticalStretch.Enabled = false;
            this.tbVerticalStretch.Location = new System.Drawing.Point(220, 27);
            this.tbVerticalStretch.Name = "tbVerticalStretch";
            this.tbVerticalStretch.Size = new System.Drawing.Size(100, 20);
            this.tbVerticalStretch.TabIndex = 4;
            this.tbVerticalStretch.Text = "1";
            // 
            // tbVerticalTranslation
            // 
            this.tbVerticalTranslation.Enabled = false;
            this.tbVerticalTranslation.Location = new System.Drawing.Point(220, 57);
            this.tbVerticalTranslation.Name = "tbVerticalTranslation";
            this.tbVerticalTranslation.Size = new System.Drawing.Size(100, 20);
            this.tbVerticalTranslation.TabIndex = 6;
            this.tbVerticalTranslation.Text = "0";
            // 
            // rbSlopeCorrection
            // 
            this.rbSlopeCorrection.AutoSize = true;
            this.rbSlopeCorrection.Location = new System.Drawing.Point(30, 88);
            this.rbSlopeCorrection.Name = "rbSlopeCorrection";
            this.rbSlopeCorrection.Size = new System.Drawing.Size(132, 17);
            this.rbSlopeCorrection.TabIndex = 8;
            this.rbSlopeCorrection.TabStop = true;
            this.rbSlopeCorrection.Text = "Apply Slope Correction";
            this.rbSlopeCorrection.UseVisualStyleBackColor = true;
            this.rbSlopeCorrection.CheckedChanged += new System.EventHandler(this.cbSlopeCorrection_CheckedChanged);
            // 
            // rbShiftVertical
            // 
            this.rbShiftVertical.AutoSize = true;
            this.rbShiftVertical.Location = new System.Drawing.Point(30, 58);
            this.rbShiftVertical.Name = "rbShiftVertical";
            this.rbShiftVertical.Size = new System.Drawing.Size(171, 17);
            this.rbShiftVertical.TabIndex = 9;
            this.rbShiftVertical.TabStop = true;
            this.rbShiftVertical.Text = "Shift data vertically by [micron]:";
            this.rbShiftVertical.UseVisualStyleBackColor = true;
            this.rbShiftVertical.CheckedChanged += new System.EventHandler(this.rbShiftVertical_CheckedChanged);
            // 
            // rbStretchVertical
            // 
            this.rbStretchVertical.AutoSize = true;
            this.rbStretchVertical.Location = new System.Drawing.Point(30, 28);
            this.rbStretchVertical.Name = "rbStretchVertical";
            this.rbStretchVertical.Size = new System.Drawing.Size(174, 17);
            this.rbStretchVertical.TabIndex = 10;
            this.rbStretchVertical.TabStop = true;
            this.rbStretchVertical.Text = "Stretch data vertically by factor:";
            this.rbStretchVertical.UseVisualStyleBackColor = true;
            this.rbStretchVertical.CheckedChanged += new System.EventHandler(this.rbStretchVertical_CheckedChanged);
            // 
            // DataScalerDialog
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(334, 161);
            this.Controls.Add(this.rbStretchVertical);
            this.Controls.Add(this.rbShiftVertical);
            this.Controls.Add(this.rbSlopeCorrection);
            this.Controls.Add(this.tbVerticalTranslation);
            this.Controls.Add(this.tbVerticalStretch);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.Name = "DataScalerDialog";
            this.Text = "DataScalerDialog";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.TextBox tbVerticalStretch;
        private System.Windows.Forms.TextBox tbVerticalTranslation;
        private System.Windows.Forms.RadioButton rbSlopeCorrection;
        private System.Windows.Forms.RadioButton rbShiftVertical;
        private System.Windows.Forms.RadioButton rbStretchVertical;
    }
}
