/*
 * A WPF user control, placed in its Prism region by the "05" sort hint, that builds its content
 * from XAML and exposes its data context through IView. It replaces the scroll viewer's own
 * mouse-wheel scrolling with a direct offset change. Dispose detaches it from its source.
 */
namespace EvvaRel
{
    using System;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;
    using System.Windows.Input;
    using System.Windows.Threading;
    using Microsoft.Practices.Prism.Regions;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

    /// <summary>
    /// Interaction logic for MeltazoStatisticsView.xaml
    /// </summary>
    [ViewSortHint("05")]
    public partial class MeltazoStatisticsView : UserControl, IDisposable, IView
	{
		public void Dispose()
		{
			// Bindings are cleared before DataContext is nulled, so no binding is still live when
			// the context goes away.
			BindingOperations.ClearAllBindings(this);
			this.DataContext = null;

		}

		public MeltazoStatisticsView()
		{
			this.InitializeComponent();
		}
		
		private void buttonPrint_Click(object sender, RoutedEventArgs e)
		{
		}

        object IView.DataContext { get => DataContext; set => DataContext = value; }

        private void scrollViewer1_PreviewMouseWheel_1(object sender, System.Windows.Input.MouseWheelEventArgs e)
        {
            var scrollviewer = (ScrollViewer)sender;
            // Subtracting Delta moves the content down for a wheel turned toward the user: Delta
            // -120 at offset 300 gives 420.
            scrollviewer.ScrollToVerticalOffset(scrollviewer.VerticalOffset - e.Delta);
            // Marking the preview event handled keeps the scroll viewer's default wheel handling
            // from scrolling a second time.
            e.Handled = true;
        }
    }
}
