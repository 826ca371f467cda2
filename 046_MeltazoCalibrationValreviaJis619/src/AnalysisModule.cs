using System;
using System.Collections.Generic;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.Regions;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using System.Reflection;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs;
using Meltazo.Calibration.Valrevia.Iso230.Part2.V2006.ViewModels;
using Microsoft.Practices.Unity.Utility;
using System.IO;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels;
using Meltazo.Calibration.Valrevia.Model.Test;
using PlotViewModel = Meltazo.Calibration.Valrevia.Iso230.Part2.V2006.ViewModels.PlotViewModel;

namespace Meltazo.Calibration.Valrevia.Jis6190.Part2.V2008
{
    /// <summary>
    /// Prism registers and refers to this module by this name, so renaming it changes how the host
    /// finds the module.
    /// </summary>
    [Module(ModuleName = "JIS_6190_2_2008_Module")]
    public class AnalysisModule : ISortableAnalysisModule, IAnalysisPrintModule
    {
        #region Fields (16)

        private IDictionary<string, IAnalysisService> m_analysisServices;
        private IUnityContainer m_container;
        private IEventAggregator m_eventAggregator;
        /// <summary>
        /// This fixed GUID identifies the module to the host, so changing it makes the module
        /// appear to be a different one.
        /// </summary>
        private Guid m_id = new Guid("{04DAD63F-B12A-4F65-8262-81FEC6FD1AF5}");
        private PlotViewModel m_iso2006GraphPlotModel;
        private StatisticsModel m_isoStatsViewModel;
        private bool m_isSelected;
        private PlotViewModel m_jis2008PlotModel; 
        private PlotViewModel m_jis2008TripletPlotModel;
        private IDictionary<string, string> m_persistentData;
        private int m_poistionRank;
        /// <summary>
        /// The keys are resource names. Print looks for these same strings in the caller's
        /// selection, and the views use them as tab titles.
        /// </summary>
        private Dictionary<string, bool> m_printableKeys;
        private IList<IAnalysisSpecification> m_specifications;
        private StatsViewModel m_statsVM;
        private IStringService m_stringService;
        private AnalysisTestDocument m_test;

        #endregion Fields

        #region Constructors (1)

        public AnalysisModule(IUnityContainer container)
        {
            m_container = container;
            m_stringService = container.Resolve<IStringService>();
            m_eventAggregator = container.Resolve<IEventAggregator>();
            m_isSelected = true;
            m_printableKeys = new Dictionary<string, bool>();
            m_printableKeys.Add("GraphPlotTitle", true);
            m_printableKeys.Add("TripletPlotTitle", true);
            m_printableKeys.Add("StatisticsTableTitle", true);
            m_specifications = new List<IAnalysisSpecification>();
            m_specifications.Add(new StraightnessNotAllowedSpecification());
            m_specifications.Add(new PseudoTargetsAnalysisSpecification());
            m_specifications.Add(new Iso10360AnalysisSpecification());
            m_specifications.Add(new InvalidLicenceSpec());
            m_specifications.Add(new IncompleteTestAnalysisSpecification());
            m_analysisServices = new Dictionary<string, IAnalysisService>();

            //For storing the uncertainty comment when the user presses Back.
            m_persistentData = new Dictionary<string, string>();
        }

        #endregion Constructors

        #region Properties (11)

       public Dictionary<string, bool> PrintableKeys { get { return m_printableKeys; } }
        /// <summary>
        ///  This property returns a dictionary with all the analysis services defined within the analysis module.
        /// </summary>
        public IDictionary<string, IAnalysisService> AnalysisServices
        {
            get { return m_analysisServices; }
        }

        /// <summary>
        /// A string containing the description of the analysis module.
        /// </summary>
        public string Description
        {
            get { return AssemblyInformationProvider.GetShortInformation(Assembly.GetExecutingAssembly()); }
        }

        /// <summary>
        /// A string containing the local string path of the icon of the analysis module.
        /// </summary>
        public string IconPath
        {
            get { return Properties.Settings.Default.IconPath; }
        }

        /// <summary>
        /// A GUID value assigned to the analysis module.
        /// </summary>
        public Guid Id
        {
            get { return m_id; }
        }

