using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Threading;
using CompareModule;
using ErrorCompensation;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Microsoft.Win32;
using Meltazo.Calibration.Valrevia.Api;
using Meltazo.Calibration.Valrevia.Controls;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
//using Meltazo.Calibration.Valrevia.Infrastructure.Library.Extensions;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.Presentation.UI.Services;
using Meltazo.Calibration.Valrevia.Presentation.UI.Views;
using Meltazo.Calibration.Valrevia.QueryModule;
using Meltazo.Calibration.Valrevia.SettingsModule;
using Meltazo.Calibration.Valrevia.TestExplorer;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
using Microsoft.Practices.Prism.Mvvm;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Valrevia.Properties;

namespace Meltazo.Calibration.Valrevia.ViewModels
{
    /// <summary>
    ///     ViewModel for the shell of the entire analysis software
    /// </summary>
    public class AnalysisShellViewModel : BindableBase, IDisposable
    {
        private readonly Dictionary<Guid, IAnalysisModule> m_analysisModules;

        private readonly IBusyWindowIndicator m_busyDialogService;

        private readonly CommandLineArgs m_commandLineArgs;
        private readonly ComparisonModule m_compareModule;
        private readonly IUnityContainer m_container;
        private readonly Dispatcher m_dispatcher;
        private readonly ErrorCompModule m_errorCompModule;
        private readonly IEventAggregator m_eventAggregator;

        /// <summary>Loaded plugins</summary>
        private readonly IEnumerable<IPlugin> m_loadedPlugins;

        private readonly IMachineRepository m_machineRepository;

        private readonly IModalDialogService m_modalDialogService;

        private readonly ValreviaQueryModule m_queryModule;

        private readonly LonsbroughSettingsModule m_settingsModule;

        private readonly ICheckForSoftwareUpdatesService m_softwareUpdateService;

        private readonly IDatabaseConfigurationService m_databaseConfigurationService;

        /// <summary>Holds the current open test object</summary>
        private AnalysisTestDocument m_currentTest;

        private string m_applicationTitle = string.Empty;

        private IRegionManager m_regionMgr;

        private bool m_restartPending; // used to set if a plugin needs the appplication to restart

        private SoftwareUpdateDialogViewModel m_softwareUpdateDialogViewModel;

        private string m_sourceView;

        private SubscriptionToken m_subTokenBusyEvent;
        private SubscriptionToken m_subTokenChangeGraphControls;
        private SubscriptionToken m_subTokenLoadTest;
        private SubscriptionToken m_subTokenMutliAnalysis;
        private SubscriptionToken m_subTokenSettingsChanged;

        private ITestRepository m_testRepository;

        /// <summary>
        /// DBINJ
        /// </summary>
        private IStringService m_stringService;

        /// <summary>
        /// dbinj
        /// </summary>
        private ITestRepositoryProvider m_testRepoProvider;

