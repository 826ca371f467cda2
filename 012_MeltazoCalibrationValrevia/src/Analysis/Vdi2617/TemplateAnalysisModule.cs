using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using OxyPlot.Wpf;
using Meltazo.Calibration.Valrevia.Analysis.Vdi2617.Analysis;
using Meltazo.Calibration.Valrevia.Analysis.Vdi2617.Specifications;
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
using Meltazo.Calibration.Valrevia.Vdi3341.ViewModel;
using Meltazo.Calibration.Vdi3341.Analysis;
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows;

namespace Meltazo.Calibration.Valrevia.Analysis.Vdi2617
{
    /// <summary>
    /// Defines the <see cref="TemplateAnalysisModule" />
    /// </summary>
    [Module(ModuleName = ("VDI_2617_TemplateAnalysisModule"))]
    public class TemplateAnalysisModule : ISortableAnalysisModule, IDisposable, IAnalysisPrintModule
    {
        #region Fields

        /// <summary>
        /// Defines the m_specifications
        /// </summary>
        private IList<IAnalysisSpecification> m_specifications;

        /// <summary>
        /// Defines the m_isSelected
        /// </summary>
        private bool m_isSelected;

        /// <summary>
        /// Defines the m_poistionRank
        /// </summary>
        private int m_poistionRank;

        /// <summary>
        /// Defines the m_analyserObjects
        /// </summary>
        private Dictionary<string, IAnalysisService> m_analyserObjects;

        /// <summary>
        /// Defines the m_container
        /// </summary>
        private IUnityContainer m_container;

        /// <summary>
        /// Defines the m_eventAggregator
        /// </summary>
        private IEventAggregator m_eventAggregator;

        /// <summary>
        /// Defines the m_channelName
        /// </summary>
        private string m_channelName;

        /// <summary>
        /// Defines the m_test
        /// </summary>
        private AnalysisTestDocument m_test;

        /// <summary>
        /// Defines the m_vdiLinearPlotModel
        /// </summary>
        private LinearPlotViewModel m_vdiLinearPlotModel;

        /// <summary>
        /// Defines the m_vdiStatisticViewModel
        /// </summary>
        private StatisticsViewModel m_vdiStatisticViewModel;

        /// <summary>
        /// Defines the m_templateAnalysisVM
        /// </summary>
        private TemplateAnalysisViewModel m_templateAnalysisVM;

        /// <summary>
        /// Defines the m_vdi2617TemplateMainView
        /// </summary>
        private IViewContainer m_vdi2617TemplateMainView;

        /// <summary>
        /// Defines the m_vdiLinearStatsView
        /// </summary>
        private IView m_vdiLinearStatsView;

        /// <summary>
        /// Defines the m_vdiLinearPlotView
        /// </summary>
        private IView m_vdiLinearPlotView;

        /// <summary>
        /// Defines the m_templateView
        /// </summary>
        private IView m_templateView;

        #endregion
        /// <summary>
        /// Defines the m_id
        /// </summary>
        private Guid m_id = new Guid("D6D98731-B388-4BEF-BBF6-CCD2B629E739");

        #region Constructors
        /// <summary>
        /// Template report keys map to whether each page is offered. The template page is always
        /// true. The graph and statistics pages depend on the test being bidirectional.
        /// </summary>
        private Dictionary<string, bool> m_printableKeys;
        /// <summary>
        /// Defines the m_stringService
        /// </summary>
        private IStringService m_stringService;
        /// <summary>
        /// Initializes a new instance of the <see cref="TemplateAnalysisModule"/> class.
        /// </summary>
        /// <param name="container">The <see cref="IUnityContainer"/></param>
        public TemplateAnalysisModule(IUnityContainer container)
        {
            this.m_isSelected = true;
            this.m_poistionRank = 0;
            m_stringService = container.Resolve<IStringService>();
            // Defaults assume a bidirectional test until GetPrintableReportNames is called for a
            // real one.
            m_printableKeys = new Dictionary<string, bool> { { "TemplateAnalysis", true }, { "GraphPlotTitle", true }, { "StatisticsTableTitle", true } };
            // LinearandAngularOnlySpecification limits this module to linear and angular tests.
            // The other specifications cover slope removal, pseudo targets, ISO 10360, licence and
            // incomplete tests.
            this.m_specifications = new List<IAnalysisSpecification>
            {
               new SlopeRemovalSpecification(m_stringService),
               new PseudoTargetsAnalysisSpecification(),
               new Iso10360AnalysisSpecification(),
                 new InvalidLicenceSpec(),new IncompleteTestAnalysisSpecification(),
              new LinearandAngularOnlySpecification(m_stringService)
            };

            this.m_container = container;
            this.m_eventAggregator = container.Resolve<IEventAggregator>();

            // Left empty on purpose. The linear services here are created per call in Print and in
            // VDI2617_LinearAngularAnalysis, not registered.
            m_analyserObjects = new Dictionary<string, IAnalysisService>();
        }

        #endregion

