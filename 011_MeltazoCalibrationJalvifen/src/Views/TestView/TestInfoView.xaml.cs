using Meltazo.Calibration.Jalvifen.ViewModels;
using System.Windows.Controls;

namespace Meltazo.Calibration.Jalvifen.Views.TestView
{
    /// <summary>
    /// Interaction logic for TestInfoView.xaml
    /// </summary>
    public partial class TestInfoView 
    {
        /// <summary>
        /// This methods initializes an instance of this class 
        /// </summary>
        /// <param name="viewModel">The view model for this instance</param> 
        public TestInfoView(TestInfoViewModel viewModel)
        {
            // Unlike the status view, this checks the view model before InitializeComponent, so a
            // null is rejected before any XAML is loaded.
            Guard.ArgumentNotNull(viewModel);
            InitializeComponent();
            this.DataContext = viewModel;
        }
    }
}