        /// <summary>
        ///     Creates instance of the shell ViewModel class, we pass in the unity container to provide
        ///     the composite application pattern with early access to our main region and services
        /// </summary>
        /// <param name="container"></param>
        public AnalysisShellViewModel(IUnityContainer container)
        {
            // Captured on the constructing thread, which must be the UI thread.
            // CheckForUpdateAvailability later marshals CheckForLastSoftwareUpdates back through
            // it when the update check ran on a pool thread.
            m_dispatcher = Dispatcher.CurrentDispatcher;
            m_restartPending = false;
            // Defaults the update check to a background task. Set this to false before
            // StartPollingForSoftwareUpdate to run the check inline on the calling thread.
            IsAsynchronous = true;

            // document loading
            LoadingProgress = new ProgressViewModel();

            // DBINJ
            m_stringService = container.Resolve<IStringService>();

            // get the command line args out of the container
            m_commandLineArgs = container.Resolve<CommandLineArgs>();

            // pick-up the event aggregrator for this application (single instance)
            m_eventAggregator = container.Resolve<IEventAggregator>();

            // this needs to be done at composition root level rather than view
            // otherwise event will not happen because there would be no owner.
            SubscribeToEvents();

            // set out container reference
            m_container = container;

            // Keyed by module Id, so two resolved modules sharing an Id make Dictionary.Add throw
            // inside the constructor.
            m_analysisModules = new Dictionary<Guid, IAnalysisModule>();


            // create the repositories that we need
            m_machineRepository = container.Resolve<IMachineRepository>();

            // get our new unit service and register it
            IUnitService unitService = container.Resolve<IUnitService>();

            // test repository (xml or database)
            m_testRepoProvider = container.Resolve<ITestRepositoryProvider>();
            // The repository is taken once here. It is only re-read when the database command line
            // switches configuration, so later provider changes are not seen by this field.
            m_testRepository = m_testRepoProvider.Current;

            m_modalDialogService = container.Resolve<IModalDialogService>();

            m_busyDialogService = container.Resolve<IBusyWindowIndicator>();

            m_softwareUpdateService = container.Resolve<ICheckForSoftwareUpdatesService>();

            // get the registry interface
            RegistryStorage = container.Resolve<IRegistryStorage>();

            m_databaseConfigurationService = container.Resolve<IDatabaseConfigurationService>();

            // resolve all the analysis module we have at runtime and keep hold of them
            IEnumerable<IAnalysisModule> analysisModules = container.ResolveAll<IAnalysisModule>();
            // Materialises the ResolveAll sequence once, so the AnalysisService and the loop below
            // see the same module instances rather than resolving them again.
            IList<IAnalysisModule> analysisList = analysisModules as IList<IAnalysisModule> ?? analysisModules.ToList();
            var sortableModules = new List<ISortableAnalysisModule>();

            // pipe through the test repository so analysis don't need to know about database or XML
            var analysisService = new AnalysisService(m_testRepoProvider, analysisList, m_stringService);
            // Registered as a container singleton before the test explorer and other modules are
            // built, so anything resolving AnalysisService gets this instance.
            container.RegisterInstance(analysisService, new ContainerControlledLifetimeManager());

            foreach (IAnalysisModule module in analysisList)
            {
                // Every module goes into the lookup. Only modules also implementing
                // ISortableAnalysisModule are handed to the sort manager.
                m_analysisModules.Add(module.Id, module);

                if (module is ISortableAnalysisModule)
                {
                    // hold a reference to the ones we can sort
                    sortableModules.Add(module as ISortableAnalysisModule);
                }
            }

            // create the test explorer module
            var test = new TestExplorerModule(m_container, m_analysisModules);
            // Registered under the name "TestExplorerModule" so it can be resolved by that name as
            // the print module. Tests opened later get their own TestExplorerModule in
            // OnLoadTestRequest.
            container.RegisterInstance<IAnalysisPrintModule>(
                "TestExplorerModule",
                test,
                new ContainerControlledLifetimeManager());

            // resolve any plugins that we've been provided with
            m_loadedPlugins = container.ResolveAll<IPlugin>();

            // setup the sort management for analysis modules as they need
            // initial configuration from settings

            SetSettingsAndCommand(unitService, sortableModules);

            // create instance of settings module
            m_settingsModule = new LonsbroughSettingsModule(m_container);

            // create instance of query module
            m_queryModule = new ValreviaQueryModule(m_container);

            // compare module instance
            m_compareModule = new ComparisonModule(m_container);

            // error comp module instance
            m_errorCompModule = new ErrorCompModule(m_container);

            // Called without awaiting from an async void method, so the constructor returns before
            // the command line is handled. Exceptions thrown after its first await are not seen by
            // the caller.
            SetStartupSetting();
        }

        /// <summary>
        ///     AboutDialog tool tip
        /// </summary>
        /// <returns></returns>
        public string AboutToolTip
        {
            get
            {
                if (IsSoftwareUpdateAvailable)
                {
                    return m_stringService.GetString("SoftwareUpdateLatest");
                }
                return m_stringService.GetString("About");
            }
        }

        /// <summary>
        ///     View model for the about page
        /// </summary>
        public AboutDialogViewModel AboutViewModel { get; private set; }

        /// <summary>
        ///     Set the application title
        /// </summary>
        public string AppTitle
        {
            get { return m_applicationTitle; }
            set
            {
                m_applicationTitle = value;
                OnPropertyChanged(() => AppTitle);
            }
        }

        /// <summary>
        ///     Gets or Sets the value that determines whether the check for software update works in a synchronous / asynchronous mode
        /// </summary>
        public bool IsAsynchronous { get; set; }

        /// <summary>
        ///     This is used for checking if software update is available
        /// </summary>
        public bool IsSoftwareUpdateAvailable
        {
            // Backed by the process-wide settings singleton, not by this instance. Setting it is
            // seen by everything reading those settings.
            get { return ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.UpdateIsAvailable; }
            set { ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.UpdateIsAvailable = value; }
        }

        /// <summary>
        ///     Command to load the about
        /// </summary>
        public ICommand LoadAboutCommand { get; private set; }

        /// <summary>
        ///     Command to load help from the main menu
        /// </summary>
        public ICommand LoadHelpCommand { get; private set; }

        /// <summary>
        ///     Provides information regarding % loading
        /// </summary>
        public ProgressViewModel LoadingProgress { get; set; }

        /// <summary>
        ///     Command to view the license
        /// </summary>
        public ICommand LoadLicencingCommand { get; private set; }

        /// <summary>
        ///     Command to show settings view
        /// </summary>
        public ICommand LoadSettingsCommand { get; private set; }

        /// <summary>
        ///     This registry key is used when the user clicks on No to the software update dialog
        /// </summary>
        public DateTime RegistryDate
        {
            get { return RegistryStorage.SoftwareVersionCheckDate; }
            set { RegistryStorage.SoftwareVersionCheckDate = value; }
        }

        /// <summary>
        ///     Registry Interface from app Domain level
        /// </summary>
        public IRegistryStorage RegistryStorage { get; set; }

        /// <summary>
        ///     This is used for checking if software update is not available
        /// </summary>
        public bool SoftwareUpdateNotAvailable
        {
            get { return !ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.UpdateIsAvailable; }
        }

