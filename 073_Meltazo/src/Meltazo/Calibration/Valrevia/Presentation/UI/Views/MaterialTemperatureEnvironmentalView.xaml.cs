/*
 * A tabbed container view. Each AddView call wraps a child IView in a new TabItem whose header is
 * the given name, adds that tab to tabControl1 and records the name. ChildViewNames therefore
 * lists the names in the order the views were added. The class also exposes its DataContext
 * through IView, and its Dispose clears the bindings and drops the data context.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using Microsoft.Practices.Prism.Regions;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Events;
using Meltazo.Calibration.Valrevia.Infrastructure;
using System.Windows.Data;
//using Meltazo.Calibration.Valrevia.Infrastructure.Library.MaterialTemperature;
//using Meltazo.Calibration.Valrevia.Infrastructure.Properties;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Properties;
using System.Windows.Interactivity;
using WPF_Styles.CustomControls;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    /// <summary>
    /// Interaction logic for MaterialTemperatureEnvironmentalView.xaml
    /// </summary>
    public partial class MaterialTemperatureEnvironmentalView : UserControl, IViewContainer, IView
    {
        #region Members

        /// <summary>
        /// Receives one entry per AddView call, in call order, matching the tab added in the same
        /// call; duplicate names are kept as given.
        /// </summary>
        private IList<string> m_childViewNames;

        #endregion

        #region Public methods

        public MaterialTemperatureEnvironmentalView()
        {
            this.InitializeComponent();
            this.m_childViewNames = new List<string>();
        }

        #endregion

        #region IViewContainer Members

        /// <summary>
        /// Returns the field itself rather than a copy, so callers see later additions and can
        /// change the list directly.
        /// </summary>
        public IList<string> ChildViewNames
        {
            get { return this.m_childViewNames; }
        }

        /// <summary>
        /// The same string serves as the tab header and the recorded name. For example, AddView(v,
        /// "Sensors") adds a tab titled Sensors holding v, with 10 units of padding on every side,
        /// and appends "Sensors" to ChildViewNames.
        /// </summary>
        public void AddView(IView ctrl, string tabName)
        {
            TabItem item = new TabItem()
            {
                Header = tabName,
                Content = ctrl,
                Padding = new Thickness(10)
            };
            // The tab is added before the name is recorded, so if adding the tab throws, the name
            // list is left unchanged.
            this.tabControl1.Items.Add(item);
            this.m_childViewNames.Add(tabName);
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
                return this.DataContext;
            }
            set
            {
                this.DataContext = value;
            }
        }

        #endregion
        #region IDisposable
        /// <summary>
        /// Only the bindings and the DataContext are released; the tabs and the recorded names stay
        /// in place, and the control is not removed from anything.
        /// </summary>
        public void Dispose()
        {
            BindingOperations.ClearAllBindings(this);
            this.DataContext = null;
        }

        #endregion
    }
}
