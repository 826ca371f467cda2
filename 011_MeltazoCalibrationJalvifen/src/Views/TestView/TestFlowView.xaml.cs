using Meltazo.Calibration.Jalvifen.Models;

namespace Meltazo.Calibration.Jalvifen.Views.TestView
{
    /// <summary>
    /// Test flow: define, align and capture pages shown in turn.
    /// </summary>
    public partial class TestFlowView
    {
        public TestFlowView(BaseNavigationHelper viewModel)
        {
            InitializeComponent();
            DataContext = viewModel;
        }
    }
}
