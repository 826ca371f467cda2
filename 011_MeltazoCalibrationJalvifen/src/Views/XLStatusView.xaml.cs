using Meltazo.Calibration.Jalvifen.ViewModels;

namespace Meltazo.Calibration.Jalvifen.Views
{
    /// <summary>
    /// Connection status of the XL laser.
    /// </summary>
    public partial class XLStatusView
    {
        public XLStatusView(MonitorXLViewModel viewModel)
        {
            InitializeComponent();
            DataContext = viewModel;
        }
    }
}
