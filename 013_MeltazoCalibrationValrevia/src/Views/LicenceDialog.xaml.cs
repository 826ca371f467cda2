namespace Meltazo.Calibration.Valrevia
{
    using System.Windows.Controls;
    using Meltazo.Calibration.Valrevia.ViewModels;

    /// <summary>
    /// The licence dialog that the about dialog opens; shows the licence text of <see cref="LicenceDialogVM"/>.
    /// </summary>
    public partial class LicenceDialog : UserControl
    {
        public LicenceDialog()
        {
            InitializeComponent();
            DataContext = new LicenceDialogVM();
        }
    }
}
