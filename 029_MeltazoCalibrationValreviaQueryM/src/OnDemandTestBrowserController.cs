using System;
using System.Globalization;
using System.Linq;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.QueryModule.ViewModels;

namespace Meltazo.Calibration.Valrevia.QueryModule
{
    /// <summary>
    ///     Basic regions contianed in a modal dialog without datagrid and meta panels
    /// </summary>
    public class OnDemandTestBrowserController
    {
        private readonly IUnityContainer m_container;
        private readonly IEventAggregator m_eventAggregator;
        private readonly IModalDialogService m_modalDialogService;
        private readonly IStringService m_stringService;

        /// <summary>
        /// Close the window after load.
        /// </summary>
        private bool m_closeViewAfterOperation;

        /// <summary>
        /// Filter by equipment kind.
        /// </summary>
        private string m_equipmentKind;

        /// <summary>
        /// Open the test browser in specific measurements kind.
        /// </summary>
        private string m_measurementKind;

        private ITestRepository m_testRepository;

        /// <summary>
        ///     Initializes a new instance of the OnDemandTestBrowserController class.
        /// </summary>
        /// <param name="container">The dependency Injection container.</param>
        public OnDemandTestBrowserController(IUnityContainer container)
        {
            Guard.ArgumentNotNull(container, "container");

            // Get required services from container.
            container.Resolve<IRegionManager>();
            m_modalDialogService = container.Resolve<IModalDialogService>();
            m_eventAggregator = container.Resolve<IEventAggregator>();
            container.Resolve<IMachineRepository>();
            m_stringService = container.Resolve<IStringService>();
            var testRepositoryProvider = container.Resolve<ITestRepositoryProvider>();
            m_testRepository = testRepositoryProvider.Current;

            m_container = container;

            m_eventAggregator.GetEvent<OnDemandTestBrowserEvent>().Subscribe(OnAddMoreCompareChannelsEvent);

            this.LoadingProgress = new ProgressViewModel();
        }

        /// <summary> Gets or sets the progress view model. </summary>
        /// <value> The loading progress view model. </value>
        public ProgressViewModel LoadingProgress { get; set; }

        /// <summary> Gets or sets the test browser view model. </summary>
        /// <value> The test browser view model. </value>
        public TestBrowserViewModel TestBrowserViewModel { get; private set; }

        /// <summary>
        /// Check for equipment kind generic matched with equipment items name, like in XM-60 case.
        /// </summary>
        /// <param name="e">Args that needs to be check for equipment kind.</param>
        /// <param name="equipmentKind">The equipment kind needs to be checked with equipment list items.</param>
        private void CheckForEquipmentKindGeneric(LoadInCompareViewEventArgs e, string equipmentKind)
        {
            // Only the first channel's test is inspected, so Channels must hold at least one entry
            // with a loaded Test; an empty list throws before any equipment is checked.
            var equipments = e.Channels[0].Test.TestDoc.Result.Equipment;

            // Find the required equipment to check for.
            var equipmentFound = false;
            foreach (var equipment in equipments)
            {
                // Matching ignores case, so "xm60" and "XM60" both satisfy a requested kind of
                // "XM60"; a null Kind on any item throws here.
                if (equipment.Kind.Equals(equipmentKind, StringComparison.OrdinalIgnoreCase))
                {
                    equipmentFound = true;
                    break;
                }
            }

            // An empty equipment list also ends here, so a test with no recorded equipment is
            // always rejected.
            if (!equipmentFound)
            {
                // equipment kinds dosen't match raise notification.
                throw new ArgumentException(string.Format(m_stringService.GetString("XM60TestError"), equipmentKind));
            }
        }

        /// <summary>
        /// Check for equipment kind specific to XL-80, because we have multiple string patterns for the same.
        /// </summary>
        /// <param name="e">Event data args, that needs to be verified for equipment kind.</param>
        private void CheckForEquipmentKindXl80(LoadInCompareViewEventArgs e)
        {
            var equipments = e.Channels[0].Test.TestDoc.Result.Equipment;

            // Find the required equipment to check for.
            var equipmentFound = false;
            foreach (var equipment in equipments)
            {
                var equipmentKind = equipment.Kind;
                // Three spellings are accepted because the same device can be stored as "XL80",
                // "XL-80" or "XL - 80"; any other spacing or dash is rejected.
                if (equipmentKind.Equals("XL80", StringComparison.OrdinalIgnoreCase) ||
                    equipmentKind.Equals("XL-80", StringComparison.OrdinalIgnoreCase) ||
                    equipmentKind.Equals("XL - 80", StringComparison.OrdinalIgnoreCase))
                {
                    equipmentFound = true;
                    break;
                }
            }

            // The message always names "XL-80", whichever spelling the caller's filter used.
            if (!equipmentFound)
            {
                // equipment kinds dosen't match raise notification.
                throw new ArgumentException(string.Format(m_stringService.GetString("XM60TestError"), "XL-80"));
            }
        }

