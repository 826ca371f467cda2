/*
 * Backs a screen that lists stored test summaries, filters them by a search string and reopens a
 * chosen test as the current test method. A load request (event or BrowseOther toggle) runs
 * LoadTestsAsync under a busy indicator, which fills the unfiltered summary list and then rebuilds
 * the displayed Tests collection through UpdateTestList. Each rebuild matches the upper-cased
 * filter only against the columns currently marked visible, turning each value into display text
 * first. Opening a test loads its document, switches the laser system's measurement mode, copies
 * the stored method into the shared test document service, mirrors it into application settings,
 * publishes change events and navigates to the layout view.
 */
namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Globalization;
    using System.Linq;
    using System.Threading.Tasks;
    using System.Windows;
    using System.Windows.Input;
    using System.Windows.Threading;
    using Microsoft.Practices.Prism.Regions;
    using Api;
    using Constants;
    using Data;
    using Infrastructure;
    using Models;
    using Properties;
    using Services;

    public class TestMethodSelectionViewModel : ViewModelBase
    {
        /// <summary>
        /// Source of full test documents; only used when a single test is reopened by id.
        /// </summary>
        private ITestDocumentRepository m_repository;
        /// <summary>
        /// Unfiltered summaries from the last browse; Tests is always rebuilt from this list, never
        /// the other way round.
        /// </summary>
        private IEnumerable<TestSummary> m_completeTestList;
        private TestColumnDisplayProperties m_columnProperties;
        /// <summary>
        /// Zero-interval timer at ApplicationIdle priority, so its tick runs only once the
        /// dispatcher has finished pending layout and render work.
        /// </summary>
        private DispatcherTimer m_DispatchTimer;
        /// <summary>
        /// Supplies the summary lists; Browse or BrowseOther is chosen by the BrowseOther flag.
        /// </summary>
        private TestSummaryBrowser m_testBrowser;
        private string m_searchFilter;
        private ITestDocumentService m_testDocumentService;
        private Microsoft.Practices.Prism.Regions.IRegionManager m_regionManager;
        private Microsoft.Practices.Prism.PubSubEvents.IEventAggregator m_eventAggregator;
        private IInteractionService m_interactionService;
        private IShowBusy m_showBusy;
        private ILaserSystem m_laserSystem;
        private StrongRefDelegateCommand m_awaitDataGridReady;
        private StrongRefDelegateCommand m_navigateToHomeView;
        private bool m_enableOpenButton;
        private bool m_browseOther;
        /// <summary>
        /// Guards against overlapping loads: while true, further load requests are ignored rather
        /// than queued.
        /// </summary>
        private bool m_isLoadingTestSummaries;

        /// <summary>
        /// Initializes a new instance of the <see cref="TestMethodSelectionViewModel" /> class.
        /// </summary>
        /// <param name="repository">Database Interface.</param>
        /// <param name="testDocumentService">Service for keeping test Document.</param>
        /// <param name="regionManager">Prism Region Manager.</param>
        /// <param name="eventAggregator">Prism Event Aggregator.</param>
        /// <param name="interactionService">MVVM for messages.</param>
        /// <param name="testBrowser">Handles the database monkey business.</param>
        /// <param name="showBusy">Service for Showing busy indication</param>
        /// <param name="laserSystem">Services for the laser system.</param>
        /// <exception cref="ArgumentNullException">
        /// Database cannot be null.
        /// or
        /// testDocumentService cannot be null.
        /// or
        /// regionManager cannot be null.
        /// or
        /// eventAggregator cannot be null.
        /// or
        /// interactionService cannot be null.
        /// or
        /// testBrowser cannot be null.
        /// or
        /// showBusy cannot be null.
        /// or
        /// laserSystem cannot be null.
        /// </exception>
        public TestMethodSelectionViewModel(ITestDocumentRepository repository, ITestDocumentService testDocumentService, Microsoft.Practices.Prism.Regions.IRegionManager regionManager, Microsoft.Practices.Prism.PubSubEvents.IEventAggregator eventAggregator, IInteractionService interactionService, TestSummaryBrowser testBrowser, IShowBusy showBusy, ILaserSystem laserSystem)
        {
            Guard.ArgumentNotNull(repository, "repository");
            Guard.ArgumentNotNull(testDocumentService, "testDocumentService");
            Guard.ArgumentNotNull(regionManager, "regionManager");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            Guard.ArgumentNotNull(interactionService, "interactionService");
            Guard.ArgumentNotNull(testBrowser, "testBrowser");
            Guard.ArgumentNotNull(showBusy, "showBusy");
            Guard.ArgumentNotNull(laserSystem, "laserSystem");

            m_regionManager = regionManager;
            m_testDocumentService = testDocumentService;
            m_repository = repository;
            m_eventAggregator = eventAggregator;
            m_interactionService = interactionService;
            m_showBusy = showBusy;
            m_laserSystem = laserSystem;

            // Starts as an empty list so a filter typed before the first load yields an empty
            // result instead of taking the null early exit.
            m_completeTestList = new List<TestSummary>();

            Tests = new ObservableCollection<TestSummary>();
            ColumnProperties = new TestColumnDisplayProperties(m_eventAggregator);
            m_testBrowser = testBrowser;

            // DataGridReady stops this timer on its first tick, so each Start produces exactly one
            // tick.
            m_DispatchTimer = new DispatcherTimer(TimeSpan.Zero, DispatcherPriority.ApplicationIdle, DataGridReady, Dispatcher.CurrentDispatcher);
            m_awaitDataGridReady = new StrongRefDelegateCommand(HandleAwaitDataGridReady);
            m_navigateToHomeView = new StrongRefDelegateCommand(HandleNavigateToHomeView);
            // Both subscriptions live for the lifetime of this view model; the load event drives
            // HandleLoadTestMethodsRequested and column changes recompute the open button state.
            m_eventAggregator.GetEvent<LoadTestMethodsRequestedEvent>().Subscribe(HandleLoadTestMethodsRequested);
            m_eventAggregator.GetEvent<ColumnsChangedEvent>().Subscribe(HandleColumnChangedMethodRequested);
        }

        /// <summary>
        /// Sets EnableOpenButton to the negation of ColumnProperties.ColumnsDisplayed(); the event
        /// argument is not read, so UpdateTestList can call this with EventArgs.Empty.
        /// </summary>
        private void HandleColumnChangedMethodRequested(EventArgs obj)
        {
            if (!ColumnProperties.ColumnsDisplayed())
            {
                EnableOpenButton = true;
            }
            else
            {
                EnableOpenButton = false;
            }
        }

        /// <summary>
        /// Gets the command to await the data grid.
        /// </summary>
        public ICommand AwaitDataGridReady
        {
            get { return m_awaitDataGridReady; }
        }

        /// <summary>
        /// Gets the command to navigate to home view.
        /// </summary>
        public ICommand NavigateToHomeView
        {
            get { return m_navigateToHomeView; }
        }

        /// <summary>
        /// Clearing Tests before leaving keeps stale rows from showing if the view is revisited
        /// before a new load finishes; the busy indicator is closed in case a load or open left it
        /// up.
        /// </summary>
        private void HandleNavigateToHomeView()
        {
            Tests.Clear();
            m_showBusy.Close();
            m_regionManager.RequestNavigate(RegionNames.MainRegion, "LandingScreenView");
        }

        /// <summary>
        /// Gets the tests that are displayed on the Test Method view.
        /// </summary>
        public ObservableCollection<TestSummary> Tests { get; private set; }

        /// <summary>
        /// Gets or sets the column properties.
        /// </summary>
        /// <value>
        /// The column properties.
        /// </value>
        public TestColumnDisplayProperties ColumnProperties
        {
            get
            {
                return m_columnProperties;
            }

            set
            {
                m_columnProperties = value;
                this.RaisePropertyChanged("ColumnProperties");
            }
        }

        /// <summary>
        /// Gets or sets the search filter.
        /// </summary>
        public string SearchFilter
        {
            get
            {
                return m_searchFilter;
            }

            // The list is re-filtered before the change notification, so bindings that react to
            // SearchFilter already see the matching Tests.
            set
            {
                m_searchFilter = value;
                UpdateTestList();
                this.RaisePropertyChanged("SearchFilter");
            }
        }

        private void UpdateTestList()
        {
            // A null list can only come from a browse that returned null; in that case the
            // displayed rows are left exactly as they were.
            if (m_completeTestList == null)
            {
                return;
            }

            Tests.Clear();

            // A null or empty filter shows every summary; an empty string is never passed to
            // ContainsValue, where it would otherwise match everything.
            if (string.IsNullOrEmpty(SearchFilter))
            {
                foreach (TestSummary ts in m_completeTestList)
                {
                    Tests.Add(ts);
                }
            }
            else
            {
                // The filter is upper-cased with the current culture, as ContainsValue does for
                // cell text. Under a culture with different casing rules both sides still agree;
                // for example, the Turkish culture maps "i" to dotted "İ" on both.
                string upperSearchFilter = SearchFilter.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture);

                // Each summary is tested against the column groups in order and the else-if chain
                // stops at the first group that matches; a row is included if any visible column
                // contains the filter.
                foreach (TestSummary ts in m_completeTestList)
                {
                    bool includeItem = false;

                    if (TestMethodContainsFilter(upperSearchFilter, ts))
                    {
                        includeItem = true;
                    }
                    else if (MachineContainsFilter(upperSearchFilter, ts))
                    {
                        includeItem = true;
                    }
                    else if (AxisContainsFilter(upperSearchFilter, ts))
                    {
                        includeItem = true;
                    }
                    else if (TriggerSettingsContainsFilter(upperSearchFilter, ts))
                    {
                        includeItem = true;
                    }

                    if (includeItem)
                    {
                        Tests.Add(ts);
                    }
                }
            }

            this.RaisePropertyChanged("Tests");

            // We want to enable the open button, but only if items are tested.
            if (Tests.Count > 0)
            {
                // Setting true is immediately followed by the column check, so with rows present
                // the final value is whatever HandleColumnChangedMethodRequested computes from the
                // displayed columns.
                EnableOpenButton = true;
                HandleColumnChangedMethodRequested(EventArgs.Empty);
            }
            else
            {
                EnableOpenButton = false;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [enable open button].
        /// </summary>
        public bool EnableOpenButton
        {
            get
            {
                return m_enableOpenButton;
            }

            set
            {
                m_enableOpenButton = value;
                this.RaisePropertyChanged("EnableOpenButton");
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [browse other].
        /// </summary>
        public bool BrowseOther
        {
            get
            {
                return m_browseOther;
            }

            // Toggling this reloads the list from the other source at once; if a load is already
            // running the reload request is dropped by the loading guard and the list keeps the
            // old source's rows.
            set
            {
                m_browseOther = value;
                HandleLoadTestMethodsRequested(EventArgs.Empty);
                this.RaisePropertyChanged("BrowseOther");
            }
        }

        /// <summary>
        /// Matches only when the axis name column is visible, so hidden columns never make a row
        /// appear in the results.
        /// </summary>
        private bool AxisContainsFilter(string upperSearchFilter, TestSummary ts)
        {
            bool includeItem = false;

            if (ColumnProperties.AxisNameVisible)
            {
                if (ContainsValue(ts.AxisName, upperSearchFilter))
                {
                    includeItem = true;
                }
            }

            return includeItem;
        }

        /// <summary>
        /// Machine name and serial number are separate columns; a hit in either visible one counts
        /// as a match.
        /// </summary>
        private bool MachineContainsFilter(string upperSearchFilter, TestSummary ts)
        {
            bool includeItem = false;

            if (ColumnProperties.MachineNameVisible)
            {
                if (ContainsValue(ts.MachineName, upperSearchFilter))
                {
                    includeItem = true;
                }
            }

            if (ColumnProperties.SerialNumberVisible)
            {
                if (ContainsValue(ts.SerialNumber, upperSearchFilter))
                {
                    includeItem = true;
                }
            }

            return includeItem;
        }

        /// <summary>
        /// Checks every visible test method column without stopping early; a hit in any one sets
        /// the result. Enumerated and boolean values are compared through their localized display
        /// text, so the filter matches what the user sees in the grid.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
        private bool TestMethodContainsFilter(string upperSearchFilter, TestSummary ts)
        {
            bool includeItem = false;

            if (ColumnProperties.ChannelNameVisible)
            {
                if (ContainsValue(ts.ChannelName, upperSearchFilter))
                {
                    includeItem = true;
                }
            }

            if (ColumnProperties.FirstTargetVisible)
            {
                if (ContainsValue(ts.FirstTarget, upperSearchFilter))
                {
                    includeItem = true;
                }
            }

            if (ColumnProperties.LastTargetVisible)
            {
                if (ContainsValue(ts.LastTarget, upperSearchFilter))
                {
                    includeItem = true;
                }
            }

            if (ColumnProperties.SequenceVisible)
            {
                // The stored sequence kind is a fixed key such as "Linear"; it is translated to
                // the localized label before matching, and an unknown key becomes an empty string
                // that no non-empty filter can match.
                if (ContainsValue(GetLocaleSequenceKind(ts.TargetSequenceKind), upperSearchFilter))
                {
                    includeItem = true;
                }
            }

            if (ColumnProperties.IsBidirectionalVisible)
            {
                if (ContainsValue(ts.IsBidirectional, upperSearchFilter))
                {
                    includeItem = true;
                }
            }

            if (ColumnProperties.FixedMaterialTemperatureVisible)
            {
                if (ContainsValue(ts.FixedMaterialTemperature, upperSearchFilter))
                {
                    includeItem = true;
                }
            }

            if (ColumnProperties.IntervalVisible)
            {
                if (ContainsValue(ts.Interval, upperSearchFilter))
                {
                    includeItem = true;
                }
            }

            if (ColumnProperties.MeasurementModeVisible)
            {
                if (ContainsValue(ts.MeasurementMode, upperSearchFilter))
                {
                    includeItem = true;
                }
            }

            if (ColumnProperties.RandomTargetsVisible)
            {
                // Random targets uses its own overload because a false value is shown as "--"
                // rather than No; a filter of "-" therefore matches every non-random row.
                if (ContainsRandomTargetsValue(ts.RandomTargets, upperSearchFilter))
                {
                    includeItem = true;
                }
            }

            if (ColumnProperties.StartDateVisible)
            {
                // Dates are matched in a fixed invariant layout, so a filter containing letters
                // can never match this column.
                if (ContainsValue(ts.StartDate, upperSearchFilter))
                {
                    includeItem = true;
                }
            }

            return includeItem;
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
        private bool TriggerSettingsContainsFilter(string upperSearchFilter, TestSummary ts)
        {
            bool includeItem = false;

            if (ColumnProperties.TriggerModeVisible)
            {
                if (ContainsValue(GetLocaleTriggerMode(ts.TriggerMode), upperSearchFilter))
                {
                    includeItem = true;
                }
            }

            return includeItem;
        }

        /// <summary>
        /// Maps the stored trigger mode key to the localized text shown in the grid; keys not
        /// listed return an empty string, which never contains a non-empty filter.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic")]
        private string GetLocaleTriggerMode(string triggerMode)
        {
            switch (triggerMode)
            {
                case "PositionBased":
                    return Resources.TriggerView_Position;
                case "TimeBased":
                    return Resources.TriggerView_Time;
                case "Manual":
                    return Resources.TriggerView_Keypress;
                case "TPin":
                    return Resources.TriggerView_TPin;
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Same translation for sequence kinds; the keys must match the stored values exactly,
        /// including case and the hyphen in "ISO-10360".
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic")]
        private string GetLocaleSequenceKind(string sequenceKind)
        {
            switch (sequenceKind)
            {
                case "ISO-10360":
                    return Resources.TargetsView_ISO10360;
                case "Linear":
                    return Resources.TargetsView_Linear;
                case "Pendulum":
                    return Resources.TargetsView_Pendulum;
                case "Pilgrim":
                    return Resources.TargetsView_Pilgrim;
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// The right side is expected already upper-cased by the caller; only the cell text is
        /// upper-cased here, with the same culture. A null on either side is treated as no match.
        /// </summary>
        private static bool ContainsValue(string lhs, string rhs)
        {
            if (lhs == null || rhs == null)
            {
                return false;
            }

            return lhs.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(rhs);
        }

        /// <summary>
        /// Uses the invariant "yyyy-MM-dd HH:mm" layout regardless of culture, so a filter like "-"
        /// or ":" matches every date and a partial such as a year or hour prefix matches by plain
        /// substring.
        /// </summary>
        private static bool ContainsValue(DateTime lhs, string rhs)
        {
            if (rhs == null)
            {
                return false;
            }

            return lhs.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture).Contains(rhs);
        }

        /// <summary>
        /// Booleans are compared through the localized Yes and No button texts, so the filter must
        /// match that wording in the current language.
        /// </summary>
        private static bool ContainsValue(bool lhs, string rhs)
        {
            return ContainsValue(lhs ? Resources.NonModalDialog_ButtonYes : Resources.NonModalDialog_ButtonNo, rhs);
        }

        private static bool ContainsRandomTargetsValue(bool lhs, string rhs)
        {
            return ContainsValue(lhs ? Resources.OpenTest_Random : @"--", rhs);
        }

        /// <summary>
        /// Formats with the current culture, so the decimal separator follows the user's locale;
        /// for example 1.5 becomes "1,5" under a comma-decimal culture and a filter of "1.5" would
        /// not match it.
        /// </summary>
        private static bool ContainsValue(double lhs, string rhs)
        {
            return ContainsValue(lhs.ToString(System.Threading.Thread.CurrentThread.CurrentCulture), rhs);
        }

        /// <summary>
        /// Modes not listed, including any other enum member, map to an empty string and so never
        /// match a non-empty filter.
        /// </summary>
        private static bool ContainsValue(MeasurementMode lhs, string rhs)
        {
            string res;
            switch (lhs)
            {
                case MeasurementMode.Linear:
                    res = Resources.Tooltip_Linear;
                    break;
                case MeasurementMode.Angular:
                    res = Resources.Tooltip_Angular;
                    break;
                case MeasurementMode.StraightnessLong:
                    res = Resources.OpenTest_StraightnessLong;
                    break;
                case MeasurementMode.StraightnessShort:
                    res = Resources.OpenTest_StraightnessShort;
                    break;
                default:
                    res = string.Empty;
                    break;
            }

            return ContainsValue(res, rhs);
        }

        /// <summary>
        /// Runs as an event handler, so every failure is caught here and reported as a database
        /// load warning instead of escaping the async void method.
        /// </summary>
        private async void HandleLoadTestMethodsRequested(EventArgs obj)
        {
            if (!m_isLoadingTestSummaries)
            {
                try
                {
                    // The busy indicator is shown before the guard flag is set; the finally block
                    // closes it and clears the flag on success or failure, so a failed load never
                    // blocks later requests.
                    m_showBusy.Show();
                    m_showBusy.Message = Resources.Message_Loading;
                    m_isLoadingTestSummaries = true;
                    await LoadTestsAsync();
                }
                catch (Exception)
                {
                    m_interactionService.ShowMessageBox(
                        Resources.Warning_DatabaseLoadFailed,
                        Resources.Title_Warning,
                        MessageBoxButton.OK,
                        MessageBoxImage.Exclamation);
                }
                finally
                {
                    m_showBusy.Close();
                    m_isLoadingTestSummaries = false;
                }
            }
        }

        /// <summary>
        /// Re Creates the test document from the info in the database.
        /// </summary>
        /// <param name="id">ID of the test record to load.</param>
        public async void OpenTestMethodSelected(Guid id)
        {
            m_showBusy.Message = Resources.Message_Loading;
            try
            {
                Task<TestDocument> retrieveMethodTask = m_repository.LoadTestDocumentAsync(id);
                // Passing the task lets the busy indicator follow the load; it is closed later by
                // the data grid timer or navigation, not here.
                m_showBusy.Show(retrieveMethodTask);
                await retrieveMethodTask;

                TestDocument test = retrieveMethodTask.Result;
                var modes = m_laserSystem.SupportedMeasurementModes;

                // Switch the measurement mode first if needed,
                // so the systems can get in order before the rest of the values are assigned.
                if (modes.Contains(test.TestMethod.MeasurementMode))
                {
                    m_laserSystem.ChangeMeasurementMode(test.TestMethod.MeasurementMode);
                }
                else
                {
                    // If the stored mode is not supported, the first supported mode is used; an
                    // empty mode list makes First throw, which falls into the catch and shows the
                    // warning.
                    m_laserSystem.ChangeMeasurementMode(modes.First());
                }

                UpdateTestMethod(test);

                Tests.Clear();

                // The event carries the mode stored in the test, while the copied method takes the
                // laser system's current mode, which can differ when the fallback above was used.
                m_eventAggregator.GetEvent<MeasurementModeChangedEvent>().Publish(test.TestMethod.MeasurementMode);
                m_regionManager.RequestNavigate(RegionNames.MainRegion, "LayoutView");
            }
            catch (Exception)
            {
                m_interactionService.ShowMessageBox(
                    Resources.Warning_DatabaseLoadFailed,
                    Resources.Title_Warning,
                    MessageBoxButton.OK,
                    MessageBoxImage.Exclamation);
            }
        }

        /// <summary>
        /// Writes the loaded test into the shared test document service object in place, so every
        /// other consumer of that service sees the new values without being handed a new instance.
        /// </summary>
        private void UpdateTestMethod(TestDocument test)
        {
            // The axis name is what the method was created with.
            m_testDocumentService.Axis.AxisName = test.TestMethod.AxisDefinition.AxisName;

            // Ensure the axis is right.
            m_testDocumentService.Machine.Axes.Clear();
            // Leaves the machine with exactly one axis, the service's own Axis object, now
            // carrying the loaded axis name.
            m_testDocumentService.Machine.Axes.Add(m_testDocumentService.Axis);

            // Machine Details
            m_testDocumentService.Machine.MachineName = test.MachineDefinition.MachineName;
            m_testDocumentService.Machine.SerialNumber = test.MachineDefinition.SerialNumber;

            // If the document contained an error, then grab the channel Name from the primary measurement.
            // If we ever have multiple measurement errors this needs to be updated.
            if (test.Errors.Count > 0)
            {
                // When the document has no errors the previous primary channel name is kept
                // unchanged.
                m_testDocumentService.PrimaryChannelName = test.Errors[0].ChannelInformation.ChannelName;
            }

            // Also needs to be updated if in the future we allow more than one target value per property.
            m_testDocumentService.MaterialExpansionCoefficient = test.TestMethod.MaterialExpansionCoefficient;
            m_testDocumentService.TargetResolution = test.TestMethod.TargetTemplate.TargetResolution;

            // Pull the values out of the Nominal Targets list into a normal list of doubles.
            IList<double> doubleNominalValues = new List<double>(from x
                                                                   in test.TestMethod.Targets
                                                                 orderby x.Order
                                                                 select x.Value);

            // This is a reference to the service's live test method, not a copy; each assignment
            // below changes shared state immediately.
            TestMethod copyDocument = m_testDocumentService.TestMethod;

            // Get the Measurements.
            copyDocument.AutoDetectAxis = test.TestMethod.AutoDetectAxis;
            // Takes the mode the laser system actually ended up in after the switch in
            // OpenTestMethodSelected, not necessarily the stored one.
            copyDocument.MeasurementMode = m_laserSystem.MeasurementMode;
            // Targets are passed as values sorted by their Order field; for example targets with
            // orders 2, 0, 1 and values 20, 0, 10 become the list 0, 10, 20.
            copyDocument.ModifyTargets(doubleNominalValues);
            copyDocument.TargetTemplate.FirstTarget = test.TestMethod.TargetTemplate.FirstTarget;
            copyDocument.TargetTemplate.LastTarget = test.TestMethod.TargetTemplate.LastTarget;
            copyDocument.TargetTemplate.TargetInterval = test.TestMethod.TargetTemplate.TargetInterval;
            copyDocument.TargetTemplate.TargetResolution = test.TestMethod.TargetTemplate.TargetResolution;
            // The stored period is snapped to one of three fixed values instead of copied; see
            // UpdateAveragingPeriod.
            copyDocument.AveragingPeriod = UpdateAveragingPeriod(test.TestMethod.AveragingPeriod);
            copyDocument.IsBidirectional = test.TestMethod.IsBidirectional;
            copyDocument.MaterialExpansionCoefficient = test.TestMethod.MaterialExpansionCoefficient;
            // Axis auto-detection is only kept for multi-axis mode; any other mode forces it off,
            // overriding the assignment made earlier.
            if (copyDocument.MeasurementMode != MeasurementMode.MultiAxis)
            {
                copyDocument.AutoDetectAxis = false;
            }
            else
            {
                copyDocument.AutoDetectAxis = test.TestMethod.AutoDetectAxis;
            }

            copyDocument.NumberOfRuns = test.TestMethod.NumberOfRuns;
            copyDocument.Overrun = test.TestMethod.Overrun;
            copyDocument.TargetSequenceKind = test.TestMethod.TargetSequenceKind;

            // Get the Trigger Details
            copyDocument.TriggerSettings.TriggerDwell = test.TestMethod.TriggerSettings.TriggerDwell;
            copyDocument.TriggerSettings.TriggerMode = test.TestMethod.TriggerSettings.TriggerMode;
            copyDocument.TriggerSettings.TriggerStability = test.TestMethod.TriggerSettings.TriggerStability;
            copyDocument.TriggerSettings.TriggerWidth = test.TestMethod.TriggerSettings.TriggerWidth;
            copyDocument.TriggerSettings.TriggerPeriod = test.TestMethod.TriggerSettings.TriggerPeriod;

            copyDocument.TriggerSettings.TriggerLimit = test.TestMethod.TriggerSettings.TriggerLimit;

            copyDocument.IsMaterialTemperatureFixed = test.TestMethod.IsMaterialTemperatureFixed;

            copyDocument.FixedMaterialTemperature = test.TestMethod.FixedMaterialTemperature;

            // Runs after all copying so the settings reflect the loaded method, including the
            // target count produced by ModifyTargets.
            UpdateTestDocumentSettings(m_testDocumentService);

            // Broadcast the changed test method.
            TestMethodChangedEventArgs arg = new TestMethodChangedEventArgs(m_testDocumentService.TestMethod);
            // The method changed event is published before the sequence event, so listeners to the
            // sequence event already see the new method.
            m_eventAggregator.GetEvent<TestMethodChangedEvent>().Publish(arg);
            m_eventAggregator.GetEvent<TargetSequenceGeneratedEvent>().Publish(EventArgs.Empty);
        }

        /// <summary>
        /// Buckets a stored period into three fixed outputs: 2 gives 3.7007, 0.5 gives 0.4625, and
        /// 0 or any negative value gives 0. Exactly 1 falls in the middle bucket, and NaN fails
        /// both comparisons and gives 0.
        /// </summary>
        private static double UpdateAveragingPeriod(double period)
        {
            double result;
            if (period > 1)
            {
                result = 3.7007;
            }
            else if (period > 0)
            {
                result = 0.4625;
            }
            else
            {
                result = 0;
            }

            return result;
        }

        /// <summary>
        /// Updates the test document settings.
        /// </summary>
        /// <param name="testDocumentService">The test document service.</param>
        private static void UpdateTestDocumentSettings(ITestDocumentService testDocumentService)
        {
            // Copies the current method into the default settings object, one value per setting;
            // no save call is made here.
            Settings.Default.TriggerDwell = testDocumentService.TestMethod.TriggerSettings.TriggerDwell;
            Settings.Default.TriggerMode = testDocumentService.TestMethod.TriggerSettings.TriggerMode;
            Settings.Default.TriggerStability = testDocumentService.TestMethod.TriggerSettings.TriggerStability;
            Settings.Default.TriggerWidth = testDocumentService.TestMethod.TriggerSettings.TriggerWidth;
            Settings.Default.TriggerPeriod = testDocumentService.TestMethod.TriggerSettings.TriggerPeriod;
            Settings.Default.AxisName = testDocumentService.TestMethod.AxisDefinition.AxisName;
            Settings.Default.FirstTarget = testDocumentService.TestMethod.TargetTemplate.FirstTarget;
            Settings.Default.IsBidirectional = testDocumentService.TestMethod.IsBidirectional;
            Settings.Default.LastTarget = testDocumentService.TestMethod.TargetTemplate.LastTarget;
            Settings.Default.MachineName = testDocumentService.Machine.MachineName;
            Settings.Default.MachineSerialNumber = testDocumentService.Machine.SerialNumber;
            Settings.Default.MachineTargetResolution = testDocumentService.TargetResolution;
            Settings.Default.MaterialExpansionCoefficient = testDocumentService.MaterialExpansionCoefficient;
            Settings.Default.NumberOfRuns = testDocumentService.TestMethod.NumberOfRuns;
            // Stores the number of targets now in the method, which is the count passed to
            // ModifyTargets when called from UpdateTestMethod.
            Settings.Default.NumberOfTargetsPerRun = testDocumentService.TestMethod.Targets.Count;
            Settings.Default.Overrun = testDocumentService.TestMethod.Overrun;
            Settings.Default.TargetInterval = testDocumentService.TestMethod.TargetTemplate.TargetInterval;
            Settings.Default.TargetSequenceKind = testDocumentService.TestMethod.TargetSequenceKind;
        }

        /// <summary>
        /// Loads the test summaries and refreshes the displayed list.
        /// </summary>
        /// <returns>The loading task.</returns>
        public async Task LoadTestsAsync()
        {
            // The source is chosen by the flag at call time; the result replaces the whole
            // unfiltered list and the current search filter is then re-applied to it.
            if (BrowseOther)
            {
                m_completeTestList = await m_testBrowser.BrowseOther();
            }
            else
            {
                m_completeTestList = await m_testBrowser.Browse();
            }

            UpdateTestList();
        }

        /// <summary>
        /// Invoked by the view when the grid is about to populate; starting the idle timer delays
        /// closing the busy indicator until the dispatcher has no higher priority work left.
        /// </summary>
        private void HandleAwaitDataGridReady()
        {
            m_DispatchTimer.Start();
        }

        private void DataGridReady(Object sender, EventArgs e)
        {
            // The sender is the timer created in the constructor; stopping it first keeps it from
            // ticking again at the next idle moment.
            DispatcherTimer timer = (DispatcherTimer)sender;
            timer.Stop();
            m_showBusy.Close();
        }
    }
}
