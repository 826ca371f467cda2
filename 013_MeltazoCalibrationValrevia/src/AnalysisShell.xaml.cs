using System.Windows;
using System.Windows.Markup;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Presentation.UI.Services;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Valrevia
{
    /// <summary>
    /// Root window for the entire application.
    /// </summary>
    public partial class AnalysisShell : Window
    {
        private IUnityContainer m_container = null;

        /// <summary>
        /// Iniitalisation
        /// </summary>
        public AnalysisShell(IUnityContainer container)
        {
            // The watermark is collapsed after InitializeComponent, because the named element only
            // exists once the XAML has loaded.
            InitializeComponent();

            m_container = container;

            BETAWatermark.Visibility = Visibility.Collapsed;
        }

        /// <summary>
        /// If the window has been closed then shutdown the application too.
        /// </summary>
        private void Window_Closed(object sender, System.EventArgs e)
        {
            // Closing this root window ends the whole application, including any other windows
            // still open.
            Application.Current.Shutdown();
        }

        /// <summary>
        /// Services are registered on Loaded rather than in the constructor so the dialog service
        /// and busy window get a window that is already shown as their parent.
        /// </summary>
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // Pass a reference to the ModalDialogService so it can be registered in the container.
            ModalDialogService modalDialogService = new ModalDialogService();
            modalDialogService.ParentWindow = this;
            m_container.RegisterInstance(typeof(IModalDialogService), modalDialogService);

            // Create the BusyIndicator
            BusyWindowDialog busyIndicatorWindow = new BusyWindowDialog(this);
            // The view model is built only after both registrations, so anything it resolves from
            // the container can find them.
            m_container.RegisterInstance<Meltazo.Calibration.Valrevia.Infrastructure.Interfaces.IBusyWindowIndicator>(busyIndicatorWindow);

            ViewModels.AnalysisShellViewModel viewModel = new Valrevia.ViewModels.AnalysisShellViewModel(m_container);
            // Polling starts before DataContext is set, so bindings attach to a view model that is
            // already checking for updates.
            viewModel.StartPollingForSoftwareUpdate();
            DataContext = viewModel;
        }
    }
}
