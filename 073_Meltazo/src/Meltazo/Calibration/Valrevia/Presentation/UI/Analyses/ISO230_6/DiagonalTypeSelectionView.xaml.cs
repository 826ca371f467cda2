/*
 * Selection view code-behind: the constructor just loads the XAML, and IView lets it be passed
 * wherever an IView is expected.
 */
using System.Windows.Controls;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Analyses.ISO230_6
{
    /// <summary>
    /// Interaction logic for ISO230_6_DiagonalTypeSelectionView.xaml
    /// </summary>
    public partial class DiagonalTypeSelectionView : UserControl, IView
    {
        public DiagonalTypeSelectionView()
        {
            InitializeComponent();
        }
    }
}
