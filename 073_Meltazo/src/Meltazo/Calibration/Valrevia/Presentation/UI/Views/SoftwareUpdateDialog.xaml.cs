/*
 * Code behind for the software update view, which loads its markup and preselects a reminder
 * option.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using System.Windows.Controls;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    /// <summary>
    /// Interaction logic for SoftwareUpdateDialog.xaml
    /// </summary>
    public partial class SoftwareUpdateDialog : UserControl, IView
    {
        public SoftwareUpdateDialog()
        {
            InitializeComponent();

            // The first reminder entry starts selected, so the combo box never opens empty.
            comboBoxReminder.SelectedIndex = 0;
        }
    }
}
