/*
 * Hosts a comparison view in two Prism regions and fills its view model with test channels. The
 * constructor resolves shared services from the Unity container, subscribes to the load-in-compare
 * event and looks up the main and header regions. LoadCompareView builds a fresh CompareViewModel,
 * adds channels, then swaps the compare view and its header into the regions. Later events add
 * channels only while that view model exists. The close event from the view model removes the
 * views and unloads the view model.
 */
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.UnitService.Interface;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using CompareModule.ViewModels;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;

namespace CompareModule
{
    public class ComparisonModule : IModule, IDisposable
    {
        #region Constructor
        /// <summary>
        /// The named regions must already be registered in the region manager when this module is
        /// built, because both lookups run here.
        /// </summary>
        public ComparisonModule(IUnityContainer container)
        {
            m_container = container;

            //resolve instances
            m_stringService = container.Resolve<IStringService>();
            m_regionManager = container.Resolve<IRegionManager>();
            m_eventAggregator = container.Resolve<IEventAggregator>();
            var provider = container.Resolve<ITestRepositoryProvider>();
            // The repository is read once from the provider, so every view model this module
            // creates uses the repository that was current at construction.
            m_testRepository = provider.Current;
            m_unitService = container.Resolve<IUnitService>();
            m_dlgService = container.Resolve<IModalDialogService>();

            // Subscribe to compare view events
            m_subToken = m_eventAggregator.GetEvent<LoadInCompareViewCompositeEvent>()
                                          .Subscribe(OnLoadInCompareViewEvent);

            // Register the compare region
            m_mainRegion = m_regionManager.Regions["MainRegion"];
            m_headerRegion = m_regionManager.Regions["DynamicHeaderRegion"];

        }

        #endregion

        #region Public/protected members and properties

        /// <summary>
        /// This is null until LoadCompareView runs, and null again after Unload.
        /// </summary>
        public CompareViewModel CompareViewModel { get { return m_compareViewModel; } }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Does nothing; the work happens in the constructor and in LoadCompareView.
        /// </summary>
        public void Initialize()
        {
            
        }

        // Load in a single test execution
        public void LoadCompareView(LoadInCompareViewEventArgs loadInCompareViewEvent = null)
        {
            // Each call builds a new view model, replacing any earlier reference held in
            // m_compareViewModel.
            IView compareView = m_container.Resolve<IView>("Compare view");
            IView zeroPointOffsetView = m_container.Resolve<IView>("ZeroPointOffsetView");
            IView slopeRemovalView = m_container.Resolve<IView>("SlopeRemovalView");
            // Create and initialise the CompareViewModel
            m_compareViewModel = new CompareViewModel(m_testRepository, m_unitService, m_eventAggregator,
                                                      m_dlgService, zeroPointOffsetView, slopeRemovalView, m_stringService);
            // This handler is what takes the views out of the regions and unloads the view model
            // when the compare view closes.
            m_compareViewModel.CloseCompareViewEvent += CompareViewModel_CloseCompareViewEvent;
            // If loadInCompareViewEvent is not NULL, load in the test always. IView members will exist in region
            // by the time the FluentAPI call is made.
            if (loadInCompareViewEvent != null)
            {
                foreach (LoadTestEventArgs loadTestEvent in loadInCompareViewEvent.Channels)
                {
                    // Each test adds all its non-environmental channels. Only the one named in the
                    // event is flagged as loaded: for channels "A" and "B" with ChannelName "B", A
                    // is added with false and B with true.
                    foreach (KeyValuePair<string, ChannelInfo> item in loadTestEvent.Test.TestDoc.Channels)
                    {
                        // Do not include the environmental channels.
                        if (ChannelLibrary.IsEnvironmentalChannel(item.Value))
                            continue;

                        bool isLoadedChannel = loadTestEvent.ChannelName == item.Key;
                        m_compareViewModel.AddChannel(item.Key, loadTestEvent.Test, isLoadedChannel, loadTestEvent.CloneTestDocument, loadTestEvent.IsTestOffset);
                    }
                }
            }
            compareView.DataContext = m_compareViewModel;

            // Resolve the associated header view constructing the above compare view
            IView compareViewHeader = m_container.Resolve<IView>("CompareViewHeader");
            compareViewHeader.DataContext = m_compareViewModel;
            // First, remove existing region elements
            RemoveViewFromRegion(m_mainRegion, "Compare view");
            // Prism throws when a view is added under a name already present in a region, so any
            // earlier compare view and header are removed before the new ones are added.
            RemoveViewFromRegion(m_headerRegion, "CompareViewHeader");
            m_mainRegion.Add(compareView, "Compare view");
            m_headerRegion.Add(compareViewHeader, "CompareViewHeader");
            // Activate the views
            m_mainRegion.Activate(compareView);
            m_headerRegion.Activate(compareViewHeader);
        }

