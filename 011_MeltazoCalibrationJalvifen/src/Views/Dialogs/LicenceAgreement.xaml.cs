/*
 * Code-behind of the licence agreement window; its bindings resolve against the
 * LicenceAgreementViewModel passed to the constructor.
 */
using Meltazo.Calibration.Jalvifen.ViewModels;

namespace Meltazo.Calibration.Jalvifen.Views.Dialogs
{
    /// <summary>
    /// Licence agreement window.
    /// </summary>
    public partial class LicenceAgreement
    {
        public LicenceAgreement(LicenceAgreementViewModel viewModel)
        {
            InitializeComponent();
            DataContext = viewModel;
        }
    }
}
