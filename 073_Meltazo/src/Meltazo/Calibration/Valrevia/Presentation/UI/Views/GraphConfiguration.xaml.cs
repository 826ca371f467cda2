using System.Windows;
using System.Windows.Controls;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Microsoft.Practices.ServiceLocation;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Microsoft.Practices.Prism.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    /// <summary>
    /// Interaction logic for GraphConfiguration.xaml
    /// </summary>
    public partial class GraphConfiguration : UserControl, IView
    {
        #region Public methods

        public GraphConfiguration()
        {
            // Loads the graph settings layout; the settings are changed through bindings to the
            // model set later.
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
                // IView forwards to the WPF DataContext so the configuration model can be set
                // without referencing this type.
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
