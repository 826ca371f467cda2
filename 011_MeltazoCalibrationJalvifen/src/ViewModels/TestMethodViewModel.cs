/*
 * Backs the test-method editor. It holds the target range, run count, overrun, bidirectional flag,
 * target sequence kind, trigger settings and averaging period, and keeps them consistent with each
 * other, with the test method held by ITestDocumentService, and with Properties.Settings.Default.
 * Lengths are stored in metres and shown through the Target scale and the locale unit. Most
 * setters validate through the document service, record or clear an error under the property name,
 * write accepted values to the document and settings, and then re-query the three commands.
 * Aggregator events reload everything from the document, refresh displayed lengths and track
 * whether a test is running.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using Meltazo.Calibration.Jalvifen.Api;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Services;
using Meltazo.Calibration.Jalvifen.Views.Commands;
using Meltazo.Calibration.UnitService.Interface;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Properties = Meltazo.Calibration.Jalvifen.Properties;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
	/// <summary>
	/// Errors are recorded per property name, and HasErrors is what all three command checks
	/// (CanStart, CanEditTargets, CanSaveTestMethod) depend on.
	/// </summary>
	public class TestMethodViewModel : ErrorHandledViewModelBase, INotifyDataErrorInfo
	{
		private readonly ITestDocumentService m_testDocumentService;
		private readonly IEventAggregator m_eventAggregator;
		private readonly IUnitService m_unitService;
		/// <summary>
		/// Every length is converted to this unit before it is validated or stored in the settings
		/// or the document.
		/// </summary>
		private readonly IUnit m_metresUnit;
		private readonly StartTestCommand m_startTestCommand;
		private readonly EditTargetsCommand m_editTargetsCommand;
		private readonly SaveTestMethodCommand m_saveTestMethodCommand;
		private readonly IInteractionService m_interactionService;
		private readonly TriggerModeSelectorBase m_triggerModeSelector;
		private readonly TargetSequenceSelectorBase m_targetSequenceSelector;

		/// <summary>
		/// Trigger width and stability are kept below as plain metre quantities and wrapped in a
		/// Measurement only when they are read.
		/// </summary>
		private int m_numberOfRuns;
		private double m_triggerDwell;
		private double m_triggerPeriod;
		private double m_triggerStability;
		private double m_triggerWidth;

		private readonly IShowBusy m_showBusy;
		private readonly ITestDocumentRepository m_repository;

		/// <summary>
		/// Measurement.Null marks a length as not yet set. TargetsNotDefined skips derived
		/// recalculation while any of these is still Null.
		/// </summary>
		private Measurement m_firstTarget = Measurement.Null;
		private Measurement m_lastTarget = Measurement.Null;
		private Measurement m_targetInterval = Measurement.Null;
		private int m_numberOfTargetsPerRun;
		private bool m_isBidirectional;
		private bool m_testRunning;
		private Measurement m_overrun = Measurement.Null;
		private readonly ILaserSystem m_laserSystem;
		private double m_averagingPeriod;
		/// <summary>
		/// Holds the averaging period that was in force before switching to TPin. It is restored
		/// when leaving TPin while the period is still zero.
		/// </summary>
		private double m_previousAveragingPeriod;

		[SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "2")]
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "5")]
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "4")]
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "3")]
		public TestMethodViewModel(IUnitService unitService,
		                           IRegionManager regionManager,
		                           IEventAggregator eventAggregator,
		                           StartTestCommand startTestCommand,
		                           EditTargetsCommand editTargetsCommand,
		                           SaveTestMethodCommand saveTestMethodCommand,
		                           IInteractionService interactionService,
		                           ITestDocumentService testDocumentService,
		                           TriggerModeSelectorBase triggerModeSelector,
		                           TargetSequenceSelectorBase targetSequenceKindSelector,
		                           ILaserSystem laserSystem,
		                           IShowBusy showBusy,
		                           ITestDocumentRepository repository)
		{
			Guard.ArgumentNotNull(unitService);
			Guard.ArgumentNotNull(regionManager);
			Guard.ArgumentNotNull(eventAggregator);
			Guard.ArgumentNotNull(startTestCommand);
			Guard.ArgumentNotNull(interactionService);
			Guard.ArgumentNotNull(testDocumentService);
			Guard.ArgumentNotNull(triggerModeSelector);
			Guard.ArgumentNotNull(targetSequenceKindSelector);
			Guard.ArgumentNotNull(laserSystem);
			Guard.ArgumentNotNull(showBusy);
			Guard.ArgumentNotNull(repository);

			m_testDocumentService = testDocumentService;
			m_triggerModeSelector = triggerModeSelector;
			m_targetSequenceSelector = targetSequenceKindSelector;
			m_eventAggregator = eventAggregator;
			m_unitService = unitService;
			m_laserSystem = laserSystem;
			m_showBusy = showBusy;
			m_repository = repository;

			m_eventAggregator.GetEvent<LocaleUnitChangedEvent>().Subscribe(HandleLocaleUnitChanged);
			m_eventAggregator.GetEvent<TestStartedEvent>().Subscribe(HandleTestStarted);
			m_eventAggregator.GetEvent<TestEndedEvent>().Subscribe(HandleTestEnded);
			m_eventAggregator.GetEvent<TargetResolutionChangedEvent>().Subscribe(HandleTargetResolutionChanged);
			m_eventAggregator.GetEvent<TestMethodChangedEvent>().Subscribe(HandleTestMethodChanged);

			m_metresUnit = m_unitService.FindUnit("metres", "UT_LENGTH", "Target");

			m_editTargetsCommand = editTargetsCommand;
			// Every command check uses HasErrors, so any recorded error disables editing targets,
			// starting and saving. CommandsCanExecuteChanged must run after errors change for the
			// UI to notice.
			m_editTargetsCommand.Register(CanEditTargets, HandleEditTargets);

			m_startTestCommand = startTestCommand;
			m_startTestCommand.RegisterCanExecute(CanStart);

			m_saveTestMethodCommand = saveTestMethodCommand;
			m_saveTestMethodCommand.RegisterMethod(HandleSaveTestMethod, CanSaveTestMethod);
			m_interactionService = interactionService;

			// Last-used values are loaded straight into the fields, bypassing the setters. No
			// validation runs here and nothing is written back to the settings.
			m_firstTarget = m_unitService.CreateMeasurement(Properties.Settings.Default.FirstTarget, "metres", "UT_LENGTH", "Target");
			m_lastTarget = m_unitService.CreateMeasurement(Properties.Settings.Default.LastTarget, "metres", "UT_LENGTH", "Target");
			m_targetInterval = m_unitService.CreateMeasurement(Properties.Settings.Default.TargetInterval, "metres", "UT_LENGTH", "Target");
			m_numberOfTargetsPerRun = Properties.Settings.Default.NumberOfTargetsPerRun;
			m_numberOfRuns = Properties.Settings.Default.NumberOfRuns;
			m_overrun = m_unitService.CreateMeasurement(Properties.Settings.Default.Overrun, "metres", "UT_LENGTH", "Target");
			m_isBidirectional = Properties.Settings.Default.IsBidirectional;
			m_triggerWidth = Properties.Settings.Default.TriggerWidth;
			m_triggerDwell = Properties.Settings.Default.TriggerDwell;
			m_triggerPeriod = Properties.Settings.Default.TriggerPeriod;
			m_triggerStability = Properties.Settings.Default.TriggerStability;

			// Must come after the fields are filled, because it copies them into the document's
			// test method.
			InitializeTestMethod();
		}

		private bool CanSaveTestMethod()
		{
			return !HasErrors;
		}

		/// <summary>
		/// Creates a new document, tags it and saves it with the selected channels. The
		/// cancellation token is not consulted.
		/// </summary>
		private async Task HandleSaveTestMethod(CancellationToken token)
		{
			m_testDocumentService.CreateTestDocument();
			// Marks the document as a test method with a tag that is not user-defined.
			m_testDocumentService.Current.Tags.Add(new Tag() { Name = "TestMethod", UserDefined = false });
			m_showBusy.Message = Properties.Resources.Message_Saving;

			// Any exception from starting or awaiting the save ends up here, including one thrown
			// synchronously by SaveTestAsync. It is reported as a warning and not rethrown.
			try
			{
				await TrySaveTestMethod();
			}
			catch (Exception)
			{
				m_interactionService.ShowMessageBox(Properties.Resources.Warning_DatabaseSaveFailed,
					Properties.Resources.Title_Warning,
					MessageBoxButton.OK,
					MessageBoxImage.Exclamation);
			}
		}

		/// <summary>
		/// Returns the same task that was handed to the busy indicator, so the caller awaits it and
		/// observes its failure.
		/// </summary>
		private Task TrySaveTestMethod()
		{
			Task saveTask = m_repository.SaveTestAsync(m_testDocumentService.Current, m_laserSystem.SelectedChannels);
			m_showBusy.Show(saveTask);
			return saveTask;
		}

		private bool CanEditTargets()
		{
			return !HasErrors;
		}

		private void HandleEditTargets()
		{
			m_interactionService.ShowEditTargetsView();
		}

		/// <summary>
		/// Reloads every editable value from the document's test method. Plain fields are assigned
		/// where a setter would write to the settings or rebuild targets. Properties are used where
		/// their side effects are wanted, such as AveragingPeriod reaching the laser system.
		/// </summary>
		private void HandleTestMethodChanged(EventArgs obj)
		{
			TestMethod testMethod = m_testDocumentService.TestMethod;

			// AveragingPeriod is set before TriggerMode because the TriggerMode setter may stash
			// the period or zero it for TPin.
			AveragingPeriod = testMethod.AveragingPeriod;
			m_isBidirectional = testMethod.IsBidirectional;
			RaisePropertyChanged(nameof(IsBidirectional));
			TargetSequenceKind = testMethod.TargetSequenceKind;
			RaisePropertyChanged(nameof(TargetSequenceKind));
			m_firstTarget = new Measurement(testMethod.TargetTemplate.FirstTarget, m_metresUnit);
			RaisePropertyChanged(nameof(FirstTarget));
			m_lastTarget = new Measurement(testMethod.TargetTemplate.LastTarget, m_metresUnit);
			RaisePropertyChanged(nameof(LastTarget));
			m_targetInterval = new Measurement(testMethod.TargetTemplate.TargetInterval, m_metresUnit);
			RaisePropertyChanged(nameof(TargetInterval));
			// TargetIntervalUpdated recomputes the count from the range, or collapses the last
			// target onto the first for a zero interval. The next lines then overwrite the count
			// with the document's actual number of targets.
			TargetIntervalUpdated();
			m_numberOfTargetsPerRun = m_testDocumentService.TestMethod.Targets.Count;
			RaisePropertyChanged(nameof(NumberOfTargetsPerRun));
			m_numberOfRuns = m_testDocumentService.TestMethod.NumberOfRuns;
			RaisePropertyChanged(nameof(NumberOfRuns));
			m_overrun = new Measurement(m_testDocumentService.TestMethod.Overrun, m_metresUnit);
			RaisePropertyChanged(nameof(Overrun));

			// These go through their setters, so each value is validated and, when valid, written
			// back to the document and the settings.
			TriggerWidth = new Measurement(m_testDocumentService.TestMethod.TriggerSettings.TriggerWidth, m_metresUnit);
			TriggerStability = new Measurement(m_testDocumentService.TestMethod.TriggerSettings.TriggerStability, m_metresUnit);
			TriggerDwell = m_testDocumentService.TestMethod.TriggerSettings.TriggerDwell;
			TriggerPeriod = m_testDocumentService.TestMethod.TriggerSettings.TriggerPeriod;

			RaisePropertyChanged(nameof(TriggerWidth));
			RaisePropertyChanged(nameof(TriggerDwell));
			RaisePropertyChanged(nameof(TriggerStability));
			RaisePropertyChanged(nameof(TriggerPeriod));

			RaisePropertyChanged(nameof(MeasurementMode));
			TriggerMode = testMethod.TriggerSettings.TriggerMode;
			// Available modes depend on the measurement mode, so the selector is refreshed after
			// TriggerMode is set. The selector's resulting choice is then written back to the
			// document.
			m_triggerModeSelector.UpdateTriggerModes(MeasurementMode);
			m_testDocumentService.TestMethod.TriggerSettings.TriggerMode = m_triggerModeSelector.SelectedTriggerMode;
			RaisePropertyChanged(nameof(AvailableTriggerModes));
			RaisePropertyChanged(nameof(TriggerMode));

			m_targetSequenceSelector.UpdateTargetSequenceKinds(MeasurementMode);
			m_testDocumentService.TestMethod.TargetSequenceKind = m_targetSequenceSelector.SelectedTargetSequenceKind;
			RaisePropertyChanged(nameof(AvailableTargetSequenceKinds));
			RaisePropertyChanged(nameof(TargetSequenceKind));
			RaisePropertyChanged(nameof(CanEditBidirectional));

			// Runs last, once every field holds the document's values.
			ValidateTestMethodProperties();
		}

		/// <summary>
		/// Re-checks every target-related field and sets or clears its error entry. For the
		/// interval, targets per run and run count, the single-value check runs first. The
		/// total-target check runs only if that passes (short-circuit ||), so the recorded errors
		/// are whatever ValidationErrors holds after the last check that ran. The IsBidirectional
		/// entry depends on the total-target check alone.
		/// </summary>
		private void ValidateTestMethodProperties()
		{
			if (!m_testDocumentService.Validate(m_firstTarget.Quantity, "FirstTarget"))
			{
				IncludeErrors(m_testDocumentService.ValidationErrors, "FirstTarget");
			}
			else
			{
				RemoveErrors("FirstTarget");
			}

			if (!m_testDocumentService.Validate(m_lastTarget.Quantity, "LastTarget"))
			{
				IncludeErrors(m_testDocumentService.ValidationErrors, "LastTarget");
			}
			else
			{
				RemoveErrors("LastTarget");
			}

			if (!m_testDocumentService.Validate(m_targetInterval.Quantity, "TargetInterval") ||
			    !m_testDocumentService.ValidateTotalTargets(m_numberOfTargetsPerRun, m_isBidirectional, m_numberOfRuns))
			{
				IncludeErrors(m_testDocumentService.ValidationErrors, "TargetInterval");
			}
			else
			{
				RemoveErrors("TargetInterval");
			}

			if (!m_testDocumentService.Validate(m_numberOfTargetsPerRun, "NumberOfTargetsPerRun") ||
			    !m_testDocumentService.ValidateTotalTargets(m_numberOfTargetsPerRun, m_isBidirectional, m_numberOfRuns))
			{
				IncludeErrors(m_testDocumentService.ValidationErrors, "NumberOfTargetsPerRun");
			}
			else
			{
				RemoveErrors("NumberOfTargetsPerRun");
			}

			if (!m_testDocumentService.Validate(m_numberOfRuns, "NumberOfRuns") ||
			    !m_testDocumentService.ValidateTotalTargets(m_numberOfTargetsPerRun, m_isBidirectional, m_numberOfRuns))
			{
				IncludeErrors(m_testDocumentService.ValidationErrors, "NumberOfRuns");
			}
			else
			{
				RemoveErrors("NumberOfRuns");
			}

			if (!m_testDocumentService.Validate(m_overrun.Quantity, "Overrun"))
			{
				IncludeErrors(m_testDocumentService.ValidationErrors, "Overrun");
			}
			else
			{
				RemoveErrors("Overrun");
			}

			if (!m_testDocumentService.ValidateTotalTargets(m_numberOfTargetsPerRun, m_isBidirectional, m_numberOfRuns))
			{
				IncludeErrors(m_testDocumentService.ValidationErrors, "IsBidirectional");
			}
			else
			{
				RemoveErrors("IsBidirectional");
			}
		}

		/// <summary>
		/// The stored metre values are untouched. Raising these notifications makes the getters
		/// re-run ToScale("Target"), so the displayed values are recomputed.
		/// </summary>
		private void HandleTargetResolutionChanged(EventArgs e)
		{
			RaisePropertyChanged(nameof(FirstTarget));
			RaisePropertyChanged(nameof(LastTarget));
			RaisePropertyChanged(nameof(TargetInterval));
			RaisePropertyChanged(nameof(Overrun));
		}

		public MeasurementMode MeasurementMode
		{
			// Falls back to Linear while the document has no test method.
			get { return m_testDocumentService.TestMethod == null ? MeasurementMode.Linear : m_testDocumentService.TestMethod.MeasurementMode; }
		}

		public ICommand EditTargetsCommand
		{
			get { return m_editTargetsCommand; }
		}

		public ICommand SaveTestMethodCommand
		{
			get { return m_saveTestMethodCommand; }
		}

		/// <summary>
		/// The field takes the value even when it is invalid, so the bad entry stays visible with
		/// its error. Only a valid value reaches the settings and the document, and only then is
		/// the change raised.
		/// </summary>
		public int NumberOfRuns
		{
			get { return m_numberOfRuns; }
			set
			{
				m_numberOfRuns = value;
				if (!m_testDocumentService.Validate(value, nameof(NumberOfRuns)))
				{
					IncludeErrors(m_testDocumentService.ValidationErrors, nameof(NumberOfRuns));
				}
				else
				{
					RemoveErrors(nameof(NumberOfRuns));
					Properties.Settings.Default.NumberOfRuns = m_numberOfRuns;
					m_testDocumentService.TestMethod.NumberOfRuns = value;
					// A valid run count can still push the total number of targets out of range.
					// That error is added after the single-value error was cleared.
					if (!m_testDocumentService.ValidateTotalTargets(m_numberOfTargetsPerRun, m_isBidirectional, m_numberOfRuns))
					{
						IncludeErrors(m_testDocumentService.ValidationErrors, nameof(NumberOfRuns));
					}

					RaisePropertyChanged(nameof(NumberOfRuns));
				}
				// Full revalidation refreshes the errors on the other fields that share the
				// total-target check.
				ValidateTestMethodProperties();
				CommandsCanExecuteChanged();
			}
		}

		/// <summary>
		/// Unlike the numeric setters, this writes the flag to the settings and the document before
		/// validating. The target list is rebuilt only when the total target count stays valid.
		/// </summary>
		public bool IsBidirectional
		{
			get { return m_isBidirectional; }
			set
			{
				m_isBidirectional = value;

				Properties.Settings.Default.IsBidirectional = value;
				m_testDocumentService.TestMethod.IsBidirectional = value;

				if (!m_testDocumentService.ValidateTotalTargets(m_numberOfTargetsPerRun, m_isBidirectional, m_numberOfRuns))
				{
					IncludeErrors(m_testDocumentService.ValidationErrors, nameof(IsBidirectional));
				}
				else
				{
					RemoveErrors(nameof(IsBidirectional));
					ModifyTargets();
				}

				RaisePropertyChanged(nameof(IsBidirectional));
				ValidateTestMethodProperties();
				CommandsCanExecuteChanged();
			}
		}

		/// <summary>
		/// Switching into TPin remembers the averaging period and forces it to zero. Switching out
		/// of TPin while the period is still zero restores it. Example: with a period of 0.5, going
		/// from Manual to TPin stores 0.5 and sets 0, and going from TPin to TimeBased sets 0.5
		/// again.
		/// </summary>
		public string TriggerMode
		{
			get { return m_triggerModeSelector.SelectedTriggerMode; }
			set
			{
				if (m_triggerModeSelector.SelectedTriggerMode == "TPin" && AveragingPeriod == 0 && value != "TPin")
				{
					AveragingPeriod = m_previousAveragingPeriod;
				}
				else if (m_triggerModeSelector.SelectedTriggerMode != "TPin" && value == "TPin")
				{
					m_previousAveragingPeriod = AveragingPeriod;
				}

				if (value == "TPin")
				{
					AveragingPeriod = 0;
				}

				// The selector is updated only after the averaging checks above, because they
				// compare against the old selection.
				m_triggerModeSelector.SelectedTriggerMode = value;
				m_testDocumentService.TestMethod.TriggerSettings.TriggerMode = m_triggerModeSelector.SelectedTriggerMode;
				RaisePropertyChanged(nameof(TriggerMode));
				// Resets the trigger values the new mode does not use back to their stored
				// settings.
				UpdateNonVisibleTriggerSettings();
			}
		}

		/// <summary>
		/// Resets trigger values by mode to the last accepted values in the settings. PositionBased
		/// resets only the period; TimeBased resets dwell, width and stability; Manual, TPin and
		/// any other mode reset all four. Going through the setters revalidates each value, and the
		/// dwell setter also publishes UpdateMachineDwellEvent.
		/// </summary>
		private void UpdateNonVisibleTriggerSettings()
		{
			string selectedTriggerMode = m_triggerModeSelector.SelectedTriggerMode;

			switch (selectedTriggerMode)
			{
				case "PositionBased":
				{
					TriggerPeriod = Properties.Settings.Default.TriggerPeriod;
					RaisePropertyChanged("TriggerPeriod");
					break;
				}
				case "TimeBased":
				{
					TriggerDwell = Properties.Settings.Default.TriggerDwell;
					RaisePropertyChanged("TriggerDwell");

					// Settings hold metres. The value is shown in Target scale and locale form,
					// and the setter converts it back to metres.
					var setting = new Measurement(Properties.Settings.Default.TriggerWidth, m_metresUnit);
					var target = setting.ToScale("Target");
					TriggerWidth = target.ToLocale();
					RaisePropertyChanged("TriggerWidth");

					setting = new Measurement(Properties.Settings.Default.TriggerStability, m_metresUnit);
					target = setting.ToScale("Target");
					TriggerStability = target.ToLocale();
					RaisePropertyChanged("TriggerStability");
					break;
				}
				case "Manual":
				case "TPin":
				default:
				{
					TriggerPeriod = Properties.Settings.Default.TriggerPeriod;
					RaisePropertyChanged("TriggerPeriod");
					TriggerDwell = Properties.Settings.Default.TriggerDwell;
					RaisePropertyChanged("TriggerDwell");

					var setting = new Measurement(Properties.Settings.Default.TriggerWidth, m_metresUnit);
					var target = setting.ToScale("Target");
					TriggerWidth = target.ToLocale();
					RaisePropertyChanged("TriggerWidth");

					setting = new Measurement(Properties.Settings.Default.TriggerStability, m_metresUnit);
					target = setting.ToScale("Target");
					TriggerStability = target.ToLocale();
					RaisePropertyChanged("TriggerStability");
					break;
				}
			}
		}

		public IEnumerable<string> AvailableTriggerModes
		{
			get { return m_triggerModeSelector.AvailableTriggerModes; }
		}

		/// <summary>
		/// Stored in metres and shown in the Target scale and locale unit. The setter keeps even an
		/// invalid value, but only a valid one reaches the document and settings. It raises no
		/// change notification itself, so callers raise it.
		/// </summary>
		public Measurement TriggerWidth
		{
			get
			{
				Measurement measurement = new Measurement(m_triggerWidth, m_metresUnit);
				return measurement.ToScale("Target").ToLocale();
			}
			set
			{
				double setting = value.ToUnit(m_metresUnit).Quantity;
				m_triggerWidth = setting;

				if (!m_testDocumentService.Validate(setting, nameof(TriggerWidth)))
				{
					IncludeErrors(m_testDocumentService.ValidationErrors, nameof(TriggerWidth));
				}
				else
				{
					RemoveErrors(nameof(TriggerWidth));
					m_testDocumentService.TestMethod.TriggerSettings.TriggerWidth = setting;
					Properties.Settings.Default.TriggerWidth = setting;
				}
				CommandsCanExecuteChanged();
			}
		}

		/// <summary>
		/// Follows the same storage, validation and notification pattern as TriggerWidth.
		/// </summary>
		public Measurement TriggerStability
		{
			get
			{
				Measurement measurement = new Measurement(m_triggerStability, m_metresUnit);
				return measurement.ToScale("Target").ToLocale();
			}
			set
			{
				double setting = value.ToUnit(m_metresUnit).Quantity;
				m_triggerStability = setting;

				if (!m_testDocumentService.Validate(setting, nameof(TriggerStability)))
				{
					IncludeErrors(m_testDocumentService.ValidationErrors, nameof(TriggerStability));
				}
				else
				{
					RemoveErrors(nameof(TriggerStability));
					m_testDocumentService.TestMethod.TriggerSettings.TriggerStability = setting;
					Properties.Settings.Default.TriggerStability = setting;
				}
				CommandsCanExecuteChanged();
			}
		}

		/// <summary>
		/// Every dwell assignment, valid or not, publishes UpdateMachineDwellEvent, as
		/// AveragingPeriod assignments also do.
		/// </summary>
		public double TriggerDwell
		{
			get { return m_triggerDwell; }
			set
			{
				m_triggerDwell = value;

				if (!m_testDocumentService.Validate(value, nameof(TriggerDwell)))
				{
					IncludeErrors(m_testDocumentService.ValidationErrors, nameof(TriggerDwell));
				}
				else
				{
					RemoveErrors(nameof(TriggerDwell));
					m_testDocumentService.TestMethod.TriggerSettings.TriggerDwell = m_triggerDwell;
					Properties.Settings.Default.TriggerDwell = m_triggerDwell;
				}
				RaisePropertyChanged(nameof(TriggerDwell));
				m_eventAggregator.GetEvent<UpdateMachineDwellEvent>().Publish(EventArgs.Empty);
				CommandsCanExecuteChanged();
			}
		}

		/// <summary>
		/// Raises no change notification of its own; callers such as
		/// UpdateNonVisibleTriggerSettings raise it.
		/// </summary>
		public double TriggerPeriod
		{
			get { return m_triggerPeriod; }
			set
			{
				m_triggerPeriod = value;
				if (!m_testDocumentService.Validate(value, nameof(TriggerPeriod)))
				{
					IncludeErrors(m_testDocumentService.ValidationErrors, nameof(TriggerPeriod));
				}
				else
				{
					RemoveErrors(nameof(TriggerPeriod));
					m_testDocumentService.TestMethod.TriggerSettings.TriggerPeriod = m_triggerPeriod;
					Properties.Settings.Default.TriggerPeriod = m_triggerPeriod;
				}
				CommandsCanExecuteChanged();
			}
		}

		/// <summary>
		/// Stored in metres. A valid value is saved first, then FirstTargetUpdated refits the
		/// interval and count to the new range. ModifyTargets comes after that, so the rebuild sees
		/// consistent values.
		/// </summary>
		public Measurement FirstTarget
		{
			get { return m_firstTarget.ToScale("Target").ToLocale(); }
			set
			{
				m_firstTarget = value.ToUnit(m_metresUnit);
				if (!m_testDocumentService.Validate(m_firstTarget.Quantity, nameof(FirstTarget)))
				{
					IncludeErrors(m_testDocumentService.ValidationErrors, nameof(FirstTarget));
				}
				else
				{
					RemoveErrors(nameof(FirstTarget));
					Properties.Settings.Default.FirstTarget = m_firstTarget.Quantity;
					FirstTargetUpdated();
					ModifyTargets();
				}
				CommandsCanExecuteChanged();
			}
		}

		/// <summary>
		/// Same pattern as FirstTarget, with LastTargetUpdated adjusting the interval and count.
		/// </summary>
		public Measurement LastTarget
		{
			get { return m_lastTarget.ToScale("Target").ToLocale(); }
			set
			{
				m_lastTarget = value.ToUnit(m_metresUnit);
				if (!m_testDocumentService.Validate(m_lastTarget.Quantity, nameof(LastTarget)))
				{
					IncludeErrors(m_testDocumentService.ValidationErrors, nameof(LastTarget));
				}
				else
				{
					RemoveErrors(nameof(LastTarget));
					Properties.Settings.Default.LastTarget = m_lastTarget.Quantity;
					LastTargetUpdated();
					ModifyTargets();
				}
				CommandsCanExecuteChanged();
			}
		}

		/// <summary>
		/// A valid interval is saved and TargetIntervalUpdated derives the count from it. The list
		/// is rebuilt only if the total-target check passes; otherwise that check's errors are
		/// recorded under TargetInterval.
		/// </summary>
		public Measurement TargetInterval
		{
			get { return m_targetInterval.ToScale("Target").ToLocale(); }
			set
			{
				m_targetInterval = value.ToUnit(m_metresUnit);
				if (!m_testDocumentService.Validate(m_targetInterval.Quantity, nameof(TargetInterval)))
				{
					IncludeErrors(m_testDocumentService.ValidationErrors, nameof(TargetInterval));
				}
				else
				{
					RemoveErrors(nameof(TargetInterval));
					Properties.Settings.Default.TargetInterval = m_targetInterval.Quantity;
					TargetIntervalUpdated();
					if (!m_testDocumentService.ValidateTotalTargets(m_numberOfTargetsPerRun, m_isBidirectional, m_numberOfRuns))
					{
						IncludeErrors(m_testDocumentService.ValidationErrors, nameof(TargetInterval));
					}
					else
					{
						ModifyTargets();
					}

					RaisePropertyChanged(nameof(TargetInterval));
				}
				CommandsCanExecuteChanged();
			}
		}

		/// <summary>
		/// No validation happens here. Each assignment goes straight to the laser system and the
		/// document and announces a dwell update.
		/// </summary>
		public double AveragingPeriod
		{
			get { return m_averagingPeriod; }
			set
			{
				m_averagingPeriod = value;
				m_laserSystem.AveragingPeriod = value;
				m_testDocumentService.TestMethod.AveragingPeriod = value;
				RaisePropertyChanged(nameof(AveragingPeriod));
				m_eventAggregator.GetEvent<UpdateMachineDwellEvent>().Publish(EventArgs.Empty);
			}
		}

		/// <summary>
		/// Averaging is locked while a test runs. The start and end handlers raise this property's
		/// change.
		/// </summary>
		public bool CanChangeAveraging
		{
			get { return !m_testRunning; }
		}

		/// <summary>
		/// Rebuilds the document's target list from the range, interval and count, all in metres.
		/// </summary>
		private void ModifyTargets()
		{
			m_testDocumentService.ModifyTargets(
														m_firstTarget.ToUnit(m_metresUnit).Quantity,
														m_lastTarget.ToUnit(m_metresUnit).Quantity,
														m_targetInterval.ToUnit(m_metresUnit).Quantity,
														m_numberOfTargetsPerRun);
		}

		/// <summary>
		/// Copies the fields loaded from settings into the document's test method once, during
		/// construction. The averaging period is written straight to the document, so the
		/// AveragingPeriod property and the laser system keep their own values until a test-method
		/// change event sets them.
		/// </summary>
		private void InitializeTestMethod()
		{
			ModifyTargets();

			m_testDocumentService.TestMethod.IsBidirectional = IsBidirectional;
			m_testDocumentService.TestMethod.NumberOfRuns = NumberOfRuns;
			m_testDocumentService.TestMethod.Overrun = Overrun.ToUnit(m_metresUnit).Quantity;
			m_testDocumentService.TestMethod.TargetSequenceKind = TargetSequenceKind;
			m_testDocumentService.TestMethod.MeasurementMode = MeasurementMode;

			// Linear and Angular modes get one default averaging period, and every other mode gets
			// the other.
			if (m_testDocumentService.TestMethod.MeasurementMode == MeasurementMode.Linear ||
			    m_testDocumentService.TestMethod.MeasurementMode == MeasurementMode.Angular)
			{
				m_testDocumentService.TestMethod.AveragingPeriod = 0.4625;
			}
			else
			{
				m_testDocumentService.TestMethod.AveragingPeriod = 3.7007;
			}

			// Fills the trigger mode choices for the current measurement mode.
			m_triggerModeSelector.UpdateTriggerModes(MeasurementMode);
		}

		public bool CanEditBidirectional
		{
			// The TargetSequenceKind setter forces ISO-10360 sequences to be unidirectional, so
			// editing the flag is disabled for them.
			get { return TargetSequenceKind != "ISO-10360"; }
		}

		public IEnumerable<string> AvailableTargetSequenceKinds
		{
			get { return m_targetSequenceSelector.AvailableTargetSequenceKinds; }
		}

		public string TargetSequenceKind
		{
			get { return m_targetSequenceSelector.SelectedTargetSequenceKind; }
			set
			{
				// Values the selector does not offer are ignored silently and leave everything
				// unchanged.
				if (!m_targetSequenceSelector.AvailableTargetSequenceKinds.Contains(value))
				{
					return;
				}

				m_targetSequenceSelector.SelectedTargetSequenceKind = value;

				RaisePropertyChanged(nameof(CanEditBidirectional));
				if (m_targetSequenceSelector.SelectedTargetSequenceKind == "ISO-10360")
				{
					m_isBidirectional = false;
					Properties.Settings.Default.IsBidirectional = false;
					m_testDocumentService.TestMethod.IsBidirectional = false;
					RaisePropertyChanged(nameof(IsBidirectional));
				}

				m_testDocumentService.TestMethod.TargetSequenceKind = m_targetSequenceSelector.SelectedTargetSequenceKind;
				Properties.Settings.Default.TargetSequenceKind = m_targetSequenceSelector.SelectedTargetSequenceKind;
				// Recomputes the count from the current range and interval before revalidating,
				// since forcing unidirectional changes the total-target check.
				TargetIntervalUpdated();
				ValidateTestMethodProperties();

				RaisePropertyChanged(nameof(TargetSequenceKind));
				CommandsCanExecuteChanged();
			}
		}

		/// <summary>
		/// A valid count drives TargetsPerRunUpdated, which recomputes the interval from the range.
		/// The list is rebuilt only if the total stays valid. The change is raised on both paths so
		/// the box reflects what was typed.
		/// </summary>
		public int NumberOfTargetsPerRun
		{
			get { return m_numberOfTargetsPerRun; }
			set
			{
				m_numberOfTargetsPerRun = value;
				if (!m_testDocumentService.Validate(m_numberOfTargetsPerRun, nameof(NumberOfTargetsPerRun)))
				{
					IncludeErrors(m_testDocumentService.ValidationErrors, nameof(NumberOfTargetsPerRun));
					RaisePropertyChanged(nameof(NumberOfTargetsPerRun));
				}
				else
				{
					RemoveErrors(nameof(NumberOfTargetsPerRun));
					Properties.Settings.Default.NumberOfTargetsPerRun = m_numberOfTargetsPerRun;
					TargetsPerRunUpdated();
					if (!m_testDocumentService.ValidateTotalTargets(m_numberOfTargetsPerRun, m_isBidirectional, m_numberOfRuns))
					{
						IncludeErrors(m_testDocumentService.ValidationErrors, nameof(NumberOfTargetsPerRun));
					}
					else
					{
						ModifyTargets();
					}

					RaisePropertyChanged(nameof(NumberOfTargetsPerRun));
				}
				CommandsCanExecuteChanged();
			}
		}

		public Measurement Overrun
		{
			get { return m_overrun.ToScale("Target").ToLocale(); }
			set
			{
				m_overrun = value.ToUnit(m_metresUnit);
				if (!m_testDocumentService.Validate(m_overrun.Quantity, nameof(Overrun)))
				{
					IncludeErrors(m_testDocumentService.ValidationErrors, nameof(Overrun));
				}
				else
				{
					RemoveErrors(nameof(Overrun));
					Properties.Settings.Default.Overrun = m_overrun.Quantity;
					m_testDocumentService.TestMethod.Overrun = m_overrun.ToUnit(m_metresUnit).Quantity;
					RaisePropertyChanged(nameof(Overrun));
				}
				CommandsCanExecuteChanged();
			}
		}

		public bool TestRunning
		{
			get { return m_testRunning; }
			set
			{
				m_testRunning = value;
				RaisePropertyChanged(nameof(TestRunning));
			}
		}

		private void HandleTestEnded(EventArgs arg)
		{
			TestRunning = false;
			RaisePropertyChanged(nameof(CanChangeAveraging));
		}

		private void HandleTestStarted(EventArgs arg)
		{
			// Within this class, settings edited through the setters are written to disk only
			// here, when a test starts.
			Properties.Settings.Default.Save();
			TestRunning = true;
			RaisePropertyChanged(nameof(CanChangeAveraging));
		}

		/// <summary>
		/// The locale unit affects only how lengths are shown. The stored metre values stay as they
		/// are, and these notifications make the getters convert again.
		/// </summary>
		private void HandleLocaleUnitChanged(IUnitService unitService)
		{
			RaisePropertyChanged(nameof(FirstTarget));
			RaisePropertyChanged(nameof(LastTarget));
			RaisePropertyChanged(nameof(TargetInterval));
			RaisePropertyChanged(nameof(TriggerWidth));
			RaisePropertyChanged(nameof(TriggerStability));
			RaisePropertyChanged(nameof(Overrun));
		}

		private bool CanStart()
		{
			// Starting also needs at least one run, on top of having no errors.
			return !HasErrors && NumberOfRuns > 0;
		}

		/// <summary>
		/// Keeps the range, interval and count consistent after the first target changes. Equal
		/// targets mean one target with a zero interval. Otherwise at least two targets are ensured
		/// and the interval is spread evenly: first 0, last 0.5 m and 6 targets gives 0.5/5 = 0.1
		/// m.
		/// </summary>
		private void FirstTargetUpdated()
		{
			if (TargetsNotDefined())
			{
				return;
			}

			if (m_firstTarget == m_lastTarget)
			{
				// These assignments go through the property setters, which validate and run their
				// own recalculations and target rebuilds before this method continues.
				TargetInterval = m_targetInterval.ModifyQuantity(0);
				NumberOfTargetsPerRun = 1;
				RaisePropertyChanged(nameof(NumberOfTargetsPerRun));
			}
			else
			{
				if (m_numberOfTargetsPerRun < 2)
				{
					NumberOfTargetsPerRun = 2;
				}
				TargetInterval = m_targetInterval.ModifyQuantity(Math.Abs(m_lastTarget.Quantity - m_firstTarget.Quantity)/(m_numberOfTargetsPerRun - 1));
			}

			Properties.Settings.Default.NumberOfTargetsPerRun = m_numberOfTargetsPerRun;
			Properties.Settings.Default.TargetInterval = m_targetInterval.Quantity;
			RaisePropertyChanged(nameof(TargetInterval));
		}

		/// <summary>
		/// Unlike FirstTargetUpdated, a count below two takes the whole range as one interval and
		/// sets the count to two. For example, first 0, last 0.3 m and count 1 gives an interval of
		/// 0.3 m and 2 targets.
		/// </summary>
		private void LastTargetUpdated()
		{
			if (TargetsNotDefined())
			{
				return;
			}

			if (m_firstTarget == m_lastTarget)
			{
				TargetInterval = m_targetInterval.ModifyQuantity(0);
				NumberOfTargetsPerRun = 1;
				RaisePropertyChanged(nameof(NumberOfTargetsPerRun));
			}
			else if (m_numberOfTargetsPerRun > 1)
			{
				TargetInterval = m_targetInterval.ModifyQuantity(Math.Abs(m_lastTarget.Quantity - m_firstTarget.Quantity) / (m_numberOfTargetsPerRun - 1));
			}
			else
			{
				TargetInterval = m_targetInterval.ModifyQuantity(Math.Abs(m_lastTarget.Quantity - m_firstTarget.Quantity));
				NumberOfTargetsPerRun = 2;
				RaisePropertyChanged(nameof(NumberOfTargetsPerRun));
			}

			Properties.Settings.Default.NumberOfTargetsPerRun = m_numberOfTargetsPerRun;
			Properties.Settings.Default.TargetInterval = m_targetInterval.Quantity;
			RaisePropertyChanged(nameof(TargetInterval));
		}

		/// <summary>
		/// Derives the count from the range and interval. A zero interval collapses the last target
		/// onto the first and means one target. Fields are set directly here rather than through
		/// setters, so no further recalculation chain starts.
		/// </summary>
		private void TargetIntervalUpdated()
		{
			if (TargetsNotDefined())
			{
				return;
			}

			if (m_targetInterval.Quantity == 0)
			{
				m_lastTarget = m_firstTarget;
				Properties.Settings.Default.LastTarget = m_lastTarget.Quantity;
				RaisePropertyChanged(nameof(LastTarget));
				m_numberOfTargetsPerRun = 1;	
			}
			else
			{
				// Never reached with a zero interval, so the division inside cannot be by zero.
				m_numberOfTargetsPerRun = CalculateNumberOfTargetsPerRun();
			}
				
			RaisePropertyChanged(nameof(NumberOfTargetsPerRun));
			Properties.Settings.Default.NumberOfTargetsPerRun = m_numberOfTargetsPerRun;
			ValidateTestMethodProperties();
		}

		private int CalculateNumberOfTargetsPerRun()
		{
			// Rounding to 10 decimals before Ceiling absorbs floating-point noise. 1.1/0.1 is
			// 11.000000000000002 in double, which would otherwise ceil to 12; rounded, it gives
			// 11, so the count is 12. A range that is not a whole multiple rounds up: 1.0/0.3 ≈
			// 3.33 ceils to 4, giving 5 targets.
			return 1 + (int)Math.Ceiling(Math.Round(Math.Abs(m_lastTarget.Quantity - m_firstTarget.Quantity) / m_targetInterval.Quantity, 10));
		}

		/// <summary>
		/// Derives the interval from the range and count: 0 to 1 m with 5 targets gives 1/4 = 0.25
		/// m. A count of one collapses the last target onto the first with a zero interval.
		/// </summary>
		private void TargetsPerRunUpdated()
		{
			if (TargetsNotDefined())
			{
				return;
			}

			if (m_numberOfTargetsPerRun == 1)
			{
				m_lastTarget = m_firstTarget;
				Properties.Settings.Default.LastTarget = m_lastTarget.Quantity;
				m_targetInterval = m_targetInterval.ModifyQuantity(0);
				RaisePropertyChanged(nameof(LastTarget));
			}
			else
			{
				m_targetInterval = m_targetInterval.ModifyQuantity(Math.Abs(m_lastTarget.Quantity - m_firstTarget.Quantity)/(m_numberOfTargetsPerRun - 1));
			}

			Properties.Settings.Default.TargetInterval = m_targetInterval.Quantity;
			RaisePropertyChanged(nameof(TargetInterval));
			ValidateTestMethodProperties();
		}

		/// <summary>
		/// Derived recalculation is skipped while any length is still Measurement.Null or the count
		/// is zero.
		/// </summary>
		private bool TargetsNotDefined()
		{
			return m_firstTarget == Measurement.Null || m_lastTarget == Measurement.Null || m_targetInterval == Measurement.Null || m_numberOfTargetsPerRun == 0;
		}

		/// <summary>
		/// Call this after any change that can add or clear errors, so bound buttons re-query
		/// HasErrors and the run count.
		/// </summary>
		private void CommandsCanExecuteChanged()
		{
			m_startTestCommand.RaiseCanExecuteChanged();
			m_editTargetsCommand.RaiseCanExecuteChanged();
			m_saveTestMethodCommand.RaiseCanExecuteChanged();
		}
	}
}
