/*
 * Declares the wizard's designer layout: a page tree docked left at 170 pixels wide, a navigation
 * bar docked along the bottom at 50 pixels, and a content panel filling the rest with a minimum of
 * 815 by 612, plus a help button anchored bottom-left. The manual start position lets Wizzard_Load
 * place the form from saved settings.
 */
using System;
using System.Windows.Forms;

using Vallerix.Cmm.Support.Wizzard;
using Vallerix.Cmm.Support.Services;
using Vallerix.Cmm.Support.Toolbox.Chart;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    public partial class CAAWizzard
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private WizzTree wTree;
        private WizzNavigationBar wNavigationBar;
        private Panel wPanelContent;
        private System.Windows.Forms.Button btnHelp;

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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.wTree = new WizzTree();
            this.wNavigationBar = new WizzNavigationBar();
            this.wPanelContent = new Panel();
            this.btnHelp = new System.Windows.Forms.Button();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CAAWizzard));
            this.SuspendLayout();
            this.wTree.BackColor = System.Drawing.Color.White;
            this.wTree.Dock = System.Windows.Forms.DockStyle.Left;
            this.wTree.Location = new System.Drawing.Point(0, 0);
            this.wTree.Name = "wTree";
            this.wTree.Size = new System.Drawing.Size(170, 612);
            this.wTree.TabIndex = 2;
            this.wNavigationBar.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.wNavigationBar.Location = new System.Drawing.Point(0, 612);
            this.wNavigationBar.Name = "wNavigationBar";
            this.wNavigationBar.Size = new System.Drawing.Size(984, 50);
            this.wNavigationBar.TabIndex = 1;
            this.wPanelContent.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wPanelContent.Location = new System.Drawing.Point(170, 0);
            this.wPanelContent.MinimumSize = new System.Drawing.Size(815, 612);
            this.wPanelContent.Name = "wPanelContent";
            this.wPanelContent.Size = new System.Drawing.Size(815, 612);
            this.wPanelContent.TabIndex = 4;
            this.btnHelp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnHelp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.btnHelp.Font = new System.Drawing.Font("Arial Rounded MT Bold", 21.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnHelp.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
            this.btnHelp.Location = new System.Drawing.Point(10, 630);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(24, 24);
            this.btnHelp.TabIndex = 16;
            this.btnHelp.UseVisualStyleBackColor = true;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(984, 662);
            this.Controls.Add(this.wPanelContent);
            this.Controls.Add(this.btnHelp);
            this.Controls.Add(this.wTree);
            this.Controls.Add(this.wNavigationBar);
            this.MinimumSize = new System.Drawing.Size(931, 700);
            this.Name = "CAAWizzard";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "GEC Wizard";
            this.ResumeLayout(false);

        }

        #endregion
    }
}
