/*
 * A DataGrid that exposes its selected rows through the bindable SelectedTests property and
 * refreshes it on every SelectionChanged event.
 */
using System.Collections;
using System.Windows;
using System.Windows.Controls;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Controls
{
    public class TestBrowserDataGrid : DataGrid
    {
        public static readonly DependencyProperty SelectedTestsProperty =
            DependencyProperty.Register("SelectedTests", typeof(IList), typeof(TestBrowserDataGrid), new PropertyMetadata(null));
        public TestBrowserDataGrid()
            :base()
        {
            this.SelectionChanged += new SelectionChangedEventHandler(TestBrowserDataGrid_SelectionChanged);
        }

        public IList SelectedTests
        {
            get
            {
                return (IList)GetValue(SelectedTestsProperty);
            }
            set
            {
                SetValue(SelectedTestsProperty, value);
            }
        }

        void TestBrowserDataGrid_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (this.CurrentItem != null && this.SelectedItems != null)
            {
                // SelectedItems itself is assigned, not a snapshot, so SelectedTests follows later
                // selection changes through that same list.
                this.SelectedTests = this.SelectedItems;
            }
            else
            {
                // With no current item, the selection is emptied instead of published, and
                // SelectedTests keeps whatever list it held before.
                this.SelectedItems.Clear();
            }
        }
    }
}
