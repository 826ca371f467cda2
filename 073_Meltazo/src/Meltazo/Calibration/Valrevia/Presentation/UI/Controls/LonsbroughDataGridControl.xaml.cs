/*
 * Copies every cell of the data grid, headers included, to the clipboard as text when its button
 * is clicked.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Controls
{
    /// <summary>
    /// Interaction logic for LonsbroughDataGridControl.xaml
    /// </summary>
    public partial class LonsbroughDataGridControl : UserControl, IView
    {
        public LonsbroughDataGridControl()
        {
            InitializeComponent();
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {           
            dataGrid1.SelectAllCells(); 
            dataGrid1.ClipboardCopyMode = DataGridClipboardCopyMode.IncludeHeader;
            ApplicationCommands.Copy.Execute(null, dataGrid1);
            dataGrid1.UnselectAllCells();
            // Reading the text back, clearing and setting it again leaves only the Unicode text
            // form on the clipboard, dropping any other formats the grid's copy placed there.
            string result = Clipboard.GetText(TextDataFormat.UnicodeText);
            Clipboard.Clear();
            Clipboard.SetText(result);
        }    
    }
}
