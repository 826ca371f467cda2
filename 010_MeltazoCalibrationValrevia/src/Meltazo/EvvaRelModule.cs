/*
 * Connects a Prism analysis module to the host. It exposes the module's identity, its
 * specifications and its printable report keys. On Analyse it runs a linear and angular analysis
 * and a statistics analysis for one channel, wraps each in a view model bound to a view resolved
 * from the Unity container, and puts both views in a view container that it adds to the
 * "TestExplorerDataRegion" region and activates. Print repeats the same two analyses for the
 * selected report keys and writes each into its own subfolder. Unload, which Dispose also reaches,
 * releases whatever views and models the last Analyse left in the fields.
 */
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.EvvaRel;
using Meltazo.Calibration.Valrevia.Meltazo.ViewModels;
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using Meltazo.Calibration.Valrevia.Model.Interface;

namespace Meltazo.Calibration.Valrevia.Meltazo
{
    [Module(ModuleName = "EvvaRelModule")]
    public class EvvaRelModule : ISortableAnalysisModule, IDisposable, IAnalysisPrintModule
    {
        #region Fields (15) 

        /// <summary>
        /// Exposed unchanged through AnalysisServices. It is filled once in the constructor and
        /// never touched by Analyse, Print or Unload.
        /// </summary>
        private readonly System.Collections.Generic.Dictionary<string, IAnalysisService> m_analyserObjects;
        private readonly IUnityContainer m_container;
        private readonly IEventAggregator m_eventAggregator;
        private string m_channelName;
        private bool m_isSelected;
        /// <summary>
        /// A fixed value, so every instance reports the same Id.
        /// </summary>
        private readonly Guid m_id = new Guid("{60DBBBD8-E4EB-4BFE-9410-4A047022CEF0}");

        private int m_positionRank;
        /// <summary>
        /// The keys here are the exact strings Print looks for in its selection, so renaming one
        /// here without renaming it there makes that report unprintable.
        /// </summary>
        private Dictionary<string, bool> m_printableKeys = null;

        /// <summary>
        /// These four fields are null until Analyse runs. Unload disposes them and sets them back
        /// to null.
        /// </summary>
        private EvvaRelPlotViewModel m_meltazoPlotModel;
        private IView m_meltazoPlotView;
        private MeltazoStatisticsViewModel m_meltazoStatsModel;
        private IView m_meltazoStatsView;

        private List<IAnalysisSpecification> m_specs;
        /// <summary>
        /// Stored by Analyse. It is the only place this field is written.
        /// </summary>
        private global::Meltazo.Calibration.Valrevia.Model.Test.AnalysisTestDocument m_test;

        /// <summary>
        /// Null until the first Analyse call. ViewsContainer returns whatever the latest Analyse
        /// resolved.
        /// </summary>
        private IViewContainer m_viewContainer;
        private IStringService m_stringService;

        #endregion Fields 

        #region Constructors (1) 

        /// <summary>
        /// Resolves the event aggregator and string service at construction, so both must already
        /// be registered in the container when the module is created.
        /// </summary>
        public EvvaRelModule(IUnityContainer container)
        {
            m_container = container;
            m_eventAggregator = container.Resolve<IEventAggregator>();
            m_stringService = container.Resolve<IStringService>();

            // New modules start selected. The host may change this through IsSelected.
            m_isSelected = true;

            m_analyserObjects = new System.Collections.Generic.Dictionary<string, IAnalysisService>();
            // Keyed by Name ("Meltazo Analysis"). Analyse and Print build their own analysis
            // objects, so this entry is not the one that feeds the views.
            m_analyserObjects.Add(Name, new MeltazoLinearAndAngularAnalysis(m_stringService));

            m_printableKeys = new Dictionary<string, bool>();
            m_printableKeys.Add("GraphPlotTitle", true);
            m_printableKeys.Add("StatisticsTableTitle", true);

            // Specifications returns this same list rather than a copy, so any change a caller
            // makes to it is seen by the module.
            m_specs = new List<IAnalysisSpecification>();
            m_specs.Add(new PseudoTargetsAnalysisSpecification());
            m_specs.Add(new Iso10360AnalysisSpecification());
            m_specs.Add(new IncompleteTestAnalysisSpecification());
            m_specs.Add(new StraightnessNotAllowedSpecification());
            m_specs.Add(new InvalidLicenceSpec());
        }

