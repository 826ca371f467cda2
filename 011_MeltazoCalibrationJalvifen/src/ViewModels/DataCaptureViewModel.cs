/*
 * Drives the data-capture screen of a calibration run: it starts a test, gathers the errors the
 * test runner captures, lets the user edit targets while a run is live, and saves the result or
 * hands it off for analysis. HandleRunTest sets up a test document and its capture points, then
 * asks the test runner to run it. The runner reports back through the ErrorCaptured and
 * SignDetectionComplete events and through Report. Each of these posts its UI changes through one
 * stored SynchronizationContext. Save, analyze and closing prompts share the m_canSave,
 * m_canAnalyze and TestState flags, and TestState's string values decide whether a test counts as
 * running.
 */
namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Linq;
    using System.Media;
    using System.Text.RegularExpressions;
    using System.Threading;
    using System.Threading.Tasks;
    using System.Windows;
    using System.Windows.Input;

    using Microsoft.Practices.Prism.PubSubEvents;

    using Meltazo.Calibration.Jalvifen.Api;
    using Meltazo.Calibration.Jalvifen.Data;
    using Meltazo.Calibration.Jalvifen.Infrastructure;
    using Meltazo.Calibration.Jalvifen.Models;
    using Meltazo.Calibration.Jalvifen.Models.TestRunner;
    using Meltazo.Calibration.Jalvifen.Properties;
    using Meltazo.Calibration.Jalvifen.Services;
    using Meltazo.Calibration.Jalvifen.Views.Behaviours;
    using Meltazo.Calibration.Jalvifen.Views.Commands;
    using Meltazo.Calibration.Jalvifen.Views.Controls;
    using Meltazo.Calibration.Sensors;
    using Meltazo.Calibration.UnitService.Interface;
    using Meltazo.Calibration.Devices.XC;

    using Measurement = Meltazo.Calibration.UnitService.Interface.Measurement;

    using TestRunner = Meltazo.Calibration.Jalvifen.Models.TestRunner;

    /// <summary>
    /// View model that also serves as the IProgress sink handed to the test runner. Its public
    /// collections are bound to the grid and graph, and most of its state changes are announced
    /// through RaisePropertyChanged with literal property names.
    /// </summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Removing functionality would reduce cohesion of class")]
    public class DataCaptureViewModel : ViewModelBase, IProgress<TestProgress>
    {
        private IUnit m_metres;
        private IUnit m_radians;
        private ILaserSystem m_laser;
        private IDeviceService<IXCDevice> m_weatherStationService;
        private ITestDocumentService m_testDocumentService;
        private TestRunner.ITestRunnerFactory m_testRunnerFactory;
        private IInteractionService m_interactionService;
        private ILonsbroughService m_lonsbroughService;
        private IUnitService m_unitService;
        private SynchronizationContext m_context;
        private ITestDocumentRepository m_repository;
        private IEventAggregator m_eventAggregator;
        private IEnvironmentLoggingService m_environmentLogger;
        private IShowBusy m_showBusy;
        private HomeCommand m_homeCommand;
        private SaveTestMethodCommand m_saveTestMethodCommand;
        private StartTestCommand m_runTestCommand;
        private AsyncCommand m_saveTestCommand;
        private StrongRefDelegateCommand m_analyzeCommand;
        private IMouseTriggerHandler m_mouseTriggerHandler;
        /// <summary>
        /// Names of the weather sensors attached at the start of the current run. A laser warning
        /// whose device is in this list is treated as a detached sensor.
        /// </summary>
        private IList<string> m_connectedWeatherSensors = new List<string>();
        /// <summary>
        /// Completion source for the pending one-shot wait on the next laser reading.
        /// NextReadingTaken replaces it on each call, so only the most recent wait gets completed.
        /// </summary>
        private TaskCompletionSource<object> m_nextReadingTask;
        /// <summary>
        /// Cancels the non-modal dialog that warns about a detached XC device. It is cancelled when
        /// the station reconnects or when the run ends, which closes that dialog.
        /// </summary>
        private CancellationTokenSource m_nonModalXCDetachedCts;
        /// <summary>
        /// Cancels the non-modal dialog that warns about a detached sensor. It is set only while
        /// that dialog is open, and CloseNonModalTestWindows clears it at the end of a run.
        /// </summary>
        private CancellationTokenSource m_nonModalSensorDetachedCts;
        /// <summary>
        /// m_sensorWarningIsShown is true while the sensor dialog is open. m_sensorWarningHasShown
        /// limits that dialog to one showing per run and is reset by CheckForSystemWarnings.
        /// </summary>
        private bool m_sensorWarningIsShown;
        private bool m_sensorWarningHasShown;
        /// <summary>
        /// Holds the live target editing setting, which is combined with the saved flag below. Once
        /// the current test has been saved, its targets can no longer be edited.
        /// </summary>
        private bool m_liveEditingTargetsEnabled;
        private bool m_theCurrentTestHasBeenSaved;

        /// <summary>
        /// This semaphore is static, so it is shared by every instance, and its count of one lets
        /// only one closing handler run its prompt and save logic at a time.
        /// </summary>
        private static SemaphoreSlim saveLock = new SemaphoreSlim(1, 1);

        private bool m_hasTriggerProgress;
        private bool m_canSave;
        private bool m_canAnalyze;
        private string m_testState;
        private int m_totalNumberOfRuns;
        private int m_totalNumberOfTargets;
        private int m_nextTargetIndex;
        private double m_triggerPercentComplete;
        private double m_percentComplete;

        private bool m_dispalyIsoChannelNames;

        public IAsyncCommand RunTest
        {
            get
            {
                return m_runTestCommand;
            }
        }

        public IAsyncCommand SaveTest
        {
            get
            {
                return m_saveTestCommand;
            }
        }

        public ICommand Analyze
        {
            get
            {
                return m_analyzeCommand;
            }
        }

        public ObservableCapturePointCollection CapturePoints { get; }

        public ObservableCollection<SelectableErrorChannel> Channels { get; private set; }

        public ObservableDataCaptureColumnsCollection DataCaptureHeadings { get; private set; }

        public bool HasTriggerProgress
        {
            get
            {
                return m_hasTriggerProgress;
            }

            private set
            {
                m_hasTriggerProgress = value;
                RaisePropertyChanged("HasTriggerProgress");
            }
        }

        /// <summary>
        /// Stores the dependencies and builds the bound collections, then wires up events and
        /// commands. PopulateChannels needs CapturePoints and DataCaptureHeadings to exist first,
        /// because it clears heading columns and, through SelectedChannel, writes
        /// CapturePoints.SelectedChannel.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Removing functionality would reduce cohesion of class")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "System.Windows.Application.get_Current", Justification = "Code has been reviewed")]
        public DataCaptureViewModel(
            ILaserSystem laser,
            ITestDocumentService testDocumentService,
            TestRunner.ITestRunnerFactory testRunnerFactory,
            IInteractionService interactionService,
            IUnitService unitService,
            ITestDocumentRepository repository,
            IEventAggregator eventAggregator,
            IEnvironmentLoggingService environmentLoggingService,
            IDeviceService<IXCDevice> weatherStationService,
            StartTestCommand startTestCommand,
            ILonsbroughService analysisService,
            IShowBusy showBusy,
            IMouseTriggerHandler mouseTriggerHandler,
            HomeCommand homeCommand,
            SaveTestMethodCommand saveTestMethodCommand)
        {
            // Validate arguments
            Guard.ArgumentNotNull(laser, "laser");
            Guard.ArgumentNotNull(testDocumentService, "testDocumentService");
            Guard.ArgumentNotNull(testRunnerFactory, "testRunnerFactory");
            Guard.ArgumentNotNull(interactionService, "interactionService");
            Guard.ArgumentNotNull(unitService, "unitService");
            Guard.ArgumentNotNull(repository, "repository");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            Guard.ArgumentNotNull(environmentLoggingService, "environmentLoggingService");
            Guard.ArgumentNotNull(weatherStationService, "weatherStationService");
            Guard.ArgumentNotNull(startTestCommand, "startTestCommand");
            Guard.ArgumentNotNull(analysisService, "analysisService");
            Guard.ArgumentNotNull(showBusy, "showBusy");
            Guard.ArgumentNotNull(mouseTriggerHandler, "mouseTriggerHandler");
            Guard.ArgumentNotNull(homeCommand, "homeCommand");
            Guard.ArgumentNotNull(saveTestMethodCommand, "saveTestMethodCommand");

            // Init private members
            m_laser = laser;
            m_testDocumentService = testDocumentService;
            m_testRunnerFactory = testRunnerFactory;
            m_interactionService = interactionService;
            m_unitService = unitService;
            m_repository = repository;
            m_eventAggregator = eventAggregator;
            m_weatherStationService = weatherStationService;
            m_environmentLogger = environmentLoggingService;
            m_lonsbroughService = analysisService;
            m_runTestCommand = startTestCommand;
            m_showBusy = showBusy;
            m_mouseTriggerHandler = mouseTriggerHandler;
            m_homeCommand = homeCommand;
            m_saveTestMethodCommand = saveTestMethodCommand;

            // Without a current context, such as when no UI thread created this object, a plain
            // SynchronizationContext is used, and its Post queues work to the thread pool.
            m_context = SynchronizationContext.Current ?? new SynchronizationContext();

            // When no WPF Application object exists, the main window's closing is not hooked at
            // all.
            if (Application.Current != null)
            {
                Application.Current.MainWindow.Closing += MainWindowClosing;
            }

            // The laser raises low-accuracy warnings, and Instrument_WarningOccurred also treats
            // these as reports of a detached device or sensor.
            m_laser.LowAccuracyOccurred += Instrument_WarningOccurred;

            eventAggregator.GetEvent<LocaleUnitChangedEvent>().Subscribe(HandleLocaleUnitChanged);

            eventAggregator.GetEvent<ErrorNamingConventionChangedEvent>().Subscribe(HandleErrorNamingConventionChanged);

            // Raw readings and targets are stored in metres and radians. These two units are the
            // base for every conversion to locale units in this class.
            m_metres = unitService.FindUnit("metres", "UT_LENGTH");

            m_radians = unitService.FindUnit("radians", "UT_ANGLE");

            CapturePoints = new ObservableCapturePointCollection();
            CapturePoints.ErrorUnit = unitService.FindLocaleUnit("UT_LENGTH", "Error");
            CapturePoints.TargetUnit = unitService.FindLocaleUnit("UT_LENGTH", "Target");
            // The initial graph channel is fixed here, and PopulateChannels replaces it straight
            // afterwards with the primary channel or the earlier selection.
            CapturePoints.SelectedChannel = "XTX";
            DataCaptureHeadings = SetupDataCaptureHeadings();

            Channels = new ObservableCollection<SelectableErrorChannel>();
            PopulateChannels();

            eventAggregator.GetEvent<ChannelChangedEvent>().Subscribe(HandleChannelChanged);

            // TestState starts as idle, so TestRunning is false until the runner reports another
            // state.
            TestState = "TestStates_TestIdle";
            HasTriggerProgress = false;

            // Command dependencies
            saveTestMethodCommand.RegisterCanExecute(() => !TestRunning());
            // The save-method command, the run command and both local commands each get a
            // can-execute check. The local ones read m_canSave and m_canAnalyze, and CanSave and
            // CanAnalyze refresh them.
            m_runTestCommand.RegisterMethod(HandleRunTest, CanRunTest);
            m_saveTestCommand = AsyncCommandFactory.Create(HandleSaveTest, CanSaveTest);
            m_analyzeCommand = new StrongRefDelegateCommand(HandleAnalyze, CanAnalyze);

            // These subscriptions make the run command re-check CanRunTest whenever the connection
            // status changes or a new reading arrives.
            SubscribeToLaserEvents();

            eventAggregator.GetEvent<TestMethodChangedEvent>().Subscribe(HandleTestMethodChanged);

            // Detect navigation away from this view
            eventAggregator.GetEvent<RegionNavigationRequestedEvent>().Subscribe(HandleRegionNavigationRequest);

            eventAggregator.GetEvent<ThemeChangedEvent>().Subscribe(HandleThemeChanged);

            // Live editing starts off and unsaved, and UpdateUnits later reloads the enabled flag
            // from the settings.
            UpdateLiveTargetEditAbility(m_liveEditingTargetsEnabled, false);

            m_canAnalyze = false;
        }

        private void HandleErrorNamingConventionChanged(EventArgs obj)
        {
            // Setting DisplayIsoChannelNames also rebuilds the channel list and headings.
            DisplayIsoChannelNames = Settings.Default.DisplayIsoChannelNames;
        }

        private void HandleThemeChanged(EventArgs obj)
        {
            // A theme change only makes the headings re-evaluate what they display, and the column
            // set stays as it is.
            DataCaptureHeadings.InvalidateDataCaptureHeadings();
        }

        /// <summary>
        /// Builds the four fixed leading columns: run, target, direction and target value.
        /// PopulateChannels appends one error-channel column per channel after them and clears only
        /// those columns.
        /// </summary>
        private static ObservableDataCaptureColumnsCollection SetupDataCaptureHeadings()
        {
            return new ObservableDataCaptureColumnsCollection()
                                            {
                                                new DataCaptureHeadings
                                                    {
                                                        HeaderType = DataCaptureHeaderType.RunIndex
                                                    },
                                                new DataCaptureHeadings
                                                    {
                                                        HeaderType = DataCaptureHeaderType.TargetIndex
                                                    },
                                                new DataCaptureHeadings
                                                    {
                                                        HeaderType = DataCaptureHeaderType.Direction,
                                                        HeaderText = Resources.DataCapture_Direction
                                                    },
                                                new DataCaptureHeadings
                                                    {
                                                        HeaderType = DataCaptureHeaderType.TargetValue,
                                                    }
                                            };
        }

        /// <summary>
        /// A channel change switches the graph's error unit and channel name, then tells bindings
        /// that CapturePoints changed.
        /// </summary>
        private void HandleChannelChanged(ChannelChangedEventArgs e)
        {
            UpdateGraphErrorChannel(e);
            RaisePropertyChanged("CapturePoints");
        }

        /// <summary>
        /// Handles the main window closing by always cancelling the close and then deciding for
        /// itself whether to shut the application down. The semaphore is taken before any prompt
        /// and released in the finally block, so a second close request waits until the first one
        /// is done.
        /// </summary>
        public async void MainWindowClosing(object sender, CancelEventArgs e)
        {
            // CheckSaveLock sets Cancel before it waits. If the lock is busy the handler returns
            // with the close already cancelled, and if the lock is free the code runs on
            // synchronously to the next line.
            await CheckSaveLock(e);

            // Cancel stays true, so the window never closes by itself. Exiting happens only
            // through Application.Current.Shutdown at the end of this method.
            e.Cancel = true;

            try
            {
                bool wantToSave = false;
                bool exit = true;

                // In the calibration state the application never exits from here. A running test
                // with nothing captured asks Yes or No, and captured data asks Yes, No or Cancel,
                // where only Cancel keeps the application open.
                if (TestState == "TestStates_Calibration")
                {
                    exit = false;
                }
                else if (TestRunning() && !HasDataToSave())
                {
                    MessageBoxResult result = m_interactionService.ShowMessageBox(
                       Resources.Dialog_TestInProgressSureToExit,
                       Resources.Dialog_Title_ApplicationClosing,
                       MessageBoxButton.YesNo,
                       MessageBoxImage.Question);

                    if (result == MessageBoxResult.No)
                    {
                        exit = false;
                    }
                }
                else if (HasDataToSave())
                {
                    // With data present but saving disabled and no run in progress, which is the
                    // state after a save or after a declined prompt, the application exits without
                    // asking.
                    if (m_canSave || TestRunning())
                    {
                        MessageBoxResult result = m_interactionService.ShowMessageBox(
                            Resources.SaveTest_Message,
                            Resources.Dialog_Title_ApplicationClosing,
                            MessageBoxButton.YesNoCancel,
                            MessageBoxImage.Question);

                        if (result == MessageBoxResult.Yes)
                        {
                            wantToSave = true;
                        }
                        else if (result == MessageBoxResult.Cancel)
                        {
                            exit = false;
                        }
                    }
                }

                if (wantToSave)
                {
                    if (TestRunning())
                    {
                        // A running test is cancelled and its execution awaited before saving, so
                        // the saved document no longer changes. Cancellation is expected and
                        // swallowed here.
                        RunTest.CancelCommand.Execute(null);
                        try
                        {
                            await m_runTestCommand.Execution.Task;
                        }
                        catch (OperationCanceledException)
                        {
                        }
                    }

                    // A failed save shows its own warning and returns false, and the application
                    // then stays open.
                    bool saved = await HandleSaveTest();

                    if (!saved)
                    {
                        exit = false;
                    }
                }

                if (exit && (Application.Current != null))
                {
                    Application.Current.Shutdown();
                }
            }
            finally
            {
                saveLock.Release();
            }
        }

        /// <summary>
        /// The wait is asynchronous so the UI thread is not blocked. A close request that arrives
        /// while the lock is held stays cancelled.
        /// </summary>
        private async Task CheckSaveLock(CancelEventArgs e)
        {
            e.Cancel = true;
            await saveLock.WaitAsync();
            e.Cancel = false;
        }

        /// <summary>
        /// Offers to save, then navigates home. If saving failed, the user may discard the data,
        /// which turns off save and analyze, and still navigate, or choose No and stay on this
        /// view.
        /// </summary>
        private async void HandleRegionNavigationRequest(EventArgs args)
        {
            try
            {
                await DisplaySaveRequest();
                m_homeCommand.Execute(null);
            }
            catch (RepositoryException)
            {
                if (m_interactionService.ShowMessageBox(
                    Resources.Warning_DatabaseSaveFailedDuringNavigation,
                    Resources.Title_Warning,
                    MessageBoxButton.YesNo,
                    MessageBoxImage.Exclamation) == MessageBoxResult.Yes)
                {
                    CanSave(false);
                    CanAnalyze(false);
                    m_homeCommand.Execute(null);
                }
            }
        }

        /// <summary>
        /// Data only counts as present when the first capture point has at least one error. With no
        /// capture points it returns false.
        /// </summary>
        private bool HasDataToSave()
        {
            return CapturePoints.Count > 0 && CapturePoints.First().Errors.Count > 0;
        }

        /// <summary>
        /// Asks only when saving is enabled and data is present, and turns any save failure into
        /// RepositoryException for the caller. Either way it then turns off save and analyze, so
        /// later calls do not prompt again for the same data.
        /// </summary>
        private async Task DisplaySaveRequest()
        {
            if (SaveTest.CanExecute(null) && HasDataToSave())
            {
                if (m_interactionService.ShowMessageBox(
                    Resources.SaveTest_Message,
                    Resources.SaveTest_Title,
                    MessageBoxButton.YesNo,
                    MessageBoxImage.Question)
                    == MessageBoxResult.Yes)
                {
                    try
                    {
                        await TrySaveTest();
                    }
                    catch (Exception)
                    {
                        throw new RepositoryException();
                    }
                }
            }

            // We don't need to be asked every time a new session is selected
            CanSave(false);
            CanAnalyze(false);

            RaisePropertyChanged("LiveEditingTargetsEnabled");
        }

        private void HandleTestMethodChanged(EventArgs obj)
        {
            // Captured data is cleared only when the last run failed, completed or was aborted.
            // The units and channels are always rebuilt for the new method.
            if ((m_testState == "TestStates_TestFailed") || (m_testState == "TestStates_TestCompleted") || (m_testState == "TestStates_TestAborted"))
            {
                ClearTestData();
            }

            UpdateUnits();
            PopulateChannels();
            RaisePropertyChanged("MeasurementMode");
        }

        /// <summary>
        /// Changes target index to a value in the locale target unit, stores it in metres in the
        /// test method, and shifts the already captured errors on linear channels to match.
        /// Example: a target that was 0.500 m and is now entered as 502 mm gives newTarget 0.502 m
        /// and targetDifference +0.002 m.
        /// </summary>
        public void EditTarget(int index, double editedTarget)
        {
            IUnit targetUnit = m_unitService.FindLocaleUnit("UT_LENGTH", "Target");
            Measurement editedTargetMeasurement = new Measurement(editedTarget, targetUnit); // Local to Metres
            double previousTarget = m_testDocumentService.Current.TestMethod.TargetSequence[index].Value;
            double newTarget = editedTargetMeasurement.ToUnit(m_metres).Quantity;
            m_testDocumentService.Current.TestMethod.TargetSequence[index].Value = newTarget;

            double targetDifference = newTarget - previousTarget;

            // Capture points are adjusted only when one exists at index and it has a default
            // channel. Otherwise only the stored target changes.
            if (CapturePoints.Count > index && CapturePoints[index].DefaultChannel != null)
            {
                // Check to see if x linear - to allow preset adjust
                string channel = CapturePoints[index].DefaultChannel.ChannelName;
                // Finds this channel's error in the point and its position. The same position is
                // then used in every later capture point's Errors list.
                ChannelError linearError = CapturePoints[index].Errors.FirstOrDefault(x => x.ChannelName == channel);
                int errorIndex = CapturePoints[index].Errors.IndexOf(linearError);

                CapturePoints[index].Target.Value = editedTargetMeasurement;

                // The document's errors for this channel are filtered lazily. Element i is taken
                // to belong to capture point i and is changed only while i is within that list's
                // count.
                var errorList = m_testDocumentService.Current.Errors.Where(x => x.ChannelInformation.ChannelName == channel);

                // Only X, Y and Z linear channels have their errors shifted. For other channels
                // only the target value is replaced.
                if (IsLinearChannel(CapturePoints[index].DefaultChannel.ChannelName))
                {
                    Measurement targetDifMeasurement = new Measurement(targetDifference, m_metres);

                    // Editing the first target moves the laser preset by the difference and adds
                    // the difference to every later error that was not missed. Example: first
                    // target moved by +0.001 m means each later captured error goes up by 0.001 m.
                    if (index == 0)
                    {
                        m_laser.AdjustPreset(targetDifference);
                        linearError = CapturePoints[0].Errors[errorIndex];
                        CapturePoints[0].Errors[errorIndex] = linearError;

                        for (int i = 1; i < CapturePoints.Count(); i++)
                        {
                            if (CapturePoints[i].Errors.Count() > errorIndex)
                            {
                                linearError = CapturePoints[i].Errors[errorIndex];
                                if (!linearError.IsMissed)
                                {
                                    linearError.Value += targetDifMeasurement;
                                    CapturePoints[i].Errors[errorIndex] = linearError;

                                    if (i < errorList.Count())
                                    {
                                        errorList.ElementAt(i).Value += targetDifference;
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        // Editing any other target changes only that target's own error, which is
                        // reduced by the difference. Example: +0.002 m on target 3 lowers that
                        // error by 0.002 m. A missed error is left alone.
                        if (!linearError.IsMissed)
                        {
                            linearError.Value -= targetDifMeasurement;
                            CapturePoints[index].Errors[errorIndex] = linearError;

                            if (index < errorList.Count())
                            {
                                errorList.ElementAt(index).Value -= targetDifference;
                            }
                        }
                    }

                    // The linear branch returns here, so the re-store below runs only for channels
                    // that are not linear.
                    return;
                }

                linearError = CapturePoints[index].Errors[errorIndex];
                CapturePoints[index].Errors[errorIndex] = linearError;
            }
        }

        private static bool IsLinearChannel(string channel)
        {
            // Matches an axis letter, then T, then the same letter, anywhere in the name. XTX and
            // YTY match, and XTY does not.
            var regEx = new Regex(@"([XYZ])T\1");
            return regEx.IsMatch(channel);
        }

        /// <summary>
        /// Resets the grid, the progress values and the run counts, and puts the state back to
        /// idle, which makes TestRunning false.
        /// </summary>
        private void ClearTestData()
        {
            CapturePoints.Clear();
            PercentComplete = 0.0;
            TestState = "TestStates_TestIdle";
            TriggerPercentComplete = 0.0;
            TotalNumberOfRuns = 0;
            TotalNumberOfTargets = 0;
        }

        /// <summary>
        /// Called when the locale units change. It updates each channel's unit, the graph units and
        /// the unit symbols on the error-channel headings, with angular channels getting the
        /// angular error unit.
        /// </summary>
        private void HandleLocaleUnitChanged(IUnitService unitService)
        {
            IUnit errorUnit = m_unitService.FindLocaleUnit("UT_LENGTH", "Error");
            IUnit angularUnit = m_unitService.FindLocaleUnit("UT_ANGLE", "AngularError");

            foreach (SelectableErrorChannel channel in Channels)
            {
                channel.Unit = IsAngularChannel(channel.ChannelName) ? angularUnit : errorUnit;
            }

            UpdateUnits();

            foreach (ErrorChannelDataCaptureHeading errorChannel in DataCaptureHeadings.Where(x => x.HeaderType == DataCaptureHeaderType.ErrorChannel))
            {
                errorChannel.UnitSymbol = IsAngularChannel(errorChannel.ChannelName) ? angularUnit.Symbol : errorUnit.Symbol;
            }
        }

        /// <summary>
        /// Picks the graph's error and target units from the test method. Multi-axis mode takes the
        /// error unit from the selected channel, so a channel must be selected by then. Time is
        /// used as the target unit only when all targets share one value and the trigger is time
        /// based.
        /// </summary>
        private void UpdateUnits()
        {
            IUnit errorUnit = m_unitService.FindLocaleUnit("UT_LENGTH", "Error");
            IUnit angularUnit = m_unitService.FindLocaleUnit("UT_ANGLE", "AngularError");
            IUnit timeUnit = m_unitService.FindLocaleUnit("UT_TIME", "TargetTime");
            IUnit lengthUnit = m_unitService.FindLocaleUnit("UT_LENGTH", "Target");

            if (m_testDocumentService.TestMethod.MeasurementMode == MeasurementMode.Angular)
            {
                CapturePoints.ErrorUnit = angularUnit;
            }
            else if (m_testDocumentService.TestMethod.MeasurementMode == MeasurementMode.MultiAxis)
            {
                ChannelChangedEventArgs e = new ChannelChangedEventArgs(SelectedChannel.ChannelName, SelectedChannel.Unit);
                UpdateGraphErrorChannel(e);
            }
            else
            {
                CapturePoints.ErrorUnit = errorUnit;
            }

            if (ContainsOneTarget(m_testDocumentService.TestMethod.Targets) && m_testDocumentService.TestMethod.TriggerSettings.TriggerMode == "TimeBased")
            {
                // Example: targets 0, 0, 0 with a TimeBased trigger give a time axis. Targets 0
                // and 100 stay on a length axis.
                CapturePoints.TargetUnit = timeUnit;
            }
            else
            {
                CapturePoints.TargetUnit = lengthUnit;
            }

            // This reloads the live editing setting, so it also runs each time the method or units
            // change.
            UpdateLiveTargetEditAbility(Settings.Default.LiveEditingTargetsAllowed, m_theCurrentTestHasBeenSaved);

            RaisePropertyChanged("CapturePoints");
        }

        /// <summary>
        /// Runs on the laser's thread, so both dialogs are posted to the UI context. A single
        /// warning can trigger both of them.
        /// </summary>
        private void Instrument_WarningOccurred(object sender, WarningEventArgs e)
        {
            // Warnings are ignored unless the run's cancel command can execute.
            if (!RunTest.CancelCommand.CanExecute(null))
            {
                return;
            }

            // Angular and straightness measurements do not use the weather station, so detach
            // warnings are ignored in those modes.
            if (IsAngularMode() || IsStraightnessMode())
            {
                return;
            }

            if (e.Device.Contains("XC"))
            {
                // If XC Device then disconnection will be recorded as a warning
                m_context.Post(
                    x =>
                    {
                        ShowXCDetachedWarningDialog(e.Device);
                    },
                    null);
            }

            // A sensor warning is shown only for sensors that were attached at the start of the
            // run, and only while the station itself is still connected.
            if (m_connectedWeatherSensors.Contains(e.Device) && m_weatherStationService.Current.ConnectionStatus == ConnectionStatus.Connected)
            {
                m_context.Post(
                    x =>
                    {
                        ShowSensorDetachedWarningDialog(e.Warning);
                    },
                    null);
            }
        }

        /// <summary>
        /// Returns false when the laser system is not an IXLLaserSystem, so the mode checks only
        /// apply to that kind of system.
        /// </summary>
        private bool IsAngularMode()
        {
            IXLLaserSystem xl = m_laser as IXLLaserSystem;

            return xl != null && xl.MeasurementMode == MeasurementMode.Angular;
        }

        private bool IsStraightnessMode()
        {
            IXLLaserSystem xl = m_laser as IXLLaserSystem;

            return xl != null && (xl.MeasurementMode == MeasurementMode.StraightnessShort || xl.MeasurementMode == MeasurementMode.StraightnessLong);
        }

        /// <summary>
        /// Returns the first channel flagged as selected, or null if none is. The setter needs a
        /// non-null value whose name is in Channels. It clears every flag, then selects the entry
        /// whose name matches exactly in ordinal comparison.
        /// </summary>
        public SelectableErrorChannel SelectedChannel
        {
            get
            {
                return Channels.FirstOrDefault(s => s.IsSelected);
            }

            set
            {
                foreach (SelectableErrorChannel channel in Channels)
                {
                    channel.IsSelected = false;
                }

                CapturePoints.SelectedChannel = value.ChannelName;
                Channels.FirstOrDefault(s => string.Compare(s.ChannelName, value.ChannelName, System.StringComparison.Ordinal) == 0).IsSelected = true;
            }
        }

        /// <summary>
        /// Rebuilds the channel list and the error columns. Single-axis modes get only the primary
        /// channel, and multi-axis gets every available channel with a column index that follows
        /// its order. A multi-axis selection survives the rebuild if its channel is still present,
        /// and otherwise the primary channel is selected.
        /// </summary>
        private void PopulateChannels()
        {
            // When no earlier name is kept, this empty name matches no channel, so the primary
            // channel is picked.
            string previousChannelName = string.Empty;

            if (MeasurementMode == MeasurementMode.MultiAxis && SelectedChannel != null)
            {
                previousChannelName = SelectedChannel.ChannelName;
            }

            Channels.Clear();
            DataCaptureHeadings.ClearErrorChannelColumns();

            IEnumerable<ChannelInformation> availableChannels = m_laser.AvailableChannels;

            if (MeasurementMode != MeasurementMode.MultiAxis)
            {
                CreateSelectableErrorChannel(m_laser.PrimaryChannel);
                DataCaptureHeadings.AddErrorChannelColumn(CreateErrorChannelColumn(m_laser.PrimaryChannel, 0));
            }
            else
            {
                var newColumns = new List<IDataCaptureHeading>();

                for (int i = 0; i < availableChannels.Count(); i++)
                {
                    ChannelInformation availablechannel = availableChannels.ElementAt(i);

                    CreateSelectableErrorChannel(availablechannel);
                    newColumns.Add(CreateErrorChannelColumn(availablechannel, i));
                }

                DataCaptureHeadings.AddErrorChannelColumnRange(newColumns);
            }

            if (Channels.Where(x => x.ChannelName == previousChannelName).FirstOrDefault() != null)
            {
                SetSelectedChannel(previousChannelName);
            }
            else
            {
                SetSelectedChannel(m_laser.PrimaryChannel.ChannelName);
            }

            RaisePropertyChanged("Channels");
            RaisePropertyChanged("DataCaptureHeadings");
            RaisePropertyChanged("SelectedChannel");
            RaisePropertyChanged("IsChannelSelectionEnabled");
        }

        private ErrorChannelDataCaptureHeading CreateErrorChannelColumn(ChannelInformation channel, int index)
        {
            IUnit errorUnit = m_unitService.FindLocaleUnit("UT_LENGTH", "Error");
            IUnit angularUnit = m_unitService.FindLocaleUnit("UT_ANGLE", "AngularError");

            return new ErrorChannelDataCaptureHeading
            {
                HeaderType = DataCaptureHeaderType.ErrorChannel,
                ChannelName = channel.ChannelName,
                UnitSymbol = IsAngularChannel(channel.ChannelName) ? angularUnit.Symbol : errorUnit.Symbol,
                ChannelIndex = index
            };
        }

        /// <summary>
        /// Needs a channel with the given name to exist. Assigning SelectedChannel also clears
        /// every other flag and updates the graph's channel.
        /// </summary>
        private void SetSelectedChannel(string channelName)
        {
            var selectedChannel = Channels.Where(x => x.ChannelName == channelName).FirstOrDefault();

            selectedChannel.IsSelected = true;
            SelectedChannel = selectedChannel;
        }

        /// <summary>
        /// Angular channels get the locale angular error unit, and every other name gets the length
        /// error unit.
        /// </summary>
        private void CreateSelectableErrorChannel(ChannelInformation availableChannel)
        {
            IUnit errorUnit = m_unitService.FindLocaleUnit("UT_LENGTH", "Error");
            IUnit angularUnit = m_unitService.FindLocaleUnit("UT_ANGLE", "AngularError");

            if (IsAngularChannel(availableChannel.ChannelName))
            {
                Channels.Add(
                    new SelectableErrorChannel(m_eventAggregator)
                    {
                        ChannelName = availableChannel.ChannelName,
                        IsSelected = false,
                        Unit = angularUnit
                    });
            }
            else
            {
                // Assume if unknown channel then it is a linear channel
                Channels.Add(
                    new SelectableErrorChannel(m_eventAggregator)
                    {
                        ChannelName = availableChannel.ChannelName,
                        IsSelected = false,
                        Unit = errorUnit
                    });
            }
        }

        /// <summary>
        /// A second character of R, in either case, marks an angular channel: XRY is angular and
        /// XTX is linear. Names shorter than two characters make Substring throw.
        /// </summary>
        private static bool IsAngularChannel(string channel)
        {
            return string.Compare(channel.Substring(1, 1), "R", System.StringComparison.OrdinalIgnoreCase) == 0;
        }

        private void SubscribeToLaserEvents()
        {
            EventHandler<ConnectionStatusChangedEventArgs> connectionStatusEventHandler = delegate
            {
                m_runTestCommand.RaiseCanExecuteChanged();
            };

            m_laser.ConnectionStatusChanged += connectionStatusEventHandler;

            EventHandler latestReadinNotification = delegate
            {
                m_runTestCommand.RaiseCanExecuteChanged();
            };

            m_laser.LatestReadingUpdated += latestReadinNotification;
        }

        /// <summary>
        /// Creates one capture point per target in the sequence, with targets shown either as
        /// length in locale units or as elapsed time. The branch is chosen by comparing
        /// CapturePoints.TargetUnit with freshly looked-up units, so UpdateUnits must have run
        /// first. Any other unit throws NotImplementedException.
        /// </summary>
        private void PopulateCapturePoints(TestDocument document)
        {
            IUnit timeUnit = m_unitService.FindLocaleUnit("UT_TIME", "TargetTime");
            IUnit lengthUnit = m_unitService.FindLocaleUnit("UT_LENGTH", "Target");

            IList<ObservableCapturePoint> capturePoints = new List<ObservableCapturePoint>();
            if (CapturePoints.TargetUnit == lengthUnit)
            {
                foreach (Target t in document.TestMethod.TargetSequence)
                {
                    var capturePoint = new ObservableCapturePoint
                    {
                        Target = new TargetMeasurement
                        {
                            ApproachDirection = t.ApproachDirection,
                            RunIndex = t.RunIndex,
                            TargetIndex = t.TargetIndex,
                            Value = new Measurement(t.Value, m_metres).ToScale("Target").ToLocale()
                        }
                    };

                    capturePoints.Add(capturePoint);
                }
            }
            else if (CapturePoints.TargetUnit == timeUnit)
            {
                int index = 0;
                // Time targets are index times the trigger period, whatever the stored target
                // value. With a 0.5 period the points read 0, 0.5, 1.0, and so on.
                double triggerPeriod = document.TestMethod.TriggerSettings.TriggerPeriod;

                foreach (Target t in document.TestMethod.TargetSequence)
                {
                    var capturePoint = new ObservableCapturePoint
                    {
                        Target = new TargetMeasurement
                        {
                            ApproachDirection = t.ApproachDirection,
                            RunIndex = t.RunIndex,
                            TargetIndex = t.TargetIndex,
                            Value = new Measurement(index * triggerPeriod, timeUnit).ToScale("TargetTime").ToLocale()
                        }
                    };

                    capturePoints.Add(capturePoint);
                    index++;
                }
            }
            else
            {
                throw new NotImplementedException("Only linear and time based axis values are supported for the targets");
            }

            CapturePoints.InsertRange(capturePoints);
            // The ISO-10360 flag is copied to the collection, and the same sequence kind also
            // turns off live target editing.
            CapturePoints.IsIso10360 = document.TestMethod.TargetSequenceKind == "ISO-10360";

            TotalNumberOfRuns = document.TestMethod.NumberOfRuns;
            TotalNumberOfTargets = document.TestMethod.TargetSequence.Count();
        }

        /// <summary>
        /// Saves the current document and returns whether it succeeded. A failed or aborted run is
        /// tagged first, using CapturePoints.First, so at least one capture point must exist. After
        /// a successful save the test cannot be saved again, analysis opens up, and live target
        /// editing stops.
        /// </summary>
        private async Task<bool> HandleSaveTest()
        {
            if (TestState == "TestStates_TestFailed" || TestState == "TestStates_TestAborted")
            {
                // An aborted run that captured errors is tagged Incomplete. One that captured
                // nothing is tagged TestMethod.
                if (CapturePoints.First().Errors.Count > 0)
                {
                    m_testDocumentService.Current.Tags.Add(new Tag { Name = "Incomplete", UserDefined = false });
                }
                else
                {
                    m_testDocumentService.Current.Tags.Add(new Tag { Name = "TestMethod", UserDefined = false });
                }
            }

            m_showBusy.Message = Resources.Message_Saving;

            try
            {
                await TrySaveTest();
                CanSave(false);
                CanAnalyze(true);
                UpdateLiveTargetEditAbility(m_liveEditingTargetsEnabled, true);
                return true;
            }
            catch (Exception)
            {
                m_interactionService.ShowMessageBox(
                    Resources.Warning_DatabaseSaveFailed,
                    Resources.Title_Warning,
                    MessageBoxButton.OK,
                    MessageBoxImage.Exclamation);
                return false;
            }
        }

        /// <summary>
        /// Starts the asynchronous save and hands its task to the busy indicator. Any save
        /// exception surfaces only when the caller awaits the returned task.
        /// </summary>
        private Task TrySaveTest()
        {
            IEnumerable<ChannelInformation> channelsUnderTest = GetChannelsUnderTest();
            var saveResult = m_repository.SaveTestAsync(m_testDocumentService.Current, channelsUnderTest);

            m_showBusy.Show(saveResult);
            return saveResult;
        }

        /// <summary>
        /// Gets the channels under test.
        /// </summary>
        /// <returns>The channels under test.</returns>
        private IEnumerable<ChannelInformation> GetChannelsUnderTest()
        {
            // Multi-axis tests save every available laser channel, and other modes save only the
            // primary channel.
            IList<ChannelInformation> channels = new List<ChannelInformation>();

            if (m_testDocumentService.Current.TestMethod.MeasurementMode == MeasurementMode.MultiAxis)
            {
                channels = m_laser.AvailableChannels.ToList();
            }
            else
            {
                channels.Add(m_laser.PrimaryChannel);
            }

            return channels;
        }

        private bool CanSaveTest()
        {
            return m_canSave;
        }

        private bool CanAnalyze()
        {
            return m_canAnalyze;
        }

        /// <summary>
        /// Opens the current document in the analysis service when it is installed, and otherwise
        /// shows a warning.
        /// </summary>
        private void HandleAnalyze()
        {
            if (m_lonsbroughService.IsInstalled)
            {
                m_lonsbroughService.OpenTestDocument(m_testDocumentService.Current);
                return;
            }

            m_interactionService.ShowMessageBox(
                Resources.Warning_LonsbroughNotInstalled,
                Resources.Dialog_Warning,
                MessageBoxButton.OK,
                MessageBoxImage.Exclamation);
        }

        /// <summary>
        /// Runs one test from start to finish. It offers to save the previous results, builds a new
        /// document and its capture points, checks the environment, and starts logging and the
        /// trigger hooks. It then optionally datums the laser and awaits the runner. The finally
        /// block always stops logging, removes the handlers, re-enables saving and closes open
        /// warning dialogs, even after an abort or failure.
        /// </summary>
        private async Task HandleRunTest(CancellationToken token)
        {
            // Offer to save an existing results session which has not been previously saved
            await DisplaySaveRequest();
            UpdateLiveTargetEditAbility(m_liveEditingTargetsEnabled, false);
            m_canAnalyze = false;

            // This captures the sensors attached right now, and detach warnings are limited to
            // these.
            m_connectedWeatherSensors = m_laser.ConnectedSensors;

            CanSave(false);
            // A fresh document is created before the warnings and capture points, because both of
            // them read m_testDocumentService.Current.
            m_testDocumentService.CreateTestDocument();

            // Each warning dialog here can cancel the run command before the runner starts.
            CheckForSystemWarnings();

            m_testDocumentService.PrimaryChannelName = m_laser.PrimaryChannel.ChannelName;

            CapturePoints.Clear();

            // Multi-axis capture points are built now without rebuilding the channels. The
            // channels are rebuilt when the runner raises SignDetectionComplete.
            if (MeasurementMode != MeasurementMode.MultiAxis)
            {
                SetupCapturePoints(true);
            }
            else
            {
                // for multi axis we need to wait until we know what targets have been selected to configure these screens
                SetupCapturePoints(false);
            }

            // The runner kind is chosen from the trigger mode string of the new document's method.
            TestRunner.ITestRunner testRunner = m_testRunnerFactory.Create(m_testDocumentService.Current.TestMethod.TriggerSettings.TriggerMode);

            // This also subscribes to weather station changes, and the finally block removes that
            // subscription.
            RecordDeviceInformation(m_testDocumentService.Current);

            m_testDocumentService.Current.Errors.Clear();
            m_environmentLogger.StartLogging(m_testDocumentService.Current);
            OnTestStarted();
            
            try
            {
                // If cancelling from an earlier warning dialog has cancelled this token, the run
                // stops here before any handler is attached or the runner starts.
                token.ThrowIfCancellationRequested();

                testRunner.ErrorCaptured += testRunner_ErrorCaptured;
                testRunner.SignDetectionComplete += testRunner_SignDetectionComplete;

                // Only linear and multi-axis tests need a datum. Declining the prompt ends the run
                // as aborted.
                if (m_testDocumentService.TestMethod.MeasurementMode == MeasurementMode.Linear || m_testDocumentService.TestMethod.MeasurementMode == MeasurementMode.MultiAxis)
                {
                    if (!m_laser.IsDatumed)
                    {
                        if (m_interactionService.PromptDatum())
                        {
                            // After datuming, the code waits for two successive reading updates
                            // before the runner starts.
                            m_laser.Datum();
                            await NextReadingTaken();
                            await NextReadingTaken();
                        }
                        else
                        {
                            // user wants to cancel test
                            throw new OperationCanceledException();
                        }
                    }
                }

                await testRunner.RunTest(m_testDocumentService.Current, token, this);
            }
            catch (OperationCanceledException)
            {
                // An abort is recorded in TestState and rethrown, so the command's execution task
                // ends as cancelled. The close handler relies on this when it awaits it.
                TestState = "TestStates_TestAborted";
                throw;
            }
            catch (Models.TestRunner.TestFailedException e)
            {
                // A runner failure is shown to the user and rethrown to the command.
                FailTheTest(e.Message);
                throw;
            }
            finally
            {
                m_environmentLogger.StopLogging();
                testRunner.ErrorCaptured -= testRunner_ErrorCaptured;
                testRunner.SignDetectionComplete -= testRunner_SignDetectionComplete;

                // Stop listening to weather station and close all open warning dialogs
                m_weatherStationService.CurrentChanged -= weatherStationEquipmentChanged;
                OnTestEnded();

                // Saving is enabled after every run, including aborted and failed ones, so partial
                // results can be saved.
                CanSave(true);

                CloseNonModalTestWindows();
            }
        }

        /// <summary>
        /// Cancelling the tokens closes any open detach dialogs. The sources are cleared so a new
        /// run starts without any, and the sensor dialog counts as closed again.
        /// </summary>
        private void CloseNonModalTestWindows()
        {
            if (m_nonModalSensorDetachedCts != null)
            {
                m_nonModalSensorDetachedCts.Cancel();
                m_nonModalSensorDetachedCts = null;
                m_sensorWarningIsShown = false;
            }

            if (m_nonModalXCDetachedCts != null)
            {
                m_nonModalXCDetachedCts.Cancel();
                m_nonModalXCDetachedCts = null;
            }
        }

        /// <summary>
        /// Returns a task that completes on the next LatestReadingUpdated event. The handler
        /// unsubscribes itself, so each call waits for exactly one reading. Calls must be awaited
        /// one after another, because each call replaces the stored completion source.
        /// </summary>
        private Task NextReadingTaken()
        {
            m_nextReadingTask = new TaskCompletionSource<object>();
            m_laser.LatestReadingUpdated += NewReadingNotification;

            return m_nextReadingTask.Task;
        }

        private void NewReadingNotification(object sender, EventArgs e)
        {
            m_laser.LatestReadingUpdated -= NewReadingNotification;

            if (m_nextReadingTask != null)
            {
                m_nextReadingTask.TrySetResult(true);
            }
        }

        /// <summary>
        /// Fires after the runner's sign detection, off the UI thread. The multi-axis capture
        /// points and channels are then rebuilt on the UI context.
        /// </summary>
        private void testRunner_SignDetectionComplete(object sender, EventArgs e)
        {
            m_context.Post(
                x =>
                {
                    SetupCapturePoints(true);
                },
                null);
        }

        /// <summary>
        /// Units are refreshed before the points are built, because PopulateCapturePoints branches
        /// on the target unit that UpdateUnits sets.
        /// </summary>
        private void SetupCapturePoints(bool channelsNeedPopulating)
        {
            CapturePoints.Clear();

            UpdateUnits();

            PopulateCapturePoints(m_testDocumentService.Current);

            if (channelsNeedPopulating)
            {
                PopulateChannels();
            }

            RaisePropertyChanged("Channels");
        }
        
        /// <summary>
        /// Adds one equipment entry per laser device, with calibration details only when the device
        /// has them. It then starts watching the weather station so that a station attached mid-run
        /// is also recorded.
        /// </summary>
        private void RecordDeviceInformation(TestDocument testDocument)
        {
            foreach (IDeviceInfoProvider device in m_laser.Devices)
            {
                EquipmentItem equipmentItem = new EquipmentItem();

                equipmentItem.DeviceInfo = new DeviceRecord
                {
                    Manufacturer = device.DeviceInfo.Manufacturer,
                    Product = device.DeviceInfo.Name,
                    SerialNumber = device.DeviceInfo.SerialNumber
                };

                if (device.HasCalibrationDetails)
                {
                    equipmentItem.CalibrationInfo = new CalibrationRecord
                    {
                        CertificateNumber = device.CalibrationInfo.CertificateNumber,
                        CalibrationDate = device.CalibrationInfo.CalibrationDate,
                        CalibrationOrg = device.CalibrationInfo.Organization
                    };
                }

                testDocument.EquipmentList.Add(equipmentItem);
            }

            m_weatherStationService.CurrentChanged += weatherStationEquipmentChanged;
        }

        // Record any changes to the attached XC device during the test
        private void weatherStationEquipmentChanged(object sender, EventArgs e)
        {
            // On a connection this closes the XC detach dialog through the UI context. The device
            // is added to the equipment list only if its serial number is not already there.
            IXCDevice deviceInfo = m_weatherStationService.Current;

            if (deviceInfo.ConnectionStatus == ConnectionStatus.Connected)
            {
                m_context.Post(
                    x =>
                    {
                        if (m_nonModalXCDetachedCts != null)
                        {
                            m_nonModalXCDetachedCts.Cancel();
                        }
                    },
                    null);

                if (m_testDocumentService.Current.EquipmentList.Where(x => x.DeviceInfo.SerialNumber == deviceInfo.SerialNumber).Count() == 0)
                {
                    EquipmentItem equipmentItem = new EquipmentItem()
                    {
                        DeviceInfo = new DeviceRecord(new DeviceInfo(deviceInfo.Model, deviceInfo.Manufacturer, deviceInfo.Model, deviceInfo.SerialNumber))
                    };

                    // Calibration details are recorded only when the station has a certificate
                    // number.
                    if (!String.IsNullOrEmpty(deviceInfo.CertificateNumber))
                    {
                        equipmentItem.CalibrationInfo = new CalibrationRecord
                        (
                            new CalibrationInfo
                            (
                                deviceInfo.CalibrationDate,
                                deviceInfo.CalibrationOrg,
                                deviceInfo.CertificateNumber
                            )
                        );
                    }

                    m_testDocumentService.Current.EquipmentList.Add(equipmentItem);
                }
            }
        }

        /// <summary>
        /// Each change raises CanExecuteChanged so that bound buttons re-query CanSaveTest or
        /// CanAnalyze.
        /// </summary>
        private void CanSave(bool can)
        {
            m_canSave = can;
            m_saveTestCommand.RaiseCanExecuteChanged();
        }

        private void CanAnalyze(bool can)
        {
            m_canAnalyze = can;
            m_analyzeCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Runs on the runner's thread. A captured value that was not missed is taken as radians
        /// for angular channels or metres for the others, then converted to the unit of the
        /// matching channel, which must exist in Channels, and to the locale. Missed values stay
        /// Measurement.Null.
        /// </summary>
        private void testRunner_ErrorCaptured(object sender, TestRunner.ErrorCapturedEventArgs e)
        {
            Measurement errorMeasurement = Measurement.Null;

            if (!e.Error.IsMissed)
            {
                if (IsAngularChannel(e.Error.ChannelInformation.ChannelName))
                {
                    errorMeasurement = new Measurement(e.Error.Value, m_radians);
                }
                else
                {
                    errorMeasurement = new Measurement(e.Error.Value, m_metres);
                }

                var channelTest = Channels.FirstOrDefault(x => x.ChannelName == e.Error.ChannelInformation.ChannelName);
                errorMeasurement = errorMeasurement.ToUnit(channelTest.Unit).ToLocale();

                if (Settings.Default.TriggerAudioEnabled)
                {
                    SystemSounds.Beep.Play();
                }
            }

            var chanError = new ChannelError
            {
                ChannelName = e.Error.ChannelInformation.ChannelName,
                TargetIndex = e.TargetIndex,
                Value = errorMeasurement,
                Status = e.Error.Status,
                IsMissed = e.Error.IsMissed,
            };

            // The point is looked up when the posted delegate runs, using NextTargetIndex at that
            // moment. That index is set by Report through this same context.
            m_context.Post(
                x =>
                {
                    CapturePoints[NextTargetIndex].Errors.Add(chanError);
                },
                null);
        }

        /// <summary>
        /// Shows the runner's failure message after the failed-state text. With an empty message
        /// only the state text is shown.
        /// </summary>
        private void FailTheTest(string message)
        {
            string messageToDisplay = Resources.TestStates_TestFailed;

            if (!string.IsNullOrEmpty(message))
            {
                messageToDisplay = string.Format(
                    System.Globalization.CultureInfo.CurrentCulture, "{0}: {1}", Resources.TestStates_TestFailed, message);
            }

            m_interactionService.ShowMessageBox(
                messageToDisplay,
                Resources.ApplicationTitle,
                MessageBoxButton.OK,
                MessageBoxImage.Hand);
        }

        /// <summary>
        /// The run command is enabled only while the laser is connected and ready and the test
        /// method is valid. It is re-checked on connection and reading events.
        /// </summary>
        private bool CanRunTest()
        {
            return m_laser.ConnectionStatus == ConnectionStatus.Connected && m_testDocumentService.TestMethodIsValid && m_laser.IsReady;
        }

        /// <summary>
        /// TestState holds a resource key rather than display text. Every other state than idle,
        /// completed, failed and aborted counts as running, so the channel selection binding and
        /// the save-method command are refreshed on each change.
        /// </summary>
        public string TestState
        {
            get
            {
                return m_testState;
            }

            private set
            {
                m_testState = value;
                RaisePropertyChanged("TestState");
                RaisePropertyChanged("IsChannelSelectionEnabled");
                m_saveTestMethodCommand.RaiseCanExecuteChanged();
            }
        }

        public int TotalNumberOfRuns
        {
            get
            {
                return m_totalNumberOfRuns;
            }

            private set
            {
                m_totalNumberOfRuns = value;
                RaisePropertyChanged("TotalNumberOfRuns");
            }
        }

        public int TotalNumberOfTargets
        {
            get
            {
                return m_totalNumberOfTargets;
            }

            private set
            {
                m_totalNumberOfTargets = value;
                RaisePropertyChanged("TotalNumberOfTargets");
            }
        }

        public int NextTargetIndex
        {
            get
            {
                return m_nextTargetIndex;
            }

            private set
            {
                m_nextTargetIndex = value;
                RaisePropertyChanged("NextTargetIndex");
            }
        }

        public double TriggerPercentComplete
        {
            get
            {
                return m_triggerPercentComplete;
            }

            private set
            {
                m_triggerPercentComplete = value;
                RaisePropertyChanged("TriggerPercentComplete");
            }
        }

        public double PercentComplete
        {
            get
            {
                return m_percentComplete;
            }

            set
            {
                m_percentComplete = value;
                RaisePropertyChanged("PercentComplete");
            }
        }

        /// <summary>
        /// Always read from the current test method, so it follows method changes without its own
        /// field.
        /// </summary>
        public MeasurementMode MeasurementMode
        {
            get
            {
                return m_testDocumentService.TestMethod.MeasurementMode;
            }
        }

        /// <summary>
        /// Any assignment rebuilds the channel list and headings, even when the value has not
        /// changed.
        /// </summary>
        public bool DisplayIsoChannelNames
        {
            get
            {
                return m_dispalyIsoChannelNames;
            }

            set
            {
                m_dispalyIsoChannelNames = value;
                RaisePropertyChanged("DisplayIsoChannelNames");
                PopulateChannels();
            }
        }

        private void UpdateGraphErrorChannel(ChannelChangedEventArgs e)
        {
            CapturePoints.ErrorUnit = e.Unit;
            CapturePoints.SelectedChannel = e.Name;
        }

        /// <summary>
        /// This is true exactly while TestRunning is true.
        /// </summary>
        public bool IsChannelSelectionEnabled
        {
            get
            {
                return TestRunning();
            }
        }

        private bool TestRunning()
        {
            return m_testState != "TestStates_TestAborted" && m_testState != "TestStates_TestCompleted" && m_testState != "TestStates_TestFailed" && m_testState != "TestStates_TestIdle";
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Code has been reviewed")]
        public void Report(TestProgress value)
        {
            // The runner calls this off the UI thread, so the four progress values are applied
            // together through the UI context.
            Guard.ArgumentNotNull(value, "value");

            m_context.Post(
                x =>
                    {
                        TestState = value.State;
                        PercentComplete = value.PercentComplete;
                        NextTargetIndex = value.NextTargetIndex;
                        TriggerPercentComplete = value.TriggerProgress;
                    },
                null);
        }

        /// <summary>
        /// Checks the weather station before a run and shows a Yes or No dialog for the first
        /// problem found, where No cancels the run. The checks go in order: station not connected,
        /// then material expansion that cannot be compensated because every material sensor is bad,
        /// then humidity, pressure and air temperature. Angular and straightness modes skip all of
        /// them.
        /// </summary>
        private void CheckForSystemWarnings()
        {
            // Resetting this flag allows the sensor-detached dialog to appear once in the new run.
            m_sensorWarningHasShown = false;

            if (IsAngularMode() || IsStraightnessMode())
            {
                return;
            }

            if (m_weatherStationService.Current.ConnectionStatus != ConnectionStatus.Connected)
            {
                ShowModalDialog(Resources.Warning_WeatherStationNotAttached);
            }
            else if (m_laser.CoefficientOfThermalExpansion > 0 &&
                    m_weatherStationService.Current.MaterialTemperature1.SensorStatus != SensorStatus.Good &&
                    m_weatherStationService.Current.MaterialTemperature2.SensorStatus != SensorStatus.Good &&
                    m_weatherStationService.Current.MaterialTemperature3.SensorStatus != SensorStatus.Good)
            {
                ShowModalDialog(Resources.Warning_CannotCompensateMaterialExpansion);
            }
            else
            {
                // Humidity with an unknown status is accepted, while pressure and temperature must
                // report Good.
                var humidity = m_weatherStationService.Current.AirHumidity;

                // Sensor simulated or status not known
                if (humidity.SensorStatus != SensorStatus.Good && humidity.SensorStatus != SensorStatus.Unknown)
                {
                    string humiditySensorErrorMessage = string.Format(
                        System.Globalization.CultureInfo.CurrentCulture,
                        Resources.Warning_SensorErrorDetected,
                        m_weatherStationService.Current.Model,
                        humidity.SensorStatus,
                        humidity.SensorName);

                    ShowModalDialog(humiditySensorErrorMessage);
                    return;
                }

                var pressure = m_weatherStationService.Current.AirPressure;
                if (pressure.SensorStatus != SensorStatus.Good)
                {
                    string pressureSensorErrorMessage = string.Format(
                        System.Globalization.CultureInfo.CurrentCulture,
                        Resources.Warning_SensorErrorDetected,
                        m_weatherStationService.Current.Model,
                        pressure.SensorStatus,
                        pressure.SensorName);

                    ShowModalDialog(pressureSensorErrorMessage);
                    return;
                }

                var temperature = m_weatherStationService.Current.AirTemperature;
                if (temperature.SensorStatus != SensorStatus.Good)
                {
                    string temperatureSensorErrorMessage = string.Format(
                        System.Globalization.CultureInfo.CurrentCulture,
                        Resources.Warning_SensorErrorDetected,
                        m_weatherStationService.Current.Model,
                        temperature.SensorStatus,
                        temperature.SensorName);

                    ShowModalDialog(temperatureSensorErrorMessage);
                }
            }
        }

        /// <summary>
        /// Blocks until the user answers, and No executes the run's cancel command.
        /// </summary>
        private void ShowModalDialog(string message)
        {
            if (m_interactionService.ShowMessageBox(
                message,
                Resources.Dialog_Warning,
                MessageBoxButton.YesNo,
                MessageBoxImage.Exclamation) == MessageBoxResult.No)
            {
                RunTest.CancelCommand.Execute(null);
            }
        }

        /// <summary>
        /// Closes an open sensor dialog first, so only the XC warning remains. Its token is kept in
        /// m_nonModalXCDetachedCts, so a reconnect or the end of the run can dismiss it. Answering
        /// No cancels the run.
        /// </summary>
        private async void ShowXCDetachedWarningDialog(string device)
        {
            if (m_sensorWarningIsShown)
            {
                m_nonModalSensorDetachedCts.Cancel();
            }

            m_nonModalXCDetachedCts = new CancellationTokenSource();

            MessageBoxResult result = await m_interactionService.ShowNonModalMessageBox(
                string.Format(System.Globalization.CultureInfo.CurrentCulture, Resources.Warning_WeatherStationDetached, device),
                Resources.Dialog_Warning,
                MessageBoxButton.YesNo,
                MessageBoxImage.Exclamation,
                m_nonModalXCDetachedCts.Token);

            if (result == MessageBoxResult.No)
            {
                RunTest.CancelCommand.Execute(null);
            }
        }

        private async void ShowSensorDetachedWarningDialog(string message)
        {
            // Shown at most once per run and never while it is already open. The flags are updated
            // after the dialog closes, whether the user answered or a token dismissed it.
            if (!m_sensorWarningIsShown && !m_sensorWarningHasShown)
            {
                m_sensorWarningIsShown = true;
                m_nonModalSensorDetachedCts = new CancellationTokenSource();

                MessageBoxResult result = await m_interactionService.ShowNonModalMessageBox(
                    message,
                    Resources.Dialog_Warning,
                    MessageBoxButton.YesNo,
                    MessageBoxImage.Exclamation,
                    m_nonModalSensorDetachedCts.Token).ConfigureAwaitWithDefault();

                m_sensorWarningIsShown = false;

                m_sensorWarningHasShown = true;

                if (result == MessageBoxResult.No)
                {
                    RunTest.CancelCommand.Execute(null);
                }
            }
        }

        /// <summary>
        /// A manual trigger needs the mouse hook, which is enabled only if it is not on already.
        /// Trigger progress is shown only for position-based and time-based triggers.
        /// </summary>
        private void OnTestStarted()
        {
            Trace.WriteLine("Publish TestStarted event");

            if (m_testDocumentService.TestMethod.TriggerSettings.TriggerMode == "Manual" && !m_mouseTriggerHandler.IsEnabled)
            {
                m_mouseTriggerHandler.EnableMouseHook(true);
            }

            m_eventAggregator.GetEvent<TestStartedEvent>().Publish(EventArgs.Empty);

            HasTriggerProgress = m_testDocumentService.TestMethod.TriggerSettings.TriggerMode == "PositionBased" || m_testDocumentService.TestMethod.TriggerSettings.TriggerMode == "TimeBased";
        }

        /// <summary>
        /// Undoes OnTestStarted by publishing the end event, releasing the mouse hook if it is
        /// enabled and hiding trigger progress.
        /// </summary>
        private void OnTestEnded()
        {
            m_eventAggregator.GetEvent<TestEndedEvent>().Publish(EventArgs.Empty);
            if (m_mouseTriggerHandler.IsEnabled)
            {
                m_mouseTriggerHandler.EnableMouseHook(false);
            }

            HasTriggerProgress = false;
        }

        /// <summary>
        /// True only when every target has the same value. An empty list gives a count of zero, so
        /// it returns false.
        /// </summary>
        private static bool ContainsOneTarget(IList<NominalTarget> targetList)
        {
            return targetList.Select(
                target => target.Value).Distinct().Count() == 1;
        }

        private void UpdateLiveTargetEditAbility(bool enabledInSettings, bool testMethodSaved)
        {
            m_liveEditingTargetsEnabled = enabledInSettings;
            m_theCurrentTestHasBeenSaved = testMethodSaved;

            RaisePropertyChanged("LiveEditingTargetsEnabled");
        }

        /// <summary>
        /// Live editing is allowed only when the setting is on, the current test has not been
        /// saved, a current document exists and its target sequence is not ISO-10360.
        /// </summary>
        public bool LiveEditingTargetsEnabled
        {
            get
            {
                return m_liveEditingTargetsEnabled
                    && (m_theCurrentTestHasBeenSaved == false)
                    && (m_testDocumentService.Current != null)
                    && (m_testDocumentService.Current.TestMethod.TargetSequenceKind != "ISO-10360");
            }
        }
    }
}
