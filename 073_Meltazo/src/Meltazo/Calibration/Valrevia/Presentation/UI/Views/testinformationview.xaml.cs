namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    using System.Windows.Controls;

    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

    /// <summary>
    /// Class containing logic for the loaded test browser view.
    /// </summary>
    public partial class TestInformationView : UserControl, IView
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TestInformationView"/> class.
        /// </summary>
        public TestInformationView()
        {
            // Required to initialise variables
            this.InitializeComponent();
        }
    }
}
