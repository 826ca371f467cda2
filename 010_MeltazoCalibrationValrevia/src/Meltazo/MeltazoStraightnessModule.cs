using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;

using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.EvvaRel;
using Meltazo.Calibration.Valrevia.Meltazo.ViewModels;

namespace Meltazo.Calibration.Valrevia.Meltazo
{
    /// <summary>
    /// Straightness analysis module.
    /// </summary>
    [Module(ModuleName = "MeltazoStraightnessModule")]
    public class MeltazoStraightnessModule : ISortableAnalysisModule, IDisposable, IAnalysisPrintModule
    {
        // Object for analysations.
        private readonly Dictionary<string, IAnalysisService> m_analyserObjects;

        // Unity container - IoC container.
        private readonly IUnityContainer m_container;

        private readonly IEventAggregator m_eventAggregator;

        // End point plot view model for display
        private EvvaRelPlotViewModel m_endPointTripletPlotModel;

        // End point plot view for display.
        private IView m_endPointTripletPlotView;

        // GUID for identifying the module.
        private readonly Guid m_id = new Guid("{7BACBF2F-5E3D-4C44-9CCC-27FBC1D3A8DF}");

        // Least square plot view for display
        private IView m_isPlotView;
        private bool m_isSelected;

        // Least square plot for display
        private EvvaRelPlotViewModel m_isTripletPlotModel;

        // Position rank.
        private int m_positionRank;

        private Dictionary<string, bool> m_printableKeys;

        // Meltazo actual plot view model for display
        private EvvaRelPlotViewModel m_meltazoPlotModel;
        private IView m_meltazoPlotView;

        // Meltazo linear statistic view model for display
        private MeltazoStatisticsViewModel m_meltazoStatsModel;

        // Meltazo linear statistic view for display.
        private IView m_meltazoStatsView;

        // List of analyse specifications.
        private List<IAnalysisSpecification> m_specs;

        private IStringService m_stringService;

        // View container which can display many different views in one view.
        private IViewContainer m_viewContainer;

        public MeltazoStraightnessModule(IUnityContainer container)
        {
            m_container = container;

            // Resolved once here; every plot view model the module creates shares this aggregator.
            m_eventAggregator = m_container.Resolve<IEventAggregator>();

            // A new module starts selected, so it runs unless a caller deselects it.
            m_isSelected = true;
            // The two keys are the only report names Print acts on; each maps to true, and
            // GetPrintableReportNames returns this same instance for every test.
            m_printableKeys = new Dictionary<string, bool>();
            m_printableKeys.Add("GraphPlotTitle", true);
            m_printableKeys.Add("StatisticsTableTitle", true);
            m_stringService = container.Resolve<IStringService>();
            // Keyed by Name for the module's own service, so renaming Name also changes this
            // lookup key and the key StraightnessOnlySpecification receives.
            m_analyserObjects = new Dictionary<string, IAnalysisService>
            {
                { Name, new MeltazoStraightnessAnalysisService(m_stringService) },
                { "EndPointStraightnessAnalysisService", new EndPointStraightnessAnalysisService(m_stringService) },
                { "LeastSquaresStraightnessAnalysisService", new LeastSquaresStraightnessAnalysisService(m_stringService) },              
            };
            // The same list instance is returned by Specifications, so callers that change it
            // change the module's rules for every later test.
            m_specs = new List<IAnalysisSpecification>
            {
                // Pseudo targets.
                new PseudoTargetsAnalysisSpecification(),

                // Application standard.
                new Iso10360AnalysisSpecification(),

                // Incomplete test.
                new IncompleteTestAnalysisSpecification(),

                // Straightness Only.
                new StraightnessOnlySpecification(Name),

                // Straightness Invalid Licence.
                new InvalidLicenceSpec(),
            };
        }

        /// <summary>
        /// Gets the available keys for printable reports name.
        /// </summary>
        public Dictionary<string, bool> PrintableKeys
        {
            get
            {
                return m_printableKeys;
            }
        }

        // Gets a list of analysis services in the module.
        public IDictionary<string, IAnalysisService> AnalysisServices
        {
            get
            {
                return m_analyserObjects;
            }
        }

        #region IAnalysisModule Members

        // Gets a description of the analysis module.
        public string Description
        {
            get
            {
                // Read from the executing assembly, so every module compiled into this assembly
                // reports the same description.
                return AssemblyInformationProvider.GetShortInformation(Assembly.GetExecutingAssembly());
            }
        }

