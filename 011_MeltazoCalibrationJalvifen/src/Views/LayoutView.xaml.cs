using Meltazo.Calibration.Jalvifen.ViewModels;

namespace Meltazo.Calibration.Jalvifen.Views
{
    /// <summary>
    /// Test screen: status, readout and hamburger regions above the test flow.
    /// </summary>
    public partial class LayoutView
    {
        public LayoutView(LayoutViewModel viewModel)
        {
            InitializeComponent();
            DataContext = viewModel;
        }
    }
}
