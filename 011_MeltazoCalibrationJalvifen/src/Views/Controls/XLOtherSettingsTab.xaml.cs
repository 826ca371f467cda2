using Meltazo.Calibration.Jalvifen.ViewModels;

namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    /// <summary>
    /// XL settings of the settings dialog.
    /// </summary>
    public partial class XLOtherSettingsTab
    {
        public XLOtherSettingsTab(ModifySettingsViewModel viewModel)
        {
            InitializeComponent();
            DataContext = viewModel;
        }
    }
}
