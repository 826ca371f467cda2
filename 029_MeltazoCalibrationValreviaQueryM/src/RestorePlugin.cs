namespace Meltazo.Calibration.Valrevia.QueryModule
{
    using System;
    using System.Linq;
    using System.Reflection;
    using Infrastructure.EventHandlers;
    using Infrastructure.Interfaces;
    using Infrastructure.Library.ViewModels;
    using Infrastructure.Services;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Microsoft.Practices.Prism.Regions;
    using Microsoft.Practices.Unity;
    using QueryModule.ViewModels;

    /// <summary>
    /// A plugin to perform a restore operation on deleted results.
    /// </summary>
    public class RestorePlugin : IPlugin
    {
        /// <summary>
        /// The name of the header view.
        /// </summary>
        private const string HeaderViewName = "PluginHeaderView";

        /// <summary>
        /// The name of the test browser view.
        /// </summary>
        private const string TestBrowserViewName = "RestoreTestsView";

        /// <summary>
        /// The unity container.
        /// </summary>
        private readonly IUnityContainer m_container;

        /// <summary>
        /// The event aggregator.
        /// </summary>
        private readonly IEventAggregator m_eventAggregator;

        /// <summary>
        /// The modal dialog service.
        /// </summary>
        private readonly IModalDialogService m_modalDialogService;

        /// <summary>
        /// The region manager.
        /// </summary>
        private readonly IRegionManager m_regionManager;

        /// <summary>
        /// A service for localising text.
        /// </summary>
        private readonly IStringService m_stringService;

        /// <summary>
        /// The plugin header presentation model.
        /// </summary>
        private PluginHeaderViewModel m_headerViewModel;

        /// <summary>
        /// The restore test presentation model
        /// </summary>
        private RestoreTestsViewModel m_restoreViewModel;

        /// <summary>
        /// Initializes a new instance of the RestorePlugin class.
        /// </summary>
        /// <param name="container">
        /// The Unity container.
        /// </param>
        public RestorePlugin(IUnityContainer container)
        {
            // Every service is resolved once here, so the registrations for the region manager,
            // event aggregator, dialog service and string service must exist before the plugin is
            // constructed.
            Microsoft.Practices.Unity.Utility.Guard.ArgumentNotNull(container, "container");
            m_container = container;
            m_regionManager = m_container.Resolve<IRegionManager>();
            m_eventAggregator = m_container.Resolve<IEventAggregator>();
            m_modalDialogService = m_container.Resolve<IModalDialogService>();
            m_stringService = m_container.Resolve<IStringService>();
            // The progress model lives as long as the plugin, so the same instance is reused
            // across every busy dialog the restore view model raises.
            this.LoadingProgress = new ProgressViewModel();
            this.Icon = "Restore";
        }

        /// <summary>
        /// Raised when the plugin is closed.
        /// </summary>
        public event EventHandler PluginClosedEvent = (c, e) => { };

        /// <summary>
        /// Gets a description of the functionality provided by this plugin.
        /// </summary>
        public string Description
        {
            get
            {
                var assembly = Assembly.GetExecutingAssembly();
                // First() throws if the assembly carries no AssemblyCopyrightAttribute, so
                // removing that attribute breaks this property.
                var copyrightInformation = (AssemblyCopyrightAttribute)assembly.GetCustomAttributes(typeof(AssemblyCopyrightAttribute), false).First();
                return m_stringService.GetString("UI_Restore") + "\n" + copyrightInformation.Copyright;
            }
        }

        /// <summary>
        /// Gets the icon.
        /// </summary>
        public string Icon { get; private set; }

        /// <summary>
        /// Gets the uniquely identifying Id of a plugin.
        /// </summary>
        public Guid Id
        {
            get
            {
                // The Id must stay fixed across builds so the host can recognise this plugin; a
                // new Guid here would make it a different plugin.
                return new Guid("{DD7D14FC-12C8-42BF-A5BC-65615B6CF356}");
            }
        }

        /// <summary>
        /// Gets the name of a plugin.
        /// </summary>
        public string Name
        {
            get
            {
                return m_stringService.GetString("UI_Restore");
            }
        }

        /// <summary>
        /// Gets a value indicating whether the user has to be in admin mode for the plugin to be visible.
        /// </summary>
        public bool RequiresAdminModeForStartup
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Gets the restore view model.
        /// </summary>
        public RestoreTestsViewModel RestoreViewModel
        {
            get
            {
                return m_restoreViewModel;
            }
        }

        /// <summary>
        /// Gets or sets the Progress viewmodel.
        /// </summary>
        protected ProgressViewModel LoadingProgress { get; set; }

        /// <summary>
        /// Start the plugin.
        /// </summary>
        /// <param name="args">Arguments for the plugin.</param>
        public void Invoke(IPluginArguments args)
        {
            m_headerViewModel = new PluginHeaderViewModel(m_container, m_eventAggregator);
            // The view model gets no plugin arguments and is not a channel browser, so it lists
            // tests rather than channels.
            m_restoreViewModel = new RestoreTestsViewModel(m_container, null, false);
            m_restoreViewModel.BusyEvent += this.RestoreVmBusyEvent;
            m_restoreViewModel.ProgressChangedEvent += this.RestoreVmProgressChangedEvent;
            // Both view models are registered as container-controlled singletons, so anything
            // resolved from the container later receives these exact instances; calling Invoke
            // again replaces them.
            m_container.RegisterInstance(typeof(PluginHeaderViewModel), m_headerViewModel, new ContainerControlledLifetimeManager());
            m_container.RegisterInstance(typeof(RestoreTestsViewModel), m_restoreViewModel, new ContainerControlledLifetimeManager());
            m_headerViewModel.ExitEvent += this.ExportViewModel_ExitEvent;

            // The views are injected before LoadTestHeaders runs so that the headers populate a
            // view that is already bound.
            LoadView(HeaderViewName, m_headerViewModel, "DynamicHeaderRegion");
            LoadView(TestBrowserViewName, m_restoreViewModel, "MainRegion");

            m_restoreViewModel.LoadTestHeaders();
        }

        /// <summary>
        /// Loads a plugin without invoking it.
        /// </summary>
        public void Load()
        {
        }

        /// <summary>
        /// Unload the plugin loaded by load
        /// </summary>
        public void Unload()
        {
        }

        /// <summary>
        /// Activates the first view remaining in the passed in region.
        /// </summary>
        /// <param name="headerRegion">The region to activate a view in.</param>
        private static void LoadLastViewInRegion(IRegion headerRegion)
        {
            // Once this plugin's view is removed, the first remaining view is activated so the
            // region does not sit with nothing active; an empty region is left alone.
            if (headerRegion.Views.Any())
            {
                var regionToLoad = headerRegion.Views.ElementAt(0);
                headerRegion.Activate(regionToLoad);
            }
        }

        /// <summary>
        /// Handles the ExitEvent from the view model.
        /// </summary>
        /// <param name="sender">The sending object.</param>
        /// <param name="e">Arguments passed to the handler.</param>
        private void ExportViewModel_ExitEvent(object sender, EventArgs e)
        {
            // Unsubscribing before clearing the field keeps a second exit from running this
            // teardown against null fields.
            m_headerViewModel.ExitEvent -= this.ExportViewModel_ExitEvent;
            m_headerViewModel = null;

            // Destroy Viewmodels
            m_restoreViewModel.RequestClose();
            m_restoreViewModel.BusyEvent -= this.RestoreVmBusyEvent;
            m_restoreViewModel.ProgressChangedEvent -= this.RestoreVmProgressChangedEvent;
            m_restoreViewModel = null;

            // Remove main view
            var mainRegion = m_regionManager.Regions["MainRegion"];
            // GetView returns null if the view was never added, and the cast gives null for a view
            // that is not an IView.
            var mainRegionView = mainRegion.GetView(TestBrowserViewName) as IView;
            mainRegion.Remove(mainRegionView);
            LoadLastViewInRegion(mainRegion);

            // Remove header view
            var headerRegion = m_regionManager.Regions["DynamicHeaderRegion"];
            var headerRegionView = headerRegion.GetView(HeaderViewName) as IView;
            headerRegion.Remove(headerRegionView);
            LoadLastViewInRegion(headerRegion);

            // Closed is raised only after both regions are cleaned up, so listeners see the shell
            // already back in its previous state.
            PluginClosedEvent(this, EventArgs.Empty);
        }

        /// <summary>
        /// Injects a view and viewmodel a region.
        /// </summary>
        /// <param name="viewName">The name of the view to inject.</param>
        /// <param name="viewModel">The view model to inject against the view.</param>
        /// <param name="regionName">The name of the region to inject the view into.</param>
        private void LoadView(string viewName, object viewModel, string regionName)
        {
            var view = m_container.Resolve<IView>(viewName);
            view.DataContext = viewModel;

            var region = m_regionManager.Regions[regionName];
            // Any view already registered under this name is removed first, because adding a
            // second view with the same name to a region fails.
            var existingView = region.GetView(viewName);
            if (existingView != null)
            {
                region.Remove(existingView);
            }

            region.Add(view, viewName);
            region.Activate(view);
        }

        /// <summary>
        /// Handles the busy event from the restore viewmodel.
        /// </summary>
        /// <param name="sender">The sending object</param>
        /// <param name="e">Arguments passed to the hander.</param>
        private void RestoreVmBusyEvent(object sender, EventArgs e)
        {
            // The null check drops busy events that arrive after exit has cleared the view model,
            // so no progress window opens for a closed plugin.
            if (m_restoreViewModel != null)
            {
                var progressWindow = m_container.Resolve<IProgressView>("ProgressWindow");
                progressWindow.DataContext = this.LoadingProgress;
                m_modalDialogService.ShowDialog(progressWindow as System.Windows.Controls.UserControl, true, null);
            }
        }

        /// <summary>
        /// Handles the progress changed event from the restore VM
        /// </summary>
        /// <param name="sender">The sending object</param>
        /// <param name="e">Arguments passed to the hander.</param>
        private void RestoreVmProgressChangedEvent(object sender, ProgressChangedEventArgs e)
        {
            // Closing and status are copied onto the one shared progress model that the open
            // progress window is bound to.
            this.LoadingProgress.RequestViewClose = e.Progress.RequestViewClose;
            LoadingProgress.Status = e.Progress.Status;
        }
    }
}