        private void OnAddMoreCompareChannelsEvent(TestBrowserConfigurationEventArgs obj)
        {
            m_measurementKind = obj.MeasurementKind;
            m_closeViewAfterOperation = obj.CloseOnLoad;
            m_equipmentKind = obj.EquipmentKind;

            // A fresh view model is built for every request, so state from an earlier popup is
            // never reused; handlers below are attached to this new instance only.
            TestBrowserViewModel = new TestBrowserViewModel(m_container, null, "popup", true);

            // A measurement kind switches the browser into single-channel picking, which the
            // checks in TestBrowserVM_AddInCompareViewEvent rely on when they demand exactly one
            // channel.
            if (!string.IsNullOrEmpty(m_measurementKind))
            {
                // Driven by application logic.
                TestBrowserViewModel.AutoSelectSingleChannel = true;

                if (m_measurementKind == "Straightness")
                {
                    // Position 5 and the "StraightnessAny" mode name must stay in step with the
                    // order of TestMeasurementModes; reordering that list selects the wrong mode.
                    TestBrowserViewModel.TestMeasurementModes.MoveCurrentToPosition(5);
                    TestBrowserViewModel.SelectedMeasurementMode = "StraightnessAny";
                }
            }

            // Set up the channel explorer.
            if (obj.ChannelsInComapareViewListBox != null)
            {
                TestBrowserViewModel.ChannelsInCompareView = obj.ChannelsInComapareViewListBox;
            }

            TestBrowserViewModel.BusyEvent += TestBrowserVM_BusyEvent;
            TestBrowserViewModel.ProgressChangedEvent += TestBrowserVm_ProgressChangedEvent;
            TestBrowserViewModel.LoadTestEvent += TestBrowserVM_loadTestRequest;
            TestBrowserViewModel.AddInCompareViewEvent += TestBrowserVM_AddInCompareViewEvent;
            TestBrowserViewModel.CancelEvent += TestBrowserViewModel_CancelEvent;

            var lView = m_container.Resolve<IView>("AddTestQueryControl");
            lView.DataContext = TestBrowserViewModel;

            TestBrowserViewModel.SelectedMachineName = obj.MachineName;
            // With neither filter set, all headers for the machine are loaded; setting either
            // filter switches to a filtered search instead.
            if (string.IsNullOrWhiteSpace(m_equipmentKind) && string.IsNullOrWhiteSpace(m_measurementKind))
            {
                // Load test headers from database for this machine.
                TestBrowserViewModel.LoadTestHeaders();
            }
            else
            {
                // Search by data filter.
                TestBrowserViewModel.SelectedEquipmentKind = m_equipmentKind;
                TestBrowserViewModel.DisplaySearchResults();
            }

            // The dialog is shown only after the handlers and data context are in place, so events
            // raised while it opens are already handled.
            m_modalDialogService.ShowDialog(lView as System.Windows.Controls.UserControl, true);
        }

        private void TestBrowserViewModel_CancelEvent(object sender, EventArgs e)
        {
            UnsubscribeTestBrowserEvents(sender as TestBrowserViewModel);
        }

