using System.Windows;
using System.Windows.Controls;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using IView = Meltazo.Calibration.Valrevia.Infrastructure.Interfaces.IView;
//using AcquireWPF;
//using CompareModule.Views;
using OxyPlot;
using OxyPlot.Wpf;
//using UILanguageManager;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
//using Meltazo.Calibration.Valrevia.Infrastructure.Properties;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Properties;
using System.Windows.Interactivity;
using Meltazo.Calibration.Valrevia.Infrastructure;
//using Meltazo.Calibration.Valrevia.Infrastructure.Library.CalibrationModelSimplification.Entities;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    /// <summary>
    /// Interaction logic for CompareViewHeader.xaml
    /// </summary>
    public partial class CompareViewHeader : UserControl , IView
    {
        /// <summary>
        /// Header for the compare view; what it shows comes from its XAML bindings, so it has no
        /// logic of its own.
        /// </summary>
        public CompareViewHeader()
        {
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
                // Forwards to WPF DataContext, letting the compare model be assigned through the
                // IView interface.
                return this.DataContext;
            }
            set
            {
                // All header bindings resolve against this value once it is set.
                this.DataContext = value;
            }
        }

        #endregion
    }
}