        /// <summary>
        ///     This is used for icon indicator that software update is available
        /// </summary>
        public IView SoftwareUpdateView { get; set; }

        public SoftwareUpdateDialogViewModel SoftwareUpdateViewModel
        {
            get { return m_softwareUpdateDialogViewModel; }
        }

        #region Public Methods

        /// <summary>
        /// When overridden in a derived class, performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            Dispose(true); // calls Dispose below
            GC.SuppressFinalize(this);
        }

        /// <summary>
        ///     Gets the path of a resource file localised for the current UI culture
        /// </summary>
        /// <param name="commonFileName"></param>
        /// <param name="fileExtension"></param>
        /// <returns></returns>
        public static string GetLocalisedResource(string commonFileName, string fileExtension)
        {
            // Lookup order is: Resources\name-<culture><ext>, then the first file whose name
            // contains name-<language>, then Resources\name<ext>. For UserGuide, .pdf and culture
            // de-AT, it tries UserGuide-de-AT.pdf, then a file containing "UserGuide-de", then
            // UserGuide.pdf.
            string localisedFileName = "";
            string myCommonFileName = commonFileName;
            string myFileExtension = fileExtension;

            // Relative path, so the result depends on the process working directory.
            // RestartApplication sets it to the exe folder for this reason.
            string resourceDirectory = "Resources";
            string cultureName =
                System.Globalization.CultureInfo.CurrentUICulture.Name.ToString(System.Globalization.CultureInfo.InvariantCulture);

            // Try to get a help file localised with the culture info. This should equate to the Windows Region and Language setting.
            localisedFileName = resourceDirectory + "\\" + myCommonFileName + "-" + cultureName + myFileExtension;
            FileInfo info = new FileInfo(localisedFileName);
            if (!info.Exists)
            {
                // For the invariant culture the name is empty, Split yields one empty element, and
                // the substring becomes "name-". That matches any localised file of that name.
                string[] splitString = cultureName.Split('-');
                if (splitString.Length > 0)
                {
                    // No such file, so get one without the culture
                    string localisedFileNameWithSubstring = myCommonFileName + "-" + splitString[0];
                    string myLocalisedFileName = string.Empty;
                    DirectoryInfo directoryInfo = new DirectoryInfo(resourceDirectory);
                    if (directoryInfo != null)
                    {
                        // Takes the first match in directory enumeration order, so with several
                        // files for one language the chosen one is not fixed.
                        FileInfo[] fileInfoArray = directoryInfo.GetFiles("*" + myFileExtension);

                        for (int i = 0; i < fileInfoArray.Length; i++)
                        {
                            FileInfo fileInfo = fileInfoArray[i];
                            if (fileInfo.Name.Contains(localisedFileNameWithSubstring))
                            {
                                myLocalisedFileName = fileInfo.Name;
                                localisedFileName = resourceDirectory + "\\" + myLocalisedFileName;
                                break;
                            }
                        }
                    }

                    // The final fallback path is returned even when that file does not exist
                    // either.
                    if (!new FileInfo(localisedFileName).Exists)
                    {
                        localisedFileName = resourceDirectory + "\\" + myCommonFileName +
                                            myFileExtension;
                    }
                }
            }

            return localisedFileName;
        }

        #region Public Events

        /// <summary>
        ///     Software update compare late software update time
        /// </summary>
        public void CheckForLastSoftwareUpdates()
        {
            // A default (unset) date means this is the first check. Today is stored and the dialog
            // shown straight away.
            if (RegistryDate != default(DateTime))
            {
                DateTime registryDate = Convert.ToDateTime(RegistryDate);
                DateTime todayDate = DateTime.Today;

                // The dialog is shown only when the stored date is today or earlier. A future
                // date, presumably written when the user declines, suppresses it until that day.
                int result = DateTime.Compare(registryDate.Date, todayDate);
                if (result <= 0)
                {
                    ShowSoftwareUpdateDialog();
                }
            }
            else
            {
                DateTime todayDate = DateTime.Today;
                RegistryDate = todayDate;
                ShowSoftwareUpdateDialog();
            }
        }

        /// <summary>
        ///     Show the software update message
        /// </summary>
        public void ShowSoftwareUpdateDialog()
        {
            // Nothing is shown unless the last update check flagged an update.
            if (!IsSoftwareUpdateAvailable) return;

            SoftwareUpdateView
                = m_container.Resolve<IView>("SoftwareUpdateDialog");
            m_softwareUpdateDialogViewModel = new SoftwareUpdateDialogViewModel(RegistryStorage, m_stringService);
            SoftwareUpdateView.DataContext = m_softwareUpdateDialogViewModel;
            m_modalDialogService.ShowDialog(SoftwareUpdateView as UserControl, true, m_stringService.GetString("SoftwareUpdateDialogTitle"));
        }

