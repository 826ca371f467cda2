using System.Windows;
using System.Windows.Controls;

using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
//using Meltazo.Calibration.Valrevia.Infrastructure.Libraries;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Properties;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Regions;
//using Meltazo.UI.Icons.Response;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Presentation.UI.Controls;
//using Meltazo_Metrology.UiController;
using System.Windows.Interactivity;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    /// <summary>
    /// Interaction logic for AddTestQueryControl.xaml
    /// </summary>
    public partial class AddTestQueryControl : UserControl, IView
    {
        #region Public Methods
        public AddTestQueryControl()
        {
            // Builds the query editor from its XAML; any behaviours it declares are attached while
            // the markup loads.
            InitializeComponent();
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
                // Exposes the WPF DataContext through IView so the hosting code can supply the
                // query model through the interface alone.
                return this.DataContext;
            }
            set
            {
                // Replacing the model rebinds every element of the control at once.
                this.DataContext = value;
            }
        }

        #endregion
    }
}
