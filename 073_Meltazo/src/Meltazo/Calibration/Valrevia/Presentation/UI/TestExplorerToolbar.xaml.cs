using System.Windows;
using System.Windows.Controls;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Microsoft.Practices.Prism.Regions;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Microsoft.Practices.Prism.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Properties;
//using Meltazo.UI.Icons.Response;

namespace Meltazo.Calibration.Valrevia.Presentation.UI
{
    /// <summary>
    /// Component to display the test explorer navigation tool bar buttons.
    /// </summary>
    public partial class TestExplorerToolbar : UserControl, IView
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public TestExplorerToolbar()
        {
            // InitializeComponent loads the XAML and builds the named elements, so it must run
            // before anything touches them; the toolbar's buttons and their behaviour come from
            // that markup and its bindings.
            this.InitializeComponent();
        }
        #region IView Members

        /// <summary>
        /// A property used in data binding to get the data source for the view state.
        /// </summary>
        object IView.DataContext
        {
            get
            {
                // Explicit IView member that forwards to the WPF DataContext, so code holding the
                // view only as IView can assign its model without knowing the control type.
                return this.DataContext;
            }
            set
            {
                // Setting DataContext here is what the XAML bindings resolve against; assigning
                // null leaves every binding in the toolbar without a source.
                this.DataContext = value;
            }
        }

        #endregion
    }
}