        #region Properties
        /// <summary>
        /// Gets the PrintableKeys
        /// </summary>
        public Dictionary<string, bool> PrintableKeys { get { return m_printableKeys; } }
        /// <summary>
        /// Gets the Id
        /// </summary>
        public Guid Id { get { return m_id; } }

        /// <summary>
        /// Gets the Name
        /// </summary>
        public string Name { get { return "VDI 2617 Template"; } }

        /// <summary>
        /// Gets the ShortName
        /// </summary>
        public string ShortName { get { return $"{Name} {Year}"; } }

        /// <summary>
        /// Gets the Year
        /// </summary>
        public string Year
        { get { return "1989"; } }

        /// <summary>
        /// Gets the Description
        /// </summary>
        public string Description { get { return AssemblyInformationProvider.GetShortInformation(Assembly.GetExecutingAssembly()); } }

        /// <summary>
        /// Gets the IconPath
        /// </summary>
        public string IconPath { get { return "../Images/Raw.png"; } }

        /// <summary>
        /// Gets or sets the PositionRank
        /// </summary>
        public int PositionRank { get { return m_poistionRank; } set { m_poistionRank = value; } }

        /// <summary>
        /// Gets or sets a value indicating whether IsSelected
        /// </summary>
        public bool IsSelected { get { return m_isSelected; } set { m_isSelected = value; } }

        /// <summary>
        /// Gets the AnalysisServices
        /// </summary>
        public IDictionary<string, IAnalysisService> AnalysisServices { get { return m_analyserObjects; } }

        /// <summary>
        /// Gets the Specifications
        /// </summary>
        public IList<IAnalysisSpecification> Specifications { get { return m_specifications; } }

        /// <summary>
        /// Gets the VdiLinearPlotModel
        /// </summary>
        public LinearPlotViewModel VdiLinearPlotModel { get { return m_vdiLinearPlotModel; } }

        /// <summary>
        /// Gets the VdiStatisticViewModel
        /// </summary>
        public StatisticsViewModel VdiStatisticViewModel { get { return m_vdiStatisticViewModel; } }

        /// <summary>
        /// Gets the TemplateAnalysisVM
        /// </summary>
        public TemplateAnalysisViewModel TemplateAnalysisVM { get { return m_templateAnalysisVM; } }

        #endregion

