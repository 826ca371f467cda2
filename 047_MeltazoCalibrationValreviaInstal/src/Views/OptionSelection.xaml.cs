/*
 * Code-behind for the option selection view; it only loads the XAML-defined layout.
 */
using System.Windows;
using System.Windows.Controls;

namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Views
{
    public partial class OptionSelection : UserControl
    {
        public OptionSelection()
        {
            InitializeComponent();
        }
    }
}