        /// <summary>
        ///     Pulls the applicaiton configuration for latest available wipsettings
        /// </summary>
        public void StartPollingForSoftwareUpdate()
        {
            // Created unstarted so the same task can either go to the thread pool or run inline,
            // depending on IsAsynchronous.
            Task updateCheckTask = new Task(CheckForSoftwareUpdates);

            if (IsAsynchronous)
            {
                updateCheckTask.Start();
                return;
            }

            updateCheckTask.RunSynchronously();
        }

        #endregion

        #endregion

        #region Private Methods

        /// <summary>
        ///     Dispose any resources (also unsubscribe from events)
        /// </summary>
        /// <param name="disposing"></param>
        protected virtual void Dispose(bool disposing)
        {
            // Event tokens are released first, so no aggregator callback reaches this object while
            // the modules below are being disposed.
            if (disposing)
            {
                UnsubscribeEvents();

                m_compareModule.Dispose();
                m_errorCompModule.Dispose();

                IDisposable disposableTest;
                // Only modules that also implement IDisposable are disposed. The test explorer
                // module and plugins are not disposed here.
                foreach (var analysisModule in m_analysisModules)
                {
                    disposableTest = analysisModule.Value as IDisposable;
                    if (disposableTest != null)
                    {
                        disposableTest.Dispose();
                    }
                }
            }
        }

        private static void LoadFirstHeaderView(IRegion headerRegion)
        {
            if (headerRegion.Views.Any())
            {
                object header = headerRegion.Views.First();
                headerRegion.Activate(header);
            }
        }

        private static void LoadLastHeaderView(IRegion headerRegion)
        {
            if (headerRegion.Views.Any())
            {
                object header = headerRegion.Views.Last();
                headerRegion.Activate(header);
            }
        }

        private void AboutViewModel_ShowLicenceEvent(object sender, EventArgs e)
        {
            var license = new LicenceDialog();
            m_modalDialogService.ShowDialog(license, true);
        }

        private void ChangeGraphControlOptions(object args)
        {
            var view = m_container.Resolve<GraphConfiguration>("GraphConfiguration");
            var viewmodel = new GraphConfigurationViewModel(m_eventAggregator, args);
            view.DataContext = viewmodel;
            m_modalDialogService.ShowDialog(view as UserControl, true);
        }

        /// <summary>
        ///     Check the string values held in the About Docuemnt with the variables held in the registry
        /// </summary>

        private void CheckForSoftwareUpdates()
        {
            // create version info data for connection testing
            var versionData =
                new FileVersionInfoData
                {
                    ProductName = AssemblyInformationProvider.GetProductName(),
                    ProductVersion = AssemblyInformationProvider.GetVersionAsString()
                };

            FileVersionInfoData versionDataReceived;
            // The out value is written to the settings below whether or not an update was found,
            // so it replaces the previous details on every check.
            bool updateIsAvailable = m_softwareUpdateService.GetCurrentSoftwareVersion(versionData,
                                                                                       out versionDataReceived);

            // Runs on the UI thread when IsAsynchronous is false, blocking it for 2 seconds.
            Thread.Sleep(2000);

            // the server received software version have been set above
            // will used it for comparison to the UI software version.
            if (updateIsAvailable)
            {
                // Holds a version the user chose to skip. A received version with the same major
                // and minor parts, for example 4.2 against 4.2.7, ends the check without updating
                // the settings.
                string noCheckForVersion = Convert.ToString(RegistryStorage.NoCheckForVersion);
                if (noCheckForVersion != null)
                {
                    // Splits on both '.' and ',' so registry values written with either separator
                    // compare the same way.
                    string[] registryVersion = noCheckForVersion.Split('.', ',');
                    string[] receivedVersion = versionDataReceived.ProductVersion.Split('.', ',');
                    if (registryVersion.Length > 1 && receivedVersion.Length > 1 &&
                        registryVersion[0].Equals(receivedVersion[0]) &&
                        registryVersion[1].Equals(receivedVersion[1]))
                    {
                        return;
                    }
                }
                else
                {
                    // It means the registry software version is "CheckForAllVersion".
                    RegistryStorage.NoCheckForVersion = "CheckForAllVersions";
                }
            }

            // Stores the new details before the notifications below, so bindings and AboutToolTip
            // read the fresh UpdateIsAvailable flag.
            ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails = versionDataReceived;

            CheckForUpdateAvailability(updateIsAvailable);
        }

        private void CheckForUpdateAvailability(bool updateIsAvailable)
        {
            if (updateIsAvailable)
            {
                if (AboutViewModel != null)
                {
                    if (updateIsAvailable)
                    {
                        AboutViewModel.UpdateAvailable = updateIsAvailable;
                    }
                }
            }
            // Raised even when no update is found, so bound views drop a previous "update
            // available" state.
            OnPropertyChanged(() => IsSoftwareUpdateAvailable);
            OnPropertyChanged(() => SoftwareUpdateNotAvailable);
            OnPropertyChanged(() => AboutToolTip);
            if (IsSoftwareUpdateAvailable)
            {
                if (IsAsynchronous)
                {
                    // Posted to the UI dispatcher because the dialog shown there must be created
                    // on the UI thread. Returning here stops it running twice.
                    m_dispatcher.BeginInvoke(new Action(CheckForLastSoftwareUpdates));
                    return;
                }

                CheckForLastSoftwareUpdates();
            }
        }

