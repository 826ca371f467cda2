using OxyPlot.Wpf;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.Vdi2617.ViewModel;
using Meltazo.Calibration.UnitService.Interface;
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows;
using Meltazo.Calibration.Valrevia.Analysis.Vdi2617.Analysis;
using Meltazo.Calibration.Valrevia.Analysis.Vdi2617.Specifications;

namespace Meltazo.Calibration.Valrevia.Analysis.Vdi2617
{
    /// <summary>
    /// Defines the <see cref="AnalysisModule" />
    /// </summary>
    [Module(ModuleName = "VDI_2617_AnalysisModule")]
    public class AnalysisModule : ISortableAnalysisModule, IDisposable, IAnalysisPrintModule
    {

        #region Fields

        /// <summary>
        /// Defines the m_analyserObjects
        /// </summary>
        private readonly Dictionary<string, IAnalysisService> m_analyserObjects;

        /// <summary>
        /// Defines the m_container
        /// </summary>
        private readonly IUnityContainer m_container;

        /// <summary>
        /// Defines the m_eventAggregator
        /// </summary>
        private readonly IEventAggregator m_eventAggregator;

        /// <summary>
        /// Defines the m_id
        /// </summary>
        private readonly Guid m_id = new Guid("{0AFCB472-9783-43C7-AF1E-51D2005E99DD}");

        /// <summary>
        /// Defines the m_isSelected
        /// </summary>
        private bool m_isSelected;

        /// <summary>
        /// Defines the m_poistionRank
        /// </summary>
        private int m_poistionRank;

        /// <summary>
        /// Defines the m_specifications
        /// </summary>
        private List<IAnalysisSpecification> m_specifications;

        /// <summary>
        /// Defines the m_test
        /// </summary>
        private AnalysisTestDocument m_test;

        /// <summary>
        /// Defines the m_unitService
        /// </summary>
        private IUnitService m_unitService;

        /// <summary>
        /// Defines the m_vdi2617MainView
        /// </summary>
        private IViewContainer m_vdi2617MainView;

        /// <summary>
        /// Defines the m_vdiPlotModel
        /// </summary>
        private PlotViewModel m_vdiPlotModel;

        /// <summary>
        /// Defines the m_vdiPlotView
        /// </summary>
        private IView m_vdiPlotView;

        #endregion
        /// <summary>
        /// Report keys this module can print, each mapped to whether it is offered for the current
        /// test. GetPrintableReportNames replaces the whole dictionary, so the PrintableKeys getter
        /// returns whichever instance was built last.
        /// </summary>
        private Dictionary<string, bool> m_printableKeys;
        /// <summary>
        /// Defines the m_stringService
        /// </summary>
        private IStringService m_stringService;
        #region Constructors
        /// <summary>
        /// Initializes a new instance of the <see cref="AnalysisModule"/> class.
        /// </summary>
        /// <param name="container">The <see cref="IUnityContainer"/></param>
        public AnalysisModule(IUnityContainer container)
        {
            // The container is stored before anything else because Analyse later resolves the
            // region manager, the view container and the plot view from it.
            m_container = container;
           
            m_stringService = container.Resolve<IStringService>(); 
            // Specifications decide when this module applies to a test.
            // StraightnessOnlySpecification takes ShortName, which evaluates to "VDI 2617 1989"
            // here.
            m_specifications = new List<IAnalysisSpecification>
        {
               new BidirectionalOnlySpecification(m_stringService),
               new StraightnessOnlySpecification(ShortName),
               new SlopeRemovalSpecification(m_stringService),
               new PseudoTargetsAnalysisSpecification(),
               new Iso10360AnalysisSpecification(),
               new IncompleteTestAnalysisSpecification(),
               new InvalidLicenceSpec()
        };

            m_isSelected = true;

            m_eventAggregator = container.Resolve<IEventAggregator>();

            // The plot page starts out printable. GetPrintableReportNames resets this for each
            // test, depending on whether the test is bidirectional.
            m_printableKeys = new Dictionary<string, bool> { { "GraphPlotTitle", true } };

            // The services are keyed by module name. The linear service key adds a suffix to Name,
            // giving "VDI 2617 Linear Analysis Service", so the two keys can never collide.
            m_analyserObjects = new Dictionary<string, IAnalysisService>
        {
            { Name, new AnalysisService(m_stringService) },
            { $"{Name} Linear Analysis Service", new LinearAnalysisService(m_stringService) }
        };
            m_unitService = m_container.Resolve<IUnitService>();
        }

