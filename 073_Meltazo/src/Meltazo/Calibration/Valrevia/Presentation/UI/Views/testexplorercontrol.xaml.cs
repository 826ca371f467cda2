namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    using System.Windows.Controls;

    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

    /// <summary>
    /// Class containing logic for the test explorer control.
    /// </summary>
    public partial class TestExplorerControl : UserControl, IView
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TestExplorerControl"/> class.
        /// </summary>
        public TestExplorerControl()
        {
            // Required to initialise variables
            this.InitializeComponent();
        }
    }
}
