/*
 * Loads its layout from XAML and exposes its DataContext through the IView interface, so code that
 * only holds an IView can set or read the binding source. The Prism ViewSortHint value "03" gives
 * this view its sort key when views are ordered in a region.
 */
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

namespace Meltazo.Calibration.Valrevia.Presentation.UI
{
    [ViewSortHint("03")]
    public partial class TestView6DoF : UserControl, IView
    {
        public TestView6DoF()
        {
            this.InitializeComponent();
        }

        #region IView Members

        /// <summary>
        /// A property used in data binding to get the data source for the view state.
        /// </summary>
        object IView.DataContext
        {
            // The explicit interface member forwards to the inherited
            // FrameworkElement.DataContext, so bindings declared in the XAML see whatever an IView
            // caller assigns.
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

    }
}
