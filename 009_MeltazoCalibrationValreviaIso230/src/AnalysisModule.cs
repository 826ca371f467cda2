using System;
using System.Collections.Generic;
using System.Reflection;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.Iso230.Part2.V1988.Analysis;
using Meltazo.Calibration.Valrevia.Iso230.Part2.V1988.ViewModel;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.V1988
{
    /// <summary>
    /// Implements <see cref="IAnalysisModule"/> and provides the ISO1988 analysis
    /// calculation set.
    /// </summary>
    [Module(ModuleName = "AnalysisModule")]
    public class AnalysisModule : ISortableAnalysisModule, IAnalysisPrintModule
    {
        private readonly Guid m_guid = new Guid("{C1922632-1191-4C4F-8189-0B70181C0D3D}");
        private readonly Dictionary<string, IAnalysisService> m_analyserObjects;

        private readonly IUnityContainer m_container;
        private readonly IEventAggregator m_eventAggregator;

        private AnalysisService m_analysisService;

        private IViewContainer m_iso1988_mainView;
        private bool m_isSelected;

        private PlotViewModel m_iso1988TripletPlotModel;
        private PlotViewModel m_iso1988GraphPlotModel;

        private int m_positionRank;

        private List<IAnalysisSpecification> m_specs;

        private IView m_statsView;
        private StatisticsViewModel m_statsVM;
        private IView m_tripletPlotView;
        private IView m_iso1988GraphPlotView;

        private Dictionary<string, bool> m_printableKeys;

        private IStringService m_stringService;

        /// <summary>
        /// Initializes a new instance of the <see cref="AnalysisModule"/> class.
        /// </summary>
        /// <param name="container">The unity container instance used for dependency injection.</param>
        public AnalysisModule(IUnityContainer container)
        {
            m_isSelected = true;
            m_container = container;
            m_stringService = container.Resolve<IStringService>();

            m_eventAggregator = m_container.Resolve<IEventAggregator>();

            // This dictionary must be updated to show what printable reports need to be displayed in the print window
            m_printableKeys = new Dictionary<string, bool>();
            m_printableKeys.Add("GraphPlotTitle", true);
            m_printableKeys.Add("TripletPlotTitle", true);
            m_printableKeys.Add("StatisticsTableTitle", true);

            m_specs = new List<IAnalysisSpecification>();
            m_specs.Add(new StraightnessNotAllowedSpecification());
            m_specs.Add(new PseudoTargetsAnalysisSpecification());
            m_specs.Add(new Iso10360AnalysisSpecification());
            // These specifications are returned in this order through Specifications.
            m_specs.Add(new InvalidLicenceSpec());
            m_specs.Add(new IncompleteTestAnalysisSpecification());

            // The key "ISO 230-2 1988" is what callers use to find this service. The factor of 3
            // matches the one used by Analyse and Print.
            m_analyserObjects = new Dictionary<string, IAnalysisService>();
            AnalysisService k = new AnalysisService(m_stringService);
            k.StandardDeviationFactor = 3;
            m_analyserObjects.Add("ISO 230-2 1988", k);
        }

        public Dictionary<string, bool> PrintableKeys
        {
            get { return m_printableKeys; }
        }

        /// <summary>
        /// Gets the analyser service.
        /// </summary>
        public IDictionary<string, IAnalysisService> AnalysisServices
        {
            get { return m_analyserObjects; }
        }

        /// <summary>
        /// Gets a short (~80 chars) description of the analysis standard assocaited with this module.
        /// </summary>
        public string Description
        {
            get { return AssemblyInformationProvider.GetShortInformation(Assembly.GetExecutingAssembly()); }
        }

        /// <summary>
        /// Gets the path to an 32x32 image file representing the analysis provided by this module.
        /// </summary>
        public string IconPath
        {
            // The path is relative, so the host resolves it from its own location.
            get { return "../Images/Raw.png"; }
        }

        /// <summary>
        /// Gets the module unique id. Each module instance must have the unique ID of 
        /// {C1922632-1191-4C4F-8189-0B70181C0D3D}
        /// </summary>
        public Guid Id
        {
            get { return m_guid; }
        }

        /// <summary>
        /// Gets the graph plot view model.
        /// </summary>
        public Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels.PlotViewModel IsographPlotModel
        {
            get { return m_iso1988GraphPlotModel; }
        }

        /// <summary>
        /// Gets the isotriplet plot view model.
        /// </summary>
        public Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels.PlotViewModel IsoTripletPlotModel
        {
            get { return m_iso1988TripletPlotModel; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is selected.
        /// </summary>
        public bool IsSelected
        {
            get { return m_isSelected; }
            set { m_isSelected = value; }
        }

        /// <summary>
        /// Gets the name of the analysis standard reference.
        /// </summary>
        public string Name
        {
            get { return "ISO 230-2"; }
        }

        /// <summary>
        /// Gets or sets a rank that determines the current position this analysis module appears in a ordered list.
        /// </summary>
        public int PositionRank
        {
            get { return m_positionRank; }
            set { m_positionRank = value; }
        }

        /// <summary>
        /// Gets a short name that describes the analysis standard used. E.g. ISO230-2 1988.
        /// </summary>
        public string ShortName
        {
            // This gives "ISO 230-2 1988", the same text as the analysis service key.
            get { return Name + " " + Year; }
        }

        /// <summary>
        /// Gets the validation specifications for the analysis standards implemented within this module.
        /// </summary>
        public IList<IAnalysisSpecification> Specifications
        {
            get { return m_specs; }
        }

        /// <summary>
        /// Gets the statistics view model.
        /// </summary>
        public StatisticsViewModel StatsVM
        {
            get { return m_statsVM; }
        }

        /// <summary>
        /// Gets the year of revision of the analysis standard referenced.
        /// </summary>
        public string Year
        {
            get { return "1988"; }
        }

        /// <summary>
        /// Gets a list of printable reports
        /// </summary>
        public Dictionary<string, bool> GetPrintableReportNames(AnalysisTestDocument test)
        {
            // The same dictionary instance is returned for every test, so any change a caller
            // makes to it affects later calls.
            return m_printableKeys;
        }

        /// <summary>
        /// Print reports generated by the analysis module
        /// </summary>
        /// <param name="test">The test that was analysed</param>
        /// <param name="channelName">The name of the current linear axis</param>
        /// <param name="modulePrintPath">The module's top level print folder</param>
        /// <param name="selectedPrintableReportNames">A list of selected reports</param>
        public void Print(AnalysisTestDocument test, string channelName, string modulePrintPath, Dictionary<string, int> selectedPrintableReportNames)
        {
            // A fresh service is built and analysed for each print, so printing does not depend on
            // a prior call to Analyse. The factor of 3 must stay in step with the constructor,
            // Analyse and the factor passed to the view models.
            m_analysisService = new AnalysisService(m_stringService);
            m_analysisService.StandardDeviationFactor = 3;
            m_analysisService.Analyse(test, channelName);

            // Only the keys of the selection are tested here. Each value becomes the name of the
            // subfolder that receives that report, e.g. a value of 2 under "GraphPlotTitle" prints
            // into modulePrintPath\2.
            List<string> testPrintableReports = new List<string>(selectedPrintableReportNames.Keys);

            // Keys are matched against the same literals as m_printableKeys. A report key added
            // there needs a matching branch here or it is silently never printed.
            if (testPrintableReports.Contains("GraphPlotTitle"))
            {
                // The graph plot is built with false and the triplet plot with true, the same as
                // in Analyse, so printed output matches the on-screen views. Each report gets a
                // model of its own, released once it has printed, so the models Analyse showed
                // stay in the fields for Unload and Dispose to release.
                var graphPlotModel = PlotViewModel.Create1988GraphPlot(test.TestDoc, channelName, m_analysisService, m_eventAggregator, m_stringService, false, 3);

                // CreateDirectory would also succeed when the folder exists; the Exists check only
                // skips that call.
                if (!System.IO.Directory.Exists(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"]))))
                    System.IO.Directory.CreateDirectory(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));

                graphPlotModel.Print(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                graphPlotModel.Dispose();
            }
            if (testPrintableReports.Contains("TripletPlotTitle"))
            {
                var tripletPlotModel = PlotViewModel.Create1988Triplet(test.TestDoc, channelName, m_analysisService, m_eventAggregator, m_stringService, true, 3);

                if (!System.IO.Directory.Exists(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"]))))
                    System.IO.Directory.CreateDirectory(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"])));

                tripletPlotModel.Print(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TripletPlotTitle"])));
                tripletPlotModel.Dispose();
            }
            if (testPrintableReports.Contains("StatisticsTableTitle"))
            {
                var statsVM = new StatisticsViewModel(test.TestDoc, channelName, m_analysisService, m_eventAggregator, m_stringService, 3);

                if (!System.IO.Directory.Exists(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"]))))
                    System.IO.Directory.CreateDirectory(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));

                statsVM.Print(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                statsVM.Dispose();
            }
        }

        /// <summary>
        /// Analyses the specified test document and shows the resulting views.
        /// </summary>
        /// <param name="test">The test containing the data to analyse.</param>
        /// <param name="machine">The machine that the test was carried out on (or null if unknown).</param>
        /// <param name="channelName">The name of the linear axis to analyse.</param>
        /// <param name="unitChangeService">A service for changing the unit of measure displayed to the user.</param>
        public void Analyse(AnalysisTestDocument test, IMachineInfo machine, string channelName, IUnitChangeService unitChangeService, string analysisKey)
        {
            // Only test is checked. machine, unitChangeService and analysisKey are not used in
            // this method.
            if (test == null)
            {
                throw new ArgumentNullException("test");
            }
            // Analysis runs before any view model is created because each one reads results from
            // this service instance.
            m_analysisService = new AnalysisService(m_stringService);
            m_analysisService.StandardDeviationFactor = 3;
            m_analysisService.Analyse(test, channelName);

            m_iso1988TripletPlotModel = PlotViewModel.Create1988Triplet(
                test.TestDoc,
                channelName,
                m_analysisService,
                m_eventAggregator, m_stringService, true, 3);

            m_iso1988GraphPlotModel = PlotViewModel.Create1988GraphPlot(
                test.TestDoc,
                channelName,
                m_analysisService,
                m_eventAggregator, m_stringService, false, 3);

            m_statsVM = new StatisticsViewModel(
                test.TestDoc,
                channelName,
                m_analysisService,
                m_eventAggregator, m_stringService, 3);

            // Without a container, analysis and view models are still produced but nothing is
            // shown.
            if (m_container != null)
            {
                /* Gain the region manager service and select the associated region. The associated region */
                /* will establish which UI views are shown in which UI region.                              */
                IRegionManager reg = m_container.Resolve<IRegionManager>();
                // The region is looked up by name, so it must already be registered under
                // "TestExplorerDataRegion" or the indexer fails before any view is added.
                var dataRegion = reg.Regions["TestExplorerDataRegion"];

                // If the analysis tab has already been added duplicate analysis module tab
                object analysisModuleView = dataRegion.GetView("Meltazo anlaysis");
                // Any view already added under "Meltazo anlaysis" is removed first so that
                // repeated analyses replace the tab instead of stacking duplicates or failing on a
                // duplicate region name.
                if (analysisModuleView != null)
                {
                    dataRegion.Remove(analysisModuleView);
                }

                m_iso1988_mainView = m_container.Resolve<IViewContainer>("DynamicAnalysisContainer");

                // Both plot views resolve the same registration name. They are only distinct
                // objects if that registration returns a new instance per call; otherwise the
                // second DataContext assignment overwrites the first.
                m_tripletPlotView = m_container.Resolve<IView>("ISO230_2_PlotView");
                m_iso1988GraphPlotView = m_container.Resolve<IView>("ISO230_2_PlotView");
                m_statsView = m_container.Resolve<IView>("ISO230_2_Statistics");

                // The triplet plot is only shown for bidirectional targets, and it is added before
                // the graph plot so that it appears first. Unidirectional tests get only the graph
                // plot.
                if (test.TestDoc.Method.TargetInfo.IsBidirectional == true)
                {
                    m_tripletPlotView.DataContext = m_iso1988TripletPlotModel;
                    m_iso1988_mainView.AddView(m_tripletPlotView, m_stringService.GetString("TripletPlotTitle"));
                    m_iso1988GraphPlotView.DataContext = m_iso1988GraphPlotModel;
                    m_iso1988_mainView.AddView(m_iso1988GraphPlotView, m_stringService.GetString("GraphPlotTitle"));
                }
                else
                {
                    m_iso1988GraphPlotView.DataContext = m_iso1988GraphPlotModel;
                    m_iso1988_mainView.AddView(m_iso1988GraphPlotView, m_stringService.GetString("GraphPlotTitle"));
                }

                m_statsView.DataContext = m_statsVM;
                m_iso1988_mainView.AddView(m_statsView, m_stringService.GetString("StatisticsTableTitle"));

                // The name here must match the one looked up above, spelling included, or the
                // previous tab will not be found and removed on the next analysis.
                dataRegion.Add(m_iso1988_mainView, "Meltazo anlaysis");
                dataRegion.Activate(m_iso1988_mainView);
            }
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources. Default implementation
        /// suppresses the finalize call. Inheriting classes should override the Dispose(bool)
        /// method if an finalize is required to be called when the object is disposed.
        /// </summary>
        public void Dispose()
        {
            // The shown class has no finalizer, so the suppression only matters for a derived
            // class that adds one.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Notifies the module that it should load any resources/initialize itself.
        /// </summary>
        public void Initialise()
        {
        }

        /// <summary>
        /// Notifies the module that it should load any resources/initialize itself.
        /// </summary>
        public void Initialize()
        {
        }

        /// <summary>
        /// Notifies the module that it should unload any loaded resources/uninitialize itself.
        /// </summary>
        public void Unload()
        {
            // Remove all pending calculation operation callbacks used by the plot model
            if (m_iso1988TripletPlotModel != null)
            {
                m_iso1988TripletPlotModel.Dispose();
                m_iso1988TripletPlotModel = null;
            }

            if (m_statsVM != null)
            {
                m_statsVM.Dispose();
                m_statsVM = null;
            }
        }

        /// <summary>
        /// Releases the unmanaged resources and optionally releases the managed resources (inherited class should override this 
        /// function if finalize process needs to be called).
        /// </summary>
        /// <param name="disposing">
        /// Whether to dispose managed resources or not.
        /// </param>
        protected virtual void Dispose(bool disposing)
        {
            // Models already disposed and cleared by Unload are null here and are skipped. Models
            // replaced by a later Analyse are not disposed by this method.
            if (disposing)
            {
                if (m_statsVM != null)
                    m_statsVM.Dispose();
                if (m_iso1988TripletPlotModel != null)
                    m_iso1988TripletPlotModel.Dispose();
                if (m_iso1988GraphPlotModel != null)
                    m_iso1988GraphPlotModel.Dispose();
            }
        }
    }
}