        /// <summary>
        /// Property returns the graph plot view model.
        /// </summary>
        public Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels.PlotViewModel IsographPlotModel
        {
            get { return m_iso2006GraphPlotModel; }
        }

        /// <summary>
        /// Property returns the statistics view model.
        /// </summary>
        public StatisticsModel IsoStatsViewModel
        {
            get { return m_isoStatsViewModel; }
        }

        /// <summary>
        /// A bool property for enabling and sorting analysis modules.
        /// </summary>
        public bool IsSelected
        {
            get { return m_isSelected; }
            set { m_isSelected = value; }
        }

        /// <summary>
        /// A string containing the name of the analysis module.
        /// </summary>
        public string Name
        {
            get { return Properties.Resources.AnalysisName; }
        }

        public int PositionRank
        {
            get { return m_poistionRank; }
            set { m_poistionRank = value; }
        }

        /// <summary>
        /// A string containing the name and year of the analysis module.
        /// </summary>
        public string ShortName
        {
            get { return Properties.Resources.AnalysisName + " " + Year; }
        }

        /// <summary>
        /// A List containing all the IAnalysisSpecification
        /// </summary>
        public IList<IAnalysisSpecification> Specifications
        {
            get { return m_specifications; }
        }

        /// <summary>
        /// A string containing the year of the analysis module.
        /// </summary>
        public string Year
        {
            get { return Properties.Resources.Year; }
        }

        #endregion Properties

        #region Methods (11)

        #region Public Methods (6)

        /// <summary>
        /// The test is ignored, so every test is offered all three reports, including the triplet
        /// plot for a test that is not bidirectional.
        /// </summary>
        public Dictionary<string, bool> GetPrintableReportNames(AnalysisTestDocument test)
        {
            return m_printableKeys;
        }