        /// <summary>
        /// shutdown and restart the application.
        /// </summary>
        private void Controller_RestartApplicationEvent(object sender, EventArgs e)
        {
            RestartApplication();
        }

        private void HandleException(Exception e)
        {
            m_modalDialogService.ShowMsg(m_stringService.GetString("ErrorOpenTest") + "\n" + e.Message, m_stringService.GetString("ErrorTitle"), MessageBoxImage.Error);
        }

        private bool HandlePluginLoadCommandLineArg()
        {
            foreach (string arg in m_commandLineArgs.Args)
            {
                // -plugin GUID, the id as CommandLineArgs parses it.
                if (arg.Trim().ToLower() == "-plugin")
                {
                    var id = m_commandLineArgs.SelectedPluginGuid;
                    // A malformed plugin id leaves Guid.Empty, which is still passed to
                    // LaunchPlugin.

                    m_regionMgr = m_container.Resolve<IRegionManager>();

                    // need to launch the query module
                    // we are setting not to autoload tests because we may be loading a specified test from the cl args
                    m_queryModule.ShowTestsBrowser(false, false);
                    // The first -plugin argument wins. Any later ones are ignored.
                    return m_queryModule.LaunchPlugin(id);
                }
            }

            return false;
        }

        private void LaunchHelpHandler()
        {
            string filePath = GetLocalisedResource("UserGuide", ".pdf");

            PdfPrintService printService = PdfPrintService.CreateViewer();
            printService.LaunchPdfViewer(filePath);
        }

        /// <summary>
        ///     The measurement view model wants to load something into the compare view.
        /// </summary>
        /// <param name="sender">Who is requesting something is loaded</param>
        /// <param name="e">What to ask for.</param>
        private void MeasurementViewModel_LoadInCompareView(object sender, LoadInCompareViewEventArgs e)
        {
            m_compareModule.LoadCompareView(e);
        }

        /// <summary>
        ///     Here we want to pass good test document to the analysis module
        ///     so that we can re-load the tests again.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Module_RefreshAnalysisToolbar(object sender, LoadTestEventArgs e)
        {
            // Pass the viewmodel test document class from the constructor.
            // then when we load the tests again, this view will have a new slightly different one, so this lets us pass it down to the view.

            OnLoadTestRequest(e);
        }

        /// <summary>
        ///     Handle the busy indication event shell can show busy or hide busy event
        /// </summary>
        /// <param name="obj"></param>
        private void OnBusyIndicationEventRaised(ProgressViewModel obj)
        {
            if (obj == null)
            {
                return;
            }

            if (!obj.RequestViewClose)
            {
                m_busyDialogService.ShowBusy(obj.Status);
            }
            else
            {
                m_busyDialogService.Close();
            }
        }

        /// <summary>
        ///     Loads this test into the test viewer for us to look at
        /// </summary>
        /// <param name="loadTest">Test we want to diplay in test viewer</param>
        private void OnLoadTestRequest(LoadTestEventArgs loadTest)
        {
            // if we've been given no message then just return
            if (loadTest == null)
                return;

            // Remembered so TestVM_CloseRequest can return to the view that opened this test.
            m_sourceView = loadTest.Source;

            var test = loadTest.Test as AnalysisTestDocument;
            // handle our strongly typed test document request here
            if (test != null)
            {
                // hold onto our current test
                m_currentTest = test;

                // get the test explorer module we need to load
                var module = new TestExplorerModule(m_container, m_analysisModules);
                // A new explorer module is created for each loaded test. Its handlers are attached
                // to this shell and are never detached.
                module.LoadCompareView += MeasurementViewModel_LoadInCompareView;
                module.CloseRequest += TestVM_CloseRequest;
                // LoadCompareView and CloseRequest are attached before LoadTest, but
                // RefreshAnalysisToolbar only after it. A refresh raised during LoadTest itself is
                // not handled.
                module.LoadTest(m_currentTest);
                module.RefreshAnalysisToolbar += Module_RefreshAnalysisToolbar;

                // do we need to load a specific channel?
                if (!string.IsNullOrEmpty(loadTest.ChannelName))
                {
                    module.LoadMeasurement(loadTest.ChannelName);
                }

                // The progress view is closed on both success and failure, so a loading indicator
                // never stays open.
                LoadingProgress.RequestViewClose = true;
            }
            else
            {
                // Raise an error
                m_modalDialogService.ShowMsg(m_stringService.GetString("ErrorViewTest"), m_stringService.GetString("ErrorTitle"), MessageBoxImage.Error);
                LoadingProgress.RequestViewClose = true;
            }
        }

