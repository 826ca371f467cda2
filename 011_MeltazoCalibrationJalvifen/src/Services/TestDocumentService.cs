/*
 * Holds the test setup being edited and turns it into a test document. The constructor builds a
 * machine, one axis and a linear test method from application settings, and subscribes to
 * target-resolution changes, which rebuild the target list from the method's target template.
 * ModifyTargets rebuilds the list from explicit values and stores them in that template.
 * CreateTestDocument copies the current axis, machine, test info and software details into a new
 * Current document and generates its target sequence. Validate checks one property value by name
 * and records messages in ValidationErrors, clearing them first on each call.
 */
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Properties;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;

namespace Meltazo.Calibration.Jalvifen.Services
{
    public class TestDocumentService : ITestDocumentService
    {
        /// <summary>
        /// Messages from the most recent Validate call; ValidateTotalTargets adds to this list
        /// without clearing it.
        /// </summary>
        private List<string> m_validationErrors;

        private TestDocument m_current;
        private TestMethod m_testMethod;

        private ISoftwareInformationService m_softwareInformationService;
        private IEventAggregator m_eventAggregator;
        /// <summary>
        /// The axis this service edits: Axis returns it and TargetResolution writes its Resolution.
        /// After CreateTestDocument it is no longer in Machine.Axes, which then holds a separate
        /// axis with the same values.
        /// </summary>
        private AxisDefinition m_axis;

        /// <summary>
        /// Backing fields for MaterialExpansionCoefficient and TargetResolution, whose setters also
        /// push the value into the method and axis.
        /// </summary>
        private double m_matExpCoeff;
        private double m_targetResolution;

        public TestDocument Current { get { return m_current; } }

        public TestInfo TestInfo { get; private set; }

        [System.Diagnostics.CodeAnalysis.SuppressMessage( "Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1" )]
        public TestDocumentService( ISoftwareInformationService softwareInfo, IEventAggregator eventAggregator )
        {
            Guard.ArgumentNotNull( softwareInfo, "softwareInfo" );
            Guard.ArgumentNotNull( eventAggregator, "eventAggregator" );

            m_eventAggregator = eventAggregator;
            // Every target-resolution change rebuilds the target list through RegenerateTargets.
            m_eventAggregator.GetEvent<TargetResolutionChangedEvent>().Subscribe( HandleTargetResolutionChanged );
            m_softwareInformationService = softwareInfo;
            m_validationErrors = new List<string>();

            TestInfo = new TestInfo();

            this.Machine = new MachineDefinition()
            {
                MachineName = Settings.Default.MachineName,
                SerialNumber = Settings.Default.MachineSerialNumber,
            };

            m_axis = new AxisDefinition()
            {
                AxisName = Settings.Default.AxisName,
                Resolution = Settings.Default.MachineTargetResolution,
                MaterialExpansionCoefficient = Settings.Default.MaterialExpansionCoefficient
            };

            // The method starts as a linear sequence, with its material-temperature settings taken
            // from the application settings.
            m_testMethod = new TestMethod()
            {
                TargetSequenceKind = "Linear",
                IsMaterialTemperatureFixed = Settings.Default.IsMaterialTemperatureFixed,
                FixedMaterialTemperature = Settings.Default.FixedMaterialTemperature
            };

            m_testMethod.AxisDefinition = m_axis;

            // The axis and method must exist before the two property setters below run, because
            // each setter skips pushing its value into them while they are null; in this order
            // TargetResolution also reaches the method's target template.
            this.Machine.Axes.Add( m_axis );
            this.TargetResolution = m_testMethod.AxisDefinition.Resolution;
            this.MaterialExpansionCoefficient = m_axis.MaterialExpansionCoefficient;
        }

        /// <summary>
        /// The event arguments are not used; targets are rebuilt from the current template and
        /// target count.
        /// </summary>
        private void HandleTargetResolutionChanged( EventArgs obj )
        {
            RegenerateTargets();
        }

