namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    using System.Windows.Controls;

    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

    /// <summary>
    /// Class containing logic for the view showing list of tests / reviews, including a data grid
    /// </summary>
    public partial class TestExplorerView : UserControl, IView
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TestExplorerView"/> class.
        /// </summary>
        public TestExplorerView()
        {
            // Required to initialise variables
            this.InitializeComponent();
        }

        #region IView Members

        /// <summary>
        /// Gets ViewName which is showed on the left panel
        /// </summary>
        public string ViewName
        {
            // An empty name keeps this view from adding a labelled entry to the left panel.
            get
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Gets int which represents this view's rank.
        /// </summary>
        public int ViewRank
        {
            get
            {
                // Rank zero places this view first wherever views are ordered by rank.
                return 0;
            }
        }

        #endregion
    }
}
