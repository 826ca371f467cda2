namespace Meltazo.Calibration.Analysis.Iso10360 {
    using System;
    using System.Collections.Generic;
    using System.Reflection;
    using Microsoft.Practices.Prism.Modularity;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Microsoft.Practices.Prism.Regions;
    using Microsoft.Practices.Unity;
    using Meltazo.Calibration.Valrevia.Infrastructure;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Test;

    /// <summary>
    /// The module shall be used in tandem with a seperate output client to make the ISO10360-1-2000 report.
    /// </summary>
    [Module(ModuleName = "Iso10360_AnalysisModule")]
    public class Iso10360_AnalysisModule : IAnalysisModule, IModule, IDisposable, IAnalysisPrintModule
    {
        #region Fields

        /// <summary>
        /// Stores a collection of Analysis service objects keyed by output format type.
        /// </summary>
        private readonly Dictionary<string, IAnalysisService> m_analyserObjects;

        /// <summary>
        /// The container
        /// </summary>
        private readonly IUnityContainer m_container;

        /// <summary>
        /// The event aggregator
        /// </summary>
        private readonly IEventAggregator m_eventAggregator;

        ///<summary>
        /// The module id.
        ///</summary>
        private readonly Guid m_id = new Guid("{8B7F2D06-BF62-4992-A8F2-97BE29FCBC22}");

        ///<summary>
        /// Storing channel information used for analysis 
        ///</summary>
        private string m_channelName;

        ///<summary>
        /// tells whether the module is chosen for analysis
        ///</summary>
        private bool m_isSelected;

        ///<summary>
        /// The m_iso10360 plot model
        ///</summary>
        private Iso10360_GraphViewModel m_iso10360PlotModel;

        ///<summary>
        /// The m_iso10360 plot view
        ///</summary>
        private IView m_iso10360PlotView;

        ///<summary>
        /// The m_iso10360 statistic view model
        ///</summary>
        private Iso10360_Statistics_ViewModel m_iso10360StatisticViewModel;

        ///<summary>
        /// The m_iso10360 stats view
        ///</summary>
        private IView m_iso10360StatsView;

        ///<summary>
        /// The position rank of the module
        ///</summary>
        private int m_poistionRank;

        ///<summary>
        /// Specifications for the analysis module 
        ///</summary>
        private IList<IAnalysisSpecification> m_specs;

        ///<summary>
        /// Analysing test document 
        ///</summary>
        private AnalysisTestDocument m_test;
        /// <summary>
        /// Maps each printable report key to whether it can be printed; GetPrintableReportNames
        /// returns this same dictionary whatever test is passed.
        /// </summary>
        private Dictionary<string, bool> m_printableKeys;
        private IStringService m_stringService;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="Iso10360_AnalysisModule"/> class.
        ///</summary>
        ///<param name="container">
        /// The container is of type IUnity container.
        ///</param>
        public Iso10360_AnalysisModule(IUnityContainer container)
        {
            m_container = container;
            m_eventAggregator = container.Resolve<IEventAggregator>();
            m_stringService = container.Resolve<IStringService>();
            m_isSelected = true;

            // Specify a dictioanary which contains keys for output render format types and the corresponding 'Render formatiing engine classes'
            m_analyserObjects = new Dictionary<string, IAnalysisService>();

            // For the current test implementation.
            m_analyserObjects.Add(Name, new ISO_10360_Analysis(m_stringService));

            m_printableKeys = new Dictionary<string, bool>();
            // These keys are the names Print checks for in the selection, and they are also the
            // string keys used for the view tab titles.
            m_printableKeys.Add("GraphPlotTitle", true);
            m_printableKeys.Add("StatisticsTableTitle", true);

            // Add specifications to the list.
            m_specs = new List<IAnalysisSpecification>();
            // All three specifications go in one list that the host uses to decide whether this
            // analysis is valid for an input.
            m_specs.Add(new Iso10360Specs());
            m_specs.Add(new InvalidLicenceSpec());
            m_specs.Add(new IncompleteTestAnalysisSpecification());
        }

        #endregion

        #region Public Properties

        public Dictionary<string, bool> PrintableKeys
        {
            get { return m_printableKeys; }
        }

        /// <summary>
        /// Gets the analysis service objects.
        ///</summary>
        ///<value> A collection of analysis service objects which implements the<see cref="IAnalysisService"/> interface.
        ///</value>
        public IDictionary<string, IAnalysisService> AnalysisServices
        {
            get { return m_analyserObjects; }
        }

        /// <summary>
        /// Gets the ShortDescription that describes the analysis module.
        ///</summary>
        ///<value> A string that represents the description.
        ///</value>
        public string Description
        {
            get { return AssemblyInformationProvider.GetShortInformation(Assembly.GetExecutingAssembly()); }
        }

        /// <summary>
        /// Gets the icon name.
        ///</summary>
        ///<value> A string that represents the icon path of the module.
        ///</value>
        public string IconPath
        {
            get { return "../Images/Raw.png"; }
        }

        /// <summary>
        /// Gets the id of the analysis module.
        /// </summary>
        public Guid Id
        {
            get { return m_id; }
        }

        /// <summary>
        /// Gets the <see cref="Iso10360_GraphViewModel"/> object which can be used to populate the graph view.
        /// </summary>
        public Iso10360_GraphViewModel ISO10360PlotModel
        {
            get { return m_iso10360PlotModel; }
        }

        /// <summary>
        /// Gets the <see cref="Iso10360_Statistics_ViewModel"/> object which can be used to populate the statistics view.
        /// </summary>
        public Iso10360_Statistics_ViewModel Iso10360StatisticViewModel
        {
            get { return m_iso10360StatisticViewModel; }
        }

        /// <summary>
        /// Gets or sets whether the module is chosen for analysis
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
        /// Gets the name that uniquely identifies the module.
        ///</summary>
        ///<value> Texts that represents the module being analysed.
        ///</value>
        public string Name
        {
            get { return "ISO 10360-1"; }
        }

        /// <summary>
        /// The number shown in the panel is based on the order of invocation of the analysis module.
        ///</summary>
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
        /// Gets the shortName of the analysis module.
        ///</summary>
        ///<value> A string that represents the shortName for the module.
        ///</value>
        public string ShortName
        {
            get { return "ISO 10360-1 " + this.Year; }
        }

        /// <summary>
        /// Gets the specifications that determine the validity of the analysis on an input.
        ///</summary>
        ///<value> A collection of specification which has a mehtod to to determine validity of the analysis on an input.
        ///</value>
        public IList<IAnalysisSpecification> Specifications
        {
            get { return m_specs; }
        }

        /// <summary>
        /// Gets the module's view container
        ///</summary>
        public IViewContainer ViewsContainer { get; private set; }

        /// <summary>
        /// Gets the year.
        ///</summary>
        ///<value> Year of the version of ISO 10360-1. 
        ///</value>
        public string Year
        {
            get { return "2000"; }
        }

        #endregion

        #region Public Methods and Operators

        public Dictionary<string, bool> GetPrintableReportNames(AnalysisTestDocument test)
        {
            return m_printableKeys;
        }

        /// <summary>
        /// Runs the analysis again before any output, so the printed graph and table reflect this
        /// test and channel. The values in selectedPrintableReportNames become subfolder names
        /// under modulePrintPath.
        /// </summary>
        public void Print(AnalysisTestDocument test, string channelName, string modulePrintPath, Dictionary<string, int> selectedPrintableReportNames)
        {
            // Start the data processing untill the graph view objects.
            ISO_10360_Analysis isoAnalyserService = m_analyserObjects[Name] as ISO_10360_Analysis;
            isoAnalyserService.Analyse(test, channelName);
            
            // Only the keys of the selection are checked; each key's integer value is used as the
            // name of that report's folder.
            List<string> testSelected = new List<string>(selectedPrintableReportNames.Keys);

            if (testSelected.Contains("GraphPlotTitle"))
            {
                // Create the view model objects; each is released once printed, so the module keeps
                // the ones Analyse showed for Unload to release.
                var plotModel = new Iso10360_GraphViewModel(test, channelName, m_eventAggregator, m_container, "ISO10360-1-2000", isoAnalyserService);

                // The folder is created only if it is missing, so printing twice into the same
                // folder does not fail here.
                if (!System.IO.Directory.Exists(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"]))))
                {
                    System.IO.Directory.CreateDirectory(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                }

                plotModel.Print(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                plotModel.Dispose();
            }

            if (testSelected.Contains("StatisticsTableTitle"))
            {
                var statisticViewModel = new Iso10360_Statistics_ViewModel(test.TestDoc, channelName, isoAnalyserService, m_eventAggregator, m_stringService);

                if (!System.IO.Directory.Exists(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"]))))
                {
                    System.IO.Directory.CreateDirectory(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                }

                statisticViewModel.Print(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                statisticViewModel.Dispose();
            }
        }

         /// <summary>
        /// Invokes the analysis method for the all the analysis objects in the module.
        ///</summary>
        ///<param name="test">
        ///<see cref="ITestDocument"/>
        ///</param>
        ///<param name="machine">
        ///<see cref="IMachineInfo"/>
        ///</param>
        ///<param name="channelName">
        ///The channel.
        ///</param>
        ///<param name="analysisKey">
        ///The corresponding analsis key.
        ///</param>
        public void Analyse(AnalysisTestDocument test, IMachineInfo machine, string channelName, IUnitChangeService unitChangeService, string analysisKey)
        {
            // The channel and test are kept, so the module holds the state of the last analysis.
            m_channelName = channelName;
            m_test = test;
            ISO_10360_Analysis isoAnalyserService = m_analyserObjects[Name] as ISO_10360_Analysis;
            // The analysis must run before the view models are built, because both of them read
            // their results from this service.
            isoAnalyserService.Analyse(test, m_channelName);

            // Create the view model objects.
            m_iso10360PlotModel = new Iso10360_GraphViewModel(test, m_channelName, m_eventAggregator, m_container, "ISO10360-1-2000", isoAnalyserService);
            m_iso10360StatisticViewModel = new Iso10360_Statistics_ViewModel(test.TestDoc, m_channelName, isoAnalyserService, m_eventAggregator, m_stringService);

            // Without a container the view models are still built, but no views are resolved or
            // shown.
            if (m_container != null)
            {
                // Create/resolve the views
                var analysisTabRegion = m_container.Resolve<IRegionManager>().Regions["TestExplorerDataRegion"];

                ViewsContainer = m_container.Resolve<IViewContainer>("DynamicAnalysisContainer");
                this.m_iso10360PlotView = m_container.Resolve<IView>("ISO10360_GraphView");
                this.m_iso10360StatsView = m_container.Resolve<IView>("ISO10360_StatisticsView");
                
                // Any view already registered under this name is removed first, so each run shows
                // one container and not another copy of it.
                var existingView = analysisTabRegion.GetView("Meltazo anlaysis");

                if (existingView != null)
                {
                    analysisTabRegion.Remove(existingView);
                }

                analysisTabRegion.Add(ViewsContainer, "Meltazo anlaysis");

                // The container is activated before the views are added, so the tab for it is
                // already selected when the graph and statistics views appear.
                analysisTabRegion.Activate(ViewsContainer);
                
                // Asign dataContext.
                this.m_iso10360PlotView.DataContext = this.m_iso10360PlotModel;
                this.m_iso10360StatsView.DataContext = this.m_iso10360StatisticViewModel;

                // Tab titles come from the string service using the same keys as PrintableKeys.
                this.ViewsContainer.AddView(this.m_iso10360PlotView, this.m_stringService.GetString("GraphPlotTitle"));
                this.ViewsContainer.AddView(this.m_iso10360StatsView, this.m_stringService.GetString("StatisticsTableTitle"));
            }
        }

        /// <summary>
        /// Dispose the resources
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Only clears the stored test; unlike Unload, it leaves the view models in place.
        /// </summary>
        public void Initialise()
        {
            m_test = null;
        }

        /// <summary>
        /// The initialize.
        ///</summary>
        public void Initialize()
        {
            /** Dummy method to implement interface **/
        }

        /// <summary>
        /// Unloading the current module , basically diposing this module's view and model
        /// </summary>
        public void Unload()
        {
            // Each view model is disposed and set to null, so calling Unload or Dispose more than
            // once does nothing further.
            if (this.m_iso10360PlotModel != null)
            {
                this.m_iso10360PlotModel.Dispose();
                this.m_iso10360PlotModel = null;
            }

            if (this.m_iso10360StatisticViewModel != null)
            {
                this.m_iso10360StatisticViewModel.Dispose();
                this.m_iso10360StatisticViewModel = null;
            }
        }

        /// <summary>
        /// Dispose the resources
        /// </summary>
        /// <param name="disposing">
        /// The flag specifying disposing
        /// </param>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                this.Unload();
            }
        }
        #endregion
    }
}
