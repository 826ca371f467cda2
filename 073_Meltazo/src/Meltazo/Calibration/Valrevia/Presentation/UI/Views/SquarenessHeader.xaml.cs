/*
 * Code behind for the squareness header view; its constructor only loads the XAML markup and the
 * class adds no behaviour.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using System.Windows.Controls;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    /// <summary>
    /// Interaction logic for SquarenessHeader.xaml
    /// </summary>
    public partial class SquarenessHeader : UserControl, IView
    {
        public SquarenessHeader()
        {
            InitializeComponent();
        }
    }
}
