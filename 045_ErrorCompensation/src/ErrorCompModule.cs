using System;
using ErrorCompensation.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.UnitService.Interface;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Valrevia.Model.Interface;

namespace ErrorCompensation
{
    /// <summary>
    /// ErrorCompensation Module class.
    /// </summary>
    public class ErrorCompModule : IModule, IDisposable
    {
        /// <summary>
        /// Unity Container.
        /// </summary>
        private readonly IUnityContainer m_container;

        /// <summary>
        /// The event aggregator.
        /// </summary>
        private readonly IEventAggregator m_eventAggregator;

        /// <summary>
        /// Reference to unit service.
        /// </summary>
        private readonly IUnitService m_unitService;

        /// <summary>
        /// Represents Save File Dialog service object.
        /// </summary>
        private readonly ISaveFileDialogService m_saveDlgService;

        /// <summary>
        /// Represents Modal Dialog service object.
        /// </summary>
        private readonly IModalDialogService m_modalDialogService;

        /// <summary>
        /// Represents Open File Dialog service object.
        /// </summary>
        private IOpenFileDialogService m_openFileDialogueService;

        /// <summary>
        /// Error compensation view model.
        /// </summary>
        private ErrorCompViewModel m_errorCompensationVM;

        /// <summary>
        /// Channel to perform error compensation.
        /// </summary>
        private string m_channel;

        /// <summary>
        /// Test document to use in error compensation.
        /// </summary>
        private ITest m_test;

        /// <summary>
        /// Token representing event subscription.
        /// </summary>
        private SubscriptionToken m_subTokenLoad;

        /// <summary>
        /// Token representing event subscription.
        /// </summary>
        private SubscriptionToken m_subTokenSettings;

        /// <summary>
        /// Initializes a new instance of the <see cref="ErrorCompModule"/> class.
        /// </summary>
        /// <param name="container">Container to resolve and register types with.</param>
        public ErrorCompModule(IUnityContainer container)
        {
            m_container = container;

            m_saveDlgService = container.Resolve<ISaveFileDialogService>();
            m_modalDialogService = container.Resolve<IModalDialogService>();
            m_unitService = container.Resolve<IUnitService>();
            m_eventAggregator = container.Resolve<IEventAggregator>();

            // The token is kept so Dispose can unsubscribe. Without that, the aggregator would
            // keep calling this module.
            m_subTokenLoad = m_eventAggregator.GetEvent<LoadErrorCompViewCompositeEvent>()
                                       .Subscribe(OnLoadErrorCompViewCompositeEvent);
            m_openFileDialogueService = container.Resolve<IOpenFileDialogService>();
        }

        /// <summary>
        /// Gets the error compensation view model.
        /// </summary>
        public ErrorCompViewModel EcVM
        {
            get
            {
                return m_errorCompensationVM;
            }
        }

        /// <summary>
        /// The Initialise method.
        /// </summary>
        public void Initialise()
        {
        }

        /// <summary>
        /// The Unload method.
        /// </summary>
        public void Unload()
        {
            // The settings subscription is made in LoadViews. It is removed here so each reload
            // leaves only one handler.
            m_eventAggregator.GetEvent<SettingsChangedEvent>()
                                                    .Unsubscribe(m_subTokenSettings);

            // Set to null so a later Unload, such as one from Dispose after closing, does not
            // dispose the view model twice.
            if (m_errorCompensationVM != null)
            {
                m_errorCompensationVM.Dispose();
                m_errorCompensationVM = null;
            }
        }

        #region IModule Members

        /// <summary>
        /// The IModule Initialize method.
        /// </summary>
        public void Initialize()
        {
        }

        /// <summary>
        /// The IModule dispose method.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Implement IDispose.
        /// </summary>
        /// <param name="disposing">True if called from IModule.Dispose method.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Unload runs first to drop the view model and settings subscription, then the
                // load subscription is removed.
                Unload();

