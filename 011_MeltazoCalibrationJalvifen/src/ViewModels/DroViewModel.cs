/*
 * Backs a digital readout of the laser. Each reading from ILaserSystem becomes a Measurement in
 * the unit for the test's measurement mode, converted with ToLocale. It also exposes commands to
 * datum, toggle sign, change display precision, show the alignment view and go home. Laser events
 * (LatestReadingUpdated, ConnectionStatusChanged) and aggregator events drive property-change
 * notifications and RaiseCanExecuteChanged calls. The aggregator events are test start and end,
 * mode and locale-unit changes, and alignment view closed. Bound views then re-query state that is
 * read live from the laser and the test document, while the m_testRunning and
 * m_isAlignmentViewVisibile flags gate the commands.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Input;
using Meltazo.Calibration.Jalvifen.Api;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Models.XM60;
using Meltazo.Calibration.Jalvifen.Services;
using Meltazo.Calibration.Jalvifen.Views.Commands;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.Laser;
using Meltazo.Calibration.UnitService.Interface;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Devices.XM;
using System.Linq;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    public class DroViewModel : ViewModelBase
    {
        private readonly IUnit m_angularUnit;
        private readonly StrongRefDelegateCommand m_datumCommand;
        private readonly IInteractionService m_interactionService;
        private IEventAggregator m_eventAggregator;
        private readonly ILaserSystem m_laser;
        private readonly IUnit m_linearErrorUnit;
        private readonly IUnit m_linearUnit;
        private readonly StrongRefDelegateCommand m_showAlignmentViewCommand;
        private readonly ITestDocumentService m_testDocumentService;
        private readonly StrongRefDelegateCommand m_toggleSignCommand;
        private readonly StrongRefDelegateCommand m_increasePrecisionCommand;
        private readonly StrongRefDelegateCommand m_decreasePrecisionCommand;

        /// <summary>
        /// Every dependency is checked with Guard before it is stored. The units must be found
        /// before DisplayPrecision and LatestReading are set, because both go through CurrentUnit.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
        public DroViewModel(ILaserSystem laser, IInteractionService interactionService, IUnitService unitService, ITestDocumentService testDocumentService, IEventAggregator eventAggregator, HomeCommand homeCommand)
        {
            Guard.ArgumentNotNull(laser, "laser");
            Guard.ArgumentNotNull(interactionService, "interactionService");
            Guard.ArgumentNotNull(unitService, "unitService");
            Guard.ArgumentNotNull(testDocumentService, "testDocumentService");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            Guard.ArgumentNotNull(homeCommand, "homeCommand");

            m_testDocumentService = testDocumentService;

            // Three units in metres or radians, one per kind of quantity. CurrentUnit chooses
            // among them from the measurement mode at each reading.
            m_linearUnit = unitService.FindUnit("metres", "UT_LENGTH", "Target");
            m_linearErrorUnit = unitService.FindUnit("metres", "UT_LENGTH", "Error");
            m_angularUnit = unitService.FindUnit("radians", "UT_ANGLE", "AngularError");

            m_interactionService = interactionService;

            m_eventAggregator = eventAggregator;
            m_eventAggregator.GetEvent<TestStartedEvent>().Subscribe(HandleTestStarted);
            m_eventAggregator.GetEvent<TestEndedEvent>().Subscribe(HandleTestEnded);
            m_eventAggregator.GetEvent<MeasurementModeChangedEvent>().Subscribe(HandleMeasurementModeChanged);
            m_eventAggregator.GetEvent<LocaleUnitChangedEvent>().Subscribe(HandleLocaleUnitChanged);
            m_eventAggregator.GetEvent<AlignmentViewClosedEvent>().Subscribe(HandleAlignmentViewClosed);

            m_showAlignmentViewCommand = new StrongRefDelegateCommand(InternalShowAlignmentView, InternalCanShowAlignmentView);
            m_datumCommand = new StrongRefDelegateCommand(InternalDatum, InternalCanDatum);
            m_toggleSignCommand = new StrongRefDelegateCommand(InternalToggleSign, InternalCanToggleSign);

            // The precision commands have no CanExecute; their bounds are checked inside the
            // handlers instead.
            m_increasePrecisionCommand = new StrongRefDelegateCommand(InternalIncreasePrecision);
            m_decreasePrecisionCommand = new StrongRefDelegateCommand(InternalDecreasePrecision);
            ShowSignalStrengthNumbersCommand = new StrongRefDelegateCommand(InternalShowSignalStrengthNumbers);

            // The injected command is used only for its CanExecute. Executing HomeCommand
            // publishes a navigation request through HandleHomeCommand rather than running the
            // injected command.
            HomeCommand = new StrongRefDelegateCommand(HandleHomeCommand, () => { return homeCommand.CanExecute(null); });


            m_laser = laser;
            m_laser.LatestReadingUpdated += LatestReadingUpdated;
            m_laser.ConnectionStatusChanged += ConnectionStatusChanged;
            // Starting precision is the locale default for the current mode's unit. The readout
            // starts at NaN, so no value is shown until the laser reports.
            DisplayPrecision = CurrentUnit.ParentScale.LocaleUnit.DefaultPrecision;

            LatestReading = new Measurement(Double.NaN, CurrentUnit).ToLocale();

        }

        private void HandleHomeCommand()
        {
            m_eventAggregator.GetEvent<RegionNavigationRequestedEvent>().Publish(EventArgs.Empty);
        }

        /// <summary>
        /// Re-runs the reading update so the value is re-converted to the new locale unit, and
        /// precision is reset if the unit name changes.
        /// </summary>
        private void HandleLocaleUnitChanged(IUnitService obj)
        {
            LatestReadingUpdated(this, EventArgs.Empty);
        }

        /// <summary>
        /// Precision rises one step at a time up to 9; at 9 the command does nothing.
        /// </summary>
        private void InternalIncreasePrecision()
        {
            if (DisplayPrecision < 9)
            {
                DisplayPrecision = DisplayPrecision + 1;

            }
        }

        /// <summary>
        /// Precision falls to a floor of 1; for example, at 2 one press gives 1 and further presses
        /// leave it at 1.
        /// </summary>
        private void InternalDecreasePrecision()
        {
            if (DisplayPrecision > 1)
            {
                DisplayPrecision = DisplayPrecision - 1;
            }
        }


        /// <summary>
        /// Straightness modes show a linear error, Angular shows the radians unit, and Linear or
        /// any other mode falls back to the target length unit.
        /// </summary>
        private IUnit CurrentUnit
        {
            get
            {
                switch (m_testDocumentService.TestMethod.MeasurementMode)
                {
                    case MeasurementMode.Linear:
                        return m_linearUnit;
                    case MeasurementMode.Angular:
                        return m_angularUnit;
                    case MeasurementMode.StraightnessShort:
                    case MeasurementMode.StraightnessLong:
                        return m_linearErrorUnit;
                    default:
                        return m_linearUnit;
                }
            }
        }

        /// <summary>
        /// Read live from the laser. The reading and connection handlers raise its change
        /// notification.
        /// </summary>
        public int SignalStrength
        {
            get { return m_laser.SignalStrength; }
        }

        public Measurement LatestReading
        {
            get { return m_latestReading; }
            private set
            {
                m_latestReading = value;
                RaisePropertyChanged("LatestReading");
            }
        }

        public ICommand ShowAlignmentView
        {
            get { return m_showAlignmentViewCommand; }
        }

        public ICommand Datum
        {
            get { return m_datumCommand; }
        }

        public ICommand ToggleSign
        {
            get { return m_toggleSignCommand; }
        }

        public ICommand IncreasePrecision
        {
            get { return m_increasePrecisionCommand; }
        }

        public ICommand DecreasePrecision
        {
            get { return m_decreasePrecisionCommand; }
        }

        public ICommand HomeCommand { get; private set; }

        public MeasurementMode MeasurementMode
        {
            get { return m_testDocumentService.TestMethod.MeasurementMode; }
        }

        public ConnectionStatus ConnectionStatus
        {
            get { return m_laser.ConnectionStatus; }
        }

        /// <summary>
        /// InternalCanToggleSign depends on the laser's mode, so the command is re-queried when the
        /// mode changes.
        /// </summary>
        private void HandleMeasurementModeChanged(MeasurementMode obj)
        {
            (ToggleSign as StrongRefDelegateCommand).RaiseCanExecuteChanged();
            RaisePropertyChanged("MeasurementMode");
        }

        Measurement m_latestReading;
        private bool m_testRunning;
        private bool m_isAlignmentViewVisibile;
        private int m_displayPrecision;

        /// <summary>
        /// Clearing m_testRunning can re-enable datum and sign toggle if the laser is connected, so
        /// both commands are re-queried.
        /// </summary>
        private void HandleTestEnded(EventArgs obj)
        {
            m_testRunning = false;
            (Datum as StrongRefDelegateCommand).RaiseCanExecuteChanged();
            (ToggleSign as StrongRefDelegateCommand).RaiseCanExecuteChanged();
            RaisePropertyChanged("CanChangeAveraging");
        }

        private void HandleTestStarted(EventArgs obj)
        {
            m_testRunning = true;
            (Datum as StrongRefDelegateCommand).RaiseCanExecuteChanged();
            (ToggleSign as StrongRefDelegateCommand).RaiseCanExecuteChanged();
            RaisePropertyChanged("CanChangeAveraging");
        }


        /// <summary>
        /// Sign toggling needs a connected laser, no running test, and a laser mode other than
        /// MultiAxis.
        /// </summary>
        private bool InternalCanToggleSign()
        {
            return
                m_laser.ConnectionStatus == ConnectionStatus.Connected &&
                !m_testRunning &&
                m_laser.MeasurementMode != MeasurementMode.MultiAxis;
        }

        private void InternalToggleSign()
        {
            m_laser.ToggleSign();
        }

        private bool InternalCanDatum()
        {
            // Get the connection state first so that any side effects from calling
            // IsLatestReadingValid are not observed by this logic
            if (m_laser.ConnectionStatus != ConnectionStatus.Connected)
                return false;

            if (m_testRunning)
                return false;

            // Datum also needs a valid latest reading, which is why LatestReadingUpdated
            // re-queries this command on every reading.
            return m_laser.IsLatestReadingValid;
        }

        private void InternalDatum()
        {
            m_laser.Datum();
        }

        /// <summary>
        /// Setting the flag disables this command until HandleAlignmentViewClosed or
        /// OnAlignmentViewClosing clears it.
        /// </summary>
        private void InternalShowAlignmentView()
        {
            m_interactionService.ShowAlignmentView();
            m_isAlignmentViewVisibile = true;
            m_showAlignmentViewCommand.RaiseCanExecuteChanged();
        }

        private bool InternalCanShowAlignmentView()
        {
            return !m_isAlignmentViewVisibile;
        }

        private void HandleAlignmentViewClosed(EventArgs e)
        {
            OnAlignmentViewClosing();
        }

        /// <summary>
        /// Public so the view can clear the flag directly; the AlignmentViewClosedEvent path also
        /// ends here.
        /// </summary>
        public void OnAlignmentViewClosing()
        {
            m_isAlignmentViewVisibile = false;
            m_showAlignmentViewCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Runs for each laser reading and on locale unit changes. The old unit name is captured
        /// before LatestReading is replaced. Switching from Linear to Angular mode therefore
        /// changes the unit name and resets DisplayPrecision to the new unit's locale default,
        /// while readings in an unchanged unit keep the user's chosen precision.
        /// </summary>
        private void LatestReadingUpdated(object sender, EventArgs e)
        {
            var oldUnit = m_latestReading.Unit.Name;
            m_datumCommand.RaiseCanExecuteChanged();
            // An invalid reading is shown as NaN rather than as the laser's raw value.
            var reading = m_laser.IsLatestReadingValid ? m_laser.LatestReading : Double.NaN;
            LatestReading = new Measurement(reading, CurrentUnit).ToLocale();
            if (String.Compare(oldUnit, LatestReading.Unit.Name, StringComparison.Ordinal) != 0)
                DisplayPrecision = CurrentUnit.ParentScale.LocaleUnit.DefaultPrecision;
            // SignalStrength and LaserErrorStatus are computed from the laser, so they are
            // announced with every reading.
            RaisePropertyChanged("SignalStrength");
            RaisePropertyChanged("LaserErrorStatus");
        }

        /// <summary>
        /// A connection change can enable or disable both datum and sign toggle.
        /// </summary>
        private void ConnectionStatusChanged(object sender, ConnectionStatusChangedEventArgs e)
        {
            m_datumCommand.RaiseCanExecuteChanged();
            m_toggleSignCommand.RaiseCanExecuteChanged();
            if (m_laser.ConnectionStatus != ConnectionStatus.Connected)
            {
                // On any status other than Connected, the readout keeps its unit but its quantity
                // becomes NaN.
                LatestReading = LatestReading.ModifyQuantity(double.NaN);
            }
            RaisePropertyChanged("ConnectionStatus");
            RaisePropertyChanged("CanChangeAveraging");
            RaisePropertyChanged("SignalStrength");
        }


        public int DisplayPrecision
        {
            get { return m_displayPrecision; }
            set
            {
                m_displayPrecision = value;
                RaisePropertyChanged("DisplayPrecision");
            }
        }

        public ICommand ShowSignalStrengthNumbersCommand { get;private set; }
        public bool ShowSignalStrengthNumbers { get; private set; }

        /// <summary>
        /// Flips a display-only flag that decides whether signal strength is shown as numbers.
        /// </summary>
        private void InternalShowSignalStrengthNumbers()
        {
            ShowSignalStrengthNumbers = !ShowSignalStrengthNumbers;
            RaisePropertyChanged("ShowSignalStrengthNumbers");
        }

        /// <summary>
        /// Only an XLLaserSystem reports an error status; any other laser type gives None.
        /// </summary>
        public LaserErrorStatus LaserErrorStatus
        {
            get
            {
                var xlSystem = m_laser as XLLaserSystem;
                if (xlSystem != null)
                {
                    return xlSystem.LaserErrorStatus;
                }
                return LaserErrorStatus.None;
            }
        }

        /// <summary>
        /// Only an XM60LaserSystem reports a launch status; any other laser type gives the enum's
        /// default value.
        /// </summary>
        public LaunchStatus LaunchStatus
        {
            get
            {
                var xm60 = m_laser as XM60LaserSystem;
                if (xm60 != null)
                {
                    return xm60.LaunchStatus;
                }
                return default(LaunchStatus);
            }
        }

        /// <summary>
        /// Applies the same MultiAxis rule as InternalCanToggleSign, without the connection and
        /// test-running checks.
        /// </summary>
        public bool SupportsSignToggle => m_laser.MeasurementMode != MeasurementMode.MultiAxis;
    }
}