        private void OnMultiInputAnalysisRequestEvent(MultiInputAnalysisRequestEventArgs analysisArgs)
        {
            if (analysisArgs == null)
            {
                return;
            }

            // do we have this analysis module
            if (!m_analysisModules.ContainsKey(analysisArgs.AnalysisModuleId))
            {
                return;
            }

            // The ContainsKey check above guarantees this lookup does not throw.
            IAnalysisModule analysisModule = m_analysisModules[analysisArgs.AnalysisModuleId];

            // is it a compareman style module i.e. does it implement the ISupportMultiInputAnalysis interface
            if (analysisModule is ISupportMultiInputAnalysis)
            {
                // format correctly and send over
                ((analysisModule as ISupportMultiInputAnalysis)).Analyse(null, analysisArgs.AnalysisName);
            }
        }

        private void OnSettingsChanged(SettingsModelPayload obj)
        {
            // if we're saving Analysis as an XML file then we need to save as a specific folder
            // query id for analysis position is based on workfile name
            if (obj == null)
            {
                return;
            }

            obj.SettingsKey.Contains("Analysis Position");
        }

        private void OpenAboutDialogBox()
        {
            var view = m_container.Resolve<IView>("AboutDialog");

            // A new about view model is created on every open. CheckForUpdateAvailability only
            // updates the one from the most recent open.
            AboutViewModel = new AboutDialogViewModel(m_analysisModules, m_loadedPlugins, m_stringService);
            AboutViewModel.ShowLicenceEvent += AboutViewModel_ShowLicenceEvent;
            view.DataContext = AboutViewModel;

            m_modalDialogService.ShowDialog(view as UserControl, true);
        }

        private async Task<bool> ParseCommandLineArgs()
        {
            try
            {
                string fileName = "";

                Guid guid = Guid.NewGuid();

                bool commandHandled = false;

                // Handles the no-argument case here, so the switch's case 0 is never reached.
                if (m_commandLineArgs == null || m_commandLineArgs.Args.Count <= 0)
                    return false;

                // A plugin argument takes precedence over any file or database arguments.
                if (HandlePluginLoadCommandLineArg())
                    return true;

                // Counts other than 0, 1 or 2 are ignored, and the shell falls back to the test
                // browser.
                switch (m_commandLineArgs.Args.Count)
                {
                    case 2:
                        commandHandled = await LoadTestForTwoArguments();
                        break;

                    case 1:
                        LoadTestForOneArguments(ref fileName, ref commandHandled);
                        break;

                    case 0:
                        Console.Write(Resources.cmdLineArgHelpText);
                        break;
                }

                return commandHandled;
            }
            catch (Exception ex)
            {
                m_modalDialogService.ShowMessage(ex.Message, "Error");
                return false;
            }
        }

        private void LoadTestForOneArguments(ref string fileName, ref bool commandHandled)
        {
            // A single argument is treated as a file path. A path that does not exist prints the
            // usage text rather than raising an error.
            fileName = m_commandLineArgs.Args[0].Trim();

            FileInfo info = new FileInfo(fileName);
            if (info.Exists)
            {
                commandHandled = OpenAndLoadTest(fileName, "");
            }
            else
            {
                Console.Write(Resources.cmdLineArgHelpText);
            }
        }

        private async Task<bool> LoadTestForTwoArguments()
        {
            bool commandHandled = false;
            try
            {
                // The first argument is compared without regard to case with the open-file and
                // open-database switches from the resources. Anything else leaves commandHandled
                // false.
                if (m_commandLineArgs.Args[0].Trim()
                    .Equals(Resources.cmdLineArgOpenFile, StringComparison.OrdinalIgnoreCase))
                {
                    string fileName = m_commandLineArgs.Args[1].Trim();
                    commandHandled = OpenAndLoadTest(fileName, "");
                }
                else if (m_commandLineArgs.Args[0].Trim()
                    .Equals(Resources.cmdLineArgOpenDB, StringComparison.OrdinalIgnoreCase))
                {
                    // We need to point the repository provider at the database configuration.
                    var config =
                        m_databaseConfigurationService.AvailableConfigs.Where(
                            c => c.Id == new Guid("{D2DF443F-2B05-4468-8E10-88D48A133253}"))
                            .FirstOrDefault();

                    if (config != null)
                    {
                        // Switches to the configuration with this fixed Id and saves it. The
                        // repository field is then re-read so the lookup below uses the new
                        // database.
                        m_databaseConfigurationService.Current = config;
                        m_databaseConfigurationService.Save(false);
                        m_testRepository = m_testRepoProvider.Current;
                    }

                    Guid testGuid;
                    // An unparsable test id becomes Guid.Empty, and that lookup is still
                    // attempted.
                    Guid.TryParse(m_commandLineArgs.Args[1].Trim(), out testGuid);

                    // Set only around the fetch. If GetTestAsync throws, the reset below is
                    // skipped and the flag stays true.
                    ConnectionBuilder.ForceUsingCommandLine = true;

                    m_busyDialogService.ShowBusy(string.Format(m_stringService.GetString("LoadingATest"), testGuid));
                    ITest iTest = await m_testRepository.GetTestAsync(testGuid);
                    // A null test still goes to OnLoadTestRequest, which shows the view-test
                    // error. The command then counts as not handled.
                    OnLoadTestRequest(new LoadTestEventArgs(iTest, ""));
                    commandHandled = (iTest != null);

                    ConnectionBuilder.ForceUsingCommandLine = false;
                }
            }
            finally
            {
                // Closes the busy window on every path, including when the database fetch throws.
                m_busyDialogService.Close();
            }
            return commandHandled;
        }

