/*
 * Code-behind for a DataGrid of test summaries, bound to the view model given to the constructor.
 * A double-click, the Enter key on a row, or the button opens the chosen test through
 * OpenTestSummary. Selection changes that would leave no row selected are undone.
 */
using System.Linq;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.ViewModels;


namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
	public partial class TestMethodSelectionView : UserControl
	{

		public TestMethodSelectionView(TestMethodSelectionViewModel viewModel)
		{
			Guard.ArgumentNotNull(viewModel, "viewModel");

			InitializeComponent();
			DataContext = viewModel;
		}

		/// <summary>
		/// On load, runs AwaitDataGridReady and then selects the first row if the grid has any
		/// rows.
		/// </summary>
		private void DataGridLoaded(object sender, DataTransferEventArgs e)
		{
			var vm = (TestMethodSelectionViewModel) DataContext;
			vm.AwaitDataGridReady.Execute(null);

            var dg = sender as DataGrid;
            if((dg != null) && (dg.Items.Count > 0))
                dg.SelectedIndex = 0;
		}

		private void Row_PreviewMouseDoubleClick(object sender, MouseButtonEventArgs e)
		{
			var vm = (TestMethodSelectionViewModel)DataContext;
			// Opening by double-click or Enter happens only while EnableOpenButton is true.
			if (vm.EnableOpenButton)
			{
				var entry = (TestSummary)((DataGridRow)sender).Item;
				OpenTestSummary(vm, entry);
			}
		}

		private void Row_PreviewKeyDown(object sender, KeyEventArgs e)
		{
			if (e.Key == Key.Enter)
			{
				// Reuses the double-click handler; that handler never reads its event args, so
				// null is passed.
				Row_PreviewMouseDoubleClick(sender, null);
				e.Handled = true;
			}
		}

		private static void OpenTestSummary(TestMethodSelectionViewModel vm, TestSummary ts)
		{
			// Finds the row's entry in vm.Tests by Id and opens it by that Id.
			var entry = vm.Tests.Where(x => x.Id == ts.Id).First();

			if (entry != null)
				vm.OpenTestMethodSelected(entry.Id);
		}


		private void Button_Click(object sender, RoutedEventArgs e)
		{
			var vm = (TestMethodSelectionViewModel)DataContext;
			if (tblTestView.SelectedItem != null)
			{
			    var ts = (TestSummary)tblTestView.SelectedItem;
			    OpenTestSummary(vm, ts);
			}
		}

	    private void DataGrid_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
		    var dg = sender as DataGrid;
		    if (dg != null)
		    {
		        // When a change removes an item but adds none, BeginInvoke reselects the first
		        // removed item after the current change finishes.
		        if ((e.AddedItems.Count == 0) && (e.RemovedItems.Count > 0))
		        {
		            Dispatcher.BeginInvoke(new ThreadStart(() => { dg.SelectedItem = (TestSummary) e.RemovedItems[0]; }));
		        }
		    }
		}
	}
}
