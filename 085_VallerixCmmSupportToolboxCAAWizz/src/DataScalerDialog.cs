/*
 * A dialog for choosing one of three vertical adjustments to the data (stretch by a factor, shift
 * by an amount, or slope correction) and exposing the choice and its numbers as properties for the
 * caller to read after it closes. The three radio buttons share the form as parent, so checking
 * one unchecks the others. Each CheckedChanged handler enables only the text box that belongs to
 * its own option.
 */
using System;
using System.Windows.Forms;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    public partial class DataScalerDialog : Form
    {
        public DataScalerDialog()
        {
            InitializeComponent();
        }

        /// <summary>
        /// This fires both on checking and on unchecking, so the stretch box is disabled again as
        /// soon as another option is chosen.
        /// </summary>
        private void rbStretchVertical_CheckedChanged(object sender, EventArgs e)
        {
            tbVerticalStretch.Enabled = rbStretchVertical.Checked;
        }

        private void rbShiftVertical_CheckedChanged(object sender, EventArgs e)
        {
            tbVerticalTranslation.Enabled = rbShiftVertical.Checked;
        }

        /// <summary>
        /// Slope correction has no input box to enable. Its state is read through
        /// SlopeCorrectionEnabled.
        /// </summary>
        private void cbSlopeCorrection_CheckedChanged(object sender, EventArgs e)
        {
            
        }

        public bool TranslationEnabled
        {
            get { return rbShiftVertical.Checked;}
            // Setting this to true unchecks the other two options, and through their handlers
            // enables the translation box and disables the stretch box.
            set { rbShiftVertical.Checked = value;}
        }

        public double Translation
        {
            get
            {
                // The text must use a dot as the decimal separator, as in "2.5". An empty or
                // non-numeric box makes this getter throw a FormatException.
                double output =  double.Parse(tbVerticalTranslation.Text, System.Globalization.CultureInfo.InvariantCulture);
                return output;
            }
            set { tbVerticalTranslation.Text = value.ToString(System.Globalization.CultureInfo.InvariantCulture);}
        }
        
        public bool FactorEnabled
        {
            get { return rbStretchVertical.Checked; }
            set { rbStretchVertical.Checked = value; }
        }
        public double Factor
        {
            get 
            {
                double output = double.Parse(tbVerticalStretch.Text, System.Globalization.CultureInfo.InvariantCulture);
                return output;
            }
            set { tbVerticalStretch.Text = value.ToString(System.Globalization.CultureInfo.InvariantCulture); }
        }

        public bool SlopeCorrectionEnabled
        {
            get { return rbSlopeCorrection.Checked; }
            set { rbSlopeCorrection.Checked = value; }
        }
    }
}
