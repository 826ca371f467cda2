/*
 * Code-behind for a statistics view that Prism can place in a region, where it is sorted by its
 * ViewSortHint of "100". Dispose detaches the view from its data, and a wheel handler scrolls its
 * ScrollViewer.
 */
using System;


using System.Windows.Threading;
using System.Windows.Controls;

using Microsoft.Practices.Prism.Regions;


using Meltazo.Calibration.Valrevia.Presentation.UI.Controls;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
//using Meltazo.Calibration.Valrevia.Infrastructure.Library.Interact;
using System.Windows.Data;
namespace Analysis.Flatness.View
{
    /// <summary>
    /// Interaction logic for FlatnessStatisticsView.xaml
    /// </summary>
    [ViewSortHint("100")]
    public partial class FlatnessStatisticsView : UserControl, IDisposable, IView
    {
        /// <summary>
        /// Bindings on this control are cleared first, then the DataContext is nulled so that child
        /// elements inheriting it lose their source.
        /// </summary>
        public void Dispose()
        {
            System.Windows.Data.BindingOperations.ClearAllBindings(this);
            this.DataContext = null;
        }   

        public FlatnessStatisticsView()
        {
            InitializeComponent();
            
        }

       

        private void buttonPrint_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            
        }

        /// <summary>
        /// Scrolls opposite to the wheel delta: at offset 300, a Delta of 120 moves to 180. Marking
        /// the event handled stops inner controls from scrolling again.
        /// </summary>
        private void scrollViewer1_PreviewMouseWheel_1(object sender, System.Windows.Input.MouseWheelEventArgs e)
        {
            ScrollViewer scv = (ScrollViewer)sender;
            scv.ScrollToVerticalOffset(scv.VerticalOffset - e.Delta);
            e.Handled = true;
        }
    }
}