        private bool OpenAndLoadTest(string fileName, string channelName)
        {
            bool commandHandled = false;
            try
            {
                ITest testDocument = m_testRepository.OpenTest(fileName, m_machineRepository);
                OnLoadTestRequest(new LoadTestEventArgs(testDocument, channelName));
                // True once the open call returns without throwing, even if OnLoadTestRequest
                // rejects the document as not an AnalysisTestDocument.
                commandHandled = true;
            }
            catch (Exception e)
            {
                HandleException(e);
            }
            return commandHandled;
        }

        private void PopulateRegions()
        {
            m_regionMgr = m_container.Resolve<IRegionManager>();

            // Populate the Test Browser
            PopulateTestBrowser();
        }

        private void PopulateSettingsView()
        {
            // bring up the settings view as a child of the shell
            m_settingsModule.ShowSettingsView();
        }

        /// <summary>
        ///     Populates the Test Browser in the first view.
        /// </summary>
        /// <param name="showChannelExplorer">Whether or not to show the channel explorer, see if we opened a specific test or not.</param>
        private void PopulateTestBrowser(bool showChannelExplorer = false)
        {
            // we ask the query module to see specifically that we want to autoload
            m_queryModule.ShowTestsBrowser(showChannelExplorer, true);
        }

        private void RestartApplication()
        {
            // Marked before the new process starts so SetStartupSetting does not populate regions
            // for an instance that is shutting down.
            m_restartPending = true;

            // restart the application
            Application current = Application.Current;

            var startInfo = new ProcessStartInfo();
            var thisExe = Assembly.GetEntryAssembly().Location.ToString(); // get the name of this application
            var file = new FileInfo(thisExe);

            startInfo.FileName = thisExe;
            // Starts the copy in the exe folder so relative paths such as the Resources folder
            // resolve there.
            startInfo.WorkingDirectory = file.Directory.FullName;   // set the working folder to here, otherwise will get relative to app folder below the structure
            Process process = new Process();
            process.StartInfo = startInfo;
            process.Start();

            current.Shutdown();
        }

        private void SetApplicationTitle()
        {
            Assembly assembly = Assembly.GetExecutingAssembly();
            object[] assemblyList1 = assembly.GetCustomAttributes(typeof(AssemblyProductAttribute), false);
            // First throws if the assembly has no AssemblyProductAttribute.
            var attribute1 = (AssemblyProductAttribute)assemblyList1.First();

            AppTitle = attribute1.Product;

            // check the command line to see if we're in hares mode if we are update the application title to reflect it
            if (m_commandLineArgs.IsModeHaresnape)
            {
                AppTitle = AppTitle + " (haresnape) ";
            }
        }

        private void SubscribeToEvents()
        {
            // subscribe to multi input analysis as we now have two modules that can interract with each other in this fashion.
            m_subTokenMutliAnalysis =
            m_eventAggregator.GetEvent<MultiInputAnalysisRequestEvent>().Subscribe(OnMultiInputAnalysisRequestEvent);

            // subscribing to the event for load test. We need to load the test from anywhere within the application
            // such as the Queryman or plugins, hence composite event.
            m_subTokenBusyEvent = m_eventAggregator.GetEvent<BusyIndicationEvent>().Subscribe(OnBusyIndicationEventRaised);

            // subscribe to settings changed, if in XML mode update XML to reflect analysis position, etc.
            m_subTokenSettingsChanged =
                m_eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(OnSettingsChanged);

            m_subTokenLoadTest =
                m_eventAggregator.GetEvent<LoadTestCompositeEvent>().Subscribe(OnLoadTestRequest);

            m_subTokenChangeGraphControls =
                m_eventAggregator.GetEvent<ChangeGraphControlOptions>()
                                 .Subscribe(ChangeGraphControlOptions);

            // Publishes null once on each event right after subscribing. Every handler here
            // returns early on a null payload.
            m_eventAggregator.GetEvent<MultiInputAnalysisRequestEvent>().Publish(null);
            m_eventAggregator.GetEvent<SettingsChangedEvent>().Publish(null);
            m_eventAggregator.GetEvent<SettingsChangedEvent>().Publish(null);
            m_eventAggregator.GetEvent<GraphControlOptionsChanged>().Publish(null);
        }