        #region Methods
        /// <summary>
        /// The GetPrintableReportNames
        /// </summary>
        /// <param name="test">The <see cref="AnalysisTestDocument"/></param>
        /// <returns>The <see cref="Dictionary{string, bool}"/></returns>
        public Dictionary<string, bool> GetPrintableReportNames(AnalysisTestDocument test)
        {
            // A fresh dictionary is built for each test, so keys from an earlier test never carry
            // over.
            m_printableKeys = new Dictionary<string, bool>();
            if (!test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                m_printableKeys.Add("TemplateAnalysis", true);
                m_printableKeys.Add("GraphPlotTitle", false);
                m_printableKeys.Add("StatisticsTableTitle", false);
            }
            else
            {
                m_printableKeys.Add("TemplateAnalysis", true);
                m_printableKeys.Add("GraphPlotTitle", true);
                m_printableKeys.Add("StatisticsTableTitle", true);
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
            // Selections are read from the keys. Each key's integer value is turned into text and
            // used as its output subfolder name.
            var selectedPrintableReportNamesList = new List<string>(selectedPrintableReportNames.Keys);
            if (test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                int dummy;

                // The target unit is set before Analyse here, unlike in AnalysisModule. The
                // tolerance out value is not used.
                var analyser = new LinearAnalysisService(m_stringService);

                analyser.TargetUnit = SettingsManager.Instance.GetLocalTargetUnit(test.TestDoc, out dummy);
                analyser.Analyse(test, channelName);
                if (selectedPrintableReportNamesList.Contains("GraphPlotTitle"))
                {
                    // The plot and statistics models are created only when their page is selected,
                    // and released once printed, so the module keeps the models from the
                    // on-screen analysis for Unload to release.
                    var linearPlotModel = new LinearPlotViewModel(test.TestDoc, channelName, analyser, m_eventAggregator, m_stringService);
                    if (!System.IO.Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"]))))
                    {
                        System.IO.Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                    }
                    linearPlotModel.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                    linearPlotModel.Dispose();
                }
                if (selectedPrintableReportNamesList.Contains("StatisticsTableTitle"))
                {
                    var statisticViewModel = new StatisticsViewModel(test.TestDoc, channelName, analyser, m_eventAggregator, m_stringService);
                    if (!System.IO.Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"]))))
                    {
                        System.IO.Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                    }
                    statisticViewModel.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                    statisticViewModel.Dispose();
                }
            }

            // The template page is printed for both unidirectional and bidirectional tests,
            // outside the bidirectional check.
            if (selectedPrintableReportNamesList.Contains("TemplateAnalysis"))
            {
                // A template view model of its own is built from the print test and released
                // once printed; the one shown by Analyse stays.
                var templateAnalysisVM = new TemplateAnalysisViewModel(test, channelName, m_eventAggregator, m_container, Name);
                if (!System.IO.Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TemplateAnalysis"]))))
                {
                    System.IO.Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TemplateAnalysis"])));
                }
                templateAnalysisVM.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["TemplateAnalysis"])));
                templateAnalysisVM.Dispose();
            }
        }
        /// <summary>
        /// The Initialise
        /// </summary>
        public void Initialise()
        {
            this.m_test = null;
        }

        /// <summary>
        /// The Unload
        /// </summary>
        public void Unload()
        {
            // Each model is disposed and then nulled, so repeated Unload calls are harmless.
            if (m_templateAnalysisVM != null)
            {
                m_templateAnalysisVM.Dispose();
                m_templateAnalysisVM = null;
            }
            if (m_vdiStatisticViewModel != null)
            {
                m_vdiStatisticViewModel.Dispose();
                m_vdiStatisticViewModel = null;
            }
            if (m_vdiLinearPlotModel != null)
            {
                m_vdiLinearPlotModel.Dispose();
                m_vdiLinearPlotModel = null;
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
        /// The Initialize
        /// </summary>
        public void Initialize()
        {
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
            this.m_channelName = channelName;

            this.m_test = test;

            if (this.m_container != null)
            {
                // The view models and views must exist before they are added below. This call
                // creates m_templateView, and for bidirectional tests the plot and statistics
                // views too.
                VDI2617_LinearAngularAnalysis();

                this.m_vdi2617TemplateMainView = m_container.Resolve<IViewContainer>("DynamicAnalysisContainer");

                var regionManager = m_container.Resolve<IRegionManager>();

                // This repeats the outer container check and is always true at this point.
                if (this.m_container != null)
                {
                    var region = regionManager.Regions["TestExplorerDataRegion"];
                    // Whatever analysis view was previously shown under the shared key is replaced
                    // by this module's container.
                    var viewToRemove = region.GetView("Meltazo anlaysis");
                    if (viewToRemove != null)
                    {
                        region.Remove(viewToRemove);
                    }
                    region.Add(this.m_vdi2617TemplateMainView, "Meltazo anlaysis");
                    region.Activate(this.m_vdi2617TemplateMainView);
                }


                // The template tab is always added. The plot and statistics views are null for
                // unidirectional tests, so they are added only when the test is bidirectional.
                this.m_vdi2617TemplateMainView.AddView(this.m_templateView, this.m_stringService.GetString("TemplateAnalysis"));
                if (this.m_test.TestDoc.Method.TargetInfo.IsBidirectional)
                {
                    this.m_vdi2617TemplateMainView.AddView(this.m_vdiLinearPlotView, this.m_stringService.GetString("GraphPlotTitle"));
                    this.m_vdi2617TemplateMainView.AddView(this.m_vdiLinearStatsView, this.m_stringService.GetString("StatisticsTableTitle"));
                }
            }
        }

        /// <summary>
        /// The Dispose
        /// </summary>
        /// <param name="disposing">The <see cref="bool"/></param>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                Unload();
            }
        }
        /// <summary>
        /// The VDI2617_LinearAngularAnalysis
        /// </summary>
        private void VDI2617_LinearAngularAnalysis()
        {
            var currentTest = new AnalysisTestDocument();
            // currentTest refers to the same document as m_test, not a copy. The new instance
            // created on the line above is discarded.
            currentTest = this.m_test;
            m_templateAnalysisVM = new TemplateAnalysisViewModel(currentTest, m_channelName, m_eventAggregator, m_container, Name); 
            m_templateView = m_container.Resolve<IView>("VDI2617_TemplateAnalysisPlotView");
            m_templateView.DataContext = m_templateAnalysisVM;
            // The linear analysis, plot and statistics are built only for bidirectional tests.
            // Otherwise the plot and statistics fields keep their previous values.
            if (this.m_test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                int dummy;
                var analyser = new LinearAnalysisService(m_stringService);
                analyser.TargetUnit = SettingsManager.Instance.GetLocalTargetUnit(currentTest.TestDoc, out dummy);
                analyser.Analyse(currentTest, m_channelName);
                this.m_vdiLinearPlotModel = new LinearPlotViewModel(currentTest.TestDoc, m_channelName, analyser, m_eventAggregator, m_stringService);
                // The plot and statistics views are resolved under VDI3441 registration names.
                m_vdiLinearPlotView = m_container.Resolve<IView>("VDI3441_PlotView");
                m_vdiLinearPlotView.DataContext = this.m_vdiLinearPlotModel;

                this.m_vdiStatisticViewModel = new StatisticsViewModel(currentTest.TestDoc, m_channelName, analyser, m_eventAggregator, m_stringService);
                m_vdiLinearStatsView = m_container.Resolve<IView>("VDI3441_StatisticsView");
                m_vdiLinearStatsView.DataContext = this.m_vdiStatisticViewModel;
            }
        }
        #endregion
    }
}