        #endregion

        #region Properties
        /// <summary>
        /// Gets the PrintableKeys
        /// </summary>
        public Dictionary<string, bool> PrintableKeys { get { return m_printableKeys; } }
        /// <summary>
        /// Gets the AnalysisServices
        /// </summary>
        public IDictionary<string, IAnalysisService> AnalysisServices { get { return m_analyserObjects; } }

        /// <summary>
        /// Gets the Description
        /// </summary>
        public string Description { get { return AssemblyInformationProvider.GetShortInformation(Assembly.GetExecutingAssembly()); } }

        /// <summary>
        /// Gets the IconPath
        /// </summary>
        public string IconPath { get { return "../Images/Raw.png"; } }

        /// <summary>
        /// Gets the Id
        /// </summary>
        public Guid Id { get { return m_id; } }

        /// <summary>
        /// Gets or sets a value indicating whether IsSelected
        /// </summary>
        public bool IsSelected { get { return m_isSelected; } set { m_isSelected = value; } }

        /// <summary>
        /// Gets the Name
        /// </summary>
        public string Name { get { return "VDI 2617"; } }

        /// <summary>
        /// Gets or sets the PositionRank
        /// </summary>
        public int PositionRank { get { return m_poistionRank; } set { m_poistionRank = value; } }

        /// <summary>
        /// Gets the ShortName
        /// </summary>
        public string ShortName { get { return $"{Name} {Year}"; } }

        /// <summary>
        /// Gets the Specifications
        /// </summary>
        public IList<IAnalysisSpecification> Specifications { get { return m_specifications; } }

        /// <summary>
        /// Gets the VdiPlotModel
        /// </summary>
        public PlotViewModel VdiPlotModel { get { return m_vdiPlotModel; } }

        /// <summary>
        /// Gets the Year
        /// </summary>
        public string Year { get { return "1989"; } }

        #endregion

