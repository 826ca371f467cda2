/*
 * Runs an analysis of one channel of a test document and shows the results as views in a Prism
 * region. Analyse builds an AnalysisService, wraps it in a plot model, an optional triplet plot
 * model and a statistics model, and binds each to a view resolved from the Unity container. It
 * then places the view container into the "TestExplorerDataRegion" region. Print repeats the
 * analysis on its own and writes each selected report into a numbered subfolder. Analyse and Print
 * both replace m_isoPlot, and Unload or Dispose release what Analyse created.
 */
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Iso230.Part2.Analysis;
using Meltazo.Calibration.Valrevia.Iso230.Part2.Properties;
using Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;

using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Reflection;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2
{
    /// <summary>
    /// Registers the class with Prism's module catalog under the name AnalysisModule.
    /// </summary>
    [Module(ModuleName = "AnalysisModule")]
    public class AnalysisModule : ISortableAnalysisModule, IDisposable, IAnalysisPrintModule
    {

        #region Fields

        /// <summary>
        /// Starts empty; AnalysisServices hands out this same instance, so callers read and change
        /// it directly.
        /// </summary>
        private readonly Dictionary<string, IAnalysisService> m_analyserObjects;
        private readonly IUnityContainer m_container;
        /// <summary>
        /// Fixed identity returned by Id, the same on every run.
        /// </summary>
        private readonly Guid m_id = new Guid("{42C523FC-8BC4-434E-BD75-BB8FB3D36296}");
        private readonly IEventAggregator m_eventAggregator;
        /// <summary>
        /// Results of the latest analysis; each call to Analyse or Print overwrites it.
        /// </summary>
        private AnalysisService m_isoPlot;
        /// <summary>
        /// Set by Analyse and null before it and after Unload; the triplet model stays null for
        /// tests that are not bidirectional.
        /// </summary>
        private PlotViewModel m_isoPlotModel;
        private PlotViewModel m_isoTripletPlotModel;
        private bool m_isSelected;
        private IView m_plotView;
        /// <summary>
        /// Only stored and returned through PositionRank; nothing in this class orders by it.
        /// </summary>
        private int m_poistionRank;
        /// <summary>
        /// Checked by callers through Specifications, which returns this same list instance.
        /// </summary>
        List<IAnalysisSpecification> m_specs;
        private IView m_statsView;
        private StatisticsModel m_statsVM;
        private IView m_tripletPlotView;

        /// <summary>
        /// Keys are the string-resource keys that Analyse uses as view titles and that Print looks
        /// for in its selection; all values are true.
        /// </summary>
        private Dictionary<string, bool> m_printableKeys;

        private IStringService m_stringService;

        #endregion

        #region Constructors

        /// <summary>
        /// Only the container is injected; the event aggregator and string service are resolved
        /// here once and shared by every model this module creates.
        /// </summary>
        public AnalysisModule(IUnityContainer container)
        {
            m_container = container;
            m_eventAggregator = m_container.Resolve<IEventAggregator>();
            m_stringService = container.Resolve<IStringService>();
            // The module starts out selected.
            m_isSelected = true;

            m_printableKeys = new Dictionary<string, bool>();
            m_printableKeys.Add("GraphPlotTitle", true);
            m_printableKeys.Add("TripletPlotTitle", true);
            m_printableKeys.Add("StatisticsTableTitle", true);

            // Five specifications in a fixed order; list order is kept because callers get the
            // list itself.
            m_specs = new List<IAnalysisSpecification>
                          {
                              new StraightnessNotAllowedSpecification(),
                              new PseudoTargetsAnalysisSpecification(),
                              new Iso10360AnalysisSpecification(),
                              new InvalidLicenceSpec(),
                              new IncompleteTestAnalysisSpecification()
                          };

            m_analyserObjects = new Dictionary<string, IAnalysisService>();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Returns the live dictionary, so changes made by a caller also show up in
        /// GetPrintableReportNames.
        /// </summary>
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
                return m_analyserObjects;
            }
        }

        public string Description
        {
            get
            {
                // Built at call time from the metadata of the assembly that holds this module.
                return AssemblyInformationProvider.GetShortInformation(Assembly.GetExecutingAssembly());
            }
        }

        public string IconPath
        {
            get
            {
                return "../Images/Raw.png";
            }
        }

        public Guid Id
        {
            get { return m_id; }
        }

        public PlotViewModel IsoPlotModel
        {
            get
            {
                return m_isoPlotModel;
            }
        }

        public StatisticsModel IsoStatsVM
        {
            get
            {
                return m_statsVM;
            }
        }

        public PlotViewModel IsoTripletPlotModel
        {
            get
            {
                return m_isoTripletPlotModel;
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
                m_poistionRank = value;
            }
        }

        public string ShortName
        {
            get
            {
                // Joins name and year with a single space under the invariant culture, so a name
                // "X" and a year "2014" give "X 2014".
                return String.Format(
                    CultureInfo.InvariantCulture, "{0} {1}", Resources.AnalysisName, Year);
            }
        }

        public IList<IAnalysisSpecification> Specifications
        {
            get
            {
                return m_specs;
            }
        }

        public IViewContainer ViewsContainer
        {
            get;
            private set;
        }

        public string Year
        {
            get
            {
                return Resources.Year;
            }
        }


        #endregion

        #region IAnalyisisPrintModule methods

        /// <summary>
        /// The test is not consulted; the same three keys come back for every test, including the
        /// triplet plot for a test that is not bidirectional.
        /// </summary>
        public Dictionary<string, bool> GetPrintableReportNames(AnalysisTestDocument test)
        {
            return m_printableKeys;
        }

        /// <summary>
        /// Each selected key maps to an integer used as a subfolder name under modulePrintPath; for
        /// example {"GraphPlotTitle": 3} prints the plot into modulePrintPath\3. Keys other than
        /// the three known ones are ignored.
        /// </summary>
        public void Print(AnalysisTestDocument test, string channelName, string modulePrintPath, Dictionary<string, int> selectedPrintableReportNames)
        {
            // A null or empty selection returns before any analysis runs; a null test also prints
            // nothing.
            if (selectedPrintableReportNames == null || selectedPrintableReportNames.Count == 0) return;

            if (test != null)
            {
                m_isoPlot = new AnalysisService(m_stringService);
                // A fresh analysis makes printing independent of any earlier Analyse call, but it
                // also replaces the results held in m_isoPlot.
                m_isoPlot.Analyse(test, channelName);

                var _selectedPrintableReportNames = new List<string>(selectedPrintableReportNames.Keys);

                if (_selectedPrintableReportNames.Contains("GraphPlotTitle"))
                {
                    // The report gets a model of its own, released once it has printed, so the one
                    // shown by Analyse stays in the field for Unload and Dispose to release.
                    var plotModel = PlotViewModel.CreateDefault(test.TestDoc, channelName, m_isoPlot, m_eventAggregator, m_stringService);

                    // The folder is created before printing so the model's Print always has a
                    // folder to write into.
                    if (!Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"], CultureInfo.InvariantCulture))))
                    {
                        Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"], CultureInfo.InvariantCulture)));
                    }

                    plotModel.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"], CultureInfo.InvariantCulture)));
                    plotModel.Dispose();
                }
                if (_selectedPrintableReportNames.Contains("TripletPlotTitle"))
                {
                    // Unlike Analyse, this builds the triplet plot without checking whether the
                    // test is bidirectional.
                    var tripletPlotModel = PlotViewModel.CreateWithTripletPlot(test.TestDoc, channelName, m_isoPlot, m_eventAggregator, m_stringService);

                    // Create shared plot title directory
                    if (!Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"], CultureInfo.InvariantCulture))))
                    {
                        Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"], CultureInfo.InvariantCulture)));
                    }

                    tripletPlotModel.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"], CultureInfo.InvariantCulture)));
                    tripletPlotModel.Dispose();
                }
                // The statistics model gets the same short life as the plot models: created,
                // printed into its folder, then disposed.
                if (_selectedPrintableReportNames.Contains("StatisticsTableTitle"))
                {
                    // stats
                    var statsVM = new StatisticsModel(test.TestDoc, channelName, m_isoPlot, m_eventAggregator, m_stringService);

                    // Create shared plot title directory
                    if (!Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"], CultureInfo.InvariantCulture))))
                    {
                        Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"], CultureInfo.InvariantCulture)));
                    }

                    statsVM.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"], CultureInfo.InvariantCulture)));
                    statsVM.Dispose();

                }
            }

        }

        #endregion

        #region Public methods

        /// <summary>
        /// A null test throws before anything is resolved. The order of AddView calls sets the view
        /// order: graph, then triplet (bidirectional tests only), then statistics. Models from an
        /// earlier call are overwritten here without being disposed, so call Unload first to
        /// release them.
        /// </summary>
        public void Analyse(AnalysisTestDocument test, IMachineInfo machine, string channelName, IUnitChangeService unitChangeService, string analysisKey)
        {
            if (test == null)
            {
                throw new ArgumentNullException("test");
            }

            // The views are added to whatever container the "ISO230_2_View" registration returns.
            ViewsContainer = m_container.Resolve<IViewContainer>("ISO230_2_View");

            m_isoPlot = new AnalysisService(m_stringService);
            m_isoPlot.Analyse(test, channelName);

            m_isoPlotModel = PlotViewModel.CreateDefault(test.TestDoc, channelName, m_isoPlot, m_eventAggregator, m_stringService);
            // Both plot views come from the same "ISO230_2_PlotView" registration; only their
            // DataContext differs.
            m_plotView = m_container.Resolve<IView>("ISO230_2_PlotView");
            m_plotView.DataContext = m_isoPlotModel;

            // Tab titles come from the string service using the same keys as PrintableKeys.
            ViewsContainer.AddView(m_plotView, m_stringService.GetString("GraphPlotTitle"));

            // A triplet plot is shown only when the test's targets are approached in both
            // directions.
            if (test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                m_isoTripletPlotModel = PlotViewModel.CreateWithTripletPlot(test.TestDoc, channelName, m_isoPlot, m_eventAggregator, m_stringService);
                m_tripletPlotView = m_container.Resolve<IView>("ISO230_2_PlotView");
                m_tripletPlotView.DataContext = m_isoTripletPlotModel;

                ViewsContainer.AddView(m_tripletPlotView, m_stringService.GetString("TripletPlotTitle"));
            }

            m_statsVM = new StatisticsModel(test.TestDoc, channelName, m_isoPlot, m_eventAggregator, m_stringService);
            m_statsView = m_container.Resolve<IView>("ISO230_2_Statistics");
            m_statsView.DataContext = m_statsVM;

            ViewsContainer.AddView(m_statsView, m_stringService.GetString("StatisticsTableTitle"));

            if (m_container != null)
            {
                // Any earlier view under the name "Meltazo anlaysis" is removed first, so the
                // region holds a single analysis container; the name must match exactly in
                // GetView, Remove and Add.
                var region = m_container.Resolve<IRegionManager>().Regions["TestExplorerDataRegion"];
                var old = region.GetView("Meltazo anlaysis");

                if (old != null)
                {
                    region.Remove(old);
                }

                region.Add(ViewsContainer, "Meltazo anlaysis");
                // Activation brings the new results to the front of the region.
                region.Activate(ViewsContainer);               
            }
        }

        /// <summary>
        /// Standard dispose pattern: releases the models and then skips finalization.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Neither Initialise nor Initialize does any work; Analyse needs no setup beforehand.
        /// </summary>
        public void Initialise()
        {
        }

        public void Initialize()
        {
            //no need to initialise ISO230 part 2 Analysis Module
        }

        /// <summary>
        /// Views are released before their models, and every field is set to null afterwards. A
        /// second Unload or a later Dispose then finds nothing left to release. The next Analyse
        /// rebuilds everything.
        /// </summary>
        public void Unload()
        {
            if (m_plotView != null)
            {
                (m_plotView as IDisposable).Dispose();
                m_plotView = null;
            }

            if (m_tripletPlotView != null)
            {
                (m_tripletPlotView as IDisposable).Dispose();
                m_tripletPlotView = null;
            }

            if (m_statsView != null)
            {
                (m_statsView as IDisposable).Dispose();
                m_statsView = null;
            }

            if (m_isoPlotModel != null)
            {
                m_isoPlotModel.Dispose();
                m_isoPlotModel = null;
            }

            if (m_isoTripletPlotModel != null)
            {
                m_isoTripletPlotModel.Dispose();
                m_isoTripletPlotModel = null;
            }

            if (m_statsVM != null)
            {
                m_statsVM.Dispose();
                m_statsVM = null;
            }
        }

        #endregion

        #region Protected methods

        /// <summary>
        /// With disposing set, only the three models are released; views are left alone and fields
        /// are not cleared. With disposing false nothing happens, and no finalizer is declared
        /// here.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (m_statsVM != null)
                {
                    m_statsVM.Dispose();
                }
                if (m_isoTripletPlotModel != null)
                {
                    m_isoTripletPlotModel.Dispose();
                }
                if (m_isoPlotModel != null)
                {
                    m_isoPlotModel.Dispose();
                }
            }
        }

        #endregion

    }
}