        /// <summary>
        /// True whenever a method is set; ValidateOverrun skips its range checks when this is
        /// false.
        /// </summary>
        public bool TestMethodIsValid
        {
            get
            {
                return m_testMethod != null;
            }
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage( "Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0" )]
        public TestMethod TestMethod
        {
            get
            {
                return m_testMethod;
            }
            set
            {
                Guard.ArgumentNotNull( value, "value" );
                m_testMethod = value;
                m_testMethod.TriggerSettings = value.TriggerSettings;
                // Any coefficient and axis the incoming method carried are replaced by this
                // service's MaterialExpansionCoefficient and Axis, so a method set here is always
                // bound to the service's axis.
                m_testMethod.MaterialExpansionCoefficient = MaterialExpansionCoefficient;
                m_testMethod.IsMaterialTemperatureFixed = value.IsMaterialTemperatureFixed;
                m_testMethod.FixedMaterialTemperature = value.FixedMaterialTemperature;
                m_testMethod.AxisDefinition = Axis;

                // Listeners receive the method after those values have been replaced.
                m_eventAggregator.GetEvent<TestMethodChangedEvent>().Publish( new TestMethodChangedEventArgs( m_testMethod ) );
            }
        }

        public void CreateTestDocument()
        {
            // Each call replaces Current with a new document instead of changing the previous one.
            m_current = new TestDocument();
            m_current.TestMethod = m_testMethod;
            m_current.TestMethod.TriggerSettings = m_testMethod.TriggerSettings;
            m_current.TestMethod.MaterialExpansionCoefficient = MaterialExpansionCoefficient;
            // The document's method gets its own AxisDefinition built from the name, coefficient
            // and resolution of Axis; its TestMethods list starts empty.
            m_current.TestMethod.AxisDefinition = new AxisDefinition()
            {
                AxisName = this.Axis.AxisName,
                MaterialExpansionCoefficient = this.Axis.MaterialExpansionCoefficient,
                Resolution = this.Axis.Resolution
            };

            // Machine.Axes is reset to one new axis with the same values, so it holds a single
            // axis no matter how often this runs.
            Machine.Axes.Clear();
            Machine.Axes.Add( new AxisDefinition()
            {
                AxisName = this.Axis.AxisName,
                MaterialExpansionCoefficient = this.Axis.MaterialExpansionCoefficient,
                Resolution = this.Axis.Resolution,
            } );

            m_current.TestInfo = TestInfo;
            m_current.MachineDefinition = Machine;
            m_current.SoftwareRecord = CreateSoftwareRecord();
            // Targets are generated last, once the method already carries its axis and
            // coefficient.
            m_current.TestMethod.GenerateTargetSequence();
        }

        private SoftwareRecord CreateSoftwareRecord()
        {
            var retVal = new SoftwareRecord();
            retVal.Author = m_softwareInformationService.Publisher;
            retVal.Name = m_softwareInformationService.Name;
            // When there is no version, the record's Version stays unset.
            if ( m_softwareInformationService.Version != null )
            {
                retVal.Version = m_softwareInformationService.Version.ToString();
            }

            return retVal;
        }

        /// <summary>
        /// Builds numberOfTargetsPerRun targets, each rounded to TargetResolution. Equal first and
        /// last targets give that many copies of the first target. Otherwise the interval steps
        /// from firstTarget toward lastTarget, upward when first &lt; last and downward when first
        /// &gt; last, so it is used as a magnitude; the final entry is always lastTarget, whatever
        /// the interval. Example: 0 to 1 with interval 0.3 and four targets gives 0, 0.3, 0.6, 1.
        /// </summary>
        private IEnumerable<double> GenerateTargets( double firstTarget, double lastTarget, double targetInterval, int numberOfTargetsPerRun )
        {
            var targetSequence = new List<double>();

            if ( firstTarget == lastTarget )
            {
                for ( int targetIndex = 0; targetIndex < numberOfTargetsPerRun; targetIndex++ )
                {
                    targetSequence.Add( RoundToMachineResolution( firstTarget, this.TargetResolution ) );
                }
            }
            else
            {
                if ( firstTarget < lastTarget )
                {
                    // Only count minus one stepped targets are made; with a count of 1 or less
                    // this loop is skipped and the list holds lastTarget alone.
                    for ( int targetIndex = 0; targetIndex < numberOfTargetsPerRun - 1; targetIndex++ )
                    {
                        double nextTarget = firstTarget + ( targetIndex * targetInterval );
                        targetSequence.Add( RoundToMachineResolution( nextTarget, this.TargetResolution ) );
                    }

                    targetSequence.Add( RoundToMachineResolution( lastTarget, this.TargetResolution ) );
                }
                else
                {
                    // Descending example: 1 to 0 with interval 0.3 and four targets gives 1, 0.7,
                    // 0.4, 0.
                    for ( int targetIndex = 0; targetIndex < numberOfTargetsPerRun - 1; targetIndex++ )
                    {
                        double nextTarget = firstTarget - ( targetIndex * targetInterval );
                        targetSequence.Add( RoundToMachineResolution( nextTarget, this.TargetResolution ) );
                    }

                    targetSequence.Add( RoundToMachineResolution( lastTarget, this.TargetResolution ) );
                }
            }

            return targetSequence;
        }

