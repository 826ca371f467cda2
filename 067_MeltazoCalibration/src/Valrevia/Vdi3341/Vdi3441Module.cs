using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.Vdi3341.Specifications;
using Meltazo.Calibration.Valrevia.Vdi3341.ViewModel;
using Meltazo.Calibration.Vdi3341.Analysis;

namespace Meltazo.Calibration.Valrevia.Vdi3341
{
	/// <summary>
	/// Plugin module for the VDI 3441 analysis.
	/// </summary>
	[Module(ModuleName = "VDI_3341__AnalysisModule")]
	public class Vdi3441Module : ISortableAnalysisModule, IAnalysisModule, IModule, IDisposable, IAnalysisPrintModule
	{
		private readonly Dictionary<string, IAnalysisService> m_analyserObjects;
		private readonly IUnityContainer m_container;
		private readonly IEventAggregator m_eventAggregator;
		/// <summary>
		/// Fixed identifier for this plugin; changing it makes the plugin look like a different
		/// method.
		/// </summary>
		private readonly Guid m_id = new Guid("{DADD15E2-5275-41E7-A2D6-626AB7D98902}");

		private string m_channelName;
		private bool m_isSelected;
		private IViewContainer m_mainVdiPlotView;
		private int m_poistionRank;
		private IList<IAnalysisSpecification> m_specs;
		private GraphicalViewModel m_vdiPlotModel;
		private IView m_vdiPlotView;
		private StatisticsViewModel m_vdiStatisticViewModel;
		private IView m_vdiStatsView;
		private Dictionary<string, bool> m_printableKeys;
		private IStringService m_stringService;

		/// <summary>
		/// Initializes a new instance of the <see cref="Vdi3441Module" /> class.
		/// </summary>
		/// <param name="container">The container.</param>
		public Vdi3441Module(IUnityContainer container)
		{
			m_container = container;
			m_eventAggregator = container.Resolve<IEventAggregator>();
			m_specs = new List<IAnalysisSpecification>();
			m_stringService = container.Resolve<IStringService>();
			m_isSelected = true;
			m_printableKeys = new Dictionary<string, bool>();
			// Both reports are marked printable until a test is checked by
			// GetPrintableReportNames.
			m_printableKeys.Add("GraphPlotTitle", true);
			m_printableKeys.Add("StatisticsTableTitle", true);

            // Create the analyser objects needed to perform the analyses.
			m_analyserObjects = new Dictionary<string, IAnalysisService>();
			// This key matches Name, so lookups by the plugin name find this service.
			m_analyserObjects.Add("VDI 3441", new AnalysisService(m_stringService));

            // Create the specifications that analyses associated with this plugin module are to satisfy.
			m_specs = new List<IAnalysisSpecification>();
			// These are the conditions a test must meet before this plugin can analyse it.
			m_specs.Add(new StraightnessNotAllowedSpecification());
			m_specs.Add(new BidirectionalOnlySpecification(m_stringService));
			m_specs.Add(new PseudoTargetsAnalysisSpecification());
			m_specs.Add(new InvalidLicenceSpec());
			m_specs.Add(new IncompleteTestAnalysisSpecification());
			m_specs.Add(new Iso10360AnalysisSpecification());
		}

        #region Public Properties

        public Dictionary<string, bool> PrintableKeys {
            get { return m_printableKeys; }
        }

        /// <summary>
		/// Gets the analysis services that will be returned.
		/// </summary>
		/// <returns>An IDictionary that contains the IAnalysisService objects associated with
		/// this plugin.</returns>
		public IDictionary<string, IAnalysisService> AnalysisServices
		{
			get
			{
				return m_analyserObjects;
			}
		}

		/// <summary>
		/// Gets the analysis plugin description.
		/// </summary>
		public string Description
		{
			get
			{
				return AssemblyInformationProvider.GetShortInformation(Assembly.GetExecutingAssembly());
			}
		}

		/// <summary>
		/// Gets the path to the icon that is used to represent the plugin in the user
		/// interface.
		/// </summary>
		/// <returns>The path to the icon that is used to represent the plugin in the user
		/// interface.</returns>
		public string IconPath
		{
			get
			{
				return "../Images/Raw.png";
			}
		}

        /// <summary>
		/// Gets the unique identifier of this analysis method implementation.
		/// </summary>
        public Guid Id
        {
            get
            {
                return m_id;
            }          
        }
        
        /// <summary>
        /// Gets or sets a value indicating whether the module has been selected by the user.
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
		/// Gets the plugin name.
		/// </summary>
		public string Name
		{
			get
			{
				return "VDI 3441";
			}
		}

		/// <summary>
		/// Gets or sets the position rank, 1 being the most important method.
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
		/// Gets the short name.
		/// </summary>
		public string ShortName
		{
			get
			{
				// The short name is the plugin name followed by Year, for example "VDI 3441 1977".
				return "VDI 3441 " + Year;
			}
		}

