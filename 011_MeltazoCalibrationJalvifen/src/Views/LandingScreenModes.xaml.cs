using Meltazo.Calibration.Jalvifen.ViewModels;

namespace Meltazo.Calibration.Jalvifen.Views
{
    /// <summary>
    /// Mode buttons of the XL-80 edition.
    /// </summary>
    public partial class LandingScreenModes
    {
        public LandingScreenModes(LandingScreenViewModel viewModel)
        {
            InitializeComponent();
            DataContext = viewModel;
        }
    }
}
