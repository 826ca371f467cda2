/*
 * Code-behind for an ISO 10360 statistics view that Prism orders in its region by the ViewSortHint
 * "100". Dispose clears the view's bindings and DataContext.
 */
using System;
using System.Windows.Controls;
using Microsoft.Practices.Prism.Regions;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace ISO_10360_Analysis
{
    /// <summary>
    /// Interaction logic for ISO10360_StatisticsView.xaml
    /// </summary>
    [ViewSortHint("100")]
    public partial class ISO10360_StatisticsView : UserControl, IDisposable, IView
    {

        public void Dispose()
        {
            System.Windows.Data.BindingOperations.ClearAllBindings(this);
            this.DataContext = null;
        }
        

        public ISO10360_StatisticsView()
        {
            InitializeComponent();
            
        }

        private void buttonPrint_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            
        }

        /// <summary>
        /// Scrolls by the raw wheel delta in the opposite direction, so offset 300 with Delta 120
        /// becomes 180. Setting Handled stops nested controls from scrolling it as well.
        /// </summary>
        private void scrollViewer1_PreviewMouseWheel_1(object sender, System.Windows.Input.MouseWheelEventArgs e)
        {
            ScrollViewer scv = (ScrollViewer)sender;
            scv.ScrollToVerticalOffset(scv.VerticalOffset - e.Delta);
            e.Handled = true;
        }
    }
}
