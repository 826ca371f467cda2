using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using Microsoft.Practices.Prism.Regions;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.View
{
    /// <summary>
    /// Interaction logic for ISO230_2_Statistics.xaml
    /// </summary>
    [ViewSortHint("100")]
    public partial class ISO230_2_Statistics : UserControl, IView, IDisposable
    {
        /// <summary>
        /// Clear out the bindings and get off of the control so it can actually
        /// be collected.
        /// </summary>
        public void Dispose()
        {
            BindingOperations.ClearAllBindings(this);
            this.DataContext = null;
        }

        public ISO230_2_Statistics()
        {
            InitializeComponent();
        }

        private void scrollViewer1_PreviewMouseWheel_1(object sender, MouseWheelEventArgs e)
        {
            // The cast only holds while this handler is wired to a ScrollViewer.
            ScrollViewer scrollViewer = (ScrollViewer)sender;
            // Delta is positive when the wheel turns away, so subtracting it scrolls up; one 120
            // notch moves 120 pixels.
            scrollViewer.ScrollToVerticalOffset(scrollViewer.VerticalOffset - e.Delta);
            // Handled stops the inner data grid from also consuming the wheel.
            e.Handled = true;
        }
    }
}
