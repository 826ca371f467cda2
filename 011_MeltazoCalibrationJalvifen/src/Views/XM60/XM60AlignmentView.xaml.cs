using Meltazo.Calibration.Jalvifen.ViewModels.XM60;

namespace Meltazo.Calibration.Jalvifen.Views.XM60
{
    /// <summary>
    /// XM-60 alignment page of the test flow.
    /// </summary>
    public partial class XM60AlignmentView
    {
        public XM60AlignmentView(XM60AlignmentViewModel viewModel)
        {
            InitializeComponent();
            DataContext = viewModel;
        }
    }
}
