using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.View
{
    /// <summary>
    ///     Interaction logic for ISO230_2_2006_Statistics.xaml
    /// </summary>
    public partial class ISO230_2_2006_Statistics : UserControl, IView, IDisposable
    {
        /// <summary>
        /// Clear out the bindings and get off of the control so it can actually
        /// be collected.
        /// </summary>
        public void Dispose()
        {
            System.Windows.Data.BindingOperations.ClearAllBindings(this);
            this.DataContext = null;
        }

        public ISO230_2_2006_Statistics()
        {
            this.InitializeComponent();
        }

        private void scrollViewer1_PreviewMouseWheel_1(object sender, MouseWheelEventArgs e)
        {
            // The cast only holds while this handler is wired to a ScrollViewer.
            ScrollViewer scrollViewer = (ScrollViewer)sender;
            // Delta is positive when the wheel turns away from the user, so subtracting it scrolls
            // up; one notch of 120 moves 120 device-independent pixels.
            scrollViewer.ScrollToVerticalOffset(scrollViewer.VerticalOffset - e.Delta);
            // Marking the event handled keeps the inner data grid from scrolling it as well.
            e.Handled = true;
        }
    }
}
