using System.Windows;
using System.Windows.Controls;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Regions;
//using Meltazo.Calibration.Valrevia.Presentation.UI.Regions;
using Meltazo.UI.Icons;
//using Meltazo.UI.Icons.Response;
//using UILanguageManager;
//using Meltazo_Metrology.UiController;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    /// <summary>
    /// Interaction logic for PluginsMenuControl.xaml
    /// </summary>
    public partial class PluginsMenuControl : UserControl, IView
    {
        public PluginsMenuControl()
        {
            // Builds the plug-ins menu from XAML; menu items and commands come from bindings to
            // the model.
            InitializeComponent();
        }

        #region IView Members
        /// <summary>
        /// A property used in data binding to get the data source for the view state.
        /// </summary>
        object IView.DataContext
        {
            get
            {
                // Exposes the WPF DataContext through IView; the menu stays empty until a model
                // with plug-ins is assigned.
                return this.DataContext;
            }
            set
            {
                // Replacing the model rebuilds the bound menu items from the new source.
                this.DataContext = value;
            }
        }

        #endregion
    }
}
