using System.Windows.Controls;

namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Views
{
    /// <summary>
    /// Licence page shown before an install; its data context is a LicenceAgreementVM.
    /// </summary>
    public partial class LicenceAgreement : UserControl
    {
        public LicenceAgreement()
        {
            InitializeComponent();
        }
    }
}
