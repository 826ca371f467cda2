/*
 * Runs a JIS B 6192 analysis as a Prism module: it analyses one test channel, shows the results in
 * views, and prints chosen report parts to folders. The constructor resolves the string service
 * and event aggregator from the Unity container and fixes the specification list and the three
 * printable keys. Analyse builds a fresh service, a graph model, an optional triplet model and a
 * statistics model, and places them in a view container in the test explorer region. It keeps the
 * graph and statistics models in fields. Print repeats the analysis with models of its own, and
 * Dispose releases the kept statistics model.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels;
using Meltazo.Calibration.Valrevia.Jis6192.Properties;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;

using Resources = Meltazo.Calibration.Valrevia.Jis6192.Properties.Resources;

namespace Meltazo.Calibration.Valrevia.Jis6192
{
    [Module(ModuleName = "AnalysisModule")]
    public class AnalysisModule : ISortableAnalysisModule, IAnalysisPrintModule
    {
        /// <summary>
        /// Fixed identity exposed by Id; it is built from constant parts, so every instance reports
        /// the same value.
        /// </summary>
        private Guid m_id = new Guid(0x4949754A, 0x2FBD, 0x4C60, 0xB8, 0x71, 0x39, 0x9E, 0x10, 0x08, 0xA5, 0xD6);
        /// <summary>
        /// Starts empty and is exposed as it is by AnalysisServices; Analyse and Print build their
        /// own AnalysisService instead of storing one here.
        /// </summary>
        private IDictionary<string, IAnalysisService> m_analysisServices;
        private IUnityContainer m_container;
        private IEventAggregator m_eventAggregator;
        /// <summary>
        /// Graph model from the latest Analyse call; it is null until Analyse runs, and each later
        /// call replaces it.
        /// </summary>
        private PlotViewModel m_iso2006GraphPlotModel;
        /// <summary>
        /// Statistics model from the latest Analyse call, null before that; Dispose releases
        /// whatever it holds.
        /// </summary>
        private StatisticsModel m_isoStatsViewModel;
        private bool m_isSelected;
        private int m_poistionRank;
        private IList<IAnalysisSpecification> m_specifications;
        /// <summary>
        /// Report keys offered for printing; PrintableKeys and GetPrintableReportNames return this
        /// same instance, so a caller that changes it changes what every later caller sees.
        /// </summary>
        private Dictionary<string, bool> m_printableKeys;
        private IStringService m_stringService;

        /// <summary>
        /// Resolves IStringService and IEventAggregator at construction, so both must already be
        /// registered in the container; a missing registration fails here rather than in Analyse or
        /// Print.
        /// </summary>
        public AnalysisModule(IUnityContainer container)
        {
            m_container = container;
            m_stringService = container.Resolve<IStringService>();
            m_eventAggregator = container.Resolve<IEventAggregator>();
            // A new module starts selected until a caller clears IsSelected.
            m_isSelected = true;
            m_printableKeys = new Dictionary<string, bool>();
            // All three report parts start printable; these strings are also the keys Print looks
            // up and the string-service keys Analyse uses for view titles.
            m_printableKeys.Add("GraphPlotTitle", true);
            m_printableKeys.Add("TripletPlotTitle", true);
            m_printableKeys.Add("StatisticsTableTitle", true);
            m_specifications = new List<IAnalysisSpecification>();
            // Specifications keep this insertion order, and callers reading Specifications see
            // them in this order.
            m_specifications.Add(new StraightnessNotAllowedSpecification());
            m_specifications.Add(new PseudoTargetsAnalysisSpecification());
            m_specifications.Add(new Iso10360AnalysisSpecification());
            m_specifications.Add(new InvalidLicenceSpec());
            m_specifications.Add(new IncompleteTestAnalysisSpecification());
            m_analysisServices = new Dictionary<string, IAnalysisService>();
        }

        #region IAnalysisModule implementation
        public Dictionary<string, bool> PrintableKeys
        {
            get
            {
                return m_printableKeys;
            }
        }
        public IDictionary<string, IAnalysisService> AnalysisServices
        {
            get
            {
                return m_analysisServices;
            }
        }

        public string Description
        {
            get
            {
                // Recomputed on every read from the executing assembly, which is the assembly
                // containing this module.
                return AssemblyInformationProvider.GetShortInformation(Assembly.GetExecutingAssembly());
            }
        }

        public string IconPath
        {
            get
            {
                return Settings.Default.IconPath;
            }
        }

        public Guid Id
        {
            get
            {
                return m_id;
            }
        }

        public PlotViewModel IsographPlotModel
        {
            get
            {
                return m_iso2006GraphPlotModel;
            }
        }

        public StatisticsModel IsoStatsViewModel
        {
            get
            {
                return m_isoStatsViewModel;
            }
        }

        public bool IsSelected
        {
            get
            {
                return m_isSelected;
            }
            set
            {
                m_isSelected = value;
            }
        }

        public string Name
        {
            get
            {
                return Resources.AnalysisName;
            }
        }

        public int PositionRank
        {
            get
            {
                return m_poistionRank;
            }
            set
            {
                // Stored as given, with no range check.
                m_poistionRank = value;
            }
        }

        public string ShortName
        {
            get
            {
                // Joins the resource name and Year with one space, so an empty Year still leaves a
                // trailing space.
                return Resources.AnalysisName + " " + Year;
            }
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
            get
            {
                return Resources.Year;
            }
        }

        #endregion  // IAnalysisModule implementation

        #region IAnalysisPrintModule implementation
        /// <summary>
        /// Gets the printable elements for the report selection
        /// </summary>
        /// <param name="test"></param>
        /// <returns>List of printable elements</returns>
        public Dictionary<string, bool> GetPrintableReportNames(AnalysisTestDocument test)
        {
            // The test is ignored, so every test is offered the same keys with the same flags.
            return m_printableKeys;
        }

        /// <summary>
        /// Prints reports as per specifed report key in the test document.
        /// </summary>
        /// <param name="test">Test Document</param>
        /// <param name="channelName">Channel name</param>
        /// <param name="modulePrintPath">Destination path of Print</param>
        /// <param name="selectedPrintableReportNames">Selected report list contains printable report key and print order</param>
        public void Print(AnalysisTestDocument test, string channelName, string modulePrintPath, Dictionary<string, int> selectedPrintableReportNames)
        {
            // Runs its own analysis rather than reusing the one behind the shown views, so
            // printing does not depend on Analyse having been called on this instance.
            AnalysisService analysisService = new AnalysisService(m_stringService);
            analysisService.Analyse(test, channelName);
            // The keys choose the parts to print, and unknown keys are ignored. Each value is the
            // part's print order and names its sub-folder: {GraphPlotTitle: 1,
            // StatisticsTableTitle: 3} prints the graph into modulePrintPath\1 and the statistics
            // into modulePrintPath\3, and skips the triplet plot.
            List<string> printKeys = new List<string>(selectedPrintableReportNames.Keys);
            if (printKeys.Contains("GraphPlotTitle"))
            {
                // A model of its own, released once it has printed, so the field keeps the model
                // Analyse showed.
                var graphPlotModel = PlotViewModel.CreateDefault(test.TestDoc, channelName, analysisService, m_eventAggregator, m_stringService);
                // CreateDirectory also creates missing parent folders, so modulePrintPath itself
                // need not exist yet.
                if (!Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"]))))
                {
                    Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                }
                graphPlotModel.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                graphPlotModel.Dispose();
            }
            if (printKeys.Contains("TripletPlotTitle"))
            {
                // Unlike Analyse, this does not check IsBidirectional; the triplet plot prints
                // whenever its key is selected.
                var tripletPlotModel = PlotViewModel.CreateWithTripletPlot(test.TestDoc, channelName, analysisService, m_eventAggregator, m_stringService);
                if (!Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"]))))
                {
                    Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"])));
                }
                tripletPlotModel.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"])));
            }
            if (printKeys.Contains("StatisticsTableTitle"))
            {
                // Likewise, so Dispose releases the statistics model Analyse showed.
                var statsModel = new StatisticsModel(test.TestDoc, channelName, analysisService, m_eventAggregator, m_stringService);
                if (!Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"]))))
                {
                    Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                }
                statsModel.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                statsModel.Dispose();
            }
        }
        #endregion  // IAnalysisPrintModule implementation

        public void Analyse(AnalysisTestDocument test, IMachineInfo machine, string channelName, IUnitChangeService unitChangeService, string analysisKey)
        {
            // A null test throws before any view is resolved or shown.
            if (test == null)
            {
                throw new ArgumentNullException("test");
            }
            // One fresh service is analysed first and then shared by every model built below, so
            // all views show the same results.
            AnalysisService analysisService = new AnalysisService(m_stringService);
            var viewContainer = m_container.Resolve<IViewContainer>("ISO230_2_View");
            analysisService.Analyse(test, channelName);
            PlotViewModel plotModel = PlotViewModel.CreateDefault(test.TestDoc, channelName, analysisService, m_eventAggregator, m_stringService);
            var plotView = m_container.Resolve<IView>("ISO230_2_PlotView");
            plotView.DataContext = plotModel;
            viewContainer.AddView(plotView, m_stringService.GetString("GraphPlotTitle"));
            m_iso2006GraphPlotModel = plotModel;
            // The triplet view is added only for bidirectional targets; otherwise the container
            // holds just the graph and statistics views.
            if (test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                PlotViewModel vtripletPlotModel = PlotViewModel.CreateWithTripletPlot(test.TestDoc, channelName, analysisService, m_eventAggregator, m_stringService);
                var vTripletplotView = m_container.Resolve<IView>("ISO230_2_PlotView");
                vTripletplotView.DataContext = vtripletPlotModel;
                viewContainer.AddView(vTripletplotView, m_stringService.GetString("TripletPlotTitle"));
            }
            StatisticsModel statsModel = new StatisticsModel(test.TestDoc, channelName, analysisService, m_eventAggregator, m_stringService);
            var statsView = m_container.Resolve<IView>("ISO230_2_Statistics");
            statsView.DataContext = statsModel;
            viewContainer.AddView(statsView, m_stringService.GetString("StatisticsTableTitle"));
            m_isoStatsViewModel = statsModel;


            // Display the view in the test explorer region
            if (m_container != null)
            {
                IRegionManager regionManager = m_container.Resolve<IRegionManager>();
                IRegion testExplorerRegion = regionManager.Regions["TestExplorerDataRegion"];
                // Any view already registered under this name is removed first, so repeated
                // Analyse calls leave a single analysis container in the region, which is then
                // made active.
                object view = testExplorerRegion.GetView("Meltazo anlaysis");
                if (view != null)
                {
                    testExplorerRegion.Remove(view);
                }
                testExplorerRegion.Add(viewContainer, "Meltazo anlaysis");
                testExplorerRegion.Activate(viewContainer);
            }
        }



        #region IDisposable implementation
        public void Dispose()
        {
            Dispose(true);
            // Tells the runtime that no finalizer needs to run for this instance once it has been
            // disposed.
            GC.SuppressFinalize(this);
        }
        #endregion	// IDisposable implementation

        #region IModule implementation
        public void Initialise()
        {

        }

        public void Initialize()
        {
        }

        public void Unload()
        {
        }
        #endregion  // IModule implementation

        #region Private methods
        /// <summary>
        /// With disposing true, this releases only the statistics model from the last Analyse call
        /// and then calls Unload; with disposing false it does nothing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (m_isoStatsViewModel != null)
                {
                    m_isoStatsViewModel.Dispose();
                }
                Unload();
            }
        }
        #endregion
    }
}
