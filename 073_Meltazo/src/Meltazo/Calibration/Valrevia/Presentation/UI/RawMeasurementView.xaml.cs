namespace Meltazo.Calibration.Valrevia.Presentation.UI
{
    using System.Windows.Controls;

    using Infrastructure.Interfaces;

    /// <summary>
    /// Interaction logic for RawMeasurementView.xaml
    /// </summary>
    public partial class RawMeasurementView : UserControl, IView
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RawMeasurementView"/> class.
        /// </summary>
        public RawMeasurementView()
        {
            // Builds the two-tab layout from the XAML; named elements are unavailable before this
            // call.
            this.InitializeComponent();
        }

        /// <summary>
        /// Gets or sets the data context for the view
        /// </summary>
        object IView.DataContext
        {
            // Explicit implementation maps the interface's DataContext onto the control's own, so
            // bindings in the XAML see whatever the caller assigns through IView.
            get { return this.DataContext; }
            set { this.DataContext = value; }
        }
    }
}
