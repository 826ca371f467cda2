using System.Windows.Controls;

namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Views
{
    /// <summary>
    /// Final screen; its data context is an ApplyCompleteVM.
    /// </summary>
    public partial class ApplyCompleteView : UserControl
    {
        public ApplyCompleteView()
        {
            InitializeComponent();
        }
    }
}
