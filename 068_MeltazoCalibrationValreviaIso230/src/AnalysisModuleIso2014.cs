/*
 * Plugs the ISO 230-2 2014 analysis into the host as a selectable, printable module. Analyse runs
 * an AnalysisServiceIso2014 on one channel and builds a graph plot, a triplet plot for
 * bidirectional tests and a statistics table. It adds their views to a container resolved from
 * Unity and places that container in the test explorer region. An uncertainty comment is kept per
 * test in m_persistentData: each view model starts from it, and edits raised through
 * PropertyChanged are written back and republished on the event aggregator. Print repeats the
 * analysis and builds fresh view models for each selected report, writing each into its own
 * folder.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Iso230.Part2;
using Iso230ViewModels = Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels;
using Iso230V2006ViewModels = Meltazo.Calibration.Valrevia.Iso230.Part2.V2006.ViewModels;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;

namespace Meltazo.Calibration.Valrevia.Iso230_2_2014
{
    /// <summary>
    /// Module state is shared between calls: Analyse stores the current test and its view models in
    /// fields, and the property-changed handler reads the current test back to key the stored
    /// uncertainty comment.
    /// </summary>
    public class AnalysisModuleIso2014 : ISortableAnalysisModule, IAnalysisPrintModule
    {
        #region Private Fields

        /// <summary>
        /// Holds one AnalysisServiceIso2014 under the key "ISO 230-2", exposed through
        /// AnalysisServices. Analyse and Print build their own service instances instead.
        /// </summary>
        private IDictionary<string, IAnalysisService> m_analysisServices;
        private IUnityContainer m_container;
        private IEventAggregator m_eventAggregator;
        /// <summary>
        /// These three fields keep the view models made by the most recent Analyse call and back
        /// the IsoGraphPlotModel, IsoTripletPlotModel and IsoStatsViewModel properties.
        /// </summary>
        private Iso230V2006ViewModels.PlotViewModel m_iso2006TripletPlotModel;
        private Iso230V2006ViewModels.PlotViewModel m_iso2006GraphPlotModel;
        private Iso230ViewModels.StatisticsModel m_isoStatsViewModel;
        private bool m_isSelected;
        /// <summary>
        /// Maps a key from GetCurrentTestKey to that test's uncertainty comment. Analyse clears the
        /// map whenever it analyses a test without an entry, so the map holds at most the current
        /// test's entry.
        /// </summary>
        private IDictionary<string, string> m_persistentData;
        private int m_poistionRank;
        private IList<IAnalysisSpecification> m_specifications;
        private AnalysisTestDocument m_test;
        private Dictionary<string, bool> m_printableKeys;
        private IStringService m_stringService;
        /// <summary>
        /// Fixed identifier returned by Id.
        /// </summary>
        private Guid m_id = new Guid("{1DC441D5-E99C-4C17-902E-DAC3442E25A7}");

        #endregion Private Fields

        #region Public Constructors

        /// <summary>
        /// Resolves the string and event services from the container and marks the module selected.
        /// It registers the three printable reports as enabled, then sets up the specification list
        /// and the analysis service map.
        /// </summary>
        public AnalysisModuleIso2014(IUnityContainer container)
        {

            // container
            m_container = container;

            m_stringService = container.Resolve<IStringService>();

            // event aggregator
            m_eventAggregator = container.Resolve<IEventAggregator>();

            // Select by default
            m_isSelected = true;

            // These three keys are the report names Print checks for and the string keys Analyse
            // uses for the view titles.
            m_printableKeys = new Dictionary<string, bool>();
            m_printableKeys.Add("GraphPlotTitle", true);
            m_printableKeys.Add("TripletPlotTitle", true);
            m_printableKeys.Add("StatisticsTableTitle", true);
            
            // Analysis specifications used to test correct analysis
            m_specifications = new List<IAnalysisSpecification>();

            // Specifications are kept in insertion order: the two module-specific ones first, then
            // the three shared ones.
            m_specifications.Add(new StraightnessNotAllowedSpecification());
            m_specifications.Add(new PseudoTargetsAnalysisSpecification());

            // analyis relevant to all modules
            m_specifications.Add(new InvalidLicenceSpec());
            m_specifications.Add(new Iso10360AnalysisSpecification());
            m_specifications.Add(new IncompleteTestAnalysisSpecification());
            m_analysisServices = new Dictionary<string, IAnalysisService>();
            m_analysisServices.Add("ISO 230-2", new AnalysisServiceIso2014(m_stringService));
            m_persistentData = new Dictionary<string, string>();
        }

        #endregion Public Constructors

        #region Public Properties

        /// <summary>
        /// Gets analysis services.
        /// </summary>
        public IDictionary<string, IAnalysisService> AnalysisServices
        {
            get { return m_analysisServices; }
        }

        /// <summary>
        /// Gets the aggregate iso graph plot model.
        /// </summary>
        public Iso230V2006ViewModels.PlotViewModel IsoGraphPlotModel
        {
            get { return m_iso2006GraphPlotModel; }
        }

        /// <summary>
        /// Gets the aggregate iso stats view model.
        /// </summary>
        public Iso230ViewModels.StatisticsModel IsoStatsViewModel
        {
            get { return m_isoStatsViewModel; }
        }

        /// <summary>
        /// Gets the aggregate iso triplet plot model.
        /// </summary>
        public Iso230V2006ViewModels.PlotViewModel IsoTripletPlotModel
        {
            get { return m_iso2006TripletPlotModel; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether isselecetd.
        /// </summary>
        public bool IsSelected
        {
            get { return m_isSelected; }
            set { m_isSelected = value; }
        }

        /// <summary>
        /// Gets or sets position rank.
        /// </summary>
        public int PositionRank
        {
            get { return m_poistionRank; }
            set { m_poistionRank = value; }
        }

        /// <summary>
        /// Gets specifications.
        /// </summary>
        public IList<IAnalysisSpecification> Specifications
        {
            get { return m_specifications; }
        }

        /// <summary>
        /// Gets printable keys
        /// </summary>
        public Dictionary<string, bool> PrintableKeys { get { return m_printableKeys; } }
        #endregion Public Properties

        #region Public Methods and Operators

        /// <summary>
        /// Ignores the test and returns the module's own dictionary instance, so changes a caller
        /// makes to it also change PrintableKeys.
        /// </summary>
        public Dictionary<string, bool> GetPrintableReportNames(AnalysisTestDocument test)
        {
            return m_printableKeys;
        }

        /// <summary>
        /// Analyse.
        /// </summary>
        /// <param name="test">test param</param>
        /// <param name="machine">machine param</param>
        /// <param name="channelName">channel name param</param>
        /// <param name="unitChangeService">unit change service param</param>
        /// <param name="analysisKey"> analysis key parameter </param>
        public void Analyse(AnalysisTestDocument test, IMachineInfo machine, string channelName, IUnitChangeService unitChangeService, string analysisKey)
        {
            // Only test is checked for null here.
            if (test == null)
            {
                throw new ArgumentNullException("test");
            }

            // A named registration. The views created below are added to this container, which is
            // then placed in the explorer region at the end.
            var viewContainer = m_container.Resolve<IViewContainer>("DynamicAnalysisContainer");
            // m_test must be set before GetCurrentTestKey is called below, since the key is built
            // from it.
            m_test = test;

            // Starts from the localized "NotTested" text and reuses the stored comment if this
            // test already has one. Otherwise the map is cleared and the default stored. For
            // example, analysing test A, editing its comment, then analysing test B discards A's
            // comment, so A shows "NotTested" again when reanalysed.
            var errorBandUncertainty = m_stringService.GetSettingsCultureString("NotTested");
            if (m_persistentData.ContainsKey(GetCurrentTestKey()))
            {
                errorBandUncertainty = m_persistentData[GetCurrentTestKey()];
            }
            else
            {
                m_persistentData.Clear();
                m_persistentData.Add(GetCurrentTestKey(), errorBandUncertainty);
            }
            
            // Announces an empty comment for the "iso" id before the new view models exist. The
            // stored comment itself is applied to each view model below.
            m_eventAggregator.GetEvent<Iso230V2006ViewModels.UncertaintyChangedEvent>().Publish(new Iso230V2006ViewModels.UncertaintyChangedEventArguments("iso", ""));

            // The service is run on the channel before any view model is created from it, and the
            // same instance is shared by all three view models.
            var isoService = new AnalysisServiceIso2014(m_stringService);
            isoService.Analyse(test, channelName);
            var iso2006GraphPlotModel = PlotViewModel2014.CreateDefault(
                test.TestDoc,
                channelName,
                isoService,
                m_eventAggregator,
                "iso",
                m_stringService);

            // Subscribing to PropertyChanged is what routes user edits of UncertaintyComment into
            // m_persistentData and back out as an UncertaintyChangedEvent.
            iso2006GraphPlotModel.PropertyChanged += IsoPlotViewModel_PropertyChanged;
            iso2006GraphPlotModel.UncertaintyComment = errorBandUncertainty;

            // The graph and triplet plots both use the view registered as "ISO230_2_2006_PlotView"
            // and differ only in the view model set as DataContext and in the title.
            var isoPlotView = m_container.Resolve<Infrastructure.Interfaces.IView>("ISO230_2_2006_PlotView");
            isoPlotView.DataContext = iso2006GraphPlotModel;
            viewContainer.AddView(isoPlotView, m_stringService.GetString("GraphPlotTitle"));
            m_iso2006GraphPlotModel = iso2006GraphPlotModel;

            // The triplet plot is made only for bidirectional methods. When it is skipped,
            // m_iso2006TripletPlotModel keeps whatever an earlier call stored, or null.
            if (test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                var iso2006TripletPlotModel = PlotViewModel2014.CreateWithTripletPlot(
                                                                    test.TestDoc,
                                                                    channelName,
                                                                    isoService,
                                                                    m_eventAggregator,
                                                                    "iso",
                                                                    m_stringService);
                iso2006TripletPlotModel.PropertyChanged += IsoPlotViewModel_PropertyChanged;
                iso2006TripletPlotModel.UncertaintyComment = errorBandUncertainty;

                var isoTripletPlotView = m_container.Resolve<Infrastructure.Interfaces.IView>("ISO230_2_2006_PlotView");
                isoTripletPlotView.DataContext = iso2006TripletPlotModel;
                viewContainer.AddView(isoTripletPlotView, m_stringService.GetString("TripletPlotTitle"));
                m_iso2006TripletPlotModel = iso2006TripletPlotModel;
            }


            // The statistics table is always built, after the plots, so views are added in the
            // order graph, triplet if any, statistics.
            var iso2006StatsViewModel = new StatsViewModel2014(
                                                                test.TestDoc,
                                                                channelName,
                                                                isoService,
                                                                m_eventAggregator,
                                                                "iso",
                                                                m_stringService);
            iso2006StatsViewModel.UncertaintyComment = errorBandUncertainty;
            iso2006StatsViewModel.PropertyChanged += IsoPlotViewModel_PropertyChanged;

            var statsView = m_container.Resolve<Infrastructure.Interfaces.IView>("ISO230_2_2006_Statistics");
            statsView.DataContext = iso2006StatsViewModel;
            viewContainer.AddView(statsView, m_stringService.GetString("StatisticsTableTitle"));
            m_isoStatsViewModel = iso2006StatsViewModel;
            // Once all views are in the container, it replaces whatever is in the explorer region.
            this.AddViewInExplorerRegion(viewContainer);
        }
        /// <summary>
        /// Runs a fresh analysis and builds a new view model for each selected report, without
        /// touching m_test, the stored fields or the property-changed handlers. The dictionary maps
        /// a report key to a number that names its output folder under modulePrintPath. Keys other
        /// than the three known ones are ignored, and the triplet plot is printed when selected
        /// even for a test that is not bidirectional.
        /// </summary>
        public void Print(AnalysisTestDocument test, string channelName, string modulePrintPath, Dictionary<string, int> selectedPrintableReportNames)
        {
            var service = new AnalysisServiceIso2014(m_stringService);
            service.Analyse(test, channelName);

            var printableKeys = new List<string>();
            printableKeys.AddRange(selectedPrintableReportNames.Keys);

            // Like the view models made in Analyse, each report starts from the stored uncertainty
            // note for the test.
            var errorBandUncertainty = m_stringService.GetSettingsCultureString("NotTested");
            string storedUncertainty;
            // Builds the same key as GetCurrentTestKey, but from the test passed in: the name, the
            // timestamp formatted with the current culture and the operator, joined with no
            // separator. The stored comment is only read here, never added.
            if (m_persistentData.TryGetValue(test.TestDoc.Name + test.TestDoc.Date.ToString("yyyy.MM.dd.HH.mm.ss", SettingsManager.Instance.GetCurrentCulture()) + test.TestDoc.Result.Operator, out storedUncertainty))
            {
                errorBandUncertainty = storedUncertainty;
            }

            if (printableKeys.Contains("GraphPlotTitle"))
            {
                var iso2006GraphPlotModel = PlotViewModel2014.CreateDefault(
                                                            test.TestDoc,
                                                            channelName,
                                                            service,
                                                            m_eventAggregator,
                                                            "iso",
                                                            m_stringService);
                iso2006GraphPlotModel.UncertaintyComment = errorBandUncertainty;
                // For example, with "GraphPlotTitle" mapped to 2, the plot is printed into a
                // subfolder named "2" under modulePrintPath, which is created first when missing.
                if (!System.IO.Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"]))))
                {
                    System.IO.Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                }

                ((Iso230ViewModels.PlotViewModel)iso2006GraphPlotModel).Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
            }

            if (printableKeys.Contains("TripletPlotTitle"))
            {
                var iso2006TripletPlotModel = PlotViewModel2014.CreateWithTripletPlot(
                                                            test.TestDoc,
                                                            channelName,
                                                            service,
                                                            m_eventAggregator,
                                                            "iso",
                                                            m_stringService);
                iso2006TripletPlotModel.UncertaintyComment = errorBandUncertainty;
                if (!System.IO.Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"]))))
                {
                    System.IO.Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"])));
                }

                ((Iso230ViewModels.PlotViewModel)iso2006TripletPlotModel).Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"])));
            }

            if (printableKeys.Contains("StatisticsTableTitle"))
            {
                var iso2006StatsViewModel = new StatsViewModel2014(
                                                                    test.TestDoc,
                                                                    channelName,
                                                                    service,
                                                                    m_eventAggregator,
                                                                    "iso",
                                                                    m_stringService);
                iso2006StatsViewModel.UncertaintyComment = errorBandUncertainty;
                if (!System.IO.Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"]))))
                {
                    System.IO.Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                }

                ((Iso230ViewModels.StatisticsModel)iso2006StatsViewModel).Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
            }
        }

        #region IModule Members

        /// <summary>
        /// Module detaching. Clean up any loose objects, etc...
        /// </summary>
        public void Dispose()
        {
            // Calls the virtual Dispose(bool) overload and suppresses finalization, following the
            // standard dispose pattern.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        public void Initialise()
        {
        }

        /// <summary>
        /// IModule member.
        /// </summary>
        public void Initialize()
        {
        }

        public void Unload()
        {
        }

        #endregion

        #endregion Public Methods

        #region Properties

        public string Description
        {
            // Read from the executing assembly, so it describes the assembly this module is built
            // into.
            get { return AssemblyInformationProvider.GetShortInformation(Assembly.GetExecutingAssembly()); }
        }

        /// <summary>
        /// Gets the icon path.
        /// </summary>
        public string IconPath
        {
            get { return @"../Images/Raw.png"; }
        }

        /// <summary>
        /// Gets id.
        /// </summary>
        public Guid Id
        {
            get { return m_id; }
        }

        /// <summary>
        /// Gets defines the name of the module
        /// </summary>
        public string Name
        {
            get { return "ISO 230-2"; }
        }

        public string ShortName
        {
            // Gives "ISO 230-2 2014".
            get { return Name + " " + Year; }
        }
        /// <summary>
        /// Gets defines the year of the module
        /// </summary>
        public string Year
        {
            get { return "2014"; }
        }

        #endregion Properties

        #region Protected Methods

        protected virtual void Dispose(bool disposing)
        {
        }

        #endregion Protected Methods

        #region Private Methods

        /// <summary>
        /// Only valid once Analyse has set m_test; before that, reading m_test.TestDoc throws a
        /// NullReferenceException.
        /// </summary>
        private string GetCurrentTestKey()
        {
            return m_test.TestDoc.Name + m_test.TestDoc.Date.ToString("yyyy.MM.dd.HH.mm.ss", SettingsManager.Instance.GetCurrentCulture()) + m_test.TestDoc.Result.Operator;
        }

        /// <summary>
        /// Reacts only to UncertaintyComment changes, only from senders that implement
        /// ISupportUncertainty, and only once a test has been analysed. The comment is stored under
        /// the key of the current m_test, not of the sender's test. It is then republished with the
        /// "iso" id so other listeners see the new text.
        /// </summary>
        private void IsoPlotViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName.Equals("UncertaintyComment"))
            {
                var service = sender as Iso230V2006ViewModels.ISupportUncertainty;
                if (service != null && m_test != null)
                {
                    var currentTestKey = GetCurrentTestKey();
                    if (m_persistentData.ContainsKey(currentTestKey))
                    {
                        m_persistentData[currentTestKey] = service.UncertaintyComment;
                    }
                    else
                    {
                        m_persistentData.Add(currentTestKey, service.UncertaintyComment);
                    }

                    m_eventAggregator.GetEvent<Iso230V2006ViewModels.UncertaintyChangedEvent>().Publish(new Iso230V2006ViewModels.UncertaintyChangedEventArguments("iso", service.UncertaintyComment));
                }
            }
        }

        /// <summary>
        /// Looks up the view stored under the name "Meltazo anlaysis" in the
        /// "TestExplorerDataRegion" region and removes it if present. It then adds and activates
        /// the new container under the same name, so repeated analyses leave one such view in the
        /// region.
        /// </summary>
        private void AddViewInExplorerRegion(IViewContainer view)
        {
            // Get region collection
            if (m_container != null)
            {
                IRegionManager regionManager = m_container.Resolve<IRegionManager>();
                IRegion testXplorerRegion = regionManager.Regions["TestExplorerDataRegion"];
                object theView = testXplorerRegion.GetView("Meltazo anlaysis");

                if (theView != null)
                {
                    testXplorerRegion.Remove(theView);
                }

                testXplorerRegion.Add(view, "Meltazo anlaysis");
                testXplorerRegion.Activate(view);
            }
        }

        #endregion Private Methods
    }

}
