/*
 * Code-behind with no logic of its own: the constructor only loads the XAML, and IView lets
 * AnalysisContainer.AddView accept it.
 */
using System.Windows.Controls;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Analyses
{
    /// <summary>
    /// Interaction logic for DerivativeView.xaml
    /// </summary>
    public partial class DerivativeView : UserControl, IView
    {
        public DerivativeView()
        {
            InitializeComponent();
        }
    }
}
