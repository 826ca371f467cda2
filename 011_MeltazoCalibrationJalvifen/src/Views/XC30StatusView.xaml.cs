using Meltazo.Calibration.Jalvifen.ViewModels;
using System.Windows.Controls;

namespace Meltazo.Calibration.Jalvifen.Views
{
    /// <summary>
    /// User control for monitoring XC30 system.
    /// </summary>
    public partial class XC30StatusView : UserControl
    {
        /// <summary>
        /// Intializes a new instance of the XC30StatusView class.
        /// </summary>
        public XC30StatusView(MonitorXC30ViewModel viewModel)
        {
            InitializeComponent();

            // DataContext is assigned after InitializeComponent, so bindings in the XAML first
            // evaluate against no data and update once the view model is set.
            DataContext = viewModel;
        }
    }
}