        private void TestBrowserVM_AddInCompareViewEvent(object sender, LoadInCompareViewEventArgs e)
        {
            var testBrowserVm = sender as TestBrowserViewModel;
            // Channel and equipment checks run only when a measurement kind was requested; without
            // one any selection passes straight to the incomplete-test check.
            if (!string.IsNullOrWhiteSpace(m_measurementKind))
            {
                // More than one selected channel is rejected rather than trimmed, because the
                // comparison expects a single channel of the requested kind.
                if (e.Channels.Count == 1)
                {
                    if (e.Channels.First().Test != null)
                    {
                        var channelName = e.Channels.First().ChannelName;
                        // An unknown channel name makes this dictionary lookup throw before the
                        // kind is compared.
                        if (e.Channels.First().Test.TestDoc.Channels[channelName].Kind != m_measurementKind)
                        {
                            // channel doesn't match raise notification.
                            throw new ArgumentException(
                                string.Format(m_stringService.GetString("RequiredChannelError"), m_measurementKind));
                        }
                    }
                    else
                    {
                        // Some error opening the file.
                        throw new ArgumentException(m_stringService.GetString("ErrorViewTest"));
                    }
                }
                else
                {
                    // We need to select test from the Machine's/appropriate tag because we have not pass in file path
                    throw new ArgumentException(string.Format(CultureInfo.InvariantCulture, m_stringService.GetString("ChannelSelectionError"), m_measurementKind));
                }

                // Without an equipment kind no equipment check runs; any kind containing "XL"
                // uses the XL-80 spelling check.
                if (m_equipmentKind == null)
                {
                    // No equipment filter was requested.
                }
                else if (m_equipmentKind.Contains("XL"))
                {
                    CheckForEquipmentKindXl80(e);
                }
                else
                {
                    CheckForEquipmentKindGeneric(e, m_equipmentKind);
                }
            }

            // testBrowserVm is null if the sender is not a TestBrowserViewModel, and CurrentTest
            // must be set, or this line throws.
            var incompleteTestTag = testBrowserVm.CurrentTest.SystemTags.FirstOrDefault (c => c.Equals("Incomplete", StringComparison.Ordinal));
            if (!string.IsNullOrEmpty(incompleteTestTag))
            {
                // Can't open incomplete tests for analysis throw exception and notify the user.
                throw new ArgumentException("Test data incomplete");
            }

            // Now inform the calling app we have a test available to process.
            m_eventAggregator.GetEvent<LoadInCompareViewCompositeEvent>().Publish(e);

            // When the caller asked to keep the browser open, handlers stay attached so further
            // tests can be added from the same popup.
            if (m_closeViewAfterOperation)
            {
                // Close the test browser regions in modal dialog view.
                TestBrowserViewModel.RequestViewClose = true;
                LoadingProgress.RequestViewClose = true;
                LoadingProgress.Status = string.Empty;
                UnsubscribeTestBrowserEvents(TestBrowserViewModel);
            }
        }

        // Display busy spinner.  Handle progress event to clear spinner when load is finished.
        private void TestBrowserVM_BusyEvent(object sender, EventArgs e)
        {
            // Events arriving after the view model has been cleared are ignored so no stray
            // progress window opens.
            if (this.TestBrowserViewModel == null)
            {
                return;
            }

            // Prepare progress bar window.
            var lView = m_container.Resolve<IProgressView>("ProgressWindow");
            lView.DataContext = this.LoadingProgress;

            // Display progress indicator.
            m_modalDialogService.ShowDialog(lView as System.Windows.Controls.UserControl, true);
        }

        private void TestBrowserVM_loadTestRequest(object sender, LoadTestEventArgs e)
        {
            // Forward test load request to app.
            m_eventAggregator.GetEvent<LoadTestCompositeEvent>().Publish(e);
        }

        private void TestBrowserVm_ProgressChangedEvent(object sender, ProgressChangedEventArgs e)
        {
            this.LoadingProgress.RequestViewClose = e.Progress.RequestViewClose;
            this.LoadingProgress.Status = e.Progress.Status;
        }

        /// <summary>
        /// Unsubscribe Test Browser events.
        /// </summary>
        /// <param name="testBrowser">View that needs to be disposed.</param>
        private void UnsubscribeTestBrowserEvents(TestBrowserViewModel testBrowser)
        {
            if (testBrowser != null)
            {
                // The view is asked to close before the handlers are detached.
                testBrowser.RequestClose();
                testBrowser.BusyEvent -= this.TestBrowserVM_BusyEvent;
                testBrowser.ProgressChangedEvent -= this.TestBrowserVm_ProgressChangedEvent;
                testBrowser.LoadTestEvent -= this.TestBrowserVM_loadTestRequest;
                testBrowser.AddInCompareViewEvent -= this.TestBrowserVM_AddInCompareViewEvent;
                testBrowser.CancelEvent -= TestBrowserViewModel_CancelEvent;
            }

            // Clearing the parameter affects only this local copy; the TestBrowserViewModel
            // property still holds the instance.
            testBrowser = null;
        }
    }
}
