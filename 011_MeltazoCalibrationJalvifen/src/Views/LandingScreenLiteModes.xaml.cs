using Meltazo.Calibration.Jalvifen.ViewModels;

namespace Meltazo.Calibration.Jalvifen.Views
{
    /// <summary>
    /// Mode buttons of the XL-30 edition.
    /// </summary>
    public partial class LandingScreenLiteModes
    {
        public LandingScreenLiteModes(LandingScreenViewModel viewModel)
        {
            InitializeComponent();
            DataContext = viewModel;
        }
    }
}
