using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library;
//using Meltazo.Calibration.Valrevia.Infrastructure.Library.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.QueryModule.ViewModels;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;

namespace Meltazo.Calibration.Valrevia.QueryModule
{
    public class ValreviaQueryModule : IModule
    {
        private readonly IEnumerable<IApplicationCommand> m_commands;

        private readonly IUnityContainer m_container;

        private readonly IEventAggregator m_eventAggregator;

        private readonly LandingPageViewModel m_landingPageVm;

        private readonly IMachineRepository m_machineRepository;

        private readonly IModalDialogService m_modalDialogService;

        private readonly OnDemandTestBrowserController m_demandTestBrowserController;

        private readonly IPluginArguments m_pluginArguments;

        private readonly IStringService m_stringService;

        private readonly ITestRepositoryProvider m_testRepositoryProvider;

        private readonly NavigationService m_navigationService;

        public ValreviaQueryModule(IUnityContainer container)
        {
            Guard.ArgumentNotNull(container, "container");

            // The controller subscribes to OnDemandTestBrowserEvent in its own constructor, so
            // creating it here is what makes the on-demand browser respond for the module's
            // lifetime.
            m_demandTestBrowserController = new OnDemandTestBrowserController(container);

            container.Resolve<IRegionManager>();
            m_modalDialogService = container.Resolve<IModalDialogService>();
            m_eventAggregator = container.Resolve<IEventAggregator>();
            m_machineRepository = container.Resolve<IMachineRepository>();
            m_stringService = container.Resolve<IStringService>();
            var testRepositoryProvider = container.Resolve<ITestRepositoryProvider>();
            m_testRepositoryProvider = testRepositoryProvider;
            m_pluginArguments = container.Resolve<IPluginArguments>();

            m_container = container;
            // Commands are resolved once, so commands registered in the container after
            // construction are not offered or launchable.
            m_commands = container.ResolveAll<IApplicationCommand>();
            m_landingPageVm = new LandingPageViewModel(m_container);
            m_navigationService = new NavigationService(m_container);

            // The full browser is built lazily, only when the landing page raises OpenTestBrowser.
            m_landingPageVm.OpenTestBrowser += LandingPageVmOpenTestBrowser;

            this.LoadingProgress = new ProgressViewModel();
        }

        /// <summary> Gets or sets the commands view model. </summary>
        /// <value> The commands view model. </value>
        public CommandMenuViewModel CommandsViewModel { get; private set; }

        /// <summary>
        /// Binding for DynamicMenu ItemsControl in LandingPageControl.xaml
        /// </summary>
        public LandingPageViewModel LandingPageVm
        {
            get
            {
                return m_landingPageVm;
            }
        }

        /// <summary> Gets or sets the test browser view model. </summary>
        /// <value> The test browser view model. </value>
        public TestBrowserViewModel TestBrowserViewModel { get; private set; }

       /// <summary>
       /// Registers applications on-demand test browser.
       /// </summary>
        public OnDemandTestBrowserController OnDemandTestBrowserController
        {
            get
            {
                return m_demandTestBrowserController;
            }
        }

        /// <summary> Gets or sets the progress view model. </summary>
        /// <value> The loading progress view model. </value>
        protected ProgressViewModel LoadingProgress { get; set; }

        public void Initialize()
        {
        }

        /// <summary>
        /// This method is used to launch a plugin using its id.
        /// </summary>
        public bool LaunchPlugin(Guid pluginId)
        {
            // If several commands share the id, only the first is invoked.
            var command = m_commands.Where(p => p.Id == pluginId).FirstOrDefault();
            if (command != null)
            {
                // Any exception from the command is swallowed and reported only as false, so
                // callers cannot tell a failed launch from an unknown id.
                try
                {
                    command.Invoke(null);
                    return true;
                }
                catch { }
            }
            return false;
        }

        /// <summary>
        ///     Show the testsbrowser.
        /// </summary>
        /// <param name="showChannelExplorer"> The show channel explorer. </param>
        /// <param name="loadTestHeaders"> The load Test Headers. </param>
        public void ShowTestsBrowser(bool showChannelExplorer = false, bool loadTestHeaders = true)
        {
            // Here we need to load the landing page.
            // Load the main view into main display area.
            m_navigationService.LoadViewWithViewModel("FileAnalysisBrowser", m_landingPageVm, "MainRegion");
            m_navigationService.LoadView("LandingPageHeader", "DynamicHeaderRegion");
        }