        // Gets the end point triple plot view model for the view to use for displaying.
        public EvvaRelPlotViewModel EpTripletPlotModel
        {
            get
            {
                return m_endPointTripletPlotModel;
            }
        }

        // Gets the path and filename of the analysis module icon.
        public string IconPath
        {
            get
            {
                return "../Images/EvvaRel.png";
            }
        }

        // Gets the unique identifier of the analysis module.
        public Guid Id
        {
            get
            {
                return m_id;
            }
        }

        // Gets or sets an indication as to whether the module is selected.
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

        // Gets the least square triple plot view model for the view to display.
        public EvvaRelPlotViewModel LsTripletPlotModel
        {
            get
            {
                return m_isTripletPlotModel;
            }
        }

        // Gets the name of the analysis module.
        public string Name
        {
            get
            {
                return "Meltazo Straightness Analysis";
            }
        }

        // Gets or sets the position rank of the analysis module in the list with respect to the other modules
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

        // Gets the meltazo plot view model for the view to use for display.
        public EvvaRelPlotViewModel MeltazoPlotModel
        {
            get
            {
                return m_meltazoPlotModel;
            }
        }

        // Gets the meltazo linear statistics view model for the view to use for display
        public MeltazoStatisticsViewModel MeltazoStatsModel
        {
            get
            {
                return m_meltazoStatsModel;
            }
        }

        // Gets the short name of the analysis module.
        public string ShortName
        {
            get
            {
                // Built from Year, so the short name is "Meltazo Straightness 2012".
                return "Meltazo Straightness " + Year;
            }
        }

        // Gets a list of analysis specifications which defines when the analysis module can export to iReport file.
        public IList<IAnalysisSpecification> Specifications
        {
            get
            {
                return m_specs;
            }
        }

        // Gets a view container which can display different views in one view.
        public IViewContainer ViewsContainer
        {
            get
            {
                return m_viewContainer;
            }
        }

        // Gets the year of implementation for ISO standard.
        public string Year
        {
            get
            {
                return "2012";
            }
        }

        #endregion

        /// <summary>
        /// Gets the available printable reports name with given test.
        /// </summary>
        /// <param name="test">Test document of the current test.</param>
        /// <returns>Dictionary of given keys.</returns>
        public Dictionary<string, bool> GetPrintableReportNames(AnalysisTestDocument test)
        {
            // The test is not consulted; every test gets both reports offered.
            return m_printableKeys;
        }

