/*
 * Code-behind for an ISO 10360 graph view. Its ViewSortHint of "1" orders it within a Prism
 * region, and the constructor only loads its XAML.
 */
using System.Windows.Controls;
using Microsoft.Practices.Prism.Regions;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace ISO_10360_Analysis.View
{
    /// <summary>
    /// Interaction logic for ISO10360_GraphView.xaml
    /// </summary>
    [ViewSortHint("1")]
    public partial class ISO10360_GraphView : UserControl, IView
    {

        
        public ISO10360_GraphView()
        {
            InitializeComponent();

            
        }
        
    }
}
