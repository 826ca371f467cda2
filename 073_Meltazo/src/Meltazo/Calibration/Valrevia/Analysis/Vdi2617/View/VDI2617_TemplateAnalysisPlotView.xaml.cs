/*
 * Code-behind for a VDI 2617 plot view. Its ViewSortHint of "1" orders it within a Prism region,
 * and the constructor only loads its XAML.
 */
using System.Windows.Controls;


using Microsoft.Practices.Prism.Regions;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Analysis.Vdi2617.View
{
    /// <summary>
    /// Interaction logic for VDI2617_TemplateAnalysisPlotView.xaml
    /// </summary>
    [ViewSortHint("1")]
    public partial class VDI2617_TemplateAnalysisPlotView : UserControl, IView
    {
        public VDI2617_TemplateAnalysisPlotView()
        {
            InitializeComponent();
            
        }
    }
}