		/// <summary>
		/// Gets the specifications to which the analysis recorded by this test must adhere.
		/// </summary>
		/// <returns>An IEnumerable that contains all the specifications that the analysis must adhere to.</returns>
		public IList<IAnalysisSpecification> Specifications
		{
			get
			{
				return m_specs;
			}
		}

        public GraphicalViewModel VdiPlotModel {
		    get { return m_vdiPlotModel; }
        }

        public StatisticsViewModel VdiStatisticViewModel {
            get { return m_vdiStatisticViewModel; }
        }

        /// <summary>
		/// Gets the year to which the analysis plugin adheres.
		/// </summary>
		public string Year
		{
			get
			{
				return "1977";
			}
		}

		#endregion

        #region Public Methods
        /// <summary>
        ///  Gets all the printable reports for VDI analysis plugin...
        ///  Graph View and Statistical Tables...
        /// </summary>
        /// <param name="test"></param>
        /// <returns></returns>
        public Dictionary<string, bool> GetPrintableReportNames(AnalysisTestDocument test) {

            //If the test is not bidirectional...
            //then keep all reports unselected and no analysis should be performed...
            if (!test.TestDoc.Method.TargetInfo.IsBidirectional) {
               //Populate the key with false value passing a flag...
               //stating this test is not bidirectional hence this plugin cant be executed...
                m_printableKeys = new Dictionary<string, bool>();
                m_printableKeys.Add("GraphPlotTitle", false);
                m_printableKeys.Add("StatisticsTableTitle", false);
            } else {
                //populate the key with true value as this test is bidirectional...
                //and this plugin can be executed...
                m_printableKeys = new Dictionary<string, bool>();
                m_printableKeys.Add("GraphPlotTitle", true);
                m_printableKeys.Add("StatisticsTableTitle", true);
            }

            // The keys are always the same two; only the flags depend on whether the test is
            // bidirectional.
            return m_printableKeys;
        }

        /// <summary>
        /// Prints the selected reports of this plugin for the given test.
        /// </summary>
        /// <param name="test">Instance of the test being executed...</param>
        /// <param name="channelName">Channel Name of the test we are trying to run the plugin on...</param>
        /// <param name="modulePrintPath">Base Path we set for all the plugin reports to be Printed...</param>
        /// <param name="selectedPrintableReportNames">Dictionary Key for containing the Selected Printable Reports...</param>
        public void Print(AnalysisTestDocument test, string channelName, string modulePrintPath,
            Dictionary<string, int> selectedPrintableReportNames) {
            // Printing happens only for a bidirectional test with at least one selected report;
            // otherwise no analysis runs and no folders are created.
            if (test.TestDoc.Method.TargetInfo.IsBidirectional && selectedPrintableReportNames.Count > 0) {
                // Each print builds its own analysis service, so the output depends only on this
                // test and channel.
                var analysisService = new AnalysisService(m_stringService);
                int userSpecificDecimalPlaces;
                // The target unit must be set before Analyse so that results are computed in the
                // unit chosen for this test document.
                analysisService.TargetUnit = SettingsManager.Instance.GetLocalTargetUnit(test.TestDoc, out userSpecificDecimalPlaces);
                analysisService.Analyse(test, channelName);

                // Each selected key maps to an int that becomes the report's subfolder name, so a
                // value of 3 for "GraphPlotTitle" prints into modulePrintPath\3.
                List<string> selectedReportsKeys = new List<string>(selectedPrintableReportNames.Keys);
                //Print Graph Plot..         
                if (selectedReportsKeys.Contains("GraphPlotTitle")) {
                    // A model of its own, released once it has printed, so the module keeps the
                    // model Analyse showed for Unload and Dispose to release.
                    var plotModel = new GraphicalViewModel(test.TestDoc, channelName, analysisService,
                        m_eventAggregator, m_stringService);
                    // The subfolder is created before the view model prints, so the print always
                    // targets a folder that exists.
                    if (
                        !Directory.Exists(Path.Combine(modulePrintPath,
                            Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])))) {
                        Directory.CreateDirectory(Path.Combine(modulePrintPath,
                            Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                    }
                    //First Create Print Path...
                    plotModel.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["GraphPlotTitle"])));
                    plotModel.Dispose();
                }

