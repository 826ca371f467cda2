namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    using System.Windows.Automation.Peers;
    using System.Windows.Automation.Provider;
    using System.Windows.Controls;
    using System.Windows.Input;

    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

    /// <summary>
    /// Class containing logic for the test browser view.
    /// </summary>
    public partial class TestBrowserView : UserControl, IView
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="T:TestBrowserView"/> class.
        /// </summary>
        public TestBrowserView()
        {
            // Required to initialise variables
            this.InitializeComponent();
        }

        /// <summary>
        /// Method called when mouse double clicks a data grid row
        /// </summary>
        /// <param name="sender">Sender object</param>
        /// <param name="e">Parameters passed</param>
        private void DataGrid_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            // The handler is wired to rows, so any other sender is ignored.
            var row = sender as DataGridRow;
            if (row != null)
            {
                // check if item is selected, kind of pointless when selection mode is single whilst this event handler has a tunnel routing strategy
                if (row.IsSelected && this.dataGrid1.SelectedTests.Count == 1)
                {
                    // The button is enabled first because an automation Invoke on a disabled
                    // button throws rather than running its command.
                    this.ButtonLoad.IsEnabled = true;
                    // Invoking through the automation peer runs the button's click and command
                    // exactly as a user click would, so loading stays in one place.
                    IInvokeProvider invokeProv = new ButtonAutomationPeer(this.ButtonLoad).GetPattern(PatternInterface.Invoke) as IInvokeProvider;
                    invokeProv.Invoke();
                }
            }
        }

        /// <summary>
        /// Event handler for the data grid preview keydown event
        /// </summary>
        /// <param name="sender">Sender object</param>
        /// <param name="e">Parameters passed</param>
        private void dataGrid1_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            // Return loads only when exactly one test is selected; with several selected the key
            // falls through to the grid.
            if (this.dataGrid1.SelectedItem != null && this.dataGrid1.SelectedTests.Count == 1 && e.Key == Key.Return)
            {
                // Marking the key handled stops the grid from also moving the selection to the
                // next row on Return.
                e.Handled = true;
                this.ButtonLoad.IsEnabled = true;
                IInvokeProvider invokeProv = new ButtonAutomationPeer(this.ButtonLoad).GetPattern(PatternInterface.Invoke) as IInvokeProvider;
                invokeProv.Invoke();
            }
        }
    }
}