        public void ModifyTargets( double firstTarget, double lastTarget, double targetInterval, int numberOfTargetsPerRun )
        {
            var targetSequence = GenerateTargets( firstTarget, lastTarget, targetInterval, numberOfTargetsPerRun );
            TestMethod.ModifyTargets( targetSequence );
            // First, last and interval go into the template so RegenerateTargets can later
            // reproduce the same spacing; the count is not stored there, since RegenerateTargets
            // reads it from TestMethod.Targets.
            TestMethod.TargetTemplate.FirstTarget = firstTarget;
            TestMethod.TargetTemplate.LastTarget = lastTarget;
            TestMethod.TargetTemplate.TargetInterval = targetInterval;
            // The sequence is marked as not random before listeners are told it was regenerated.
            TestMethod.RandomTargets = false;
            m_eventAggregator.GetEvent<TargetSequenceGeneratedEvent>().Publish( EventArgs.Empty );
        }

        /// <summary>
        /// Keeps the current number of targets and the template's first, last and interval; only
        /// the rounding to the current resolution can change the values.
        /// </summary>
        private void RegenerateTargets()
        {
            var targetSequence = GenerateTargets(
                TestMethod.TargetTemplate.FirstTarget,
                TestMethod.TargetTemplate.LastTarget,
                TestMethod.TargetTemplate.TargetInterval,
                TestMethod.Targets.Count );
            TestMethod.ModifyTargets( targetSequence );
            TestMethod.RandomTargets = false;
            m_eventAggregator.GetEvent<TargetSequenceGeneratedEvent>().Publish( EventArgs.Empty );
        }

        /// <summary>
        /// Snaps value to the nearest multiple of targetResolution, rounding halves away from zero:
        /// 2.5 with resolution 1 gives 3 and -2.5 gives -3, and 0.12345 with 0.001 gives about
        /// 0.123. A resolution of zero or less throws, so every target generation throws while
        /// TargetResolution is not positive.
        /// </summary>
        private static double RoundToMachineResolution( double value, double targetResolution )
        {
            if ( targetResolution <= 0 )
            {
                throw new InvalidOperationException( "target resolution must not be zero or less" );
            }

            return Math.Round( value / targetResolution, MidpointRounding.AwayFromZero ) * targetResolution;
        }

        /// <summary>
        /// Upper bound used by ValidateNumberOfRuns.
        /// </summary>
        private static int MaxNumberOfRuns = 999;

        /// <summary>
        /// Checks one value by property name; the compiler fills in the name when this is called
        /// from inside a property without one. The error list is cleared first, so ValidationErrors
        /// then holds only this call's messages. Each branch unboxes propertyValue to int, double
        /// or string, so the boxed type must match exactly: for example, a boxed int passed for a
        /// double property throws InvalidCastException. Names not listed always pass.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage( "Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed" )]
        public bool Validate( object propertyValue, [CallerMemberName] string propertyName = "" )
        {
            m_validationErrors.Clear();

            if ( propertyName == "NumberOfRuns" )
            {
                return ValidateNumberOfRuns( (int)propertyValue );
            }

            if ( propertyName == "TriggerWidth" )
            {
                return ValidateTriggerWidth( (double)propertyValue );
            }

            if ( propertyName == "TriggerStability" )
            {
                return ValidateTriggerStability( (double)propertyValue );
            }

            if ( propertyName == "TriggerDwell" )
            {
                return ValidateTriggerDwell( (double)propertyValue );
            }

            if ( propertyName == "TriggerPeriod" )
            {
                return ValidateTriggerPeriod( (double)propertyValue );
            }

            if ( propertyName == "TargetInterval" )
            {
                return ValidateTargetInterval( (double)propertyValue );
            }

            if ( propertyName == "NumberOfTargetsPerRun" )
            {
                return ValidateNumberOfTargetsPerRun( (int)( propertyValue ) );
            }

            if ( propertyName == "FirstTarget" )
            {
                return ValidateTargetInMetres( (double)propertyValue );
            }

            if ( propertyName == "LastTarget" )
            {
                return ValidateTargetInMetres( (double)propertyValue );
            }

            if ( propertyName == "Target" )
            {
                return ValidateTargetInMetres( (double)propertyValue );
            }

            if ( propertyName == "Overrun" )
            {
                return ValidateOverrun( (double)propertyValue );
            }

            if ( propertyName == "TargetSequenceKind" )
            {
                return ValidateTargetSequenceKind( (string)propertyValue );
            }

            if ( propertyName == "MachineResolution" )
            {
                return ValidateMachineResolution( (int)propertyValue );
            }

            if ( propertyName == "FixedMachineTemperature" )
            {
                return ValidateFixedMachineTemperature( (double)propertyValue );
            }

            return true;
        }

