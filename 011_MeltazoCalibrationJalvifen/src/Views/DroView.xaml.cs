using Meltazo.Calibration.Jalvifen.ViewModels;

namespace Meltazo.Calibration.Jalvifen.Views
{
    /// <summary>
    /// Digital readout of the laser with its datum, sign and precision buttons.
    /// </summary>
    public partial class DroView
    {
        public DroView(DroViewModel viewModel)
        {
            InitializeComponent();
            DataContext = viewModel;
        }
    }
}
