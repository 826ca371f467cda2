namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    partial class DialogCAAOptionSelection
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
            this.label1 = new System.Windows.Forms.Label();
            this.rbWpcGEC = new System.Windows.Forms.RadioButton();
            this.rbHostGEC = new System.Windows.Forms.RadioButton();
            this.flp = new System.Windows.Forms.FlowLayoutPanel();
            this.rbDisplayCurrentGEC = new System.Windows.Forms.RadioButton();
            this.rbCreateNewGEC = new System.Windows.Forms.RadioButton();
            this.panelGECType = new System.Windows.Forms.Panel();
            this.panelOKCancel = new System.Windows.Forms.Panel();
            this.flp.SuspendLayout();
            this.panelGECType.SuspendLayout();
            this.panelOKCancel.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(213, 5);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(84, 24);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Location = new System.Drawing.Point(111, 5);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(87, 24);
            this.btnOK.TabIndex = 0;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(13, 13);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(205, 13);
            this.label1.TabIndex = 2;
            this.label1.Text = "Please select one of the following options:";
            // 
            // rbWpcGEC
            // 
            this.rbWpcGEC.AutoSize = true;
            this.rbWpcGEC.Location = new System.Drawing.Point(42, 3);
            this.rbWpcGEC.Name = "rbWpcGEC";
            this.rbWpcGEC.Size = new System.Drawing.Size(181, 17);
            this.rbWpcGEC.TabIndex = 4;
            this.rbWpcGEC.Text = "Setup basic GEC in the controller";
            this.rbWpcGEC.UseVisualStyleBackColor = true;
            // 
            // rbHostGEC
            // 
            this.rbHostGEC.AutoSize = true;
            this.rbHostGEC.Location = new System.Drawing.Point(42, 26);
            this.rbHostGEC.Name = "rbHostGEC";
            this.rbHostGEC.Size = new System.Drawing.Size(149, 17);
            this.rbHostGEC.TabIndex = 5;
            this.rbHostGEC.Text = "Setup full GEC on host PC";
            this.rbHostGEC.UseVisualStyleBackColor = true;
            this.rbHostGEC.CheckedChanged += new System.EventHandler(this.rbHostGEC_CheckedChanged);
            // 
            // flp
            // 
            this.flp.AutoSize = true;
            this.flp.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.flp.Controls.Add(this.rbDisplayCurrentGEC);
            this.flp.Controls.Add(this.rbCreateNewGEC);
            this.flp.Controls.Add(this.panelGECType);
            this.flp.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.flp.Location = new System.Drawing.Point(17, 29);
            this.flp.Name = "flp";
            this.flp.Size = new System.Drawing.Size(306, 105);
            this.flp.TabIndex = 7;
            this.flp.TabStop = true;
            // 
            // rbDisplayCurrentGEC
            // 
            this.rbDisplayCurrentGEC.Checked = true;
            this.rbDisplayCurrentGEC.Location = new System.Drawing.Point(3, 3);
            this.rbDisplayCurrentGEC.Name = "rbDisplayCurrentGEC";
            this.rbDisplayCurrentGEC.Size = new System.Drawing.Size(300, 17);
            this.rbDisplayCurrentGEC.TabIndex = 0;
            this.rbDisplayCurrentGEC.TabStop = true;
            this.rbDisplayCurrentGEC.Text = "Display currently active GEC configuration";
            this.rbDisplayCurrentGEC.UseVisualStyleBackColor = true;
            this.rbDisplayCurrentGEC.CheckedChanged += new System.EventHandler(this.rbDisplayCurrentGEC_CheckedChanged);
            // 
            // rbCreateNewGEC
            // 
            this.rbCreateNewGEC.Location = new System.Drawing.Point(3, 26);
            this.rbCreateNewGEC.Name = "rbCreateNewGEC";
            this.rbCreateNewGEC.Size = new System.Drawing.Size(300, 17);
            this.rbCreateNewGEC.TabIndex = 1;
            this.rbCreateNewGEC.Text = "Create new GEC";
            this.rbCreateNewGEC.UseVisualStyleBackColor = true;
            this.rbCreateNewGEC.CheckedChanged += new System.EventHandler(this.rbCreateNewGEC_CheckedChanged);
            // 
            // panelGECType
            // 
            this.panelGECType.Controls.Add(this.rbWpcGEC);
            this.panelGECType.Controls.Add(this.rbHostGEC);
            this.panelGECType.Location = new System.Drawing.Point(3, 49);
            this.panelGECType.Name = "panelGECType";
            this.panelGECType.Size = new System.Drawing.Size(290, 53);
            this.panelGECType.TabIndex = 2;
            // 
            // panelOKCancel
            // 
            this.panelOKCancel.Controls.Add(this.btnCancel);
            this.panelOKCancel.Controls.Add(this.btnOK);
            this.panelOKCancel.Location = new System.Drawing.Point(20, 140);
            this.panelOKCancel.Name = "panelOKCancel";
            this.panelOKCancel.Size = new System.Drawing.Size(300, 35);
            this.panelOKCancel.TabIndex = 8;
            // 
            // DialogCAAOptionSelection
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(339, 182);
            this.Controls.Add(this.panelOKCancel);
            this.Controls.Add(this.flp);
            this.Controls.Add(this.label1);
            this.Name = "DialogCAAOptionSelection";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Select option";
            this.flp.ResumeLayout(false);
            this.panelGECType.ResumeLayout(false);
            this.panelGECType.PerformLayout();
            this.panelOKCancel.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.RadioButton rbWpcGEC;
        private System.Windows.Forms.RadioButton rbHostGEC;
        private System.Windows.Forms.FlowLayoutPanel flp;
        private System.Windows.Forms.RadioButton rbDisplayCurrentGEC;
        private System.Windows.Forms.RadioButton rbCreateNewGEC;
        private System.Windows.Forms.Panel panelGECType;
        private System.Windows.Forms.Panel panelOKCancel;
    }
}