        #region Methods
        /// <summary>
        /// The GetPrintableReportNames
        /// </summary>
        /// <param name="test">The <see cref="AnalysisTestDocument"/></param>
        /// <returns>The <see cref="Dictionary{string, bool}"/></returns>
        public Dictionary<string, bool> GetPrintableReportNames(AnalysisTestDocument test)
        {
            // The graph page is still listed for unidirectional tests but marked false. Print
            // ignores it for them anyway, because it only works on bidirectional tests.
            if (!test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                m_printableKeys = new Dictionary<string, bool> { { "GraphPlotTitle", false } };
            }
            else
            {
                m_printableKeys = new Dictionary<string, bool> { { "GraphPlotTitle", true } };
            }
            return m_printableKeys;
        }
        /// <summary>
        /// The Print
        /// </summary>
        /// <param name="test">The <see cref="AnalysisTestDocument"/></param>
        /// <param name="channelName">The <see cref="string"/></param>
        /// <param name="modulePrintPath">The <see cref="string"/></param>
        /// <param name="selectedPrintableReportNames">The <see cref="Dictionary{string, int}"/></param>
        public void Print(AnalysisTestDocument test, string channelName, string modulePrintPath, Dictionary<string, int> selectedPrintableReportNames)
        {
            // Only bidirectional tests produce output. For any other test, Print writes nothing,
            // even when pages were selected.
            if (test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                int dummy, tolDummy;
                var analyser = new AnalysisService(m_stringService);
                // Analyse runs before the target and measurement units are assigned. Only the plot
                // model built afterwards sees those units.
                analyser.Analyse(test, channelName);
                // The tolerance and unit-code out values are not used; only the returned unit is
                // kept.
                analyser.TargetUnit = SettingsManager.Instance.GetLocalTargetUnit(test.TestDoc, out tolDummy);
                analyser.MeasurementUnit = SettingsManager.Instance.GetMeasurementUnit(test.TestDoc.Channels[channelName], out dummy);
                analyser.UnitService = m_unitService;

                List<string> selectedPrintableReportNamesList = new List<string>(selectedPrintableReportNames.Keys);

                if (selectedPrintableReportNamesList.Contains("GraphPlotTitle"))
                {
                    // A model of its own, released once it has printed, so the module keeps the
                    // model Analyse showed for Unload to release.
                    var plotModel = new PlotViewModel(analyser.TestDocument.TestDoc, channelName, analyser, m_eventAggregator, m_stringService);
                    // Each selected page goes to a subfolder named after its integer value, as
                    // text. For example, a value of 3 writes the page to modulePrintPath\3.
                    // CreateDirectory is skipped if the folder already exists.
                    if (!System.IO.Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"]))))
                    {
                        System.IO.Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                    }
                    plotModel.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                    plotModel.Dispose();
                } 
            }

        }

        /// <summary>
        /// The Analyse
        /// </summary>
        /// <param name="test">The <see cref="AnalysisTestDocument"/></param>
        /// <param name="machine">The <see cref="IMachineInfo"/></param>
        /// <param name="channelName">The <see cref="string"/></param>
        /// <param name="unitChangeService">The <see cref="IUnitChangeService"/></param>
        /// <param name="analysisKey">The<see cref="string"/></param>
        public void Analyse(AnalysisTestDocument test, IMachineInfo machine, string channelName, IUnitChangeService unitChangeService, string analysisKey)
        {
            // This instance is replaced on both branches below, so it is never used itself.
            AnalysisTestDocument processedTest = new AnalysisTestDocument();

            m_test = test;
            // For straightness channels, slope removal runs on a clone so that the caller's test
            // document is not detrended. The analysis further down uses processedTest.
            if (ChannelLibrary.IsStraightnessChannel(channelName))
            {
                processedTest = m_test.Clone() as AnalysisTestDocument;
                processedTest.Detrend(channelName, DetrendMethod.EndPointFit, TrendAvgCalcType.RunByRun, SettingsManager.Instance.GetDefaultSlopeUnit());
            }
            else
            {
                processedTest = m_test;
            }

            int dummy, tolDummy;
            var analyser = new AnalysisService(m_stringService);
            analyser.Analyse(processedTest, channelName);
            analyser.TargetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test.TestDoc, out tolDummy);
            analyser.MeasurementUnit = SettingsManager.Instance.GetMeasurementUnit(m_test.TestDoc.Channels[channelName], out dummy);
            analyser.UnitService = m_unitService;

            m_vdiPlotModel = new PlotViewModel(analyser.TestDocument.TestDoc, channelName, analyser, m_eventAggregator, m_stringService);

            // Without a container, Analyse still computes the plot model but shows no view.
            if (m_container != null)
            {
                var regionManager = m_container.Resolve<IRegionManager>();
                var region = regionManager.Regions["TestExplorerDataRegion"];

                m_vdi2617MainView = m_container.Resolve<IViewContainer>("DynamicAnalysisContainer");

                // Any view left under the shared region key by an earlier analysis is removed
                // before this module's container is added under the same key. This keeps one
                // analysis view in the region at a time.
                var viewToRemove = region.GetView("Meltazo anlaysis");

                if (viewToRemove != null)
                {
                    region.Remove(viewToRemove);
                }
                m_vdiPlotView = m_container.Resolve<IView>("VDI2617_PlotView");
                region.Add(m_vdi2617MainView, "Meltazo anlaysis");
                region.Activate(m_vdi2617MainView);

                // The DataContext is set before the view is added to the container, so it binds to
                // the new plot model right away.
                m_vdiPlotView.DataContext = m_vdiPlotModel;
                m_vdi2617MainView.AddView(m_vdiPlotView, this.m_stringService.GetString("GraphPlotTitle"));
            }
        }

        /// <summary>
        /// The Dispose
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The Initialise
        /// </summary>
        public void Initialise()
        {
            // Only the cached test is cleared here. View models stay alive until Unload.
            m_test = null;
        }

        /// <summary>
        /// The Initialize
        /// </summary>
        public void Initialize()
        {
        }

        /// <summary>
        /// The Unload
        /// </summary>
        public void Unload()
        {
            // Unload can be called repeatedly: the model is nulled after disposal, so a second
            // call does nothing.
            if (m_vdiPlotModel != null)
            {
                m_vdiPlotModel.Dispose();
                m_vdiPlotModel = null;
            }
        }

        /// <summary>
        /// The Dispose
        /// </summary>
        /// <param name="disposing">The <see cref="bool"/></param>
        protected virtual void Dispose(bool disposing)
        {
            // Managed view models are released only on an explicit Dispose. The finalizer path has
            // nothing to free.
            if (disposing)
            {
                Unload();
            }
        }

        #endregion
    }
}
