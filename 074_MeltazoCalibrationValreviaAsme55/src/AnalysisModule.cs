/*
 * Plugs an ASME B5.54 (2005) analysis into a host that works through the ISortableAnalysisModule
 * and IAnalysisPrintModule interfaces, reusing the ISO 230-2 analysis service, view models and
 * views. The constructor resolves the event aggregator and string service from the Unity container
 * and fills fixed lists of specifications, analysis services and printable report keys. Analyse
 * and Print each run a fresh AnalysisService over one test channel, then hand its result to a plot
 * model and a statistics model. Analyse shows them in a Prism region, while Print writes them to
 * folders.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels;
using Meltazo.Calibration.Valrevia.Iso230.Part2.Analysis;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;

using Microsoft.Practices.Prism.PubSubEvents;

namespace Meltazo.Calibration.Valrevia.Asme554.V2005.Analysis
{
    public class AnalysisModule : ISortableAnalysisModule, IAnalysisPrintModule
    {
        /// <summary>
        /// Keyed by the same text as Name; the constructor adds one entry, and AnalysisServices
        /// hands out this very instance.
        /// </summary>
        private readonly Dictionary<string, IAnalysisService> m_analysisServices;

        private readonly IUnityContainer m_container;
        
        /// <summary>
        /// Fixed identity returned by Id, so the module is recognised by the same value on every
        /// run.
        /// </summary>
        private readonly Guid m_id = new Guid("{668D8547-2D10-4E37-A7D0-06FC72E884FE}");

        private bool m_isSelected;

        private int m_poistionRank;

        /// <summary>
        /// Specifications returns this list itself, so changes made through that property alter the
        /// module's own set.
        /// </summary>
        private List<IAnalysisSpecification> m_specs;

        private readonly IEventAggregator m_eventAggregator;

        /// <summary>
        /// Print tests the selection for these same two strings, so renaming a key here without
        /// changing Print drops that report.
        /// </summary>
        private Dictionary<string, bool> m_printableKeys;

        private IStringService m_stringService;

        public AnalysisModule(IUnityContainer container)
        {
            m_container = container;

            // Resolved once here and passed to every view model that Analyse and Print create.
            m_eventAggregator = container.Resolve<IEventAggregator>();
            m_stringService = container.Resolve<IStringService>();
            // New modules start selected.
            m_isSelected = true;

            m_specs = new List<IAnalysisSpecification>();
            m_specs.Add(new StraightnessNotAllowedSpecification());
            m_specs.Add(new PseudoTargetsAnalysisSpecification());
            m_specs.Add(new Iso10360AnalysisSpecification());
            m_specs.Add(new IncompleteTestAnalysisSpecification());
            m_specs.Add(new InvalidLicenceSpec());

            m_analysisServices = new Dictionary<string, IAnalysisService>();
            m_analysisServices.Add("ASME B5.54", new AnalysisService(m_stringService));

            // Both entries are true, and the keys double as string-service keys for the view
            // titles in Analyse.
            m_printableKeys = new Dictionary<string, bool>();
            m_printableKeys.Add("GraphPlotTitle", true);
            m_printableKeys.Add("StatisticsTableTitle", true);
        }

        public Dictionary<string, bool> PrintableKeys
        {
            get { return m_printableKeys; }
        }
        #region IAnalysisModule

        public IDictionary<string, IAnalysisService> AnalysisServices
        {
            get { return m_analysisServices; }
        }

        public string Description
        {
            // Read from the executing assembly's information, so it follows this module's assembly
            // attributes.
            get { return AssemblyInformationProvider.GetShortInformation(Assembly.GetExecutingAssembly()); }
        }

        /// <summary>
        /// Path of the icon
        /// </summary>
        public string IconPath
        {
            get { return "../Images/Raw.png"; }
        }

        public Guid Id
        {
            get { return m_id; }
        }

        public PlotViewModel IsoPlotViewModel { get; private set; }

        public StatisticsModel IsoStatsViewModel { get; private set; }

        ///<summary>
        /// Flag that indicates whether the module should be enabled or not
        ///</summary>
        public bool IsSelected
        {
            get { return m_isSelected; }
            set { m_isSelected = value; }
        }

        /// <summary>
        /// Module Name
        /// </summary>
        public string Name
        {
            get { return "ASME B5.54"; }
        }

        public int PositionRank
        {
            get { return m_poistionRank; }
            set { m_poistionRank = value; }
        }

        /// <summary>
        /// A short module name, presentation purposes
        /// </summary>
        public string ShortName
        {
            // Gives "ASME B5.54 2005".
            get { return "ASME B5.54 " + Year; }
        }

        public IList<IAnalysisSpecification> Specifications
        {
            get { return m_specs; }
        }

        public IViewContainer ViewsContainer { get; private set; }

        /// <summary>
        /// Analysis year
        /// </summary>
        public string Year
        {
            get { return "2005"; }
        }

        #endregion

        //-----------------------------------------------
        #region IAnalysisPrintModule

        public Dictionary<string, bool> GetPrintableReportNames(AnalysisTestDocument test)
        {
            // The test argument isn't consulted; every call returns the same shared dictionary, so
            // a caller that edits it changes later results too.
            return m_printableKeys;
        }

        /// <summary>
        /// Each selected key maps to an int that becomes a sub-folder name under modulePrintPath;
        /// for example {"GraphPlotTitle": 3} prints the plot into modulePrintPath\3, creating that
        /// folder if it is missing. Keys other than the two known titles are ignored.
        /// </summary>
        public void Print(AnalysisTestDocument test, string channelName, string modulePrintPath, Dictionary<string, int> selectedPrintableReportNames)
        {
            // Throws ArgumentNullException before any analysis runs if test or the selection is
            // null.
            Guard.ArgumentNotNull(test, "test");

            Guard.ArgumentNotNull(selectedPrintableReportNames, "selectedPrintableReportNames");


            //Make sure the view model  is correct for this analysis module
            var analService = new AnalysisService(m_stringService);
            // The analysis is rerun for the given channel so printed output comes from this call's
            // service, not from view models a previous Analyse left behind.
            analService.Analyse(test, channelName);
            IsoPlotViewModel = PlotViewModel.CreateDefault(test.TestDoc,channelName, analService, m_eventAggregator, m_stringService);

            var selectedKey = new List<string>(selectedPrintableReportNames.Keys); 

            if (selectedKey.Contains("GraphPlotTitle"))
            {
                IsoPlotViewModel = PlotViewModel.CreateDefault(test.TestDoc, channelName, analService, m_eventAggregator, m_stringService);
                if (!Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"]))))
                {
                    Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                }
                IsoPlotViewModel.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                
            }
            
            // Checked independently of the plot key, so either report, both or neither can be
            // printed.
            if (selectedKey.Contains("StatisticsTableTitle"))
            {
                // Replaces the property's previous statistics model, so after printing
                // IsoStatsViewModel holds the printed channel.
                IsoStatsViewModel = new StatisticsModel(test.TestDoc, channelName, analService, m_eventAggregator, m_stringService);
                if (!Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"]))))
                {
                    Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                }
                IsoStatsViewModel.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                
            }
        }

        #endregion

        #region ISortableAnalysisModule
        public void Analyse(AnalysisTestDocument test, IMachineInfo machine, string channelName, IUnitChangeService unitChangeService, string analysisKey)
        {
            // Fails before any container lookups or view changes if test is null.
            if (test == null)
            {
                throw new ArgumentNullException("test");
            }

            // The container and both views are resolved by name from the ISO 230-2 registrations,
            // so those names must be registered before this runs.
            ViewsContainer = m_container.Resolve<IViewContainer>("ISO230_2_View");

            // A new service per call keeps this channel's results apart from earlier calls.
            var analService = new AnalysisService(m_stringService);

            analService.Analyse(test, channelName);
            IsoPlotViewModel = PlotViewModel.CreateDefault(test.TestDoc, channelName, analService, m_eventAggregator, m_stringService);
            var viewPlot = m_container.Resolve<IView>("ISO230_2_PlotView");
            viewPlot.DataContext = IsoPlotViewModel;

            // Tab titles come from the string service using the same keys offered for printing.
            ViewsContainer.AddView(viewPlot, m_stringService.GetString("GraphPlotTitle"));
            IsoStatsViewModel = new StatisticsModel(test.TestDoc, channelName, analService, m_eventAggregator, m_stringService);
            var viewStats = m_container.Resolve<IView>("ISO230_2_Statistics");
            viewStats.DataContext = IsoStatsViewModel;
            ViewsContainer.AddView(viewStats, m_stringService.GetString("StatisticsTableTitle"));

            if (m_container != null)
            {
                var manager = m_container.Resolve<IRegionManager>();
                // The region "TestExplorerDataRegion" must already exist in the region manager.
                var region = manager.Regions["TestExplorerDataRegion"];

                // Check if already present
                var existView = region.GetView("Meltazo anlaysis");
                // Removing the view held under this name first stops repeated Analyse calls from
                // stacking containers, since the region rejects a second view under an existing
                // name.
                if (existView != null)
                {
                    region.Remove(existView);
                }
                region.Add(ViewsContainer, "Meltazo anlaysis");
                //Change the display to this view
                region.Activate(ViewsContainer);
            }

        }

        /// <summary>
        /// Standard dispose pattern: the work goes to Dispose(bool), and finalization is suppressed
        /// afterwards.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);

            GC.SuppressFinalize(this);
        }

        public void Initialise()
        {
        }

        public void Initialize()
        {
        }

        public void Unload()
        {
        }

        #endregion

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Only managed clean-up runs, by way of Unload, which has no body here.
                Unload();
            }
        }

    }
}
