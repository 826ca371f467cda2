/*
 * Exposes GB 17421.2 (year 2000) analysis as a pluggable Prism module: it describes itself (name,
 * year, icon, fixed id, rank), lists its analysis specifications, and builds analysis views or
 * printed reports. Analyse and Print both start by running a fresh GB_17421_2_AnalysisService on
 * the test channel, then hand that service to the plot and statistics models built after it.
 * Analyse places the views in one container and shows it in the test explorer region, replacing
 * any earlier one. Print writes each report the caller selected into its own numbered folder.
 */
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using System;
using System.Collections.Generic;
using System.Reflection;

namespace Analysis.GB17421_2
{
    /// <summary>
    /// Registers the class with Prism's module catalog under this module name.
    /// </summary>
    [Module(ModuleName = "GB_T_17421_AnalysisModule")]
    public class GB_17421_2_AnalysisModule : ISortableAnalysisModule, IAnalysisModule, IModule, IDisposable, IAnalysisPrintModule
    {
        #region Fields
        private IDictionary<string, IAnalysisService> m_analysisServices;
        private IUnityContainer m_container;
        private IEventAggregator m_eventAggregator;
        private PlotViewModel m_gb17421GraphPlotModel;
        private StatisticsModel m_gb17421StatsViewModel;
        /// <summary>
        /// Fixed identity returned by Id, so the same value is reported across runs.
        /// </summary>
        private Guid m_id = new Guid("{84433326-FEB5-4993-AC7F-E8E5E9D75A6E}");
        private bool m_isSelected;
        private int m_poistionRank;
        private IList<IAnalysisSpecification> m_specifications;
        private AnalysisTestDocument m_test;
        /// <summary>
        /// Report keys this module can print; the same keys are checked in Print and reused as
        /// string-resource keys for the view titles in Analyse.
        /// </summary>
        private Dictionary<string, bool> m_printableKeys;
        private IStringService m_stringService;
        #endregion Fields

        #region Constructors

        public GB_17421_2_AnalysisModule(IUnityContainer container)
        {
            m_container = container;
            m_stringService = container.Resolve<IStringService>();
            m_eventAggregator = container.Resolve<IEventAggregator>();
            // New instances start selected.
            m_isSelected = true;
            m_printableKeys = new Dictionary<string, bool>();
            m_printableKeys.Add("GraphPlotTitle", true);
            m_printableKeys.Add("TripletPlotTitle", true); 
            m_printableKeys.Add("StatisticsTableTitle", true);

            // Specifications are built once per instance and returned as the same list by
            // Specifications, in this insertion order.
            m_specifications = new List<IAnalysisSpecification>();
            m_specifications.Add(new StraightnessNotAllowedSpecification());
            m_specifications.Add(new InvalidLicenceSpec());
            m_specifications.Add(new PseudoTargetsAnalysisSpecification());
            m_specifications.Add(new Iso10360AnalysisSpecification());
            m_specifications.Add(new IncompleteTestAnalysisSpecification());

            // Starts empty and nothing in this class fills it.
            m_analysisServices = new Dictionary<string, IAnalysisService>();
           
        }
        #endregion Constructors

        #region Properties

        public Dictionary<string, bool> PrintableKeys { get { return m_printableKeys; } }

        public IDictionary<string, IAnalysisService> AnalysisServices 
        { 
            get { return m_analysisServices; } 
        }
        public string Description
        {
            get { return AssemblyInformationProvider.GetShortInformation(Assembly.GetExecutingAssembly()); }
        }

        public PlotViewModel GBGraphPlotModel
        {
            get { return m_gb17421GraphPlotModel; }
        }

        public StatisticsModel GBStatsViewModel
        {
            get { return m_gb17421StatsViewModel; }
        }

        public string IconPath
        {
            get { return @"../Images/Raw.png"; }
        }

        public Guid Id
        {
            get { return m_id; }
        }

        public bool IsSelected
        {
            get { return m_isSelected; }
            set { m_isSelected = value; }
        }

        public string Name
        {
            get { return "GB 17421.2"; }
        }

        public int PositionRank
        {
            get { return m_poistionRank; }
            set { m_poistionRank = value; }
        }

        public string ShortName
        {
            // Adds a char separator, so Name "GB 17421.2" and Year "2000" give "GB 17421.2 2000".
            get { return Name + ' ' + Year; }
        }

        public IList<IAnalysisSpecification> Specifications
        {
            get
            {
                return m_specifications;
            }
        }

        public string Year
        {
            get { return "2000"; }
        }
        #endregion Properties
        /// <summary>
        /// Ignores the test and returns the same dictionary instance as PrintableKeys, so a caller
        /// that edits it changes the module's own set.
        /// </summary>
        public Dictionary<string, bool> GetPrintableReportNames(AnalysisTestDocument test)
        {
            return m_printableKeys;
        }