        #endregion Constructors 

        #region Properties (14) 

        public System.Collections.Generic.IDictionary<string, IAnalysisService> AnalysisServices
        {
            get { return m_analyserObjects; }
        }

        public string Description
        {
            get
            {
                // Read from the assembly that contains this class each time the property is
                // called.
                return AssemblyInformationProvider.GetShortInformation(Assembly.GetExecutingAssembly());
            }
        }

        public string IconPath
        {
            get { return @"../Images/EvvaRel.png"; }
        }

        public Guid Id
        {
            get { return m_id; }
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
            get { return @"Meltazo Analysis"; }
        }

        public int PositionRank
        {
            get
            {
                return m_positionRank;
            }

            set
            {
                m_positionRank = value;
            }
        }

        public Dictionary<string, bool> PrintableKeys
        {
            // Returns the live dictionary, the same instance GetPrintableReportNames hands out.
            get { return m_printableKeys; }
        }

        public EvvaRelPlotViewModel MeltazoPlotModel
        {
            // Null before Analyse and after Unload.
            get { return m_meltazoPlotModel; }
        }

        public MeltazoStatisticsViewModel MeltazoStatsModel
        {
            get { return m_meltazoStatsModel; }
        }

        public string ShortName
        {
            // Yields "Meltazo 2012". It follows Year, so changing Year renames the module's short
            // name too.
            get { return "Meltazo " + Year; }
        }
        public IList<IAnalysisSpecification> Specifications
        {
            get { return m_specs; }
        }

        public IViewContainer ViewsContainer
        {
            get { return m_viewContainer; }
        }

        public string Year
        {
            get { return "2012"; }
        }

        #endregion Properties 

        #region Methods (8) 

        // Public Methods (7) 

        public Dictionary<string, bool> GetPrintableReportNames(global::Meltazo.Calibration.Valrevia.Model.Test.AnalysisTestDocument test)
        {
            // The test argument is not consulted, so every test is offered the same two reports.
            return m_printableKeys;
        }

