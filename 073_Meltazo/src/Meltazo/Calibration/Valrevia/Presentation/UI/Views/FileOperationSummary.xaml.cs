using System.Windows;
using System.Windows.Controls;
using Microsoft.Practices.Prism.Events;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using WPF_Styles.Extensions;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    /// <summary>
    /// Interaction logic for FileOperationSummary.xaml
    /// </summary>
    public partial class FileOperationSummary : UserControl , IView
    {
        public FileOperationSummary()
        {
            // Loads the summary layout; the results of file operations reach it only through
            // bindings.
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
                // Forwards to WPF DataContext so the summary model is assigned through IView.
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
