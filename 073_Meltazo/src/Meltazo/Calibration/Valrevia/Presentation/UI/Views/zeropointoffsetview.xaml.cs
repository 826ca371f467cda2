namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    using System.Windows.Controls;

    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

    /// <summary>
    /// Class containing logic for the zero point offset view.
    /// </summary>
    public partial class ZeroPointOffsetView : UserControl, IView
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ZeroPointOffsetView"/> class.
        /// </summary>
        public ZeroPointOffsetView()
        {
            // Required to initialise variables
            this.InitializeComponent();
        }
    }
}
