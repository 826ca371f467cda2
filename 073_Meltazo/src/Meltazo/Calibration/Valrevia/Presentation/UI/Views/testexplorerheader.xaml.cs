namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    using System.Windows.Controls;

    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

    /// <summary>
    /// Class containing logic for the test explorer header view.
    /// </summary>
    public partial class TestExplorerHeader : UserControl, IView
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TestExplorerHeader"/> class.
        /// </summary>
        public TestExplorerHeader()
        {
            // Required to initialise variables
            this.InitializeComponent();
        }
    }
}