        /// <summary>
        ///     If we have a composite request to close, then show the view which was last shown
        /// </summary>
        /// <param name="sender">AnalysisViewModel</param>
        /// <param name="e">IRequireRefreshEvent</param>
        private void TestVM_CloseRequest(object sender, RequireRefreshEventArgs e)
        {
            // Check if we have any open tests on the analysis region
            m_regionMgr = m_container.Resolve<IRegionManager>();
            // Region names must match those registered by the shell view. The indexer throws for
            // an unknown name.
            IRegion analysisRegion = m_regionMgr.Regions["MainRegion"];
            IRegion headerRegion = m_regionMgr.Regions["DynamicHeaderRegion"];
            // With no views left in the main region, the test browser is shown again with
            // autoload.
            if (!analysisRegion.Views.Any())
            {
                m_queryModule.ShowTestsBrowser(false, true);

                return;
            }

            // we've been asked to close a test and go back to a specified view
            // display the previous view

            bool showLastView = true;
            if (!string.IsNullOrWhiteSpace(m_sourceView))
            {
                // The named source view is used once and then cleared. When it is missing, the
                // last view in the region is used instead.
                object view = analysisRegion.GetView(m_sourceView);

                if (view != null)
                {
                    // activate view
                    analysisRegion.Activate(view);
                    m_sourceView = null;

                    // toggle on View Switcher
                    LoadLastHeaderView(headerRegion);
                }
                else
                {
                    showLastView = false;
                }
            }
            else
            {
                showLastView = false;
            }

            if (showLastView == false)
            {
                // Get last opened view and display it
                object lastView = analysisRegion.Views.Last();
                // Identified by the view's type name, so renaming or moving TestBrowserView stops
                // the refresh below.
                var view = lastView.ToString();

                if (view == "Meltazo.Calibration.Valrevia.Presentation.UI.Views.TestBrowserView" &&
                    e.RequireRefresh)
                {
                    // go back to populate browser if we are passed a test that has a refresh indicator
                    // this means that it has been deleted, etc so browser needs to be refreshed.
                    m_queryModule.TestBrowserViewModel.Tags.MoveCurrentToPosition(-1);
                    m_queryModule.TestBrowserViewModel.RefreshCommand.Execute(null);
                }

                analysisRegion.Activate(lastView);

                // toggle on View Switcher
                LoadLastHeaderView(headerRegion);
            }
        }

        private void UnsubscribeEvents()
        {
            // Every token taken in SubscribeToEvents is released, so the aggregator stops calling
            // back into this object after Dispose.
            m_eventAggregator.GetEvent<MultiInputAnalysisRequestEvent>().Unsubscribe(m_subTokenMutliAnalysis);
            m_eventAggregator.GetEvent<BusyIndicationEvent>().Unsubscribe(m_subTokenBusyEvent);
            m_eventAggregator.GetEvent<SettingsChangedEvent>().Unsubscribe(m_subTokenSettingsChanged);
            m_eventAggregator.GetEvent<LoadTestCompositeEvent>().Unsubscribe(m_subTokenLoadTest);
            m_eventAggregator.GetEvent<ChangeGraphControlOptions>().Unsubscribe(m_subTokenChangeGraphControls);
        }

        private async void SetStartupSetting()
        {
            // On first launch the settings view is shown before any command line test is opened.
            if (AnalysisBootstrapper.IsFirstLaunch())
            {
                m_settingsModule.ShowSettingsView(true);
            }

            // Runs before the title is set and the regions are filled. A test opened from the
            // command line replaces the default browser.
            bool cmdlineFileOpened = await ParseCommandLineArgs();

            SetApplicationTitle();

            if (!cmdlineFileOpened && !m_restartPending)
            {
                PopulateRegions();
            }

            // IsFirstLaunch is read a second time here, so the pending flag is cleared only after
            // startup has finished.
            if (AnalysisBootstrapper.IsFirstLaunch())
            {
                // Each OpenSubKey returns null when the key is missing, so a missing product key
                // throws here. It escapes this async void method as an unhandled exception.
                RegistryKey sw = Registry.CurrentUser
                                        .OpenSubKey("Software")
                                        .OpenSubKey("Meltazo plc")
                                        .OpenSubKey(m_product, true);

                sw.SetValue("FirstLaunchPending", "false");
            }
        }

        private void SetSettingsAndCommand(IUnitService unitService, List<ISortableAnalysisModule> sortableModules)
        {
            var sortAnalysisManager =
                new SortAnalysisManager(m_container.Resolve<IXmlSortAnalysisSerializationService>(), sortableModules);
            // Registered as a singleton so every consumer shares the sort order taken from the
            // sortable modules.
            m_container.RegisterInstance(sortAnalysisManager, new ContainerControlledLifetimeManager());

            // set the default style file name
            GraphStyle.StyleName = "Default.xml";

            // set the unit service and admin mode in the settings manager
            SettingsManager.Instance.UnitService = unitService;
            // Admin mode comes only from the command line, and is written to the process-wide
            // settings singleton.
            SettingsManager.Instance.IsAdminMode = m_commandLineArgs.IsAdminMode;

            // Menu handlers
            LoadAboutCommand = new DelegateCommand(OpenAboutDialogBox);
            LoadHelpCommand = new DelegateCommand(LaunchHelpHandler);

            // Load the Settings module
            LoadSettingsCommand = new DelegateCommand(PopulateSettingsView);
        }

        #endregion

        /// <summary>
        /// hold a reference of our product name so we can update the registry if we need to.
        /// </summary>
        private static string m_product = "Meltazo CARTO - Explore";
    }
}