        /// <summary>
        /// Test browser VM open test file command.
        /// </summary>
        /// <param name="sender">Calling event/object.</param>
        /// <param name="e">Arguments that needs to be sent.</param>
        public void TestBrowserVM_openTestFileCommand(object sender, OpenTestFileEventArgs e)
        {
            try
            {
                // All reading/writing need to go in try/catch.
                // Add test to listbox hook will send test for analysis.

                var calibrationTestDocument = m_testRepositoryProvider.Current.OpenTest(e.Path, m_machineRepository);

                // Documents of any other ITest type are silently ignored: nothing is published and
                // no message is shown.
                if (calibrationTestDocument != null && calibrationTestDocument is AnalysisTestDocument)
                {
                    // Derived information is refreshed before channel names are localised and
                    // before the missing-data check reads the result.
                    calibrationTestDocument.TestDoc.UpdateDerivedInfo();

                    // Localisation failures are swallowed inside the call, so a test with
                    // unlocalised names still loads.
                    this.UpdateLocalisedChannelNames(ref calibrationTestDocument);

                    // Missing data only produces a warning; the test is still published for
                    // analysis.
                    if (calibrationTestDocument.TestDoc.Result.TestParameters.ContainsKey("MissingData"))
                    {
                        m_modalDialogService.ShowMsg(m_stringService.GetString("UI_MB_MissingDataPointsText"), m_stringService.GetString("UI_MB_WarningMessageBoxHeading"), MessageBoxImage.Warning);
                    }

                    // Cache the path of the opened file as a convenience for the next time we open a file.
                    SettingsManager.Instance.LastOpenedFilesLocation = Path.GetDirectoryName(e.Path);
                    // Inform the calling app, mainly first tab, we have new test document
                    // to start processing. Send the full path of the file being opened,
                    // the file could be on the network, removeable drive or local. We will
                    // use this info during saving.
                    m_eventAggregator.GetEvent<LoadTestCompositeEvent>().Publish(new LoadTestEventArgs(calibrationTestDocument, null));
                }
            }
            catch (Exception ex)
            {
                // Any failure while opening, including repository or settings errors, ends in one
                // error message and nothing is published.
                this.HandleException(ex);
            }
        }

        /// <summary>
        /// TestBrowserViewModel must still be set here; running this twice, or after it was
        /// cleared, throws.
        /// </summary>
        private void CommandsViewModel_ExitEvent(object sender, EventArgs e)
        {
            // Close the test browser regions in modal dialog view.
            TestBrowserViewModel.RequestClose();
            TestBrowserViewModel.BusyEvent -= this.TestBrowserVM_BusyEvent;
            TestBrowserViewModel.ProgressChangedEvent -= this.TestBrowserVm_ProgressChangedEvent;
            TestBrowserViewModel.LoadTestEvent -= this.TestBrowserVM_loadTestRequest;
            TestBrowserViewModel.OpenTestFileEvent -= this.TestBrowserVM_openTestFileCommand;
            TestBrowserViewModel.CancelEvent -= TestBrowserViewModel_CancelEvent;
            TestBrowserViewModel = null;
            // The last views are removed from both regions before reactivating, so the landing
            // page and its header become visible again.
            m_navigationService.RemoveLastView("MainRegion");
            m_navigationService.RemoveLastView("DynamicHeaderRegion");
            // Keep the channel explorer, it was activated when LandingPageVmOpenTestBrowser method executed
            m_navigationService.ActivateView("FileAnalysisBrowser", "MainRegion");
            m_navigationService.ActivateView("LandingPageHeader", "DynamicHeaderRegion");
        }

        private void HandleException(Exception ex)
        {
            m_modalDialogService.ShowMsg(
                m_stringService.GetString("ErrorOpenFile") + "\n" + ex.Message,
                m_stringService.GetString("ErrorTitle"),
                MessageBoxImage.Error);
        }

        private void LandingPageVmOpenTestBrowser(object sender, EventArgs e)
        {
            // Load commands in top menus.
            LoadCommands();

            // The landing page browser receives the plugin arguments, unlike the popup browser,
            // which is created with null.
            TestBrowserViewModel = new TestBrowserViewModel(m_container, m_pluginArguments, "landing page", false);
            TestBrowserViewModel.BusyEvent += TestBrowserVM_BusyEvent;
            TestBrowserViewModel.ProgressChangedEvent += TestBrowserVm_ProgressChangedEvent;
            TestBrowserViewModel.LoadTestEvent += TestBrowserVM_loadTestRequest;
            TestBrowserViewModel.OpenTestFileEvent += TestBrowserVM_openTestFileCommand;

            // The view is placed in the region before headers are loaded so the loaded data has a
            // bound view to show in.
            m_navigationService.LoadViewWithViewModel("TestBrowserView", TestBrowserViewModel, "MainRegion");

            // Not using the defaults in this case. Load all headers from chosen machine.
            TestBrowserViewModel.LoadTestHeaders();
        }

