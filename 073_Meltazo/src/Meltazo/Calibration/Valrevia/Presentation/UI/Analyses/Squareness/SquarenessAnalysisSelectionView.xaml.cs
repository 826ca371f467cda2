/*
 * Selection view code-behind with no logic beyond InitializeComponent loading its XAML; being an
 * IView, it can be handed to AnalysisContainer.AddView as tab content.
 */
using System.Windows;
using System.Windows.Controls;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Analyses.Squareness
{
    /// <summary>
    /// Interaction logic for SquarenessAnalysisSelectionView.xaml
    /// </summary>
    public partial class SquarenessAnalysisSelectionView : UserControl, IView
    {
        public SquarenessAnalysisSelectionView()
        {
            InitializeComponent();
        }
    }
}
