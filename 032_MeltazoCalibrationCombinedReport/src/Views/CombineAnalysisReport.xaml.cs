namespace Meltazo.Calibration.CombinedReport.Views
{
    using System.Windows.Controls;

    /// <summary>
    /// The combined report dialog: channel choice, the modules in print order (drag and drop) and their pages.
    /// </summary>
    public partial class CombineAnalysisReport : UserControl
    {
        public CombineAnalysisReport()
        {
            InitializeComponent();
        }
    }
}