        /// <summary>
        /// Accepts the open range from -1000 to 1000; unlike the other checks it adds no message
        /// when the value fails.
        /// </summary>
        private static bool ValidateFixedMachineTemperature( double temperature )
        {
            return temperature > -1000.0 && temperature < 1000.0;
        }

        /// <summary>
        /// Accepts 0 through 15 inclusive.
        /// </summary>
        private bool ValidateMachineResolution( int value )
        {
            if ( value < 0 || value > 15 )
            {
                m_validationErrors.Add( Meltazo.Calibration.Jalvifen.Properties.Resources.Validation_MachineResolution );
                return false;
            }

            return true;
        }

        private bool ValidateOverrun( double value )
        {
            // This method is only called when the validation engine
            // tries to set the value on the object.  The rules are driven
            // off the existing value.  If this function is called the
            // value has already been set - which means the test method
            // will be valid.
            if ( TestMethodIsValid )
            {
                // Pilgrim sequences need an overrun above 0 and at most 10; other sequence kinds
                // also accept 0.
                if ( TestMethod.TargetSequenceKind == "Pilgrim" )
                {
                    if ( value <= 0 || value > 10 )
                    {
                        m_validationErrors.Add( Meltazo.Calibration.Jalvifen.Properties.Resources.Validation_Overrun );
                        return false;
                    }
                }
                else if ( value < 0 || value > 10 )
                {
                    m_validationErrors.Add( Meltazo.Calibration.Jalvifen.Properties.Resources.Validation_Overrun );
                    return false;
                }
            }

            return true;
        }
        /// <summary>
        /// Accepts magnitudes up to 200 inclusive, positive or negative.
        /// </summary>
        private bool ValidateTargetInMetres( double value )
        {
            //this is only a safety check so it is fine to hardcode the defaults!
            if ( Math.Abs( value ) > 200.0 )
            {
                m_validationErrors.Add( Meltazo.Calibration.Jalvifen.Properties.Resources.Validation_Target );
                return false;
            }

            return true;
        }

        private bool ValidateNumberOfTargetsPerRun( int value )
        {
            // ISO-10360 needs at least two targets per run; every kind needs at least one, and no
            // more than the MaxNumberOfDataPoints setting. The number passed to the message format
            // differs between the first two cases, 1 and then 0.
            if ( TestMethod.TargetSequenceKind == "ISO-10360" && value < 2 )
            {
                m_validationErrors.Add( string.Format( CultureInfo.CurrentCulture, Meltazo.Calibration.Jalvifen.Properties.Resources.Validation_NumberOfTargetsPerRun, 1 ) );
                return false;
            }

            if ( value <= 0 )
            {
                m_validationErrors.Add( string.Format( CultureInfo.CurrentCulture, Meltazo.Calibration.Jalvifen.Properties.Resources.Validation_NumberOfTargetsPerRun, 0 ) );
                return false;
            }

            if ( value > Settings.Default.MaxNumberOfDataPoints )
            {
                m_validationErrors.Add( string.Format( CultureInfo.CurrentCulture, Meltazo.Calibration.Jalvifen.Properties.Resources.Validation_NumberOfTargetsPerRunTooLarge, 0 ) );
                return false;
            }

            return true;
        }

        private bool ValidateTargetInterval( double value )
        {
            // A zero interval is allowed except for ISO-10360, and a negative interval always
            // fails, because GenerateTargets applies the direction itself.
            if ( TestMethod.TargetSequenceKind == "ISO-10360" && value == 0 )
            {
                m_validationErrors.Add( Meltazo.Calibration.Jalvifen.Properties.Resources.Validation_TargetIntervalGT0 );
                return false;
            }

            if ( value < 0 )
            {
                m_validationErrors.Add( Meltazo.Calibration.Jalvifen.Properties.Resources.Validation_TargetInterval );
                return false;
            }

            return true;
        }

