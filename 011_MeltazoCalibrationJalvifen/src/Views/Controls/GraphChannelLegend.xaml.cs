using System.Windows.Controls;

namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    /// <summary>
    /// A control to display an item in a graph legend
    /// </summary>
    public partial class GraphChannelLegend : UserControl
    {
        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="GraphChannelLegend" /> class.
        /// </summary>
        public GraphChannelLegend()
        {
            // Loads the control's XAML; it has no content or properties of its own.
            InitializeComponent();
        }

        #endregion
    }
}
