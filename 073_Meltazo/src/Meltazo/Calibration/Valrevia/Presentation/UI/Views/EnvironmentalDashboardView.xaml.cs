using System.Windows;
using System.Windows.Controls;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Microsoft.Practices.Prism.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
//using Meltazo.Calibration.Valrevia.Infrastructure.Properties;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Properties;
using Meltazo.Calibration.Valrevia.Infrastructure;
using System.Windows.Interactivity;
using WPF_Styles.CustomControls.Skia;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    /// <summary>
    /// Interaction logic for EnvironmentalDashboardView.xaml
    /// </summary>
    public partial class EnvironmentalDashboardView : UserControl, IView
    {
        #region Public methods

        public EnvironmentalDashboardView()
        {
            // Loads the dashboard layout; the environmental readings reach it only through
            // bindings to the model.
            this.InitializeComponent();
        }

        #endregion

        #region IView Members

        /// <summary>
        /// A property used in data binding to get the data source for the view state.
        /// </summary>
        object IView.DataContext
        {
            get
            {
                // Forwards to WPF DataContext, so the dashboard model is set through IView.
                return this.DataContext;
            }
            set
            {
                this.DataContext = value;
            }
        }

        #endregion
    }
}
