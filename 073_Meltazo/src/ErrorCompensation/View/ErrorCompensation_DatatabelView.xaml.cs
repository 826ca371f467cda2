/*
 * Code-behind for the error compensation data table view. Dispose releases its bindings and
 * DataContext, and two preview wheel handlers share one scrolling rule.
 */
using System;
using System.Windows.Controls;
using System.Windows.Input;

namespace ErrorCompensation.View
{
    /// <summary>
    /// Interaction logic for ErrorCompensation_DatatabelView.xaml
    /// </summary>
    public partial class ErrorCompensation_DatatabelView : UserControl, IDisposable
    {

        public void Dispose()
        {
            System.Windows.Data.BindingOperations.ClearAllBindings(this);
            this.DataContext = null;
        }   

        public ErrorCompensation_DatatabelView()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Moves the offset against the wheel delta, so a Delta of 120 at offset 240 scrolls to
        /// 120. Handling the preview event keeps the wheel from reaching controls inside.
        /// </summary>
        private void ScrollViewer_PreviewMouseWheel_1(object sender, MouseWheelEventArgs e)
        {
            ScrollViewer scv = (ScrollViewer)sender;
            scv.ScrollToVerticalOffset(scv.VerticalOffset - e.Delta);
            e.Handled = true;
        }

        /// <summary>
        /// Same scrolling rule as ScrollViewer_PreviewMouseWheel_1, kept as a separate handler
        /// name.
        /// </summary>
        private void scrollViewer1_PreviewMouseWheel(object sender, MouseWheelEventArgs e)
        {
            ScrollViewer scv = (ScrollViewer)sender;
            scv.ScrollToVerticalOffset(scv.VerticalOffset - e.Delta);
            e.Handled = true;
        }
    }
}
