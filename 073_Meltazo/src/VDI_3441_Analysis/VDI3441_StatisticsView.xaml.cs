/*
 * A WPF user control, placed in its Prism region by the "100" sort hint, that builds its XAML
 * content and exposes its data context through IView. It scrolls its scroll viewer directly from
 * the mouse wheel. Dispose detaches its bindings and context.
 */
namespace VDI_3441_Analysis
{
    using System;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;
    using Microsoft.Practices.Prism.Regions;
	using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

    /// <summary>Interaction logic for VDI3441_StatisticsView.xaml</summary>
    [ViewSortHint("100")]
	public partial class VDI3441_StatisticsView : UserControl, IDisposable, IView
	{

		public void Dispose()
		{
			// Bindings go first, so none is still attached when DataContext is cleared.
			BindingOperations.ClearAllBindings(this);
			this.DataContext = null;

		}

		public VDI3441_StatisticsView()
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
            // The offset moves by the raw wheel delta: one notch toward the user, Delta -120,
            // takes offset 0 to 120.
            scrollviewer.ScrollToVerticalOffset(scrollviewer.VerticalOffset - e.Delta);
            // Handling the preview event stops the scroll viewer from applying its own wheel
            // scroll on top of this one.
            e.Handled = true;
        }
    }
}
