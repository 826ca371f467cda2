/*
 * Code-behind for a WPF user control that loads its XAML layout on construction and exposes its
 * inherited DataContext through IView, letting a caller assign the view model via the interface.
 */
using System.Windows.Controls;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Analyses.ISO230_6
{
    /// <summary>
    /// Interaction logic for DiagonalsSquarenessView.xaml
    /// </summary>
    public partial class DiagonalsSquarenessView : UserControl, IView
    {
        public DiagonalsSquarenessView()
        {
            InitializeComponent();
        }

        #region IView Members

        object IView.DataContext { get => this.DataContext; set => this.DataContext = value; }

        #endregion
    }
}
