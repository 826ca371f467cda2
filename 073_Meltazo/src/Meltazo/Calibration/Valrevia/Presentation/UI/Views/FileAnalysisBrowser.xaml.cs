using System.Windows;
using System.Windows.Controls;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
//using Meltazo.Calibration.Valrevia.Presentation.UI.BusinessLogic;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Regions;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
//using UILanguageManager;
//using AcquireWPF;
using Meltazo.Calibration.Valrevia.Infrastructure;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    /// <summary>
    /// Interaction logic for FileAnalysisBrowser.xaml
    /// </summary>
    public partial class FileAnalysisBrowser : UserControl , IView
    {
        #region Public methods

        public FileAnalysisBrowser()
        {
            // Builds the browser layout from XAML; paging and search are driven by bindings to the
            // model.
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
                // IView forwards to the WPF DataContext so the browser model can be supplied
                // without referencing this type.
                return this.DataContext;
            }
            set
            {
                // Assigning a new model rebinds paging and result lists to it together.
                this.DataContext = value;
            }
        }

        #endregion

    }
}
