namespace Meltazo.Calibration.Valrevia.Asme554
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using Microsoft.Practices.Prism.Modularity;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Microsoft.Practices.Prism.Regions;
    using Microsoft.Practices.Unity;
    using Meltazo.Calibration.Valrevia.Asme554.Analysis;
    using Meltazo.Calibration.Valrevia.Asme554.ViewModel;
    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Test;

    /// <summary>
    ///     The asme554 module.
    /// </summary>
    [Module(ModuleName = "ASME_5.54_AnalysisModule")]
    public class Asme554Module : ISortableAnalysisModule, IAnalysisPrintModule
    {
        /// <summary>
        ///     The m_id.
        /// </summary>
        private readonly Guid m_id = new Guid("{97538336-376D-48DC-9346-73C50108C7FF}");

        /// <summary>
        ///     The m_analyser objects.
        /// </summary>
        private readonly Dictionary<string, IAnalysisService> m_analyserObjects;

        /// <summary>
        ///     The m_container.
        /// </summary>
        private readonly IUnityContainer m_container;

        /// <summary>
        ///     The m_event aggregator.
        /// </summary>
        private readonly IEventAggregator m_eventAggregator;

        /// <summary>
        ///     Whether the module is printable or not
        /// </summary>
        private Dictionary<string, bool> m_printableKeys;

        /// <summary>
        ///     The m_asme plot model.
        /// </summary>
        private PlotViewModel m_asmePlotModel;

        /// <summary>
        ///     The m_asme statistic view model.
        /// </summary>
        private StatisticsViewModel m_asmeStatisticViewModel;

        /// <summary>
        ///     The m_asme stats view.
        /// </summary>
        private IView m_asmeStatsView;

        /// <summary>
        ///     The m_channel name.
        /// </summary>
        private string m_channelName;

        /// <summary>
        ///     The m_is selected.
        /// </summary>
        private bool m_isSelected;

        /// <summary>
        ///     The m_poistion rank.
        /// </summary>
        private int m_poistionRank;

        /// <summary>
        ///     The m_specs.
        /// </summary>
        private List<IAnalysisSpecification> m_specs;

        /// <summary>
        ///     The m_test.
        /// </summary>
        private AnalysisTestDocument m_test;

        /// <summary>
        ///     The m_view asme 554 new.
        /// </summary>
        private IView m_viewASME554New;

        /// <summary>
        ///     The string service
        /// </summary>
        private IStringService m_stringService;

        /// <summary>
        /// Initializes a new instance of the <see cref="Asme554Module" /> class.
        /// </summary>
        /// <param name="container">
        /// The container.
        /// </param>
        public Asme554Module(IUnityContainer container)
        {
            m_container = container;
            m_eventAggregator = container.Resolve<IEventAggregator>();
            m_isSelected = true;
            m_analyserObjects = new Dictionary<string, IAnalysisService>();
            m_stringService = container.Resolve<IStringService>();

            // Both report keys start out printable. These keys double as string-service keys for
            // the tab titles and as lookup keys in Print.
            m_printableKeys = new Dictionary<string, bool>{
                { "GraphPlotTitle", true }, 
                { "StatisticsTableTitle", true }
            };

            // The order of these specifications is the order callers see through Specifications.
            // The list is created once per module and returned by reference, not copied.
            m_specs = new List<IAnalysisSpecification>();
            m_specs.Add(new StraightnessNotAllowedSpecification());
            m_specs.Add(new PseudoTargetsAnalysisSpecification());
            m_specs.Add(new Iso10360AnalysisSpecification());
            m_specs.Add(new InvalidLicenceSpec());
            m_specs.Add(new IncompleteTestAnalysisSpecification());
        }

        /// <summary>
        /// Gets the PrintableKeys.
        /// </summary>
        public Dictionary<string, bool> PrintableKeys
        {
            get
            {
                return m_printableKeys;
            }
        }

        /// <summary>
        ///     Gets the analysis services.
        /// </summary>
        public IDictionary<string, IAnalysisService> AnalysisServices
        {
            get
            {
                return m_analyserObjects;
            }
        }

        /// <summary>
        ///     Gets the asme plot model.
        /// </summary>
        public PlotViewModel AsmePlotModel
        {
            get
            {
                return m_asmePlotModel;
            }
        }

        /// <summary>
        ///     Gets the asme statistic view model.
        /// </summary>
        public StatisticsViewModel AsmeStatisticViewModel
        {
            get
            {
                return m_asmeStatisticViewModel;
            }
        }

        /// <summary>
        ///     Gets the description.
        /// </summary>
        public string Description
        {
            get
            {
                return
                    AssemblyInformationProvider.GetShortInformation(
                        System.Reflection.Assembly.GetExecutingAssembly());
            }
        }

        /// <summary>
        ///     Gets the icon path.
        /// </summary>
        public string IconPath
        {
            get
            {
                return @"../Images/Raw.png";
            }
        }

        /// <summary>
        ///     Gets the id.
        /// </summary>
        public Guid Id
        {
            get
            {
                return m_id;
            }
        }

        /// <summary>
        ///     Gets or sets a value indicating whether is selected.
        /// </summary>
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

        /// <summary>
        ///     Gets the name.
        /// </summary>
        public string Name
        {
            get
            {
                return "ASME B5.54";
            }
        }

        /// <summary>
        ///     Gets or sets the position rank.
        /// </summary>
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

        /// <summary>
        ///     Gets the short name.
        /// </summary>
        public string ShortName
        {
            get
            {
                // Year supplies the suffix, so ShortName is "ASME B5.54 1992".
                return "ASME B5.54 " + Year;
            }
        }

        /// <summary>
        ///     Gets the specifications.
        /// </summary>
        public IList<IAnalysisSpecification> Specifications
        {
            get
            {
                return m_specs;
            }
        }

        /// <summary>
        ///     Gets the views container.
        /// </summary>
        public IViewContainer ViewsContainer { get; private set; }

        /// <summary>
        ///     Gets the year.
        /// </summary>
        public string Year
        {
            get
            {
                return "1992";
            }
        }

        /// <summary>
        /// Returns the printable reports with PrintableKeys
        /// </summary>
        /// <param name="test">
        /// The test.
        /// </param>
        /// <returns>
        /// The printable report keys.
        /// </returns>
        public Dictionary<string, bool> GetPrintableReportNames(AnalysisTestDocument test)
        {
            return m_printableKeys;
        }

        /// <summary>
        /// Prints the reports.
        /// </summary>
        /// <param name="test">
        /// The test.
        /// </param>
        /// <param name="channelName">
        /// The channel name.
        /// </param>
        /// <param name="modulePrintPath">
        /// The module print path.
        /// </param>
        /// <param name="selectedPrintableReportNames">
        /// The selected printable report names.
        /// </param>
        public void Print(
            AnalysisTestDocument test,
            string channelName,
            string modulePrintPath,
            Dictionary<string, int> selectedPrintableReportNames)
        {
            // Print runs its own fresh analysis rather than reusing the one from Analyse, so it
            // works even when no view has been built. Both reports below share this one result.
            Asme554PlotAnalysis plotAnalysis = new Asme554PlotAnalysis();
            int unitIndex;
            plotAnalysis.TargetUnit = SettingsManager.Instance.GetLocalTargetUnit(test.TestDoc, out unitIndex);
            plotAnalysis.Analyse(test, channelName);

            // Only the keys decide which reports are printed. Each value becomes the name of the
            // subfolder under modulePrintPath, so a value of 2 for "GraphPlotTitle" writes into
            // modulePrintPath\2.
            List<string> printReports = new List<string>(selectedPrintableReportNames.Keys);

            if (printReports.Contains("GraphPlotTitle"))
            {
                // This overwrites the plot model that Analyse built without disposing it. The new
                // model is the one that Unload disposes later.
                m_asmePlotModel = new PlotViewModel(test.TestDoc, channelName, plotAnalysis, m_eventAggregator, m_stringService);
                if (!Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"]))))
                {
                    Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                }

                m_asmePlotModel.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
            }

            if (printReports.Contains("StatisticsTableTitle"))
            {
                // This also replaces any statistics model from an earlier Analyse without
                // disposing it.
                m_asmeStatisticViewModel = new StatisticsViewModel(test.TestDoc, channelName, plotAnalysis, m_eventAggregator, m_stringService);
                if (!Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"]))))
                {
                    Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                }

                m_asmeStatisticViewModel.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
            }
        }

        /// <summary>
        /// The analyse.
        /// </summary>
        /// <param name="test">
        /// The test.
        /// </param>
        /// <param name="machine">
        /// The machine.
        /// </param>
        /// <param name="channelName">
        /// The channel name.
        /// </param>
        /// <param name="unitChangeService">
        /// The unit change service.
        /// </param>
        /// <param name="analysisKey">
        /// The analysis key.
        /// </param>
        public void Analyse(
            AnalysisTestDocument test, 
            IMachineInfo machine, 
            string channelName, 
            IUnitChangeService unitChangeService,
            string analysisKey)
        {
            m_test = test;
            m_channelName = channelName;

            // The container is resolved again on every call, so one module can hand out a new
            // views container each time. The earlier one is not disposed here.
            this.ViewsContainer = m_container.Resolve<IViewContainer>("ASME_554_Main_View");

            // The private Analyse must run before AddView, because it is what assigns
            // m_viewASME554New and m_asmeStatsView. Before the first run both fields are null.
            this.Analyse();

            // The tab titles come from the same string keys as PrintableKeys, so renaming a key
            // here breaks the match with the print dialog.
            this.ViewsContainer.AddView(m_viewASME554New, m_stringService.GetString("GraphPlotTitle"));
            this.ViewsContainer.AddView(m_asmeStatsView, m_stringService.GetString("StatisticsTableTitle"));
            // m_container is already dereferenced above this check, so a null container would have
            // thrown before reaching it.
            if (m_container != null)
            {
                IRegion region = m_container.Resolve<IRegionManager>().Regions["TestExplorerDataRegion"];
                // Any analysis view registered under this name, whether from this module or
                // another, is taken out of the region before this module's container is added.
                // This keeps the region from holding two views with the same name, which Prism's
                // Region.Add refuses.
                var viewToRemove = region.GetView("Meltazo anlaysis");
                if (viewToRemove != null)
                {
                    // The old view is deactivated before it is removed, so it leaves the active
                    // set before it leaves the region.
                    region.Deactivate(viewToRemove);
                    region.Remove(viewToRemove);
                    viewToRemove = null;
                }

                region.Add(this.ViewsContainer, "Meltazo anlaysis");
                // The new container is added to the region and then made the active view.
                region.Activate(this.ViewsContainer);
            }        
        }

        /// <summary>
        ///     The dispose.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        ///     The initialise.
        /// </summary>
        public void Initialise()
        {
            // Only the test reference is cleared. Views and models stay alive until Unload or
            // Dispose runs.
            m_test = null;
        }

        /// <summary>
        ///     The initialize.
        /// </summary>
        public void Initialize()
        {
        }

        /// <summary>
        ///     The unload.
        /// </summary>
        public void Unload()
        {
            // Each view is cast with "as", so a view that does not implement IDisposable would
            // throw a NullReferenceException. Every field is set to null after disposal, which
            // makes Unload safe to call again.
            if (this.ViewsContainer != null)
            {
                (this.ViewsContainer as IDisposable).Dispose();
                this.ViewsContainer = null;
            }

            if (m_asmeStatsView != null)
            {
                (m_asmeStatsView as IDisposable).Dispose();
                m_asmeStatsView = null;
            }

            if (m_viewASME554New != null)
            {
                (m_viewASME554New as IDisposable).Dispose();
                m_viewASME554New = null;
            }

            if (m_asmePlotModel != null)
            {
                m_asmePlotModel.Dispose();
                m_asmePlotModel = null;
            }

            if (m_asmeStatisticViewModel != null)
            {
                m_asmeStatisticViewModel.Dispose();
                m_asmeStatisticViewModel = null;
            }
        }

        /// <summary>
        /// The dispose.
        /// </summary>
        /// <param name="disposing">
        /// The disposing.
        /// </param>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                this.Unload();
            }
        }

        /// <summary>
        ///     The analyse.
        /// </summary>
        private void Analyse()
        {
            Asme554PlotAnalysis plotAnalysis = new Asme554PlotAnalysis();
            int unitIndex;
            // unitIndex is required by the out parameter, but its value is not used.
            plotAnalysis.TargetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test.TestDoc, out unitIndex);

            plotAnalysis.Analyse(m_test, m_channelName);

            // Both view models share one plotAnalysis instance, so the plot and the statistics
            // table always show the same result.
            m_asmePlotModel = new PlotViewModel(m_test.TestDoc, m_channelName, plotAnalysis, m_eventAggregator, m_stringService);
            m_asmeStatisticViewModel = new StatisticsViewModel(
                m_test.TestDoc, 
                m_channelName, 
                plotAnalysis, 
                m_eventAggregator,
                m_stringService);

            m_viewASME554New = m_container.Resolve<IView>("ASME_554_Analysis_View");
            // The views are resolved by name from the container and only receive their view models
            // here, through DataContext.
            m_viewASME554New.DataContext = m_asmePlotModel;

            m_asmeStatsView = m_container.Resolve<IView>("ASME_554_Statistics_View");
            m_asmeStatsView.DataContext = m_asmeStatisticViewModel;
        }
    }
}