        /// <summary>
        /// The dictionary keys pick the reports to print and each int value names that report's
        /// subfolder under modulePrintPath; for example {"GraphPlotTitle": 2} prints the graph into
        /// modulePrintPath\2. Selected keys other than the three known ones are ignored.
        /// </summary>
        public void Print(AnalysisTestDocument test, string channelName, string modulePrintPath, Dictionary<string, int> selectedPrintableReportNames)
        {
            var analysisService = new GB_17421_2_AnalysisService(m_stringService);
            analysisService.Analyse(test, channelName);
            // A copy of the keys is enough here because each Contains check is followed by an
            // indexer lookup on the same key, which is then sure to exist.
            List<string> keys = new List<string>(selectedPrintableReportNames.Keys);


            if (keys.Contains("GraphPlotTitle"))
            {
                PlotViewModel gb17421GraphPlotModel = PlotViewModel.CreateDefault(test.TestDoc, channelName, analysisService, m_eventAggregator, m_stringService);

                // Creates the numbered subfolder when absent so the plot can write into it.
                if (!System.IO.Directory.Exists(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"]))))
                {
                    System.IO.Directory.CreateDirectory(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                }

                gb17421GraphPlotModel.Print(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
            }
            // Unlike Analyse, printing the triplet plot depends only on the caller's selection,
            // not on whether the test is bidirectional.
            if (keys.Contains("TripletPlotTitle"))
            {
                var tripletPlotModel = PlotViewModel.CreateWithTripletPlot(test.TestDoc, channelName, analysisService, m_eventAggregator, m_stringService);

                if (!System.IO.Directory.Exists(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"]))))
                {
                    System.IO.Directory.CreateDirectory(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"])));
                }

                tripletPlotModel.Print(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"])));
            }
            if (keys.Contains("StatisticsTableTitle"))
            {
                var gb17421StatsViewModel = new StatisticsModel(test.TestDoc, channelName, analysisService, m_eventAggregator, m_stringService);


                if (!System.IO.Directory.Exists(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"]))))
                {
                    System.IO.Directory.CreateDirectory(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                }

                gb17421StatsViewModel.Print(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
            }
        }
        #region Methods
        /// <summary>
        /// Builds the graph plot, an optional triplet plot and the statistics table from one
        /// analysis run, adds them to a single view container, and then shows that container in the
        /// test explorer region.
        /// </summary>
        public void Analyse(AnalysisTestDocument test, IMachineInfo machine, string channelName, IUnitChangeService unitChangeService, string analysisKey)
        {
            // One container collects every view built below and is the object placed in the region
            // at the end.
            IViewContainer rotaryTableCalibrationTestContainer = m_container.Resolve<IViewContainer>("ISO230_2_View");
            m_test = test;
            var analysisService = new GB_17421_2_AnalysisService(m_stringService);
            analysisService.Analyse(test, channelName);
            PlotViewModel gb17421GraphPlotModel = PlotViewModel.CreateDefault(test.TestDoc, channelName, analysisService, m_eventAggregator, m_stringService);
            IView gb17421GraphPlotView = m_container.Resolve<IView>("ISO230_2_PlotView");
            gb17421GraphPlotView.DataContext = gb17421GraphPlotModel;
            rotaryTableCalibrationTestContainer.AddView(gb17421GraphPlotView, m_stringService.GetString("GraphPlotTitle"));
            // Kept so GBGraphPlotModel returns the model from the latest Analyse call.
            m_gb17421GraphPlotModel = gb17421GraphPlotModel;

            // Only bidirectional tests get the triplet plot; its model is not stored in a field.
            if (test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                var tripletPlotModel = PlotViewModel.CreateWithTripletPlot(test.TestDoc, channelName, analysisService, m_eventAggregator, m_stringService);
                var tripletPlotView = m_container.Resolve<IView>("ISO230_2_PlotView");
                tripletPlotView.DataContext = tripletPlotModel;
                rotaryTableCalibrationTestContainer.AddView(tripletPlotView, m_stringService.GetString("TripletPlotTitle"));
            }

            var gb17421StatsViewModel = new StatisticsModel(test.TestDoc, channelName, analysisService, m_eventAggregator, m_stringService);
            var gb17421StatsView = m_container.Resolve<IView>("ISO230_2_Statistics");
            gb17421StatsView.DataContext = gb17421StatsViewModel;
            rotaryTableCalibrationTestContainer.AddView(gb17421StatsView, m_stringService.GetString("StatisticsTableTitle"));
            // Kept so GBStatsViewModel returns the latest statistics model.
            m_gb17421StatsViewModel = gb17421StatsViewModel;

            if (m_container != null)
            {
                // Any view already registered under this name is removed first, so repeated
                // Analyse calls leave one container in the region instead of adding another.
                var region = m_container.Resolve<IRegionManager>().Regions["TestExplorerDataRegion"];
                var rotaryView = region.GetView("Meltazo anlaysis");
                if (rotaryView != null) region.Remove(rotaryView);

                region.Add(rotaryTableCalibrationTestContainer, "Meltazo anlaysis");
                // Activation brings the new container to the front of the region.
                region.Activate(rotaryTableCalibrationTestContainer);
            }
        }
        #endregion Methods

        #region IDisposable Members
        /// <summary>
        /// Dispose(true) does no work in this class; the finalizer is suppressed after it.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion IDisposable Members

        /// <summary>
        /// No setup is needed; dependencies are resolved in the constructor.
        /// </summary>
        public void Initialise()
        {
        }

        /// <summary>
        /// Prism's IModule entry point; left empty because all work happens on demand in Analyse
        /// and Print.
        /// </summary>
        public void Initialize()
        {
        }

        /// <summary>
        /// Nothing to release on unload.
        /// </summary>
        public void Unload()
        {
        }

        protected virtual void Dispose(bool disposing)
        {
        }
    }
}
