using Meltazo.Calibration.Jalvifen.ViewModels;

namespace Meltazo.Calibration.Jalvifen.Views
{
    /// <summary>
    /// Mode buttons of the XM-60 edition.
    /// </summary>
    public partial class LandingScreenXM60Modes
    {
        public LandingScreenXM60Modes(LandingScreenViewModel viewModel)
        {
            InitializeComponent();
            DataContext = viewModel;
        }
    }
}
