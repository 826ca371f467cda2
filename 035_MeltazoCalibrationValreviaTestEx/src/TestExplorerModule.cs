/*
 * Hosts the test explorer as a Prism module: LoadTest clones the chosen test twice, places header,
 * main, toolbar and tree views into named regions, and wires view-model PropertyChanged events
 * back to private handlers. Tree selections route through TestExplorerViewModel_PropertyChanged,
 * which records the selected channel in m_channel and fills the data region with an information,
 * environmental, 6DoF or review view. Toolbar property names are used as commands for the compare,
 * error compensation and zero point offset flows, and these read m_currentTest and m_channel. The
 * region fields are set only in CreateTestExplorer, so LoadTest must run before DisposeViews or
 * any handler. Print builds its own view models from the test it is given.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Controls;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.TestExplorer.Properties;
using Meltazo.Calibration.Valrevia.TestExplorer.Services;
using Meltazo.Calibration.Valrevia.TestExplorer.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;

namespace Meltazo.Calibration.Valrevia.TestExplorer
{
    /// <summary>
    /// Resolves its services from the Unity container and, besides loading tests, acts as a print
    /// module offering three report names.
    /// </summary>
    public class TestExplorerModule : IModule, IDisposable, IAnalysisPrintModule
    {
        private readonly IStringService m_stringService;
        /// <summary>
        /// Analysis modules keyed by Guid; this module calls Initialise on each in the constructor
        /// and Unload on each whenever the tree selection changes or the views are torn down.
        /// </summary>
        private readonly IDictionary<Guid, IAnalysisModule> m_analysisModules;
        private readonly IUnityContainer m_container;
        private readonly IEventAggregator m_eventAggregator;
        private readonly IRegion m_headerRegion;
        private readonly IModalDialogService m_modalDialogService;
        private readonly string m_moduleName;
        /// <summary>
        /// Report names this module can print, each mapped to true; the same dictionary is returned
        /// for every test.
        /// </summary>
        private readonly Dictionary<string, bool> m_printableKeys;
        private readonly IRegionManager m_regionManager;
        /// <summary>
        /// A clone of the loaded test that the zero point offset flow uses as the base copy;
        /// ApplyZeroPointOffsetOnBaseObject swaps it with m_currentTest.
        /// </summary>
        private AnalysisTestDocument m_analysisTestDoc;
        /// <summary>
        /// A clone taken at LoadTest and not reassigned afterwards, so compare always receives the
        /// test as it was when loaded.
        /// </summary>
        private AnalysisTestDocument m_analysisTestDocForZPO;
        /// <summary>
        /// Key of the selected measurement channel; cleared on every tree selection and set again
        /// only when a single channel is chosen or the test has exactly one non-environmental
        /// channel.
        /// </summary>
        private string m_channel;
        /// <summary>
        /// The test every view, handler and review controller works on;
        /// ApplyZeroPointOffsetOnBaseObject can replace it with a fresh clone.
        /// </summary>
        private AnalysisTestDocument m_currentTest;
        private EnvironmentSensorViewModel m_environmentSensorVM;
        private TestExplorerViewModel m_explorerVM;
        private IRegion m_mainRegion;
        private EnvironmentalMaterialTempViewModel m_materialTemperatureVM;
        private IPluginArguments m_pluginArguments;
        private RawMeasurementViewModel m_rawMeasurementViewModel;
        private ReviewController m_reviewController;
        private IRegion m_reviewNavigationRegion;
        private SixDoFTestViewModel m_sixDoFTestViewModel;

        private IView m_sortAnalysisView;

        private SortAnalysisModulesVM m_sortAnalysisVM;
        private TestConditionsViewModel m_testConditionsVM;
        /// <summary>
        /// This and the other region fields below are looked up in CreateTestExplorer, so they are
        /// null until the first LoadTest.
        /// </summary>
        private IRegion m_testExplorerDataRegion;
        private IRegion m_testExplorerRegion;
        private IRegion m_testExplorerToolbarRegion;
        private TestExplorerToolbarViewModel m_testExplorerToolbarVM;
        private IView m_testExplorerView;
        private TestExplorerControlViewModel m_testExplViewModel;
        private TestInformationViewModel m_testInfoVM;
        private ZeroPointOffsetViewModel m_zeroPointOffsetVM;
        private IView m_zeroPtOffsetView;

        /// <summary>
        /// The main and dynamic header regions are looked up here, so both must already be
        /// registered with the region manager when the module is built.
        /// </summary>
        public TestExplorerModule(IUnityContainer container,
            Dictionary<Guid, IAnalysisModule> analysisModules)
        {
            Guard.ArgumentNotNull(container, "container");
            Guard.ArgumentNotNull(analysisModules, "analysisModules");

            m_stringService = container.Resolve<IStringService>();

            m_eventAggregator = container.Resolve<IEventAggregator>();
            // Checks the resolved aggregator, not the argument, so a container that yields null
            // fails construction here rather than later in a handler.
            Guard.ArgumentNotNull(m_eventAggregator, "eventAggregator");

            m_container = container;

            foreach (IAnalysisModule item in analysisModules.Values)
            {
                // Each analysis module is initialised once, at construction, before any test is
                // loaded.
                item.Initialise();
            }
            m_printableKeys = new Dictionary<string, bool>();
            m_printableKeys.Add("TestInformation", true);
            m_printableKeys.Add("RawPlot", true);
            m_printableKeys.Add("RawStatistics", true);

            m_moduleName = "Test Explorer";
            m_analysisModules = analysisModules;
            m_regionManager = m_container.Resolve<IRegionManager>();
            m_modalDialogService = m_container.Resolve<IModalDialogService>();
            m_mainRegion = m_regionManager.Regions[RegionNames.MainRegion];
            m_headerRegion = m_regionManager.Regions[RegionNames.DynamicHeaderRegion];
            // Registers a new MeasurementUnitChangeService instance with the container each time a
            // module is constructed.
            m_container.RegisterInstance(new MeasurementUnitChangeService());

            m_pluginArguments = m_container.Resolve<IPluginArguments>();
        }

        /// <summary>
        /// Raised when the control view model asks to close, after the views have been torn down;
        /// it forwards the RequireRefresh flag.
        /// </summary>
        public event EventHandler<RequireRefreshEventArgs> CloseRequest;

        /// <summary>
        /// Raised by the compare command with a single entry holding the loaded test, the channel
        /// and a clone of the current test.
        /// </summary>
        public event EventHandler<LoadInCompareViewEventArgs> LoadCompareView;

        /// <summary>
        /// Raised after the sort dialog sets its refresh flag, so the owner can reload the current
        /// test and channel.
        /// </summary>
        public event EventHandler<LoadTestEventArgs> RefreshAnalysisToolbar;

        public EnvironmentSensorViewModel EnvironmentSensorVM
        {
            get { return m_environmentSensorVM; }
        }

        public EnvironmentalMaterialTempViewModel MaterialTemperatureVM
        {
            get { return m_materialTemperatureVM; }
        }

        public Dictionary<string, bool> PrintableKeys
        {
            get { return m_printableKeys; }
        }

        public ReviewController ReviewController
        {
            get { return m_reviewController; }
        }

        public string ShortName
        {
            get { return m_moduleName; }
        }

        public SixDoFTestViewModel SixDoFTestViewModel
        {
            get { return m_sixDoFTestViewModel; }
        }

        public SortAnalysisModulesVM SortAnalysisVM
        {
            get { return m_sortAnalysisVM; }
            // Settable from outside, but TestExplorerControlViewModel_PropertyChanged reassigns it
            // whenever the sort dialog is requested.
            set { m_sortAnalysisVM = value; }
        }

        public TestConditionsViewModel TestConditionsVM
        {
            get { return m_testConditionsVM; }
        }

        public TestExplorerControlViewModel TestExplorerControlVM
        {
            get { return m_testExplViewModel; }
        }

        public TestExplorerToolbarViewModel TestExplorerToolbarVM
        {
            get { return m_testExplorerToolbarVM; }
        }

        public TestExplorerViewModel TestExplorerVM
        {
            get { return m_explorerVM; }
        }

        public TestInformationViewModel TestInfoVM
        {
            get { return m_testInfoVM; }
        }

        public ZeroPointOffsetViewModel ZeroPointOffsetVM
        {
            get { return m_zeroPointOffsetVM; }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Takes out every view this module placed and unloads all analysis modules; it relies on
        /// CreateTestExplorer having set the region fields.
        /// </summary>
        public void DisposeViews()
        {
            // The header and main views are removed by the names CreateTestExplorer gave them.
            object view = m_headerRegion.GetView("TestExplorerHeader");
            m_headerRegion.Remove(view);

            object viewMainregion = m_mainRegion.GetView("TestExplorer");
            m_mainRegion.Remove(viewMainregion);

            // Each region's Views is copied before removal, so the collection is not changed while
            // it is being enumerated.
            foreach (object item in m_testExplorerDataRegion.Views.ToList())
            {
                m_testExplorerDataRegion.Remove(item);
            }
            foreach (object item in m_testExplorerRegion.Views.ToList())
            {
                m_testExplorerRegion.Remove(item);
            }
            foreach (object item in m_reviewNavigationRegion.Views.ToList())
            {
                m_reviewNavigationRegion.Remove(item);
            }
            foreach (object item in m_testExplorerToolbarRegion.Views.ToList())
            {
                m_testExplorerToolbarRegion.Remove(item);
            }

            // Unloads all modules, covering modules a review controller may have loaded for the
            // shown channel.
            foreach (var item in m_analysisModules)
            {
                item.Value.Unload();
            }
        }

        /// <summary>
        /// The argument is ignored; the same shared dictionary is returned, so a caller that
        /// changes it changes the module's own list.
        /// </summary>
        public Dictionary<string, bool> GetPrintableReportNames(AnalysisTestDocument test)
        {
            return m_printableKeys;
        }

        /// <summary>
        /// Empty because all setup happens in the constructor and in LoadTest.
        /// </summary>
        public void Initialize()
        {
        }

        /// <summary>
        /// Does nothing for a null or empty name or before LoadTest has created the tree view
        /// model.
        /// </summary>
        public void LoadMeasurement(string channelName)
        {
            if (!String.IsNullOrEmpty(channelName) && null != m_explorerVM)
            {
                m_explorerVM.SelectNode(channelName);
            }
        }

        /// <summary>
        /// Both the test and its TestDoc must be non-null; afterwards the regions, tree view model
        /// and toolbar are rebuilt for this test.
        /// </summary>
        public void LoadTest(AnalysisTestDocument test)
        {
            Guard.ArgumentNotNull(test, argumentName: "test");
            Guard.ArgumentNotNull(test.TestDoc, argumentName: "test.TestDoc");
            m_currentTest = test;
            // Two separate clones are kept: one untouched for compare and one the zero point
            // offset flow can swap with m_currentTest.
            m_analysisTestDocForZPO = test.Clone() as AnalysisTestDocument;
            m_analysisTestDoc = test.Clone() as AnalysisTestDocument;
            // Must come before the region lookups below, because CreateTestExplorer is where
            // m_testExplorerRegion is assigned.
            CreateTestExplorer();
            m_testExplorerView = m_container.Resolve<IView>(ViewNames.TestExplorerView);
            m_explorerVM = new TestExplorerViewModel(m_currentTest.TestDoc, m_eventAggregator, m_stringService);
            m_explorerVM.PropertyChanged += TestExplorerViewModel_PropertyChanged;
            m_testExplorerView.DataContext = m_explorerVM;
            // Removing an earlier tree view by name keeps repeated loads from stacking views in
            // the region.
            object oldView = m_testExplorerRegion.GetView("TestExplorer");
            if (oldView != null)
            {
                m_testExplorerRegion.Remove(oldView);
            }

            m_testExplorerRegion.Add(m_testExplorerView, "TestExplorer");
            m_testExplorerRegion.Activate(m_testExplorerView);
            // Starts the tree on the measurement node whose name comes from the resources.
            m_explorerVM.SelectNode(Resources.TreeViewMeasurementNode);
        }

        /// <summary>
        /// Each selected report is written to a subfolder of modulePrintPath named after the
        /// integer mapped to that report name; for TestInformation mapped to 2 the output goes to
        /// the folder modulePrintPath combined with "2".
        /// </summary>
        public void Print(AnalysisTestDocument test, string channelName, string modulePrintPath,
            Dictionary<string, int> selectedPrintableReportNames)
        {
            // Only the keys decide which reports are printed; the integer values serve only as
            // folder names.
            List<string> printableReportNames = new List<string>(selectedPrintableReportNames.Keys);

            if (printableReportNames.Contains("TestInformation"))
            {
                // A view model of its own, released once printed, so the one the information view
                // shows stays for Dispose to release.
                var testInfoVM = new TestInformationViewModel(test, m_container);
                testInfoVM.BuildTestInformation();
                // The folder is created only when missing, so printing again into the same folder
                // reuses it.
                if (!Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TestInformation"]))))
                    Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TestInformation"])));
                testInfoVM.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TestInformation"])));
                testInfoVM.Dispose();
            }
            // Built for the given channel whether or not a raw report is selected, and shared by
            // the plot and the statistics output.
            m_rawMeasurementViewModel = new RawMeasurementViewModel(test, channelName, m_eventAggregator, m_stringService);
            if (printableReportNames.Contains("RawPlot"))
            {
                if (!Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["RawPlot"]))))
                    Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["RawPlot"])));
                m_rawMeasurementViewModel.PrintPlot(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["RawPlot"])));
            }
            if (printableReportNames.Contains("RawStatistics"))
            {
                if (!Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["RawStatistics"]))))
                    Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["RawStatistics"])));
                m_rawMeasurementViewModel.PrintStatistics(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["RawStatistics"])));
            }
        }

        /// <summary>
        /// Only the information view model kept for display is disposed; the other view models are
        /// left as they are.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (null != m_testInfoVM)
                {
                    m_testInfoVM.Dispose();
                }
            }
        }

        /// <summary>
        /// Handler for the environmental dashboard: selecting the item's id in the tree sends the
        /// selection through the usual tree handler.
        /// </summary>
        private void ArgFireAnalysisEvent(object sender, UniqueItemSelectedEventArgs e)
        {
            if (null != e)
            {
                m_explorerVM.SelectNode(e.StrId);
            }
        }

        /// <summary>
        /// Runs only when something subscribes to LoadCompareView; with no channel selected it uses
        /// the first channel key, and First throws on a test with no channels.
        /// </summary>
        private void CompareHandler()
        {
            if (null != LoadCompareView)
            {
                string skey = m_channel;
                if (string.IsNullOrEmpty(skey))
                {
                    skey = m_currentTest.TestDoc.Channels.First().Key;
                }
                List<LoadTestEventArgs> channels = new List<LoadTestEventArgs>();
                bool showIgnoreEnvCorrection = false;
                // A clone is sent so the compare view works on its own copy rather than on
                // m_currentTest.
                AnalysisTestDocument currentTest = m_currentTest.Clone() as AnalysisTestDocument;
                if (m_currentTest.TestDoc.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
                {
                    // When a zero point offset has been recorded, the clone is given the same
                    // parameter dictionary object as the current test and the compare view is told
                    // to show the ignore environmental correction option.
                    currentTest.TestDoc.Result.TestParameters = m_currentTest.TestDoc.Result.TestParameters;
                    showIgnoreEnvCorrection = true;
                }
                channels.Add(new LoadTestEventArgs(m_analysisTestDocForZPO, skey, currentTest, showIgnoreEnvCorrection));
                LoadCompareView(this, new LoadInCompareViewEventArgs(channels));
            }
        }

        /// <summary>
        /// Builds the toolbar view model for the current test, replaces the header, main and
        /// toolbar views by name, refreshes the region references and returns the control view,
        /// which the caller fills in.
        /// </summary>
        private IView CreateTestExplorer()
        {
            m_testExplorerToolbarVM = new TestExplorerToolbarViewModel(m_currentTest);

            IView testExplorerToolbar = m_container.Resolve<IView>("TestExplorerToolbar");
            testExplorerToolbar.DataContext = m_testExplorerToolbarVM;
            // Toolbar property changes carry commands by name; see
            // TestExplorerToolbar_PropertyChanged.
            m_testExplorerToolbarVM.PropertyChanged += TestExplorerToolbar_PropertyChanged;
            IView testExplorerControl = m_container.Resolve<IView>("TestExplorerControl");
            IView testExplorerHeader = m_container.Resolve<IView>("TestExplorerHeader");

            object oldView = m_mainRegion.GetView("TestExplorer");
            if (oldView != null)
            {
                m_mainRegion.Remove(oldView);
            }
            object oldHeaderView = m_headerRegion.GetView("TestExplorerHeader");
            if (oldHeaderView != null)
            {
                m_headerRegion.Remove(oldHeaderView);
            }

            m_headerRegion.Add(testExplorerHeader, "TestExplorerHeader");
            m_headerRegion.Activate(testExplorerHeader);
            m_mainRegion.Add(testExplorerControl, "TestExplorer");

            // The main region is fetched again and the inner regions are read only after the
            // control view is added, since these regions are looked up by name from the region
            // manager at this point.
            m_mainRegion = m_regionManager.Regions[RegionNames.MainRegion];
            m_testExplorerRegion = m_regionManager.Regions["TestExplorerRegion"];
            m_testExplorerDataRegion = m_regionManager.Regions[RegionNames.TestExplorerDataRegion];
            m_reviewNavigationRegion = m_regionManager.Regions["ReviewToolbarRegion"];
            m_testExplorerToolbarRegion = m_regionManager.Regions[RegionNames.TestExplorerToolbarRegion];

            // The toolbar view is removed and added under this exact name, so the two strings must
            // match for a reload to replace it.
            object oldViewToolbar = m_testExplorerToolbarRegion.GetView("Test explorer toolbar view");
            if (oldViewToolbar != null)
            {
                m_testExplorerToolbarRegion.Remove(oldViewToolbar);
            }

            m_testExplorerToolbarRegion.Add(testExplorerToolbar, "Test explorer toolbar view");
            m_testExplorerToolbarRegion.Activate(testExplorerToolbar);
            return testExplorerControl;
        }

        /// <summary>
        /// Unlike compare, publishes through the event aggregator and passes m_currentTest itself
        /// rather than a clone; the channel falls back to the first key as in CompareHandler.
        /// </summary>
        private void ErrorCompHandler()
        {
            var compViewEvent = m_eventAggregator.GetEvent<LoadErrorCompViewCompositeEvent>();
            if (null != compViewEvent)
            {
                string skey = m_channel;
                if (string.IsNullOrEmpty(skey))
                {
                    skey = m_currentTest.TestDoc.Channels.First().Key;
                }
                List<LoadTestEventArgs> channels = new List<LoadTestEventArgs>();
                channels.Add(new LoadTestEventArgs(m_currentTest, skey));
                compViewEvent.Publish(new LoadInCompareViewEventArgs(channels));
            }
        }

        /// <summary>
        /// Clears every view from the data region and shows the 6DoF test view, used when the test
        /// does not have exactly one non-environmental channel.
        /// </summary>
        private void Populate6DofView()
        {
            IView testView = m_container.Resolve<IView>(ViewNames.TestView6DoF);
            m_sixDoFTestViewModel = new SixDoFTestViewModel(m_currentTest, null, m_eventAggregator,
                m_stringService);

            // Channel picks made in the 6DoF view come back as tree selections through
            // ViewTest_FireAggregateAnalysisEvent.
            m_sixDoFTestViewModel.FireAggregateAnalysisEvent += ViewTest_FireAggregateAnalysisEvent;
            testView.DataContext = m_sixDoFTestViewModel;
            foreach (object item in m_testExplorerDataRegion.Views.ToList())
            {
                m_testExplorerDataRegion.Remove(item);
            }
            m_testExplorerDataRegion.Add(testView, "Test");
            m_testExplorerDataRegion.Activate(testView);
        }

        /// <summary>
        /// Replaces only the dashboard view by name; with no current test the old view is removed
        /// and nothing is shown.
        /// </summary>
        private void PopulateEnvDashboard()
        {
            object oldViewDashboard = m_testExplorerDataRegion.GetView("Environmental dashboard view");
            if (oldViewDashboard != null)
            {
                m_testExplorerDataRegion.Remove(oldViewDashboard);
            }
            if (null != m_currentTest)
            {
                // Stored for the TestConditionsVM property; the dashboard itself gets its own view
                // model.
                m_testConditionsVM = TestConditionsViewModel.CreateDefault(m_currentTest, m_eventAggregator);
                EnvironmentalDashboardViewModel envDashboardVM = new EnvironmentalDashboardViewModel(m_currentTest, m_eventAggregator, m_stringService);
                IView environmentDashboardView = m_container.Resolve<IView>(ViewNames.
                    EnvironmentalDashboardView);
                envDashboardVM.FireAnalysisEvent += ArgFireAnalysisEvent;
                environmentDashboardView.DataContext = envDashboardVM;
                m_testExplorerDataRegion.Add(environmentDashboardView, "Environmental dashboard view");
                m_testExplorerDataRegion.Activate(environmentDashboardView);
            }
        }

        /// <summary>
        /// The tree's property name is the environmental channel key; the view is shown under the
        /// same name the material temperature view uses, so each replaces the other.
        /// </summary>
        private void PopulateEnvSensorView(string channel)
        {
            object oldView = m_testExplorerDataRegion.GetView("Environmental sensor view");
            if (oldView != null)
            {
                m_testExplorerDataRegion.Remove(oldView);
            }
            if (null != m_currentTest)
            {
                IView environmentSensorTestView = m_container.Resolve<IView>(ViewNames.EnvironmentalView);
                m_environmentSensorVM = new EnvironmentSensorViewModel(m_currentTest.TestDoc, channel, m_stringService, m_eventAggregator);
                environmentSensorTestView.DataContext = m_environmentSensorVM;
                m_testExplorerDataRegion.Add(environmentSensorTestView, "Environmental sensor view");
                m_testExplorerDataRegion.Activate(environmentSensorTestView);
            }
        }

        private void PopulateInformationView()
        {
            IView informationView = m_container.Resolve<IView>(ViewNames.TestInformationView);
            // A new view model is assigned on each selection of the Information node; Dispose
            // releases the one held last.
            m_testInfoVM = new TestInformationViewModel(m_currentTest, m_container);
            m_testInfoVM.BuildTestInformation();
            informationView.DataContext = m_testInfoVM;
            object testInfoView = m_testExplorerDataRegion.GetView("Test information");
            if (testInfoView != null)
            {
                m_testExplorerDataRegion.Remove(testInfoView);
            }
            // Removes the test information view, a measurement view and an analysis view in the
            // main region by name before showing the information view.
            object testView = m_testExplorerDataRegion.GetView("Measurement: ");
            if (testView != null)
            {
                m_testExplorerDataRegion.Remove(testView);
            }
            object evvaRelView = m_mainRegion.GetView("Meltazo anlaysis");
            if (evvaRelView != null)
            {
                m_mainRegion.Remove(evvaRelView);
            }
            m_testExplorerDataRegion.Add(informationView, "Test information");
            m_testExplorerDataRegion.Activate(informationView);
        }

        /// <summary>
        /// Resolves a view container rather than a plain view and hands it to the view model along
        /// with the container and channel.
        /// </summary>
        private void PopulateMaterialTemperatureView(string channel)
        {
            object oldView = m_testExplorerDataRegion.GetView("Environmental sensor view");
            if (oldView != null)
            {
                m_testExplorerDataRegion.Remove(oldView);
            }
            if (null != m_currentTest)
            {
                IViewContainer environmentSensorTestView = m_container.Resolve<IViewContainer>(ViewNames.MaterialTemperatureEnvironmentalView);
                m_materialTemperatureVM = new EnvironmentalMaterialTempViewModel(m_currentTest, channel, m_container, environmentSensorTestView, m_stringService, m_eventAggregator);
                environmentSensorTestView.DataContext = m_materialTemperatureVM;
                m_testExplorerDataRegion.Add(environmentSensorTestView, "Environmental sensor view");
                m_testExplorerDataRegion.Activate(environmentSensorTestView);
            }
        }

        /// <summary>
        /// Builds a new review controller for m_channel and the current test; m_testExplViewModel
        /// must already exist because its valid modules are set from the controller.
        /// </summary>
        private void PopulateReviewToolbar()
        {
            m_reviewController = new ReviewController(m_reviewNavigationRegion,
                m_testExplorerDataRegion, m_channel,
                m_currentTest, m_analysisModules, m_modalDialogService, m_eventAggregator,
                m_container);
            m_reviewController.PopulateReviewToolbar();
            // The control view model learns which analysis modules apply to this channel, and the
            // sort dialog later reads the same lists from the controller.
            m_testExplViewModel.SetValidModules(m_reviewController.ValidModules);
            m_reviewController.Refresh();
        }

        /// <summary>
        /// Shows the measurements overview: reuses the control and header views if both exist,
        /// otherwise rebuilds the whole explorer.
        /// </summary>
        private void PopulateTestView()
        {
            IView testExplorerControl = m_mainRegion.GetView("TestExplorer") as IView;
            IView testExplorerHeader = m_headerRegion.GetView("TestExplorerHeader") as IView;
            if (null == testExplorerControl || null == testExplorerHeader)
            {
                testExplorerControl = CreateTestExplorer();
                // After a rebuild the header is read back from its region, since
                // CreateTestExplorer returns only the control view.
                testExplorerHeader = m_headerRegion.GetView("TestExplorerHeader") as IView;
            }
            else
            {
                m_mainRegion.Activate(testExplorerControl);
                m_headerRegion.Activate(testExplorerHeader);
            }

            if (null != m_currentTest && null != testExplorerControl)
            {
                m_testExplViewModel = new TestExplorerControlViewModel(m_currentTest,
                    m_eventAggregator, m_container);
                // A new control view model is made on every call and its close and property events
                // are subscribed to.
                m_testExplViewModel.CloseRequest += TestExplorerControlViewModel_CloseRequest;
                m_testExplViewModel.PropertyChanged += TestExplorerControlViewModel_PropertyChanged;
                testExplorerControl.DataContext = m_testExplViewModel;
                // The header gets its DataContext from the view found in the header region, either
                // at the start or after the explorer was rebuilt.
                testExplorerHeader.DataContext = m_testExplViewModel;

                // Deferred query, so Count and First each run the filter again over the channel
                // dictionary.
                var channels = m_currentTest.TestDoc.Channels
                    .Where(ch => !ChannelLibrary.IsEnvironmentalChannel(ch.Value))
                    .Select(ch => ch.Key);

                // For a test with one linear channel and two environmental channels the count is
                // 1, so that channel is selected in the tree without a notification, stored as
                // m_channel and given the review toolbar; zero or several channels show the 6DoF
                // view.
                if (channels.Count() == 1)
                {
                    m_explorerVM.SelectNodeSilent(channels.First());
                    m_channel = channels.First();
                    PopulateReviewToolbar();
                }
                else
                {
                    Populate6DofView();
                }
            }
        }

        /// <summary>
        /// Unloads the current review controller if there is one; the reference is kept, so a later
        /// zero point offset can still call Refresh on it.
        /// </summary>
        private void ResetReviewToobar()
        {
            if (null != m_reviewController)
            {
                m_reviewController.Unload();
            }
        }

        /// <summary>
        /// Reacts to any property change on the sort view model but acts only when its refresh flag
        /// is set.
        /// </summary>
        private void SortAnalysisVM_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (m_sortAnalysisVM.RefreshAnalysisToolbar == true)
            {
                // Views are torn down before the event is raised, so the owner reloads into empty
                // regions.
                DisposeViews();
                this.RefreshAnalysisToolbar(this, new LoadTestEventArgs(m_currentTest, m_channel));
            }
        }

        private void TestExplorerControlViewModel_CloseRequest(object sender, RequireRefreshEventArgs e)
        {
            if (null != CloseRequest)
            {
                // Graph settings are reset to defaults and views removed only when someone handles
                // CloseRequest.
                GraphConfigurationService.SetDefaultSettings();
                DisposeViews();
                CloseRequest(this, new RequireRefreshEventArgs(e.RequireRefresh));
            }
        }

        /// <summary>
        /// Opens the sort analysis dialog for the selected channel's kind, using the review
        /// controller's valid modules, so a channel must be selected with a controller in place.
        /// </summary>
        private void TestExplorerControlViewModel_PropertyChanged(object sender,
            PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "SortAnalysis")
            {
                if (ChannelLibrary.IsAngularChannel(m_channel))
                {
                    // The checks are not exclusive, so a later match overwrites an earlier one,
                    // and the field is not cleared first: for a channel of none of the three kinds
                    // a view model from an earlier request is reused.
                    m_sortAnalysisVM = new SortAnalysisModulesVM(m_reviewController.ValidModuleGuids,
                        m_reviewController.ValidModules, "Angular", m_stringService);
                }
                if (ChannelLibrary.IsLinearChannel(m_channel))
                {
                    m_sortAnalysisVM = new SortAnalysisModulesVM(m_reviewController.ValidModuleGuids,
                        m_reviewController.ValidModules, "Linear", m_stringService);
                }
                if (ChannelLibrary.IsStraightnessChannel(m_channel))
                {
                    m_sortAnalysisVM = new SortAnalysisModulesVM(m_reviewController.ValidModuleGuids,
                        m_reviewController.ValidModules, "Straightness", m_stringService);
                }

                // Returns only when no sort view model was ever created.
                if (null == m_sortAnalysisVM)
                {
                    return;
                }

                m_sortAnalysisView = m_container.Resolve<IView>(ViewNames.SortAnalysisView);
                m_sortAnalysisView.DataContext = m_sortAnalysisVM;
                // Removing before adding keeps a reused view model from holding the handler twice.
                m_sortAnalysisVM.PropertyChanged -= this.SortAnalysisVM_PropertyChanged;
                m_sortAnalysisVM.PropertyChanged += this.SortAnalysisVM_PropertyChanged;
                m_modalDialogService.ShowDialog(m_sortAnalysisView as UserControl, true, null);
            }
        }

        /// <summary>
        /// Toolbar properties act as commands; any other property name is ignored.
        /// </summary>
        private void TestExplorerToolbar_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case Constants.CompareCommand:
                    CompareHandler();
                    break;

                case "ErrorCompensationCommand":
                    ErrorCompHandler();
                    break;

                case Constants.ZeroPointOffset:
                    ZeroPointOffsetHandler();
                    break;
            }
        }

        /// <summary>
        /// The sender is the selected tree node and the property name identifies it: the node's
        /// kind marks environmental sensors, then fixed names pick Information, Environment or
        /// Measurements, and any other name is taken as a channel key.
        /// </summary>
        private void TestExplorerViewModel_PropertyChanged(object sender,
            PropertyChangedEventArgs e)
        {
            TestNavigationNode node = sender as TestNavigationNode;

            bool compareEnabled = false;
            bool zeroPointOffsetEnabled = false;
            // Each selection starts with no channel and unloaded analysis modules, so nothing from
            // the previous node stays loaded.
            m_channel = null;
            UnloadAnalysesModules();
            // A sender that is not a node only disables compare and zero point offset below.
            if (null != node)
            {
                if (node.Kind == KeyConstants.Env)
                {
                    ResetReviewToobar();
                    // The environmental channel's key is passed as the property name; names
                    // containing MaterialTemperature get the material view.
                    if (e.PropertyName.Contains("MaterialTemperature"))
                    {
                        PopulateMaterialTemperatureView(e.PropertyName);
                    }
                    else
                    {
                        PopulateEnvSensorView(e.PropertyName);
                    }
                }
                else if (e.PropertyName == "Information")
                {
                    ResetReviewToobar();
                    PopulateInformationView();
                }
                else if (KeyConstants.Environment == e.PropertyName)
                {
                    ResetReviewToobar();
                    PopulateEnvDashboard();
                }
                else if (KeyConstants.Measurements == e.PropertyName)
                {
                    // Compare and zero point offset are enabled only for the measurements node and
                    // for single channels.
                    compareEnabled = true;
                    zeroPointOffsetEnabled = true;
                    ResetReviewToobar();
                    PopulateTestView();
                }
                else
                {
                    compareEnabled = true;
                    zeroPointOffsetEnabled = true;
                    // A channel selection builds a new review controller without unloading the old
                    // one, since its modules were unloaded above.
                    m_channel = e.PropertyName;
                    PopulateReviewToolbar();
                }
            }

            if (null != m_testExplorerToolbarVM)
            {
                m_testExplorerToolbarVM.CompareEnabled = compareEnabled;
                m_testExplorerToolbarVM.ZeroPointOffsetEnabled = zeroPointOffsetEnabled;
            }
        }

        private void UnloadAnalysesModules()
        {
            foreach (IAnalysisModule item in m_analysisModules.Values)
            {
                item.Unload();
            }
        }

        /// <summary>
        /// The selected channel in the 6DoF view is forwarded to the tree, which then raises the
        /// usual selection handling.
        /// </summary>
        private void ViewTest_FireAggregateAnalysisEvent(object sender,
            UniqueItemSelectedEventArgs selectedChannel)
        {
            m_explorerVM.SelectNode(selectedChannel.StrId);
        }

        /// <summary>
        /// Opens the zero point offset dialog for the selected channel, which is null at the
        /// measurements node, and acts on the view model's state afterwards.
        /// </summary>
        private void ZeroPointOffsetHandler()
        {
            // Captured before the dialog, as a channel selection during it would change m_channel.
            string skey = m_channel;
            m_zeroPtOffsetView = m_container.Resolve<IView>(ViewNames.ZeroPointOffsetView);
            m_zeroPointOffsetVM = new ZeroPointOffsetViewModel(m_currentTest.TestDoc, m_channel, m_eventAggregator,
                m_stringService);
            m_zeroPtOffsetView.DataContext = m_zeroPointOffsetVM;
            m_modalDialogService.ShowDialog(m_zeroPtOffsetView as UserControl, true, null);
            // The offset is applied to the base copy only when the test has no offset recorded yet
            // and the dialog reports it applied; otherwise the review is refreshed, or the 6DoF
            // view is rebuilt when there is no controller or channel.
            if (!m_currentTest.TestDoc.Result.TestParameters.ContainsKey("Zero_point_offset_position") && m_zeroPointOffsetVM.IsZeroPointOffsetApplied)
            {
                ApplyZeroPointOffsetOnBaseObject(skey);
            }
            else
            {
                if (null != m_reviewController && skey != null)
                {
                    m_reviewController.Refresh();
                }
                else
                {
                    this.Populate6DofView();
                }
            }
        }

        /// <summary>
        /// Keeps m_currentTest and m_analysisTestDoc as separate clones of each other, then
        /// rebuilds the review toolbar for the channel or the 6DoF view.
        /// </summary>
        private void ApplyZeroPointOffsetOnBaseObject(string channelName)
        {
            if (m_analysisTestDoc.TestDoc.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
            {
                // When the base copy already holds the offset parameter, it is re-cloned from the
                // current test.
                m_analysisTestDoc = m_currentTest.Clone() as AnalysisTestDocument;
            }
            else
            {
                // Otherwise the current test becomes a clone of the base copy and the base copy a
                // clone of that, so the two never share an object; view models built earlier were
                // given the previous current test.
                m_currentTest = m_analysisTestDoc.Clone() as AnalysisTestDocument;
                m_analysisTestDoc = m_currentTest.Clone() as AnalysisTestDocument;
            }
            // A new review controller picks up the replaced current test; with no channel the 6DoF
            // view is rebuilt from it instead.
            if (null != m_reviewController && channelName != null)
            {
                this.PopulateReviewToolbar();
            }
            else
            {
                this.Populate6DofView();
            }
        }
    }
}
