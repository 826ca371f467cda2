/*
 * Code behind for the sort analysis modules view; its constructor only loads the XAML markup and
 * the class adds no behaviour.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using System.Windows.Controls;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    /// <summary>
    /// Interaction logic for SortAnalysisModules.xaml
    /// </summary>
    public partial class SortAnalysisModules : UserControl, IView
    {
        public SortAnalysisModules()
        {
            InitializeComponent();
        }
    }
}