        public void Unload()
        {
            // Views are released before their models. Each field is nulled once disposed, so a
            // second Unload, or Dispose after Unload, skips the work already done.
            if (m_meltazoStatsView != null)
            {
                (m_meltazoStatsView as System.IDisposable).Dispose();
                m_meltazoStatsView = null;
            }

            if (m_meltazoPlotView != null)
            {
                (m_meltazoPlotView as System.IDisposable).Dispose();
                m_meltazoPlotView = null;
            }

            if (m_meltazoPlotModel != null)
            {
                m_meltazoPlotModel.Dispose();
                m_meltazoPlotModel = null;
            }

            if (m_meltazoStatsModel != null)
            {
                m_meltazoStatsModel.Dispose();
                m_meltazoStatsModel = null;
            }
        }
        public void Analyse(Model.Test.AnalysisTestDocument test, Model.Interface.IMachineInfo machine, string channelName, Infrastructure.Services.IUnitChangeService unitChangeService, string analysisKey)
        {
            // Resolved by name on each call, and then filled with the two views below.
            m_viewContainer = m_container.Resolve<IViewContainer>("MeltazoAnlaysisView");

            m_test = test;
            m_channelName = channelName;

            TestConditionsViewModel.CreateDefault(m_test, null);

            #region Analysis

            // Run before the plot view model is built, because that model receives the
            // already-analysed object.
            MeltazoLinearAndAngularAnalysis renAna = new MeltazoLinearAndAngularAnalysis(m_stringService);
            renAna.Analyse(m_test, channelName);

            //Plot data
            m_meltazoPlotModel = new EvvaRelPlotViewModel(m_test.TestDoc, channelName, renAna, m_eventAggregator, m_stringService);

            m_meltazoPlotView = m_container.Resolve<IView>("RenAnalysisView");
            m_meltazoPlotView.DataContext = m_meltazoPlotModel;

            // The tab title comes from the analysis object's ShortName.
            m_viewContainer.AddView(m_meltazoPlotView, renAna.ShortName);

            //Stats data
            MeltazoStatistics renStats = new MeltazoStatistics(m_stringService);
            // The statistics are computed separately from renAna, on the same test and channel.
            renStats.Analyse(m_test, channelName);

            m_meltazoStatsModel = new MeltazoStatisticsViewModel(m_test.TestDoc, renStats, channelName, m_eventAggregator, m_stringService);
            m_meltazoStatsView = m_container.Resolve<IView>("MeltazoStatisticsView");
            m_meltazoStatsView.DataContext = m_meltazoStatsModel;

            m_viewContainer.AddView(m_meltazoStatsView, renStats.ShortName);

            #region Add view to analysis region

            if (m_container != null)
            {
                IRegionManager regionManager = m_container.Resolve<IRegionManager>();

                // Indexing a region that the region manager does not hold fails here, so the host
                // must define "TestExplorerDataRegion" before Analyse is called.
                IRegion anlRegion = regionManager.Regions["TestExplorerDataRegion"];

                //first remove any previously added view in that region
                object view = anlRegion.GetView("Meltazo anlaysis");
                // Any view left under the same name by an earlier Analyse is removed first.
                // Prism's Region.Add rejects a name that is already in the region, so re-running
                // the analysis depends on this step.
                if (view != null)
                {
                    anlRegion.Remove(view);
                }

                anlRegion.Add(m_viewContainer, "Meltazo anlaysis");

                bool isRegionAlreadyActivated = false;

                // Scans the active views by reference. Activate is called only when the container
                // is not already among them.
                foreach (object item in anlRegion.ActiveViews)
                {
                    if (item == m_viewContainer)
                    {
                        isRegionAlreadyActivated = true;
                    }
                }

                if (!isRegionAlreadyActivated)
                {
                    anlRegion.Activate(m_viewContainer);
                }
            }

            #endregion Add view to analysis region

            #endregion Analysis
        }
        /// <summary>
        /// Dispose(true) leads to Unload. SuppressFinalize tells the runtime that no finalizer pass
        /// is needed for this object.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
        /// <summary>
        /// Both initialisation hooks are empty. All of the module's work happens in Analyse and
        /// Print.
        /// </summary>
        public void Initialise()
        {
        }
        public void Initialize()
        {
        }
        public void Print(global::Meltazo.Calibration.Valrevia.Model.Test.AnalysisTestDocument test, string channelName, string modulePrintPath,
                Dictionary<string, int> selectedPrintableReportNames)
        {
            // The keys choose which reports to print. Each value is turned into a folder name. For
            // example, {"GraphPlotTitle": 3} writes the plot into modulePrintPath\3.
            List<string> selectedPrintables = new List<string>(selectedPrintableReportNames.Keys);

            // Looking up selectedPrintableReportNames["GraphPlotTitle"] below cannot miss, because
            // it only runs once this check has passed.
            if (selectedPrintables.Contains("GraphPlotTitle"))
            {
                MeltazoLinearAndAngularAnalysis renAna = new MeltazoLinearAndAngularAnalysis(m_stringService);
                renAna.Analyse(test, channelName);

                //Plot data; a model of its own, released once printed, so the module keeps the one
                // Analyse showed for Unload to release.
                var plotModel = new EvvaRelPlotViewModel(test.TestDoc, channelName, renAna, m_eventAggregator, m_stringService);
                               
                // The folder is created when it is missing, so the view model's Print always gets
                // an existing directory.
                if (!System.IO.Directory.Exists(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"]))))
                {
                    System.IO.Directory.CreateDirectory(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                }

                plotModel.Print(System.IO.Path.Combine(modulePrintPath, Convert .ToString( selectedPrintableReportNames["GraphPlotTitle"])));
                // Released right after printing. The fields that Analyse filled and that the views
                // still show are left untouched.
                plotModel.Dispose();
            }

            // Checked independently of the graph, so a call can print either report, both, or
            // neither.
            if (selectedPrintables.Contains("StatisticsTableTitle"))
            {
                //Stats data
                MeltazoStatistics renStats = new MeltazoStatistics(m_stringService);
                renStats.Analyse(test, channelName);

                var statsModel = new MeltazoStatisticsViewModel(test.TestDoc, renStats, channelName, m_eventAggregator, m_stringService);
               
                // Same folder rule as the plot: the integer value becomes the subfolder name.
                if (!System.IO.Directory.Exists(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"]))))
                {
                    System.IO.Directory.CreateDirectory(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                }
                
                statsModel.Print(System.IO.Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                statsModel.Dispose();
            }
        }

        /// <summary>
        /// With disposing false, nothing is released. Only the true path reaches Unload.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                this.Unload();
            }
        }

        #endregion Methods 
    }
}
