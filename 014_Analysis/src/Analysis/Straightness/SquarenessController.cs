namespace Analysis.Straightness
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using System.Reflection;

    using global::Analysis.Straightness.Analysis;
    using global::Analysis.Straightness.ViewModels;

    using Microsoft.Practices.Prism.PubSubEvents;
    using Microsoft.Practices.Prism.Regions;
    using Microsoft.Practices.Unity;

    using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using Meltazo.Calibration.Valrevia.Model.Test;
    using Meltazo.Calibration.UnitService.Interface;

    /// <summary>
    /// Defines the <see cref="SquarenessController" /> class.
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1001:TypesThatOwnDisposableFieldsShouldBeDisposable")]
    public class SquarenessController : IDisposable
    {
        /// <summary>
        /// The analysis type to use
        /// </summary>
        private readonly AnalysisType m_analysisType;

        /// <summary>
        /// The container
        /// </summary>
        private readonly IUnityContainer m_container;

        /// <summary>
        /// The event aggregator
        /// </summary>
        private readonly IEventAggregator m_eventAggregator;

        /// <summary>
        /// Holds a reference to the prism RegionManager
        /// </summary>
        private readonly IRegionManager m_regionManager;

        /// <summary>
        /// The string service
        /// </summary>
        private readonly IStringService m_stringService;

        /// <summary>
        /// The test repository
        /// </summary>
        private readonly ITestRepository m_testRepository;

        /// <summary>
        /// The unit service
        /// </summary>
        private readonly IUnitService m_unitService;

        /// <summary>
        /// The current view name
        /// </summary>
        private string m_currentViewName;

        /// <summary>
        /// The header string representing the type of analysis to perform e.g. Squareness/Parallelism
        /// </summary>
        private string m_headerString;

        /// <summary>
        /// Holds a reference to the slope unit from which all measurements are provided
        /// </summary>
        private IUnit m_slopeUnit;

        /// <summary>
        /// The squareness header view model
        /// </summary>
        private SquarenessHeaderViewModel m_squarenessHeaderVm;

        /// <summary>
        /// The squareness view model
        /// </summary>
        private SqAnalysisViewModel m_squarenessVm;

        /// <summary>
        /// The subscription token for the settings changed event
        /// </summary>
        private SubscriptionToken m_subToken;

        /// <summary>
        /// Initializes a new instance of the <see cref="SquarenessController" /> class.
        /// </summary>
        /// <param name="container">The container.</param>
        /// <param name="type">The analysis type to use</param>
        public SquarenessController(IUnityContainer container, AnalysisType type)
        {
            // The container is kept because Invoke and LoadView resolve views and the header view
            // model from it later, not only during construction.
            m_container = container;
            m_analysisType = type;
            m_regionManager = m_container.Resolve<IRegionManager>();

            var testRepositoryProvider = container.Resolve<ITestRepositoryProvider>();
            // The repository is taken once from the provider's Current value, so a later change of
            // current repository is not seen by this controller or the view model built from it.
            m_testRepository = testRepositoryProvider.Current;
            m_unitService = m_container.Resolve<IUnitService>();
            m_eventAggregator = m_container.Resolve<IEventAggregator>();
            m_stringService = m_container.Resolve<IStringService>();
            // The subscription is made before Invoke has created the view model, so
            // OnSettingsChanged must tolerate a null m_squarenessVm; Dispose releases it with this
            // token.
            m_subToken = m_eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(OnSettingsChanged);

            // Initialise must run before Invoke, because Invoke reads m_headerString and
            // m_currentViewName.
            Initialise(m_analysisType);
        }        

        /// <summary>
        /// Gets the squareness header view model.
        /// </summary>
        /// <value>The squareness header view model.</value>
        public SquarenessHeaderViewModel SquarenessHeaderViewModel
        {
            get
            {
                return m_squarenessHeaderVm;
            }
        }

        /// <summary>
        /// Gets the squareness view model.
        /// </summary>
        /// <value>The squareness view model.</value>
        public SqAnalysisViewModel SquarenessViewModel
        {
            get
            {
                return m_squarenessVm;
            }
        }

        #region IDisposable Members

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
        }

        /// <summary>
        /// Exit this instance.
        /// </summary>
        public void Exit()
        {
        }

        /// <summary>
        /// Invoke.
        /// </summary>
        public void Invoke()
        {
            // Create and load view
            m_squarenessVm = new SqAnalysisViewModel(m_testRepository, m_unitService, m_eventAggregator, m_stringService, m_analysisType);

            // Request analysis available event handler
            m_squarenessVm.RaiseAnalysisInputsAvailableEvent += SquarenessVmRaiseAnalysisInputsAvailableEvent;

            // Create and load workflow header view
            m_squarenessHeaderVm = new SquarenessHeaderViewModel(m_container, m_eventAggregator);
            // m_headerString is a string key, not display text; it stays null for an analysis type
            // that Initialise does not match.
            m_squarenessHeaderVm.Title = m_stringService.GetString(m_headerString);
            m_squarenessHeaderVm.ExitEvent += ViewModel_ExitEvent;
            m_squarenessHeaderVm.PrintRequested += SquarenessHeaderVmPrintRequested;

            // The header is loaded before the main view, and both replace any view already
            // registered under the same name in their region.
            LoadView("SquarenessHeader", m_squarenessHeaderVm, "DynamicHeaderRegion");

            LoadView(m_currentViewName, m_squarenessVm, "MainRegion");
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                m_eventAggregator.GetEvent<SettingsChangedEvent>().Unsubscribe(m_subToken);
                if (m_squarenessVm != null)
                {
                    m_squarenessVm.Dispose();
                }
            }
        }
        #endregion

