/*
 * Code-behind for a WPF user control that loads its XAML layout, exposes its data context through
 * IView, and scrolls a ScrollViewer by the raw wheel delta; Dispose detaches bindings and the view
 * model.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace ASME_554_Analysis.View
{
    /// <summary>
    /// Interaction logic for ASME_554_Statistics_View.xaml
    /// </summary>
    public partial class ASME_554_Statistics_View : UserControl, IDisposable, IView
    {
        public void Dispose()
        {
            // Clears only bindings on this control's own properties before nulling the data
            // context, releasing the view model reference.
            BindingOperations.ClearAllBindings(this);
            this.DataContext = null;
        }

        public ASME_554_Statistics_View()
        {
            InitializeComponent();
        }

        private void buttonPrint_Click(object sender, RoutedEventArgs e)
        {
        }

        private void scrollViewer1_PreviewMouseWheel_1(object sender, MouseWheelEventArgs e)
        {
            ScrollViewer scv = (ScrollViewer)sender;
            // Delta is positive when the wheel turns away from the user, so subtracting it scrolls
            // up: offset 300 with delta 120 becomes 180.
            scv.ScrollToVerticalOffset(scv.VerticalOffset - e.Delta);
            // Marking the preview event handled stops it from reaching inner controls, so nested
            // scrollable content does not also scroll.
            e.Handled = true;
        }

        #region IView Members

        object IView.DataContext { get => this.DataContext; set => this.DataContext = value; }

        #endregion
    }
}
