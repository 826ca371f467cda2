using Meltazo.Calibration.Jalvifen.ViewModels;

namespace Meltazo.Calibration.Jalvifen.Views
{
    /// <summary>
    /// Signal strength and the button that opens the alignment view.
    /// </summary>
    public partial class AlignXLView
    {
        public AlignXLView(DroViewModel viewModel)
        {
            InitializeComponent();
            DataContext = viewModel;
        }
    }
}
