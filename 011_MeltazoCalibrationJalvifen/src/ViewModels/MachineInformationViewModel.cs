/*
 * Backs the machine-definition tab: machine name, serial number, target resolution, expansion
 * coefficient, material temperature, axis and primary channel. Each setter writes the value into
 * the test document, the laser system, the compensation policy service and Settings.Default as
 * needed. Values that need checking are validated by the test document service. Failures are
 * stored under the property's name through IncludeErrors, and the start-test and save commands can
 * run only while HasErrors is false. The constructor seeds the properties from saved settings.
 * Event-aggregator handlers then refresh them when the test method, locale units, axis,
 * measurement mode or test state change.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.Jalvifen.Api;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.Jalvifen.Services;
using Meltazo.Calibration.Jalvifen.Views.Commands;
using Meltazo.Calibration.UnitService.Interface;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.UnityExtensions;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    /// <summary>
    /// Machine Information Model
    /// </summary>
    public class MachineInformationViewModel : ErrorHandledViewModelBase
    {
        private readonly ITestDocumentService m_testDocumentService;
        private readonly ILaserSystem m_laser;
        private readonly IUnitService m_unitService;
        private StartTestCommand m_startTestCommand;
        private SaveTestMethodCommand m_saveTestMethodCommand;
        private IUnit m_currentTargetUnit;
        private IUnit m_expCoeffUnit;
        private IUnit m_fixedMaterialTemperatureUnit;
        private bool m_testRunning;
        private bool m_autoDetectAxis;
        private string m_axisName;
        private readonly IEventAggregator m_eventAggregator;
        private int m_displayedMachinePrecision;
        private bool m_isMaterialTemperatureFixed;
        private CompensationPolicyService m_compensationPolicyService;
        private int m_selectedChannelIndex;
        private double m_fixedMaterialTemperature;
        /// <summary>
        /// Offered as fixed axis choices; nothing here changes the list.
        /// </summary>
        private IEnumerable<string> m_availableAxes = new List<string> { "X", "Y", "Z" };

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "4")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "2")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "3")]
        public MachineInformationViewModel(
            ITestDocumentService testDocumentService, 
            ILaserSystem laser, 
            IUnitService unitService, 
            IEventAggregator eventAggregator, 
            StartTestCommand startTestCommand, 
            SaveTestMethodCommand saveTestMethodCommand,
            CompensationPolicyService compensationPolicyService)
        {
            Guard.ArgumentNotNull(testDocumentService);
            Guard.ArgumentNotNull(startTestCommand);
            Guard.ArgumentNotNull(saveTestMethodCommand);
            Guard.ArgumentNotNull(eventAggregator);
            Guard.ArgumentNotNull(laser);
            Guard.ArgumentNotNull(unitService);
            Guard.ArgumentNotNull(compensationPolicyService);

            m_eventAggregator = eventAggregator;
            // Subscriptions are made before the fields the handlers use are assigned, so an event
            // raised during construction would find them unset.
            m_eventAggregator.GetEvent<LocaleUnitChangedEvent>().Subscribe(HandleLocaleUnitChanged);
            m_eventAggregator.GetEvent<TestStartedEvent>().Subscribe(HandleTestStarted);
            m_eventAggregator.GetEvent<TestEndedEvent>().Subscribe(HandleTestEnded);
            m_eventAggregator.GetEvent<TestMethodChangedEvent>().Subscribe(HandleTestMethodChanged);
            m_eventAggregator.GetEvent<AxisUnderTestChangedEvent>().Subscribe(HandleAxisUnderTestChanged);
            m_eventAggregator.GetEvent<MeasurementModeChangedEvent>().Subscribe(HandleMeasurementModeChanged);

            m_unitService = unitService;
            // Units are resolved before the property setters below run, because the setters
            // convert values through them.
            m_currentTargetUnit = m_unitService.FindLocaleUnit("UT_LENGTH", "Target");
            m_expCoeffUnit = m_unitService.FindUnit("ppm_per_degrees_C", "UT_EXPANSION_COEFF");
            m_fixedMaterialTemperatureUnit = m_unitService.FindUnit("Celsius", "UT_TEMPERATURE");

            m_laser = laser;

            m_startTestCommand = startTestCommand;
            m_saveTestMethodCommand = saveTestMethodCommand;
            // Both commands share one rule: they can execute only while no validation errors are
            // stored.
            m_startTestCommand.RegisterCanExecute(ValidateMachineInformation);
            m_saveTestMethodCommand.RegisterCanExecute(ValidateMachineInformation);

            m_testDocumentService = testDocumentService;
            m_compensationPolicyService = compensationPolicyService;
            
            // Throws ArgumentOutOfRangeException if the document's TargetResolution is zero or
            // negative.
            m_displayedMachinePrecision = CalculateTargetResolutionInDecimalPlaces(m_testDocumentService.TargetResolution);
            
            MaterialExpansionCoefficient = new Measurement(Settings.Default.MaterialExpansionCoefficient, m_expCoeffUnit);
            // Set before FixedMaterialTemperature while the temperature field is still 0, so the
            // fixed policy made here briefly uses 0 °C until the next line replaces it.
            IsMaterialTemperatureFixed = Settings.Default.IsMaterialTemperatureFixed;
            FixedMaterialTemperature = new Measurement(Settings.Default.FixedMaterialTemperature, m_fixedMaterialTemperatureUnit);
            // The AxisName setter also resets SelectedChannelIndex to 0, which needs at least one
            // available channel.
            AxisName = Settings.Default.AxisName;

            if (m_testDocumentService.TestMethod.MeasurementMode == MeasurementMode.MultiAxis)
            {
                // Outside multi-axis mode the field keeps its default of false, and the document's
                // AutoDetectAxis is not touched.
                AutoDetectAxis = Settings.Default.AutoDetectAxis;
            }
            
            SerialNumber = Settings.Default.MachineSerialNumber;
            TabHeader = Resources.Tab_DefineMachine;
            TestRunning = false;
            PercentComplete = 0;
        }

        private void HandleMeasurementModeChanged(MeasurementMode mode)
        {
            // Re-assigning the same settings values re-runs the setters. This rebuilds the
            // compensation policy and raises notifications for the new mode; modes other than
            // these two change nothing.
            if (mode == MeasurementMode.MultiAxis)
            {
                AutoDetectAxis = Settings.Default.AutoDetectAxis;
                IsMaterialTemperatureFixed = Settings.Default.IsMaterialTemperatureFixed;
            }
            else if (mode == MeasurementMode.Linear)
            {
                IsMaterialTemperatureFixed = Settings.Default.IsMaterialTemperatureFixed;
            }
        }

        private void HandleAxisUnderTestChanged(string axis)
        {
            // Writes the field directly rather than through AxisName. The saved setting, the
            // laser's HandleAxisChanged and the channel reset are therefore skipped.
            m_axisName = axis;
            m_testDocumentService.Axis.AxisName = axis;
            m_testDocumentService.Current.TestMethod.AxisDefinition.AxisName = axis;
            // First throws if the machine definition has no axes.
            m_testDocumentService.Current.MachineDefinition.Axes.First().AxisName = axis;
            RaisePropertyChanged("AxisName");
        }

        private void HandleTestMethodChanged(EventArgs obj)
        {
            // Copied to the laser first, because the MaterialExpansionCoefficient getter reads
            // from the laser.
            m_laser.CoefficientOfThermalExpansion = m_testDocumentService.MaterialExpansionCoefficient;
            RaisePropertyChanged("MaterialExpansionCoefficient");

            RaisePropertyChanged("MachineName");

            RaisePropertyChanged("SerialNumber");

            RaisePropertyChanged("MeasurementMode");

            m_currentTargetUnit = m_unitService.FindLocaleUnit("UT_LENGTH", "Target");
            // Precision is recomputed from the loaded document and set directly. This skips the
            // MachineResolution setter, so there is no validation, no write-back of
            // TargetResolution and no TargetResolutionChangedEvent.
            m_currentTargetUnit.DefaultPrecision = CalculateTargetResolutionInDecimalPlaces(m_testDocumentService.TargetResolution);
            m_displayedMachinePrecision = m_currentTargetUnit.DefaultPrecision;
            RaisePropertyChanged("MachineResolution");
            RaisePropertyChanged("MaterialExpansionCoefficient");

            // The AxisName setter resets the channel to index 0, and UpdateSelectedChannel at the
            // end then picks the document's primary channel.
            AxisName = m_testDocumentService.Axis.AxisName;

            AutoDetectAxis = m_testDocumentService.TestMethod.AutoDetectAxis;

            // Set before FixedMaterialTemperature, so the policy is first built with the previous
            // temperature and then rebuilt on the next line.
            IsMaterialTemperatureFixed = m_testDocumentService.TestMethod.IsMaterialTemperatureFixed;

            FixedMaterialTemperature = new Measurement(m_testDocumentService.TestMethod.FixedMaterialTemperature, m_fixedMaterialTemperatureUnit);

            RaisePropertyChanged("AvailableChannels");

            UpdateSelectedChannel();
        }

        private void UpdateSelectedChannel()
        {
            // With a single channel there is nothing to choose, and the index is left as it is.
            if (AvailableChannels.Count() > 1)
            {
                int indexId = 0;
                bool found = false;

                while (!found && indexId < AvailableChannels.Count())
                {
                    // Linear search for the document's primary channel name; indexId ends at its
                    // position when found.
                    if (AvailableChannels.ElementAt(indexId) == m_testDocumentService.PrimaryChannelName)
                    {
                        found = true;
                    }
                    else
                    {
                        indexId++;
                    }
                }

                if (found)
                {
                    SelectedChannelIndex = indexId;
                }
                else
                {
                    int temp = m_selectedChannelIndex;
                    // When the name is not found, the index is switched to another value and back.
                    // Example: from 2 it goes to 0 and then back to 2, so bindings see real
                    // changes and the laser's primary channel is applied again.
                    SelectedChannelIndex = (m_selectedChannelIndex == 0) ? 1 : 0;
                    SelectedChannelIndex = temp;
                }
            }
        }

        private void HandleTestEnded(EventArgs obj)
        {
            TestRunning = false;
        }

        private void HandleLocaleUnitChanged(IUnitService obj)
        {
            m_currentTargetUnit = m_unitService.FindLocaleUnit("UT_LENGTH", "Target");
            // Goes through the MachineResolution setter, so the precision is revalidated,
            // TargetResolution is recomputed in metres and TargetResolutionChangedEvent is
            // published.
            MachineResolution = m_currentTargetUnit.DefaultPrecision;
            RaisePropertyChanged("MaterialExpansionCoefficient");
            RaisePropertyChanged("FixedMaterialTemperature");
            RaisePropertyChanged("AvailableChannels");

            if (AvailableChannels.Count() > 1)
            {
                // Same toggle as in UpdateSelectedChannel, but on the field, so only notifications
                // are raised and the laser's primary channel is not re-applied.
                int temp = m_selectedChannelIndex;
                m_selectedChannelIndex = (m_selectedChannelIndex == 0) ? 1 : 0;
                RaisePropertyChanged("SelectedChannelIndex");
                m_selectedChannelIndex = temp;
                RaisePropertyChanged("SelectedChannelIndex");
            }
        }

        private void HandleTestStarted(EventArgs obj)
        {
            // Writes to the document directly, so a placeholder name doesn't reset the machine Id
            // or overwrite the saved MachineName setting.
            m_testDocumentService.Machine.MachineName = !string.IsNullOrEmpty(MachineName) ? MachineName : "_Unspecified";
            TestRunning = true;
        }

        private bool ValidateMachineInformation()
        {
            // An error stored under any property blocks both commands.
            return !HasErrors;
        }

        #region Models

        /// <summary>
        /// Material Expansion Coefficient
        /// </summary>
        public Measurement MaterialExpansionCoefficient
        {
            get
            {
                // Kept on the laser in ppm per °C and converted to the locale unit only for
                // display.
                return new Measurement(m_laser.CoefficientOfThermalExpansion, m_expCoeffUnit).ToLocale();
            }

            set
            {
                // Converted back to ppm per °C. The value is stored even when validation fails;
                // the stored error, not the value, is what disables the commands.
                double valueToSet = value.ToUnit(m_expCoeffUnit).Quantity;
                if (!m_testDocumentService.Validate(valueToSet, "MaterialExpansionCoefficient"))
                {
                    // Inside a property setter CallerMemberName yields
                    // "MaterialExpansionCoefficient", so the errors are filed under the bound
                    // property's name.
                    IncludeErrors(m_testDocumentService.ValidationErrors);
                }
                else
                {
                    RemoveErrors();
                }
                m_laser.CoefficientOfThermalExpansion = valueToSet;
                m_testDocumentService.MaterialExpansionCoefficient = m_laser.CoefficientOfThermalExpansion;
                CommandsCanExecuteChanged();
                Settings.Default.MaterialExpansionCoefficient = valueToSet;
            }
        }

        private void CommandsCanExecuteChanged()
        {
            m_startTestCommand.RaiseCanExecuteChanged();
            m_saveTestMethodCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Name of Machine
        /// </summary>
        public string MachineName
        {
            get
            {
                return m_testDocumentService.Machine.MachineName;
            }

            set
            {
                // Every edit of the name sets the machine Id to Guid.Empty. No change notification
                // is raised here.
                m_testDocumentService.Machine.Id = Guid.Empty;
                m_testDocumentService.Machine.MachineName = value;
                Settings.Default.MachineName = value;
            }
        }

        /// <summary>
        /// Machine Serial Number
        /// </summary>
        public string SerialNumber
        {
            get
            {
                return m_testDocumentService.Machine.SerialNumber;
            }

            set
            {
                m_testDocumentService.Machine.SerialNumber = value;
                Settings.Default.MachineSerialNumber = value;
            }
        }

        public int MachineResolution
        {
            get
            {
                return m_displayedMachinePrecision;
            }

            set
            {
                // The value is a number of decimal places. It is stored even when invalid, but the
                // unit, TargetResolution, settings and event are updated only when it validates.
                m_displayedMachinePrecision = value;

                if (!m_testDocumentService.Validate(value, "MachineResolution"))
                {
                    IncludeErrors(m_testDocumentService.ValidationErrors);
                }
                else
                {
                    m_currentTargetUnit.DefaultPrecision = value;
                    RemoveErrors();
                    m_testDocumentService.TargetResolution = CalculateTargetResolutionInMetres();
                    Settings.Default.MachineTargetResolution = m_testDocumentService.TargetResolution;
                    m_eventAggregator.GetEvent<TargetResolutionChangedEvent>().Publish(EventArgs.Empty);
                }
                    
                CommandsCanExecuteChanged();
                RaisePropertyChanged("MachineResolution");
            }
        }

        public bool AutoDetectAxis
        {
            get
            {
                return m_autoDetectAxis;
            }

            set
            {
                m_autoDetectAxis = value;
                m_testDocumentService.TestMethod.AutoDetectAxis = value;
                Settings.Default.AutoDetectAxis = value;
                RaisePropertyChanged("AutoDetectAxis");
            }
        }

        public string AxisName
        {
            get
            {
                return m_axisName;
            }

            set
            {
                m_axisName = value;
                Settings.Default.AxisName = value;
                m_testDocumentService.Axis.AxisName = value;
                m_laser.HandleAxisChanged(value);
                RaisePropertyChanged("AvailableChannels");
                SelectedChannelIndex = 0;
                RaisePropertyChanged("AxisName");
            }
        }

        public IEnumerable<string> AvailableAxes
        {
            get { return m_availableAxes; }
        }

        private double CalculateTargetResolutionInMetres()
        {
            // Example: with 4 decimal places and a locale target unit of millimetres, 10^-4 mm is
            // 0.0001 mm, which returns 1e-7 metres.
            var targetMeasurement = new Measurement(Math.Pow(10, -MachineResolution), m_currentTargetUnit);
            return targetMeasurement.ToUnit("metres").Quantity;
        }

        public int CalculateTargetResolutionInDecimalPlaces(double resolution)
        {
            if (resolution <= 0.0)
            {
                // A zero or negative value would never reach 1.0 when multiplied by ten, so the
                // loop below would not end.
                throw new ArgumentOutOfRangeException("resolution");
            }

            var targetMeasurement = new Measurement(resolution, m_unitService.FindUnit("metres", "UT_LENGTH", "Target"));
            // Example: 1e-6 metres in a millimetre locale is 0.001, which needs three
            // multiplications by ten, so the result is 3. Values of 1 or more in the locale unit
            // give 0.
            double temp = targetMeasurement.ToLocale().Quantity;
            int val = 0;
            while (temp < 1.0)
            {
                temp *= 10;
                val++;
            }

            return val;
        }

        public string TabHeader { get; set; }

        /// <summary>
        /// Percentage complete for the captured points
        /// </summary>
        public double PercentComplete { get; set; }

        /// <summary>
        /// Flag indicating test is ongoing
        /// </summary>
        public bool TestRunning
        {
            get
            {
                return m_testRunning;
            }

            set
            {
                m_testRunning = value;
                RaisePropertyChanged("TestRunning");
            }
        }

        public IEnumerable<string> AvailableChannels
        {
            // A deferred projection over the laser's current channels, so it reflects the current
            // axis each time it is enumerated.
            get { return m_laser.AvailableChannels.Select(x => x.ChannelName); }
        }

        public int SelectedChannelIndex
        {
            get
            {
                return m_selectedChannelIndex;
            }

            set
            {
                // Negative indexes, such as -1 when a selector is cleared, are clamped to 0. An
                // index past the last channel makes ElementAt throw ArgumentOutOfRangeException.
                m_selectedChannelIndex = value < 0 ? 0 : value;
                var primaryChannelName = AvailableChannels.ElementAt(m_selectedChannelIndex);
                // The primary channel is changed only when the laser has fewer than six selected
                // channels; otherwise only the index and the notification change.
                if (m_laser.SelectedChannels.Count() < 6)
                {
                    m_laser.PrimaryChannel = m_laser.AvailableChannels.Where(x => x.ChannelName == primaryChannelName).FirstOrDefault();
                }
                RaisePropertyChanged("SelectedChannelIndex");
            }
        }

        public MeasurementMode MeasurementMode
        {
            get
            {
                return m_testDocumentService.TestMethod.MeasurementMode;
            }
        }

        public bool IsMaterialTemperatureFixed
        {
            get
            {
                // In any other measurement mode this reads false even when the field holds true.
                if (MeasurementMode == MeasurementMode.Linear || MeasurementMode == MeasurementMode.MultiAxis)
                {
                    return m_isMaterialTemperatureFixed;
                }

                return false;
            }

            set
            {
                m_isMaterialTemperatureFixed = value;
                Settings.Default.IsMaterialTemperatureFixed = m_isMaterialTemperatureFixed;
                // Reads the property, not the field, so outside Linear and MultiAxis the
                // pass-through policy is installed and the document receives false.
                if (IsMaterialTemperatureFixed)
                {
                    m_compensationPolicyService.MaterialTemperaturePolicy = new FixedCompensationPolicy(m_fixedMaterialTemperature);
                }
                else
                {
                    m_compensationPolicyService.MaterialTemperaturePolicy = new PassThroughCompensationPolicy();
                }

                RaisePropertyChanged("IsMaterialTemperatureFixed");
                m_testDocumentService.TestMethod.IsMaterialTemperatureFixed = IsMaterialTemperatureFixed;

                // Turning fixing off refreshes the temperature binding so the view can update its
                // state.
                if (!IsMaterialTemperatureFixed)
                {
                    RaisePropertyChanged("FixedMaterialTemperature");
                }
            }
        }

        public Measurement FixedMaterialTemperature
        {
            get
            {
                return new Measurement(m_fixedMaterialTemperature, m_fixedMaterialTemperatureUnit).ToLocale();
            }

            set
            {
                // Stored in Celsius regardless of the locale unit that was passed in.
                m_fixedMaterialTemperature = value.ToUnit(m_fixedMaterialTemperatureUnit).Quantity;
                if (!m_testDocumentService.Validate(m_fixedMaterialTemperature, "FixedMaterialTemperature"))
                {
                    IncludeErrors(m_testDocumentService.ValidationErrors);
                }
                else
                {
                    RemoveErrors();
                }
                m_testDocumentService.TestMethod.FixedMaterialTemperature = m_fixedMaterialTemperature;
                if (IsMaterialTemperatureFixed)
                {
                    // The policy is rebuilt because FixedCompensationPolicy is given the
                    // temperature when it is constructed.
                    m_compensationPolicyService.MaterialTemperaturePolicy = new FixedCompensationPolicy(m_fixedMaterialTemperature);
                }
                else
                {
                    m_compensationPolicyService.MaterialTemperaturePolicy = new PassThroughCompensationPolicy();
                }

                RaisePropertyChanged("FixedMaterialTemperature");
                Settings.Default.FixedMaterialTemperature = m_fixedMaterialTemperature;
            }
        }
        #endregion
    }
}
