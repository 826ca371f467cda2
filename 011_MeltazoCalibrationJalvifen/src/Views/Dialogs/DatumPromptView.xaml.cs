using System.Windows;

namespace Meltazo.Calibration.Jalvifen.Views.Dialogs
{
    /// <summary>
    /// Asks whether to datum the laser; Yes gives a true dialog result.
    /// </summary>
    public partial class DatumPromptView
    {
        public DatumPromptView()
        {
            InitializeComponent();
        }

        private void Yes_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
        }
    }
}
