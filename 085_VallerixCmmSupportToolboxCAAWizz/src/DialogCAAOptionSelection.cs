/*
 * Lets the user either display the active GEC configuration or create a new one, choosing in that
 * case between a basic controller GEC and a full host-PC GEC. UpdateDialog rebuilds the flow panel
 * whenever the top-level choice changes, showing only the controls that apply. After the dialog
 * closes with OK, the caller reads ShowActiveGEC and UseWpcGEC.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    public partial class DialogCAAOptionSelection : Form
    {
        /// <summary>
        /// When this is false, the display option is never shown.
        /// </summary>
        bool IsGECActive = false;

        public DialogCAAOptionSelection(bool gecActive)
        {
            InitializeComponent();
            IsGECActive = gecActive;
            UpdateDialog();
        }

        public bool ShowActiveGEC
        {
            // rbDisplayCurrentGEC starts checked and is not unchecked once it is removed from the
            // panel. This guard keeps that hidden radio from reporting true.
            get { return IsGECActive && rbDisplayCurrentGEC.Checked; }
            set { rbDisplayCurrentGEC.Checked = value; }
        }

        public bool UseWpcGEC
        {
            get { return rbWpcGEC.Checked; }
            set { rbWpcGEC.Checked = value; }
        }

        private void rbDisplayCurrentGEC_CheckedChanged(object sender, EventArgs e)
        {
            UpdateDialog();
        }

        private void rbCreateNewGEC_CheckedChanged(object sender, EventArgs e)
        {
            UpdateDialog();
        }

        private void rbHostGEC_CheckedChanged(object sender, EventArgs e)
        {
            if(rbHostGEC.Checked)
            {
                // The notice appears every time the host option becomes checked.
                DialogCAAWarning dia = new DialogCAAWarning() { Text = "Notification" };
                dia.ShowDialog();
            }
        }

        public void UpdateDialog()
        {
            // All candidates are removed and then re-added, which keeps their top-down order
            // fixed. Adding panelOKCancel moves it from the form into flp, below the options.
            flp.Controls.Remove(rbDisplayCurrentGEC);
            flp.Controls.Remove(rbCreateNewGEC);
            flp.Controls.Remove(panelGECType);
            flp.Controls.Remove(panelOKCancel);
            if(IsGECActive)
            {
                flp.Controls.Add(rbDisplayCurrentGEC);
            }
            flp.Controls.Add(rbCreateNewGEC);
            if(rbCreateNewGEC.Checked)
            {
                flp.Controls.Add(panelGECType);
            }
            flp.Controls.Add(panelOKCancel);
            if (!flp.Controls.Contains(rbDisplayCurrentGEC))
            {
                // This raises rbCreateNewGEC_CheckedChanged, which reruns UpdateDialog and then
                // adds panelGECType.
                rbCreateNewGEC.Checked = true;
            }            
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            if (rbCreateNewGEC.Checked && !rbHostGEC.Checked && !rbWpcGEC.Checked)
            {
                MessageBox.Show("Please choose a GEC option!","Notification");
                // This cancels the close that the OK button would otherwise cause, because neither
                // GEC type starts checked.
                this.DialogResult = DialogResult.None;
            }
        }
    }
}