#pragma warning disable  3001,3002

        /// <summary>
        /// The exit request event
        /// </summary>
        public event EventHandler ExitRequest = delegate { };

        /// <summary>
        /// Loads the view.
        /// </summary>
        /// <param name="viewName">Name of the view.</param>
        /// <param name="viewModel">The view model.</param>
        /// <param name="regionName">Name of the region.</param>
        protected void LoadView(string viewName, object viewModel, string regionName)
        {
            // Views are resolved by registration name, so viewName must match a named IView
            // registration in the container.
            IView view = m_container.Resolve<IView>(viewName);
            view.DataContext = viewModel;

            IRegion region = m_regionManager.Regions[regionName];

            // An existing view with this name is removed first, because a region rejects a second
            // view added under a name it already holds.
            object oldView = region.GetView(viewName);
            if (oldView != null)
            {
                region.Remove(oldView);
            }

            region.Add(view, viewName);
            // Activation makes the new view the one shown, even when the region already holds
            // other views.
            region.Activate(view);
        }

        /// <summary>
        /// Loads the last view in region.
        /// </summary>
        /// <param name="headerRegion">The header region.</param>
        private static void LoadLastViewInRegion(IRegion headerRegion)
        {
            // An empty region is left as it is; otherwise the first view in the region's
            // collection is activated again.
            if (headerRegion.Views.Any())
            {
                object viewToLoad = headerRegion.Views.ElementAt(0);
                headerRegion.Activate(viewToLoad);
            }
        }

        /// <summary>
        /// Initialises the specified analysis type.
        /// </summary>
        /// <param name="analysisType">Type of the analysis.</param>
        private void Initialise(AnalysisType analysisType)
        {
            // Every analysis type uses the same main view; only the header key differs.
            m_currentViewName = "SquarenessView";

            // Set the headers depending on type of analysis selected
            switch (analysisType)
            {
                case AnalysisType.Squareness:
                    m_headerString = "SquarenessAnalysis";
                    break;
                case AnalysisType.Parallelism:
                    m_headerString = "LinearParallelismAnalysis";
                    break;
                case AnalysisType.RotationalParallelism:
                    m_headerString = "RotationalParallelismAnalysis";
                    break;

                // An unmatched type leaves m_headerString null, so the title lookup in Invoke gets
                // a null key.
                default:
                    break;
            }
        }

        /// <summary>
        /// Called when app settings have changed
        /// </summary>
        /// <param name="payload">the new settings</param>
        private void OnSettingsChanged(SettingsModelPayload payload)
        {
            // Settings can change before Invoke has run or after exit, and then there is nothing
            // to recalculate.
            if (m_squarenessVm == null)
            {
                return;
            }

            // The analysis runs only once both inputs are analysis test documents, so a change
            // made before both tests are chosen does nothing.
            if (m_squarenessVm.Test1 as AnalysisTestDocument != null && m_squarenessVm.Test2 as AnalysisTestDocument != null)
            {
                // re-perform the analysis 
                PerformSquarenessAnalysis(m_squarenessVm);
            }
        }

        /// <summary>
        /// Performs the straightness analysis.
        /// </summary>
        /// <param name="vm">The vm.</param>
        private void PerformSquarenessAnalysis(SqAnalysisViewModel vm)
        {
            // The slope unit is read again on each run, so a settings change shows up in the
            // converted result.
            m_slopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();

            var analysisAndParallelism = new SquarenessAndParallelismAnalysis();
            // If the analysis type matches none of the branches, this default Measurement is what
            // gets converted and shown.
            Measurement result = new Measurement();

            // The prism error goes in before the analysis and is read back afterwards, because the
            // analysis may change it.
            analysisAndParallelism.PrismError = SettingsManager.Instance.PrismError;
            AnalysisTestDocument test1 = vm.Test1 as AnalysisTestDocument;
            AnalysisTestDocument test2 = vm.Test2 as AnalysisTestDocument;
            if (m_analysisType == AnalysisType.Squareness)
            {
                // Only the first channel of each test is used; a test with no channels makes First
                // throw.
                result = analysisAndParallelism.PerformSquarenessAnalysis(
                    test1,
                    vm.Test1.TestDoc.Channels.Keys.First(),
                    test2,
                    vm.Test2.TestDoc.Channels.Keys.First(),
                    m_unitService);
            }
            else if (m_analysisType == AnalysisType.Parallelism)
            {
                result = analysisAndParallelism.PerformParallelismAnalysis(
                    test1,
                    vm.Test1.TestDoc.Channels.Keys.First(),
                    test2,
                    vm.Test2.TestDoc.Channels.Keys.First(),
                    m_unitService);
            }
            else if (m_analysisType == AnalysisType.RotationalParallelism)
            {
                result = analysisAndParallelism.PerformRotationalParllelismAnalysis(
                    test1,
                    vm.Test1.TestDoc.Channels.Keys.First(),
                    test2,
                    vm.Test2.TestDoc.Channels.Keys.First(),
                    m_unitService);
            }

            // The result is converted to the slope unit only at the end, so the analysis itself
            // works in whatever unit it returns.
            vm.AnalysisResult = result.ToUnit(m_slopeUnit);
            vm.PrismError = analysisAndParallelism.PrismError;
        }

        /// <summary>
        /// Squarenesses the header vm on print requested.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="PrintCommandType" /> instance containing the event data.</param>
        private void SquarenessHeaderVmPrintRequested(object sender, PrintCommandType e)
        {
            if (e == PrintCommandType.Print)
            {
                // Every command type other than Print opens the PDF view.
                m_squarenessVm.PrintCommand.Execute();
            }
            else
            {
                m_squarenessVm.ViewPdfCommand.Execute();
            }
        }

        /// <summary>
        /// Squarenesses the vm raise analysis inputs available event.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
        private void SquarenessVmRaiseAnalysisInputsAvailableEvent(object sender, EventArgs e)
        {
            // A sender that is not an SqAnalysisViewModel is ignored, and then printing is not
            // enabled.
            var vm = sender as SqAnalysisViewModel;

            if (vm != null)
            {
                // Printing is enabled before the analysis runs, so the print commands become
                // available even if the analysis throws.
                m_squarenessHeaderVm.IsPrintable = true;

                // Perform the squareness analysis
                PerformSquarenessAnalysis(vm);
            }
        }

        /// <summary>
        /// View model: exit event handler
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The event arguments.</param>
        private void ViewModel_ExitEvent(object sender, EventArgs e)
        {
            // Request analysis available event handler
            m_squarenessVm.RaiseAnalysisInputsAvailableEvent -= SquarenessVmRaiseAnalysisInputsAvailableEvent;

            // Cleanup data etc
            m_squarenessVm.Dispose();

            // Remove handler
            m_squarenessHeaderVm.ExitEvent -= ViewModel_ExitEvent;
            // After this the header view model is null, so a print request or an exit arriving
            // later would hit a null reference.
            m_squarenessHeaderVm = null;

            // Remove views
            IRegion mainRegion = m_regionManager.Regions["MainRegion"];
            // The view is found by the name it was added under in LoadView.
            var viewToRemove = mainRegion.GetView(m_currentViewName) as IView;
            mainRegion.Remove(viewToRemove);

            // Once this view is removed, the view left first in the region is shown again.
            LoadLastViewInRegion(mainRegion);

            // Remove all view in region
            IRegion headerRegion = m_regionManager.Regions["DynamicHeaderRegion"];
            // The header name must match the one used when LoadView added it in Invoke.
            var viewToRemove1 = headerRegion.GetView("SquarenessHeader") as IView;
            headerRegion.Remove(viewToRemove1);

            LoadLastViewInRegion(headerRegion);

            // Invoke the exit event
            ExitRequest.Invoke(this, EventArgs.Empty);
        }
    }
}