        /// <summary>
        /// Each selected report is written into a subfolder of modulePrintPath named after its
        /// number. For example, "GraphPlotTitle" mapped to 3 prints into modulePrintPath\3. Reports
        /// that share a number share a folder.
        /// </summary>
        public void Print(AnalysisTestDocument test, string channelName, string modulePrintPath, Dictionary<string, int> selectedPrintableReportNames)
        {
            // A null selection throws here, before any analysis work is done.
            Guard.ArgumentNotNull(selectedPrintableReportNames, "selectedPrintableReportNames");
            // Printing runs its own fresh analysis and does not reuse the views built by Analyse.
            // Each report gets a view model of its own, released once it has printed, so the
            // fields keep the models Analyse showed for Dispose to release.
            AnalysisService analysisService = new AnalysisService(m_stringService);
            analysisService.Analyse(test, channelName);
            List<string> printableNames = new List<string>(selectedPrintableReportNames.Keys);
            // Like the view models made in Analyse, each report starts from the stored uncertainty
            // note for the test.
            string uncertaintyString = m_stringService.GetSettingsCultureString("NotTested");
            string storedUncertainty;
            if (m_persistentData.TryGetValue(test.TestDoc.Name + test.TestDoc.Date.ToString("yyyy.MM.dd.HH.mm.ss") + test.TestDoc.Result.Operator, out storedUncertainty))
            {
                uncertaintyString = storedUncertainty;
            }
            // Only keys present in the selection are looked up, so the indexer below never misses.
            // Unknown keys are ignored.
            if (printableNames.Contains("GraphPlotTitle"))
            {
                var plotModel = PlotViewModel.CreateDefault(test.TestDoc, channelName, analysisService, m_eventAggregator, "jis", m_stringService);
                plotModel.UncertaintyComment = uncertaintyString;
                // CreateDirectory also creates any missing parent folders, so only the existence
                // check is needed.
                if (!Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"]))))
                {
                    Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                }
                plotModel.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                plotModel.Dispose();
            }
            if (printableNames.Contains("TripletPlotTitle"))
            {
                var tripletPlotModel = PlotViewModel.CreateWithTripletPlot(test.TestDoc, channelName, analysisService, m_eventAggregator, "jis", m_stringService);
                tripletPlotModel.UncertaintyComment = uncertaintyString;
                if (!Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"]))))
                {
                    Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"])));
                }
                tripletPlotModel.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"])));
                tripletPlotModel.Dispose();
            }
            if (printableNames.Contains("StatisticsTableTitle"))
            {
                var statsVM = new StatsViewModel(test.TestDoc, channelName, analysisService, m_eventAggregator, "jis", m_stringService);
                statsVM.UncertaintyComment = uncertaintyString;
                if (!Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"]))))
                {
                    Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                }
                statsVM.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                statsVM.Dispose();
            }
        }

        /// <summary>
        /// performs analysis of the test document according to the specification specified through the module.
        /// </summary>
        /// <param name="test">A reference to the test data.</param>
        /// <param name="machine">A reference to the machine information.</param>
        /// <param name="channelName">A string containing the channel name specified.</param>
        /// <param name="unitChangeService">A service used to convert the model units.</param>
        /// <param name="analysisKey">A dynamic string key value represents for each analysis service.</param>
        public void Analyse(AnalysisTestDocument test, IMachineInfo machine, string channelName, IUnitChangeService unitChangeService, string analysisKey)
        {
            if (test == null)
            {
                throw new ArgumentNullException("test");
            }

            // All views built below go into this one container, and that container then replaces
            // the explorer view.
            IViewContainer viewsContainer = m_container.Resolve<IViewContainer>("ISO230_2_View");
            m_test = test;
            // If no comment has been stored for this test, the views start with the localized
            // "NotTested" text.
            string uncertaintyString = m_stringService.GetSettingsCultureString("NotTested");

            //Remembers the uncertainty comment when the user presses Back.
            if (m_persistentData.ContainsKey(GetCurrentTestKey()))
            {
                uncertaintyString = m_persistentData[GetCurrentTestKey()];
            }
            else
            {
                // Clearing keeps the comment of only the most recent test. Opening a different
                // test discards the earlier test's comment, so it is not restored when going Back
                // to that test.
                m_persistentData.Clear();
                m_persistentData.Add(GetCurrentTestKey(), uncertaintyString);
            }

            //This ensures the uncertainty is consistent among tabs.
            m_eventAggregator.GetEvent<UncertaintyChangedEvent>().Publish(new UncertaintyChangedEventArguments("jis", ""));

            AnalysisService analysisService = new AnalysisService(m_stringService);
            analysisService.Analyse(test, channelName);
            m_jis2008PlotModel = PlotViewModel.CreateDefault(test.TestDoc, channelName, analysisService, m_eventAggregator, "jis", m_stringService);
            // The handler is attached before UncertaintyComment is assigned. If the assignment
            // raises PropertyChanged, the value is stored and shared with other tabs.
            m_jis2008PlotModel.PropertyChanged += IsoPlotViewModel_PropertyChanged;
            m_jis2008PlotModel.UncertaintyComment = uncertaintyString;
            IView view = m_container.Resolve<IView>("ISO230_2_PlotView");
            view.DataContext = m_jis2008PlotModel;
            viewsContainer.AddView(view, m_stringService.GetString("GraphPlotTitle"));
            // IsographPlotModel returns this same instance. Dispose reaches it through both
            // fields.
            m_iso2006GraphPlotModel = m_jis2008PlotModel;

            //If the test is bidirectional lets show the triplet plot also.
            if (test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                m_jis2008TripletPlotModel = PlotViewModel.CreateWithTripletPlot(test.TestDoc, channelName, analysisService, m_eventAggregator, "jis", m_stringService);
                m_jis2008TripletPlotModel.PropertyChanged += IsoPlotViewModel_PropertyChanged;
                m_jis2008TripletPlotModel.UncertaintyComment = uncertaintyString;
                IView tripletview = m_container.Resolve<IView>("ISO230_2_PlotView");
                tripletview.DataContext = m_jis2008TripletPlotModel;
                viewsContainer.AddView(tripletview, m_stringService.GetString("TripletPlotTitle"));
            }

            // The statistics tab is always added last, after the graph and the optional triplet
            // tab, which sets the tab order.
            m_statsVM = new StatsViewModel(test.TestDoc, channelName, analysisService, m_eventAggregator, "jis", m_stringService);
            m_statsVM.UncertaintyComment = uncertaintyString;
            m_statsVM.PropertyChanged += IsoPlotViewModel_PropertyChanged;
            IView statsView = m_container.Resolve<IView>("ISO230_2_Statistics");
            statsView.DataContext = m_statsVM;
            viewsContainer.AddView(statsView, m_stringService.GetString("StatisticsTableTitle"));

            m_isoStatsViewModel = m_statsVM;
            AddViewInExplorerRegion(viewsContainer);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Used to initialise at startup.
        /// </summary>
        public void Initialise()
        {
        }

        public void Initialize()
        {
        }

        /// <summary>
        /// Only these three fields are cleared. IsographPlotModel and IsoStatsViewModel still
        /// return their last instances.
        /// </summary>
        public void Unload()
        {
            m_jis2008PlotModel = null;
            m_jis2008TripletPlotModel = null;
            m_statsVM = null;
        }

        #endregion Public Methods

        #region Protected Methods (1)

        /// <summary>
        /// Managed view models are disposed only when called from Dispose(), not from a finalizer.
        /// Each field is checked for null because Analyse may never have set it.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (m_statsVM != null)
                {
                    m_statsVM.Dispose();
                }
                if (m_iso2006GraphPlotModel != null)
                {
                    m_iso2006GraphPlotModel.Dispose();
                }
                if (m_jis2008PlotModel != null)
                {
                    m_jis2008PlotModel.Dispose();
                }
                if (m_jis2008TripletPlotModel != null)
                {
                    m_jis2008TripletPlotModel.Dispose();
                }
            }
        }

        #endregion Protected Methods

        #region Events handling

        /// <summary>
        /// Requires m_test to be set, so this must not be called before Analyse. The key is the
        /// test name, then the date as "yyyy.MM.dd.HH.mm.ss", then the operator, joined with no
        /// separator. Two tests whose pieces run together the same way share one key.
        /// </summary>
        private string GetCurrentTestKey()
        {
            return m_test.TestDoc.Name + m_test.TestDoc.Date.ToString("yyyy.MM.dd.HH.mm.ss") + m_test.TestDoc.Result.Operator;
        }

        private void IsoPlotViewModel_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // Only comment edits are handled. Other property changes from the view models are
            // ignored.
            if (e.PropertyName.Equals("UncertaintyComment"))
            {
                // Only senders that carry an uncertainty comment can be stored, so any other
                // sender is skipped.
                var supportsUncertainty = sender as ISupportUncertainty;
                if (supportsUncertainty != null)
                {
                    // Edits that arrive before any test has been analysed are dropped, because no
                    // key can be built yet.
                    if (m_test != null)
                    {
                        var currentKey = GetCurrentTestKey();

                        // Both branches store the comment. An edit made in any tab overwrites the
                        // value for the current test, so Back restores the latest edit.
                        if (m_persistentData.ContainsKey(currentKey))
                        {
                            m_persistentData[currentKey] = supportsUncertainty.UncertaintyComment;
                        }
                        else
                        {
                            m_persistentData.Add(currentKey, supportsUncertainty.UncertaintyComment);
                        }

                        //Share with other Test modules
                        m_eventAggregator.GetEvent<UncertaintyChangedEvent>().Publish(new UncertaintyChangedEventArguments("jis", supportsUncertainty.UncertaintyComment));
                    }
                }
            }
        }
        #endregion Events handling

        #region Private Methods

        private void AddViewInExplorerRegion(IViewContainer viewsContainer)
        {
            if (m_container != null)
            {
                var regionManager = m_container.Resolve<IRegionManager>();
                var region = regionManager.Regions["TestExplorerDataRegion"];
                // The view is looked up by a fixed name, so the region holds at most one analysis
                // container at a time. The earlier one is removed before the new one is added
                // under the same name.
                var oldView = region.GetView(@"Meltazo anlaysis");
                if (oldView != null)
                {
                    region.Remove(oldView);
                    oldView = null;
                }
                region.Add(viewsContainer, @"Meltazo anlaysis");
                // Activating the new container brings it to the front in place of the view that
                // was removed.
                region.Activate(viewsContainer);
            }
        }

        #endregion Private Methods

        #endregion Methods
    }
}