        private void LoadCommands()
        {
            // Each opening of the browser builds a new menu and adds another ExitEvent
            // subscription on that new instance.
            CommandsViewModel = new CommandMenuViewModel(m_commands, m_pluginArguments);
            CommandsViewModel.ExitEvent += this.CommandsViewModel_ExitEvent;
            m_navigationService.LoadViewWithViewModel("PluginsMenuControl", CommandsViewModel, "DynamicHeaderRegion");
        }

        private void TestBrowserViewModel_CancelEvent(object sender, EventArgs e)
        {
            UnsubscribeTestBrowserEvents(sender);
        }

        // Display busy spinner.  Handle progress event to clear spinner when load is finished.
        private void TestBrowserVM_BusyEvent(object sender, EventArgs e)
        {
            if (this.TestBrowserViewModel == null)
            {
                return;
            }

            // Prepare progress bar window.
            var lView = m_container.Resolve<IProgressView>("ProgressWindow");
            lView.DataContext = this.LoadingProgress;

            // Display progress indicator.
            m_modalDialogService.ShowDialog(lView as System.Windows.Controls.UserControl, true);
        }

        private void TestBrowserVM_loadTestRequest(object sender, LoadTestEventArgs e)
        {
            // Forward test load request to app.
            m_eventAggregator.GetEvent<LoadTestCompositeEvent>().Publish(e);
        }

        private void TestBrowserVm_ProgressChangedEvent(object sender, ProgressChangedEventArgs e)
        {
            this.LoadingProgress.RequestViewClose = e.Progress.RequestViewClose;
            this.LoadingProgress.Status = e.Progress.Status;
        }

        private void UnsubscribeTestBrowserEvents(object sender)
        {
            var testBrowser = sender as TestBrowserViewModel;
            if (testBrowser != null)
            {
                testBrowser.BusyEvent -= this.TestBrowserVM_BusyEvent;
                testBrowser.ProgressChangedEvent -= this.TestBrowserVm_ProgressChangedEvent;
                testBrowser.LoadTestEvent -= this.TestBrowserVM_loadTestRequest;
                testBrowser.OpenTestFileEvent -= this.TestBrowserVM_openTestFileCommand;
                testBrowser.CancelEvent -= TestBrowserViewModel_CancelEvent;
            }
            sender = null;
        }

        /// <summary>
        /// Update the localized channel names.
        /// </summary>
        /// <param name="calibrationTestDocument">Test document.</param>
        private void UpdateLocalisedChannelNames(ref ITest calibrationTestDocument)
        {
            try
            {
                foreach (KeyValuePair<string, ChannelInfo> channel in calibrationTestDocument.TestDoc.Channels)
                {
                    ChannelInfo channelLocal = channel.Value;

                    // Environmental channels keep their stored names; only other channels are
                    // localised.
                    if (!ChannelLibrary.IsEnvironmentalChannel(channelLocal))
                    {
                            var splitDisplayName = channelLocal.DisplayName.Split(' ');
                            string localisedDisplayName = channelLocal.DisplayName;
                            // Split always returns at least one element, so this check never fails
                            // for a non-null name.
                            if (splitDisplayName.Length > 0)
                            {
                                // The first word is used as a string key; e.g. "Linear X" looks up
                                // "Linear" and, if found, becomes the localised word followed by "
                                // X".
                                var schema = m_stringService.GetString(splitDisplayName[0]);
                                if (!String.IsNullOrWhiteSpace(schema))
                                {
                                    // Replace swaps every occurrence of the first word, not only
                                    // the leading one, so "Axis Axis" would change both.
                                    localisedDisplayName = channelLocal.DisplayName.Replace(splitDisplayName[0], schema);
                                }

                                channelLocal.DisplayName = localisedDisplayName;
                                // Assigning to the dictionary while enumerating it can throw, and
                                // the empty catch below then stops localising the remaining
                                // channels silently.
                                calibrationTestDocument.TestDoc.Channels[channel.Key] = channelLocal;
                            }
                    }
                }
            }
            catch
            {
            }
        }
    }
}