                //Print Statistics Table...
                if (selectedReportsKeys.Contains("StatisticsTableTitle")) {
                    // Likewise, the statistics model Analyse showed stays in the module.
                    var statisticViewModel = new StatisticsViewModel(test.TestDoc, channelName, analysisService,
                        m_eventAggregator, m_stringService);
                    if (
                         !Directory.Exists(Path.Combine(modulePrintPath,
                             Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])))) {
                        Directory.CreateDirectory(Path.Combine(modulePrintPath,
                            Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                    }
                    //First Create Print Path...
                    statisticViewModel.Print(Path.Combine(modulePrintPath, Convert.ToString(selectedPrintableReportNames["StatisticsTableTitle"])));
                    statisticViewModel.Dispose();
                }
            }
        }

		/// <summary>
		/// Requests that a test be applied to calibration tests data.
		/// </summary>
		/// <param name="test">The test to analysis data recorded by. This parameter cannot be null.</param>
		/// <param name="machine">The machine on which the test will be analysed.</param>
		/// <param name="channelName">Name of the channel.</param>
		/// <param name="unitChangeService">The service that, once subscribed to, allows the 
        /// user interface to be refreshed whenever the display unit settings are altered.</param>
        /// <param name="analysisKey">String key by which we select the type of analysis (Used to Analyze Historical Exports)...</param>
		/// <exception cref="ArgumentNullException">When test is null.</exception>
        public void Analyse(AnalysisTestDocument test, IMachineInfo machine,
            string channelName, IUnitChangeService unitChangeService, string analysisKey)
        {
			// A null test or test document is rejected before any state changes.
			Guard.ArgumentNotNull(test, "test");
            Guard.ArgumentNotNull(test.TestDoc, "test.testDoc");

			// The channel is stored so the statistics model uses the same channel as the plot.
			m_channelName = channelName;

            int userSpecificDecimalPlaces;
            var analysisService = new AnalysisService(m_stringService);
            analysisService.TargetUnit = SettingsManager.Instance.GetLocalTargetUnit(test.TestDoc, out userSpecificDecimalPlaces);
            analysisService.Analyse(test, channelName);
			m_vdiPlotModel = new GraphicalViewModel(test.TestDoc, channelName, analysisService,
                m_eventAggregator, m_stringService);
			m_vdiStatisticViewModel = new StatisticsViewModel(test.TestDoc, m_channelName, analysisService,
                m_eventAggregator, m_stringService);
			
			// Without a container the view models are still built, but nothing is shown.
			if (m_container != null)
			{
				IRegionManager regionManager = this.m_container.Resolve<IRegionManager>();
                IRegion region = regionManager.Regions["TestExplorerDataRegion"];

				m_mainVdiPlotView = m_container.Resolve<IViewContainer>("DynamicAnalysisContainer");
				m_vdiPlotView = m_container.Resolve<IView>("VDI3441_PlotView");
				m_vdiStatsView = m_container.Resolve<IView>("VDI3441_StatisticsView");

				// Only one analysis view is kept under this name, so any earlier one is removed
				// first. Prism throws if a view is added under a name that already exists in the
				// region.
				object previous = region.GetView("Meltazo anlaysis");

				if (previous != null)
				{
					region.Remove(previous);
				}

				region.Add(m_mainVdiPlotView, "Meltazo anlaysis");
				region.Activate(m_mainVdiPlotView);

			    // The views bind to the models built above, so plot and statistics come from the
			    // same analysis service.
			    m_vdiPlotView.DataContext = m_vdiPlotModel;
			    m_vdiStatsView.DataContext = m_vdiStatisticViewModel;

                // Tab titles use the same string keys as PrintableKeys, so the shown tabs and the
                // printable reports match one to one.
                m_mainVdiPlotView.AddView(m_vdiPlotView, m_stringService.GetString("GraphPlotTitle"));
                m_mainVdiPlotView.AddView(m_vdiStatsView, m_stringService.GetString("StatisticsTableTitle"));
			}
		}

		/// <summary>
		/// Releases all resources used by this <see cref="Vdi3441Module" /> class.
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Notifies the module that it has be initialized.
		/// </summary>
		public void Initialise()
		{
			// does nothing here
		}

		/// <summary>
		/// Notifies the module that it has be initialized.
		/// </summary>
		public void Initialize()
		{
			// does nothing here
		}

		/// <summary>
		/// Releases resources used by this module.
		/// </summary>
		public void Unload()
		{
		    // Each model is set to null after disposal, so repeated Unload or Dispose calls do
		    // nothing more.
		    if (m_vdiPlotModel != null)
		    {
                m_vdiPlotModel.Dispose();
                m_vdiPlotModel = null;
		    }

            if (m_vdiStatisticViewModel != null)
            {
                m_vdiStatisticViewModel.Dispose();
                m_vdiStatisticViewModel = null;
            }
        }

        #endregion

        #region Protected Methods

        /// <summary>
		/// Releases all unmanaged resources used by this <see cref="Vdi3441Module" /> class and
		/// optionally releases the managed resources.
		/// </summary>
		/// <param name="disposing">If disposing equals true, the method releases all resources held by 
		/// any managed objects that this Component references.</param>
		protected virtual void Dispose(bool disposing)
		{
			if (disposing)
			{
				// Managed view models are released only when called from Dispose, not from a
				// finaliser.
				Unload();
			}
        }
        #endregion
    }
}
