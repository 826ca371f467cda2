using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    /// <summary>
    /// Interaction logic for RestoreTestsView.xaml
    /// </summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass", Justification = "This contains multiple classes as it needs to - could be an improvement later...")]
    [ViewSortHint("05")]
    public partial class RestoreTestsView : UserControl, IView
    {
        public RestoreTestsView()
        {
            // Focus is requested right after the tree is built, so keyboard input goes to the grid
            // once the view is shown.
            InitializeComponent();

            // set the focus to the grid
            this.dataGrid1.Focus();
        }

        /// <summary>
        /// Handler for mouse double clicks in the data grid.
        /// </summary>
        /// <param name="sender">The data grid.</param>
        /// <param name="e">Mouse event params.</param>
        private void DataGrid_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
        }

        /// <summary>
        /// The XAML wires this key handler to the grid, so it must keep its signature, but it does
        /// no work here.
        /// </summary>
        private void dataGrid1_PreviewKeyDown(object sender, KeyEventArgs e)
        {
        }
    }
}
