/*
 * Analysis view whose code-behind only calls InitializeComponent to load its markup; implementing
 * IView lets AnalysisContainer.AddView place it in a tab.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using System.Windows.Controls;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Analyses.ISO230_6
{
    /// <summary>
    /// Interaction logic for ISO230_6_BodyDigonalAnalysis.xaml
    /// </summary>
    public partial class ISO230_6_BodyDigonalAnalysis : UserControl, IView
    {
        public ISO230_6_BodyDigonalAnalysis()
        {
            InitializeComponent();
        }
    }
}
