using Meltazo.Calibration.Jalvifen.ViewModels;

namespace Meltazo.Calibration.Jalvifen.Views
{
    /// <summary>
    /// Start screen: the hamburger button and the measurement mode buttons.
    /// </summary>
    public partial class LandingScreenView
    {
        public LandingScreenView(LandingScreenViewModel viewModel)
        {
            InitializeComponent();
            DataContext = viewModel;
        }
    }
}