        public void Unload()
        {
            // Disposing and clearing the view model makes OnLoadInCompareViewEvent ignore later
            // events until LoadCompareView runs again.
            if (m_compareViewModel != null)
            {
                m_compareViewModel.Dispose();
                m_compareViewModel = null;
            }
        }


        #endregion

        #region Private members and methods

        // Subscription to LoadInCompareViewEvent event.
        private void OnLoadInCompareViewEvent(LoadInCompareViewEventArgs loadInCompareViewEvent)
        {
            // With no compare view open the event is ignored. Otherwise only the named channel of
            // each test is added, always flagged as loaded.
            if (m_compareViewModel != null)
            {
               
                foreach (LoadTestEventArgs loadTestEvent in loadInCompareViewEvent.Channels)
                {
                    // Before adding, the test's target unit dimension must match the view model's
                    // XDimension; an empty XDimension accepts any test. A mismatch throws a
                    // localized error, and so does a null test. Channels added earlier in the same
                    // loop stay in the view model.
                    if (loadTestEvent.Test != null)
                    {
                        // Verify X axis compatability
                        VerifyXAxisCompatibility(loadTestEvent.Test.TestDoc, loadTestEvent.ChannelName);

                        // Add to View Model
                        m_compareViewModel.AddChannel(loadTestEvent.ChannelName, loadTestEvent.Test, true, loadTestEvent.CloneTestDocument, loadTestEvent.IsTestOffset);
                    }
                    else
                    {
                       throw new Exception(m_stringService.GetString("ErrorViewTest"));
                    }
                }
            }
        }

        private void RemoveViewFromRegion(IRegion region, string viewName)
        {
            // A null region is skipped rather than treated as an error.
            if (region == null)
                return;

            object currentView = region.GetView(viewName);
            if (currentView != null)
                region.Remove(currentView);
        }

        private void CompareViewModel_CloseCompareViewEvent(object sender, EventArgs e)
        {
            // Remove the compare view from the region
            RemoveViewFromRegion(m_mainRegion, "Compare view");
            RemoveViewFromRegion(m_headerRegion, "CompareViewHeader");

            // Activate the test explorer view from the region if it exists - only if the TestExplorerModule has also been loaded!
            object view = m_mainRegion.GetView("TestExplorer");
            // The test explorer views are activated only if some other module has added them under
            // these names.
            if (view != null)
                m_mainRegion.Activate(view);

            // Activate the test explorer header view from the region if it exists
            object headerView = m_headerRegion.GetView("TestExplorerHeader");
            if (headerView != null)
                m_headerRegion.Activate(headerView);

            // Unload this module
            Unload();
        }

        // Ensure that the loaded tests can be displayed
        private void VerifyXAxisCompatibility(ITestDocument test, string channel)
        {
            // Check for x axis compatability prior to loading in the data
            if (!string.IsNullOrEmpty(m_compareViewModel.XDimension) && !test.Method.TargetInfo.TargetUnit.ParentDimension.Name.Equals(m_compareViewModel.XDimension))
                throw new Exception(m_stringService.GetString("ErrorCompareIncomaptibleAxes"));
        }

        /// <summary>
        /// The view model is disposed and the subscription is released through its token only when
        /// called from Dispose(); with disposing false nothing is done.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (m_compareViewModel != null)
                    m_compareViewModel.Dispose();
                //remove subscriptions to events
                m_eventAggregator.GetEvent<LoadInCompareViewCompositeEvent>().Unsubscribe(m_subToken);
            }
        }

        #endregion


        #region Private Data Memebers

        private CompareViewModel m_compareViewModel;

        private IUnityContainer m_container;

        private IModalDialogService m_dlgService;

        private IEventAggregator m_eventAggregator;

        private IRegion m_headerRegion;

        private IRegion m_mainRegion;

        private IRegionManager m_regionManager;

        // Record what has been subscribed to so we can unsubscribe later.
        private SubscriptionToken m_subToken;

        private ITestRepository m_testRepository;

        private IUnitService m_unitService;

        private IStringService m_stringService;

        #endregion
    }

}
