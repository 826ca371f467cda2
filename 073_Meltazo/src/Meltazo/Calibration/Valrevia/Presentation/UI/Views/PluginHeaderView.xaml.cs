using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;

using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;

using Microsoft.Practices.Prism.Events;
using System.Windows;
using System.Windows.Controls;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.ServiceLocation;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    /// <summary>
    /// Interaction logic for PluginHeaderView.xaml
    /// </summary>
    public partial class PluginHeaderView : UserControl, IView
    {
        /// <summary>
        /// Header for a plug-in view; its content comes entirely from XAML bindings.
        /// </summary>
        public PluginHeaderView()
        {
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
                // Forwards to WPF DataContext so the plug-in model is set through the IView
                // interface.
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