                m_eventAggregator.GetEvent<LoadErrorCompViewCompositeEvent>()
                                                    .Unsubscribe(m_subTokenLoad);
            }
        }

        #endregion IModule Members

        #region EventHandlers

        /// <summary>
        /// Handles LoadErrorCompViewCompositeEvent.
        /// </summary>
        /// <param name="errorCompArgs">Contains test channels.</param>
        private void OnLoadErrorCompViewCompositeEvent(LoadInCompareViewEventArgs errorCompArgs)
        {
            // Only the first channel's test and name are used. An event with no channels is
            // ignored.
            if (m_container != null && errorCompArgs.Channels.Count > 0)
            {
                m_test = errorCompArgs.Channels[0].Test;
                m_channel = errorCompArgs.Channels[0].ChannelName;
                Unload();
                LoadViews();
            }
        }
        #endregion EventHandlers

        private void LoadViews()
        {
            IRegionManager regionManager = m_container.Resolve<IRegionManager>();
            IRegion regionMain = regionManager.Regions["MainRegion"];
            IRegion regionHeader = regionManager.Regions["DynamicHeaderRegion"];
            // Each load builds a fresh view model. The caller must Unload first so the previous
            // one is disposed.
            m_errorCompensationVM = new ErrorCompViewModel(m_test, m_channel, m_container);
            m_errorCompensationVM.CloseErrorCompViewEvent += EcVM_CloseEvent;
            IView errorCompView = m_container.Resolve<IView>("ErrorCompView");
            IView headerControl = m_container.Resolve<IView>("ErrorCompensationHeader");

            //// //Region hook
            RemoveViewFromRegion(regionMain, "Error Compensation");
            RemoveViewFromRegion(regionHeader, "ErrorCompensationHeader");
            regionMain.Add(errorCompView, "Error Compensation");
            // The header views are added and activated after the main view, so both regions show
            // the compensation screen together.
            regionMain.Activate(errorCompView);
            regionHeader.Add(headerControl, "ErrorCompensationHeader");
            regionHeader.Activate(headerControl);

            //// //Data Bindings
            errorCompView.DataContext = m_errorCompensationVM;
            headerControl.DataContext = m_errorCompensationVM;
            // Activated again after the DataContext is set, so the active view shows the bound
            // view model.
            regionMain.Activate(errorCompView);

            // The subscription is made on every load and released by Unload.
            m_subTokenSettings = m_eventAggregator.GetEvent<SettingsChangedEvent>()
                                                    .Subscribe(OnSettingsChanged);
        }

        private void OnSettingsChanged(SettingsModelPayload changes)
        {
            // only respond if Slope related
            if (!changes.SettingsKey.Contains("SlopeRemoval") && !changes.SettingsKey.Contains("Slope"))
            {
                return;
            }

            // Settings can arrive before any channel has been loaded.
            if (string.IsNullOrEmpty(m_channel))
            {
                return;
            }

            if (!ChannelLibrary.IsStraightnessChannel(m_channel))
            {
                return;
            }

            // Rebuilds the screen so the view model is recreated with the changed slope settings.
            Unload();
            LoadViews();
        }

        /// <summary>
        /// Catach exit event from ErrorCompVM.
        /// </summary>
        /// <param name="sender">Object sender.</param>
        /// <param name="e">Event arguments.</param>
        private void EcVM_CloseEvent(object sender, EventArgs e)
        {
            IRegionManager regionManager = m_container.Resolve<IRegionManager>();
            IRegion regionMain = regionManager.Regions["MainRegion"];
            IRegion regionHeader = regionManager.Regions["DynamicHeaderRegion"];

            //// Remove the error compensation views.
            RemoveViewFromRegion(regionMain, "Error Compensation");
            RemoveViewFromRegion(regionHeader, "ErrorCompensationHeader");

            // The test explorer views are reactivated only if they are present in the regions.
            object defaultValidationView = regionMain.GetView("TestExplorer");
            if (defaultValidationView != null)
            {
                regionMain.Activate(defaultValidationView);
            }

            object defaultValidationViewHeader = regionHeader.GetView("TestExplorerHeader");
            if (defaultValidationViewHeader != null)
            {
                regionHeader.Activate(defaultValidationViewHeader);
            }

            // Unload runs last, after the views are gone, so no displayed view keeps a disposed
            // view model.
            Unload();
        }

        /// <summary>
        /// This method is used to remove a view from a region.
        /// </summary>
        /// <param name="region">Region to remove the view from.</param>
        /// <param name="viewName">View to be removed.</param>
        private void RemoveViewFromRegion(IRegion region, string viewName)
        {
            if (region == null)
            {
                return;
            }

            object view = region.GetView(viewName);
            if (view != null)
            {
                region.Remove(view);
            }
        }
    }
}
