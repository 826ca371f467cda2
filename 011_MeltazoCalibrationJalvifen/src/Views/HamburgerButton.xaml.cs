using Meltazo.Calibration.Jalvifen.ViewModels;

namespace Meltazo.Calibration.Jalvifen.Views
{
    /// <summary>
    /// Menu button with the settings and about commands.
    /// </summary>
    public partial class HamburgerButton
    {
        public HamburgerButton(HamburgerButtonViewModel viewModel)
        {
            InitializeComponent();
            DataContext = viewModel;
        }
    }
}
