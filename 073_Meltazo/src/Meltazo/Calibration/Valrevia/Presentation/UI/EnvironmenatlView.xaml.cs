namespace Meltazo.Calibration.Valrevia.Presentation.UI
{
    using System.Windows.Controls;

    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

    /// <summary>
    /// Interaction logic for EnvironmenatlView.xaml
    /// </summary>
    public partial class EnvironmentalView : UserControl, IView
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="EnvironmentalView"/> class.
        /// </summary>
        public EnvironmentalView()
        {
            // Builds the two empty tabs declared in the XAML; named elements exist only after this
            // call.
            this.InitializeComponent();
        }

        /// <summary>
        /// Gets or sets the data context for the view
        /// </summary>
        object IView.DataContext
        {
            // Explicit implementation forwards to the control's DataContext, so a value set
            // through IView reaches the XAML bindings and inherits down the tab tree.
            get { return this.DataContext; }
            set { this.DataContext = value; }
        }
    }
}
