/*
 * Runs as a Prism analysis module for squareness, parallelism and rotational parallelism. The
 * two-input Analyse overload parses the key into an AnalysisType, subscribes to settings changes
 * and creates an SqAnalysisViewModel. It then adds a view, resolved by name, to "MainRegion". When
 * the view model raises its inputs-available event, PerformSquarenessAnalysis compares the two
 * tests and writes the result, converted to the current slope unit, back to the view model. When a
 * close request arrives, the view is removed, the last remaining view in the region is activated,
 * and Unload releases the subscription and the view model.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Analysis.Straightness;
using Analysis.Straightness.Analysis;
using Analysis.Straightness.ViewModels;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;
using StraightnessDerived.Specifications;

namespace StraightnessDerived
{
    /// <summary>
    /// Prism identifies this module in its catalog by this ModuleName.
    /// </summary>
    [Module(ModuleName = "SquarenessAnalysisModule")]
    public class SquarenessAnalysisModule : IAnalysisModule, ISupportMultiInputAnalysis
    {
        #region Class/instance fields
        /// <summary>
        /// Created empty in the constructor and returned as is by AnalysisServices. This class adds
        /// nothing to it.
        /// </summary>
        private readonly IDictionary<string, IAnalysisService> m_analysisServices;

        private readonly Guid m_id = new Guid("{758AB2A2-E62A-40B2-9813-1792EC3157A6}");

        private readonly IUnityContainer m_container;

        private readonly IEventAggregator m_eventAggregator;

        private readonly string m_name = "Meltazo Straightness Analysis";

        private readonly IRegionManager m_regionManager;

        private readonly string m_shortName = "Meltazo Straightness Analysis";

        private readonly IList<IAnalysisSpecification> m_specs;

        private readonly IStringService m_stringService;

        private readonly ITestRepository m_testRepo;

        private readonly IUnitService m_unitService;

        private readonly string m_year = "2013";

        /// <summary>
        /// Holds the key from the last Analyse call. Both switch statements choose the view and the
        /// calculation by matching this string exactly.
        /// </summary>
        private string m_analysisName = string.Empty;

        private IRegion m_mainRegion;

        private IView m_multiAnalysisView;

        private SqAnalysisViewModel m_viewModel;

        /// <summary>
        /// Read once in Analyse. Each later result is converted to this unit.
        /// </summary>
        private IUnit m_slopeUnit;

        /// <summary>
        /// Token returned by Subscribe in Analyse. Unload needs it to remove that exact
        /// subscription.
        /// </summary>
        private SubscriptionToken m_subToken;
        #endregion

        /// <summary>
        /// c-tor
        /// </summary>
        /// <param name="container"></param>
        public SquarenessAnalysisModule(IUnityContainer container)
        {
            m_container = container;
            m_eventAggregator = m_container.Resolve<IEventAggregator>();
            m_regionManager = m_container.Resolve<IRegionManager>();
            m_stringService = container.Resolve<IStringService>();
            ITestRepositoryProvider repo = container.Resolve<ITestRepositoryProvider>();
            m_testRepo = repo.Current;
            m_unitService = m_container.Resolve<IUnitService>();

            m_analysisServices = new Dictionary<string, IAnalysisService>();

            // Specifications exposes these checks. The first requires two inputs on the accepted
            // channels.
            m_specs = new List<IAnalysisSpecification>
                          {
                              new DoubleStraightnessInputRequiredSpecification(),
                              new PseudoTargetsAnalysisSpecification(),
                              new Iso10360AnalysisSpecification(),
                              new IncompleteTestAnalysisSpecification(),
                              new InvalidLicenceSpec()
                          };
        }

        #region Implementation of IAnalysisModule

        public IDictionary<string, IAnalysisService> AnalysisServices
        {
            get { return m_analysisServices; }
        }

        public string Description
        {
            get { return AssemblyInformationProvider.GetShortInformation(Assembly.GetExecutingAssembly()); }
        }

        public string IconPath
        {
            get { return "../Images/Raw.png"; }
        }

        public Guid Id
        {
            get { return m_id; }
        }

        /// <summary>
        /// The getter always returns true, and the setter ignores the value it is given.
        /// </summary>
        public bool IsSelected
        {
            get { return true; }
            set { }
        }

        public string Name
        {
            get { return m_name; }
        }

        public int PositionRank
        {
            get { return 1; }
            // The setter is empty, so the rank stays 1.
            set { }
        }

        public string ShortName
        {
            get { return m_shortName; }
        }

        public IList<IAnalysisSpecification> Specifications
        {
            get { return m_specs; }
        }

        public SqAnalysisViewModel SqViewModel
        {
            get { return m_viewModel; }
        }

        public string Year
        {
            get { return m_year; }
        }

        /// <summary>
        /// The single-test overload does nothing. All work for this module goes through the
        /// two-input overload below.
        /// </summary>
        public void Analyse(AnalysisTestDocument test, IMachineInfo machine, string channelName,
            IUnitChangeService unitChangeService, string analysisKey)
        {
        }

        public void Analyse(IList<AnalysisInput> inputs, string analysisKey)
        {
            m_mainRegion = m_regionManager.Regions["MainRegion"];

            m_analysisName = analysisKey;
            AnalysisType key;
            // The return value is ignored. If analysisKey is not an AnalysisType name, key keeps
            // the default value of AnalysisType, while m_analysisName still holds the raw string.
            Enum.TryParse(analysisKey, out key);

            m_slopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();
            // OnSettingsChanged reads m_viewModel, which is assigned just below.
            m_subToken = m_eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(OnSettingsChanged);

            m_viewModel = new SqAnalysisViewModel(m_testRepo, m_unitService, m_eventAggregator, m_stringService, key);
            // These handlers connect the view model back to this module: input arrival starts a
            // calculation, and a close request tears the view down.
            m_viewModel.RaiseAnalysisInputsAvailableEvent += RaiseAnalysisInputsAvailableEvent;
            m_viewModel.CloseRequestEvent += ViewModelCloseRequestEvent;

            BindToMultiInputAnalysisView(m_viewModel);
        }
        #endregion
        
        #region Implementation of IDisposable

        public void Dispose()
        {
            // Dispose(true) calls Unload, so disposing also drops the subscription and the view
            // model.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion

        #region Implementation of IModule

        public void Initialise()
        {
        }

        public void Initialize()
        {
        }
        #endregion
        
        public void Unload()
        {
            // Unload runs on close requests and on Dispose. Setting m_viewModel to null stops a
            // second call from disposing the same view model again.
            m_eventAggregator.GetEvent<SettingsChangedEvent>().Unsubscribe(m_subToken);
            if (m_viewModel != null)
            {
                m_viewModel.Dispose();
                m_viewModel = null;
            }
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                Unload();
            }
        }
        
        private void BindToMultiInputAnalysisView(SqAnalysisViewModel viewModel)
        {
            // Cleared first, so a key that matches no case leaves the field null instead of
            // keeping an earlier view.
            m_multiAnalysisView = null;

            switch (m_analysisName)
            {
                case "Squareness":
                    m_multiAnalysisView  = m_container.Resolve<IView>("SquarenessView");
                    m_multiAnalysisView.DataContext = viewModel;
                    break;
                case "Parallelism":
                    m_multiAnalysisView = m_container.Resolve<IView>("ParallelismView");
                    m_multiAnalysisView.DataContext = viewModel;
                    break;
                case "RotationalParallelism" :
                    m_multiAnalysisView = m_container.Resolve<IView>("RotationalParallelismView");
                    m_multiAnalysisView.DataContext = viewModel;
                    break;
            }
            
            // The view is registered under the name "MultiChannelAnalysis", which
            // ViewModelCloseRequestEvent uses to look it up again.
            m_mainRegion.Add(m_multiAnalysisView, "MultiChannelAnalysis");
            m_mainRegion.Activate(m_multiAnalysisView);
        }

        private void OnSettingsChanged(SettingsModelPayload obj)
        {
            // The substring test is case-sensitive. A key such as "PrismError" qualifies, and the
            // calculation reruns only when both tests are set.
            if (obj.SettingsKey.Contains("Prism") && m_viewModel.Test1 != null && m_viewModel.Test2 != null)
            {
                PerformSquarenessAnalysis(m_viewModel);
            }
        }

        private void PerformSquarenessAnalysis(SqAnalysisViewModel vm)
        {
            // The current prism error from settings is passed into the calculation, and the value
            // on the analysis object is copied to the view model once the calculation ends.
            SquarenessAndParallelismAnalysis analysis = new SquarenessAndParallelismAnalysis {PrismError = SettingsManager.Instance.PrismError};
            Measurement result = new Measurement();
            AnalysisTestDocument td1 = vm.Test1 as AnalysisTestDocument;
            AnalysisTestDocument td2 = vm.Test2 as AnalysisTestDocument;
            switch (m_analysisName)
            {
                case "Squareness":
                    // Each test contributes only the first key of its Channels. LINQ First throws
                    // if a test has no channels.
                    result = analysis.PerformSquarenessAnalysis(td1, vm.Test1.TestDoc.Channels.Keys.First(), td2, vm.Test2.TestDoc.Channels.Keys.First(), m_unitService);
                    break;
                case "Parallelism":
                    result = analysis.PerformParallelismAnalysis(td1, vm.Test1.TestDoc.Channels.Keys.First(), td2, vm.Test2.TestDoc.Channels.Keys.First(), m_unitService);
                    break;
                case "RotationalParallelism" :
                    result = analysis.PerformRotationalParllelismAnalysis(td1, vm.Test1.TestDoc.Channels.Keys.First(), td2, vm.Test2.TestDoc.Channels.Keys.First(), m_unitService);
                    break;
            }
            // If m_analysisName matches no case, result is still the empty Measurement created
            // above.
            vm.AnalysisResult = result.ToUnit(m_slopeUnit);
            vm.PrismError = analysis.PrismError;
        }

        private void RaiseAnalysisInputsAvailableEvent(object sender, EventArgs e)
        {
            // Only an SqAnalysisViewModel sender starts a calculation; any other sender is
            // ignored.
            var vm = sender as SqAnalysisViewModel;
            if (vm != null)
            {
                PerformSquarenessAnalysis(vm);
            }
        }

        private void ViewModelCloseRequestEvent(object sender, EventArgs e)
        {
            var view = m_mainRegion.GetView("MultiChannelAnalysis");
            m_mainRegion.Deactivate(view);
            m_mainRegion.Remove(view);

            // The loop leaves view set to the last view still in the region, and that view is
            // activated below.
            foreach (var item in m_mainRegion.Views)
            {
                view = item;
            }

            m_mainRegion.Activate(view);

            // Unload runs after the region is updated, so the subscription and the view model are
            // released only once the view is gone.
            Unload();
        }
    }
}