        /// <summary>
        /// Print out the Analysed data of module. 
        /// </summary>
        /// <param name="test">Test document of the current test.</param>
        /// <param name="channelName">Channel name for selected channel.</param>
        /// <param name="modulePrintPath">Print folder path of current module.</param>
        /// <param name="selectedPrintableReportNames">Selected printable report names.</param>
        public void Print(AnalysisTestDocument test, string channelName, string modulePrintPath, Dictionary<string, int> selectedPrintableReportNames)
        {
            // Only the keys decide which reports are printed; each int value names the subfolder
            // under modulePrintPath that receives that report.
            List<string> ListOfReportNames = new List<string>(selectedPrintableReportNames.Keys);
            if (ListOfReportNames.Contains("GraphPlotTitle"))
            {
                //Create Meltazo plot service
                var serv = new MeltazoStraightnessAnalysisService(m_stringService);
                // Print runs its own analysis instead of reusing the one from Analyse, so it also
                // works when Analyse has never been called for this test.
                serv.Analyse(test, channelName);

                //Create Meltazo plot model passing in analysis service; it is released once printed,
                // so the module keeps the one Analyse showed for Unload to release.
                var plotModel = new EvvaRelPlotViewModel(serv.TestDocument.TestDoc, channelName, serv, m_eventAggregator, m_stringService);

                // Create directory if does not exist for current module
                if (!Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"]))))
                {
                    // CreateDirectory succeeds when the folder already exists, so the Exists check
                    // only skips a redundant call.
                    Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                }
                
                // Print Meltazo plot model
                plotModel.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                plotModel.Dispose();
            }

            // Independent of the plot branch; either report can be printed alone, and with neither
            // key nothing is written.
            if (ListOfReportNames.Contains("StatisticsTableTitle"))
            {
                // Create Meltazo linear statistics service.
                var stat = new MeltazoStraightnessStatistics(m_stringService);
                stat.Analyse(test, channelName);

                // Create Meltazo linear statistics model passing in analysis statistics
                var statsModel = new MeltazoStatisticsViewModel(stat.TestDocument, stat, channelName, m_eventAggregator, m_stringService);

                // Create directory if does not exist for current module
                if (!Directory.Exists(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"]))))
                {
                    Directory.CreateDirectory(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                }

                // Print Meltazo statistics model
                statsModel.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                statsModel.Dispose();
            }
        }

        // <summary>
        // Analyses the test data for a given axis.
        // </summary>
        // <param name="test">Test data containing full document.</param>
        // <param name="machine">Machine information.</param>
        // <param name="channelName">Current channel name.</param>
        // <param name="unitChangeService">Object which converts to different unit.</param>
        // <param name="analysisKey">String resource dictionary key which to retreive corresponding analyser object.</param>
        public void Analyse(AnalysisTestDocument test, IMachineInfo machine, string channelName, IUnitChangeService unitChangeService, string analysisKey)
        {
            // Resolve the required view from the IoC container.
            m_viewContainer = m_container.Resolve<IViewContainer>("MeltazoAnlaysisView");

            // Create the linear test conditions.
            var testVm = TestConditionsViewModel.CreateDefault(test, null);

            // Resolve the Meltazo Straightnes analysis service
            var serv = new MeltazoStraightnessAnalysisService(m_stringService);
            // The analysis must run before the plot model is built, because the model reads
            // serv.TestDocument.
            serv.Analyse(test, channelName);

            // Create Meltazo plot.
            m_meltazoPlotModel = new EvvaRelPlotViewModel(serv.TestDocument.TestDoc, channelName, serv, m_eventAggregator, m_stringService);
            // Resolved by name on every Analyse; any earlier plot view held in the field is
            // replaced without being disposed.
            m_meltazoPlotView = m_container.Resolve<IView>("RenAnalysisView");
            m_meltazoPlotView.DataContext = m_meltazoPlotModel;
            // Order of AddView sets the tab order: raw plot, end-point fit, least-squares fit,
            // then statistics.
            m_viewContainer.AddView(m_meltazoPlotView, serv.ShortName);

            // Analyse Straightness and add to views.
            AnalyseStraightness(test, machine, channelName, unitChangeService, m_viewContainer, testVm);

            // Create Meltazo statistics.
            var stat = new MeltazoStraightnessStatistics(m_stringService);
            stat.Analyse(test, channelName);
            m_meltazoStatsModel = new MeltazoStatisticsViewModel(stat.TestDocument, stat, channelName, m_eventAggregator, m_stringService);
            m_meltazoStatsView = m_container.Resolve<IView>("MeltazoStatisticsView");
            m_meltazoStatsView.DataContext = m_meltazoStatsModel;
            m_viewContainer.AddView(m_meltazoStatsView, stat.ShortName);

            // The container was already used above, so a null here would have thrown earlier; this
            // check never skips the region work.
            if (m_container != null)
            {
                // The Regions indexer throws when no region with this name is registered.
                IRegion contentRegion = m_container.Resolve<IRegionManager>().Regions["TestExplorerDataRegion"];

                // Clear down any previous content.
                var oldView = contentRegion.GetView("Meltazo anlaysis");
                if (oldView != null)
                {
                    contentRegion.Remove(oldView);
                }

                // Adding under an existing name throws, which is why the earlier view is removed
                // first.
                contentRegion.Add(m_viewContainer, "Meltazo anlaysis");

                // Activation is skipped when the container is already active to avoid
                // re-activating the same view.
                bool activated = false;
                foreach (var innerView in contentRegion.ActiveViews)
                {
                    if (innerView == m_viewContainer)
                    {
                        activated = true;
                    }
                }

                if (!activated)
                {
                    contentRegion.Activate(m_viewContainer);
                }
            }
        }
        #region Member Methods (2)
     
        /// <summary>
        /// Analyse all Straightness data and add to the views.
        /// </summary>
        /// <param name="test">Full test document of the analysis test.</param>
        /// <param name="machine">Machine definition of the analysis test.</param>
        /// <param name="channelName">Current channel name of the analysis test.</param>
        /// <param name="unitChangeService">To convert units.</param>
        private void AnalyseStraightness(AnalysisTestDocument test, IMachineInfo machine, string channelName, IUnitChangeService unitChangeService, IViewContainer view, TestConditionsViewModel testConditions)
        {
            // Resolve the Straightness analysis service
            var isService = new EndPointStraightnessAnalysisService(m_stringService);

            // Holds the tab caption, not a channel; channelName is what selects the data.
            string channel = string.Empty;

            channel = m_stringService.GetString("TripleplotEndPointFit");

            //End Point Straightness
            isService.Analyse(test, channelName);

            // Create the plot.
            this.m_endPointTripletPlotModel = new EvvaRelPlotViewModel(isService.TestDocument.TestDoc, channelName, isService, m_eventAggregator, m_stringService);
            // Both fitted results are shown as triplet plots, the raw plot is not.
            this.m_endPointTripletPlotModel.DisplayTripletPlot = true;
            this.m_endPointTripletPlotView = m_container.Resolve<IView>("RenAnalysisView");
            this.m_endPointTripletPlotView.DataContext = this.m_endPointTripletPlotModel;
            // The caption comes from the string resource, so it follows the user's language.
            view.AddView(this.m_endPointTripletPlotView, channel);

            // Least square Straightness
            // Resolve the Straightness analysis service
            var lsService = new LeastSquaresStraightnessAnalysisService(m_stringService);
           
            channel = m_stringService.GetString("TripleplotLeastSquareFit");

            // Analyse least squares Straightness.
            lsService.Analyse(test, channelName);

            // Create the plot.
            this.m_isTripletPlotModel = new EvvaRelPlotViewModel(lsService.TestDocument.TestDoc, channelName, lsService, m_eventAggregator, m_stringService);
            this.m_isTripletPlotModel.DisplayTripletPlot = true;
            this.m_isPlotView = m_container.Resolve<IView>("RenAnalysisView");
            this.m_isPlotView.DataContext = this.m_isTripletPlotModel;
            view.AddView(this.m_isPlotView, channel);
        }

        /// <summary>
        /// Release all existing view models of plot graphs and statistics tables of analysed
        /// data currently in module.
        /// </summary>
        private void DisposeModels()
        {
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
            if (m_endPointTripletPlotModel != null)
            {
                m_endPointTripletPlotModel.Dispose();
                m_endPointTripletPlotModel = null;
            }
            if (m_isTripletPlotModel != null)
            {
                m_isTripletPlotModel.Dispose();
                m_isTripletPlotModel = null;
            }
        }

        #endregion Member Methods

        #region IDisposable Members

        /// <summary>
        /// Follows the standard dispose pattern; all release work happens in Unload.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion IDisposable Members

        #region IUnityModule Members

        /// <summary>
        /// Both spellings exist and do nothing; the module does its work only when Analyse or Print
        /// is called.
        /// </summary>
        public void Initialise()
        {
        }

        public void Initialize()
        {
        }

        /// <summary>
        /// Views are disposed only when they implement IDisposable; every view field is cleared
        /// either way, then the models are released.
        /// </summary>
        public void Unload()
        {
            if (m_meltazoStatsView != null)
            {
                var temp = m_meltazoStatsView as IDisposable;
                if (temp != null)
                {
                    temp.Dispose();
                }
                m_meltazoStatsView = null;
            }

            if (m_meltazoPlotView != null)
            {
                var temp = m_meltazoPlotView as IDisposable;
                if (temp != null)
                {
                    temp.Dispose();
                }
                m_meltazoPlotView = null;
            }

            if (m_endPointTripletPlotView != null)
            {
                var temp = m_endPointTripletPlotView as IDisposable;
                if (temp != null)
                {
                    temp.Dispose();
                }
                m_endPointTripletPlotView = null;
            }

            if (m_isPlotView != null)
            {
                var temp = m_isPlotView as IDisposable;
                if (temp != null)
                {
                    temp.Dispose();
                }
                m_isPlotView = null;
            }

            // Models are released after their views, which were bound to them through DataContext.
            DisposeModels();
        }

        #endregion IUnityModule Members

        // Protected Methods (1) 

        protected virtual void Dispose(bool disposing)
        {
            // With disposing false nothing is released, since views and models are managed
            // objects.
            if (disposing)
            {
                 Unload();
            }
        }
    }
}