        private bool ValidateTriggerDwell( double value )
        {
            // Dwell may be zero; only negative values fail.
            if ( value < 0 )
            {
                m_validationErrors.Add( Meltazo.Calibration.Jalvifen.Properties.Resources.Validation_TriggerDwell );
                return false;
            }

            return true;
        }

        private bool ValidateTriggerPeriod( double value )
        {
            // Any period below 0.1 fails.
            if ( value < 0.1 )
            {
                m_validationErrors.Add( Meltazo.Calibration.Jalvifen.Properties.Resources.Validation_TriggerPeriod );
                return false;
            }

            return true;
        }

        private bool ValidateTriggerStability( double value )
        {
            // Stability must be above zero, and so must width in the next check.
            if ( value <= 0 )
            {
                m_validationErrors.Add( Meltazo.Calibration.Jalvifen.Properties.Resources.Validation_TriggerStability );
                return false;
            }

            return true;
        }

        private bool ValidateTriggerWidth( double value )
        {
            if ( value <= 0 )
            {
                m_validationErrors.Add( Meltazo.Calibration.Jalvifen.Properties.Resources.Validation_TriggerWidth );
                return false;
            }

            return true;
        }

        private bool ValidateNumberOfRuns( int numberOfRuns )
        {
            // Accepts 1 through MaxNumberOfRuns.
            if ( numberOfRuns <= 0 || numberOfRuns > MaxNumberOfRuns )
            {
                m_validationErrors.Add( Meltazo.Calibration.Jalvifen.Properties.Resources.Validation_NumberOfRuns );
                return false;
            }

            return true;
        }

        private bool ValidateTargetSequenceKind( string sequenceKind )
        {
            // TargetSequenceBuilder decides which sequence kinds are known.
            if ( TargetSequenceBuilder.IsRecognizedSequenceKind( sequenceKind ) == false )
            {
                m_validationErrors.Add( Meltazo.Calibration.Jalvifen.Properties.Resources.Validation_TargetSequenceKind );
                return false;
            }

            return true;
        }

        /// <summary>
        /// Counts every data point in the test. For example, 20 targets per run over 5 runs give
        /// 100, doubled to 200 when bidirectional, and the total is compared with
        /// MaxNumberOfDataPoints. Unlike Validate, this does not clear earlier messages, so its
        /// message is added to any already held.
        /// </summary>
        public bool ValidateTotalTargets( int numberOfTargetsPerRun, bool isBidirectional, int numberOfRuns )
        {
            var totalTargets = numberOfTargetsPerRun * numberOfRuns;
            if ( isBidirectional == true )
            {
                totalTargets = totalTargets * 2;
            }

            if ( totalTargets > Settings.Default.MaxNumberOfDataPoints )
            {
                m_validationErrors.Add( string.Format( CultureInfo.CurrentCulture, Meltazo.Calibration.Jalvifen.Properties.Resources.Validation_TooManyDataPoints, Meltazo.Calibration.Jalvifen.Properties.Settings.Default.MaxNumberOfDataPoints ) );
                return false;
            }

            return true;
        }

        public IReadOnlyList<string> ValidationErrors
        {
            // A read-only view over the live list, so a reference kept by a caller also shows
            // messages from later calls.
            get { return m_validationErrors.AsReadOnly(); }
        }

        public MachineDefinition Machine { get; set; }

        public string PrimaryChannelName { get; set; }

        public AxisDefinition Axis
        {
            get
            {
                return m_axis;
            }
        }

        /// <summary>
        /// Setting this also writes the value into the current method, when one is set.
        /// </summary>
        public double MaterialExpansionCoefficient
        {
            get
            {
                return m_matExpCoeff;
            }
            set
            {
                m_matExpCoeff = value;
                if ( m_testMethod != null )
                {
                    m_testMethod.MaterialExpansionCoefficient = value;
                }
            }
        }

        /// <summary>
        /// Setting this writes the value into Axis.Resolution and the method's target template; it
        /// does not regenerate targets itself, which the TargetResolutionChangedEvent handler does.
        /// </summary>
        public double TargetResolution
        {
            get
            {
                return m_targetResolution;
            }
            set
            {
                m_targetResolution = value;
                if ( Axis != null )
                {
                    Axis.Resolution = value;
                }

                if ( m_testMethod != null )
                {
                    m_testMethod.TargetTemplate.TargetResolution = value;
                }
            }
        }
    }
}
