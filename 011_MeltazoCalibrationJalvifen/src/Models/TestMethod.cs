#region Using Statements
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using Meltazo.Calibration.Jalvifen.Models.XC;
#endregion

namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// A test method is a complete description of a jalvifen test using the XC
    /// </summary>
    public class TestMethod
    {
        #region Fields
        #region Public Fields
        #endregion //Public Fields
        #region Private Fields
        /// <summary>
        /// Only ever cleared and exposed read-only here; filling it is left to the sequence
        /// builder.
        /// </summary>
        private List<Target> m_targetSequence;
        #endregion //Private Fields
        #endregion //Fields

        #region Properties
        #region Public Properties
        /// <summary>
        /// Defines the measurement mode of the test.
        /// </summary>
        public MeasurementMode MeasurementMode { get; set; }

        /// <summary>
        /// The target template used to create the target sequence.
        /// </summary>
        public TargetTemplate TargetTemplate { get; set; }
        /// <summary>
        /// Sorts the nominal targets by their order.
        /// </summary>
        protected void SortNominalTargets()
        {
            // Replaces the list with a new sorted List, so any reference a caller held to the old
            // Targets no longer follows it.
            Targets = Targets.OrderBy(x => x.Order).ToList();
        }

        /// <summary>
        /// Gets or sets the number of runs.
        /// </summary>
        public int NumberOfRuns { get; set; }
        /// <summary>
        /// Gets or sets a value indicating whether the test is bidirectional.
        /// </summary>
        public bool IsBidirectional { get; set; }
        /// <summary>
        /// Gets or sets a value indicating whether the material expansion compensation
        /// is fixed.
        /// </summary>
        public bool IsMaterialTemperatureFixed { get; set; }
        /// <summary>
        /// Gets or sets the fixed material temperature.
        /// </summary>
        public double FixedMaterialTemperature { get; set; }

        /// <summary>
        /// Gets the nominal targets for the test
        /// </summary>
        public IList<NominalTarget> Targets { get; private set; }

        /// <summary>
        /// Gets the targets used for the test.
        /// </summary>
        public IList<Target> TargetSequence
        {
            get { return m_targetSequence; }
        }
        /// <summary>
        /// Makes a new target sequence using the specified parameters.
        /// </summary>
        public void GenerateTargetSequence()
        {
            // With no nominal targets the existing sequence is left as it is and the builder is
            // not called.
            if (Targets.Count > 0)
            {
                TargetSequenceBuilder.CreateTargetSequence(this);
            }
        }
        /// <summary>
        /// Gets or sets the trigger settings to use for the test.
        /// </summary>
        public TriggerSettings TriggerSettings { get; set; }
        /// <summary>
        /// Gets or sets the overrun used when removing the machine quill from the 
        /// object it is measuring.
        /// </summary>
        public double Overrun { get; set; }
        /// <summary>
        /// Gets or sets the target sequence kind.
        /// </summary>
        public string TargetSequenceKind { get; set; }
        /// <summary>
        /// Gets or sets the material expansion coefficient
        /// </summary>
        public double MaterialExpansionCoefficient { get; set; }
        /// <summary>
        /// Gets or sets the averaging period
        /// </summary>
        public double AveragingPeriod { get; set; }
        /// <summary>
        /// Gets or sets whether to detect the axis or not.
        /// </summary>
        public bool AutoDetectAxis { get; set; }

        /// <summary>
        /// The Axis of the machine being tested
        /// </summary>
        public AxisDefinition AxisDefinition { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether to use random
        /// targets.
        /// </summary>
        public bool RandomTargets { get; set; }
        #endregion //Public Properties
        #region Private Properties
        #endregion //Private Properties
        #endregion //Properties


        #region Construction
        #region Public Methods 
        #region Static Methods
        #endregion //Static Methods
        /// <summary>
        /// Creates a new instance of the TestMethod class.
        /// </summary>
        public TestMethod()
        {
            // Every field is non-null after construction, so the properties can be used without
            // checks.
            m_targetSequence = new List<Target>();
            Targets = new List<NominalTarget>();
            TriggerSettings = new TriggerSettings(Models.TriggerSettings.Default);
            TargetTemplate = new TargetTemplate();
        }
        /// <summary>
        /// Creates a new instance of the TestMethod class.
        /// </summary>
        /// <param name="targets">The provided list of metrology targets</param>
        /// <param name="targetResolution">A resolution to use.</param>
        public TestMethod(IEnumerable<double> targets, double targetResolution)
            : this(CalculateTargetTemplate(targets, targetResolution), targets)
        {
        }
        /// <summary>
        /// Creates a new instance of the TestMethod class.
        /// </summary>
        /// <param name="targetTemplate">The target template to use to create the method.</param>
        /// <param name="targets">The provided list of metrology targets</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public TestMethod(TargetTemplate targetTemplate, IEnumerable<double> targets)
        {
            // Both arguments are checked before anything is assigned, so a null leaves no
            // half-built object.
            Guard.ArgumentNotNull(targets, "targets");
            Guard.ArgumentNotNull(targetTemplate, "targetTemplate");
            // Takes a copy, so later changes to the caller's template do not affect this method.
            TargetTemplate = new TargetTemplate(targetTemplate);
            m_targetSequence = new List<Target>();
            Targets = new List<NominalTarget>();
            TriggerSettings = new TriggerSettings(Models.TriggerSettings.Default);
            // Order follows the input order, e.g. targets 0, 50, 100 get orders 0, 1, 2.
            int orderIndex = 0;
            foreach (var target in targets)
            {
                Targets.Add(new NominalTarget { Value = target, Order = orderIndex++ });
            }
        }

        /// <summary>
        /// Modifies the targets so that a now target sequence can be generated.
        /// </summary>
        /// <param name="targets">The target values.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public void ModifyTargets(IEnumerable<double> targets)
        {
            Guard.ArgumentNotNull(targets, "targets");
            // Clearing the old sequence first means an empty input leaves an empty sequence,
            // because generation is skipped when there are no targets.
            m_targetSequence.Clear();
            Targets.Clear();
            var orderIndex = 0;
            foreach (var target in targets)
            {
                Targets.Add(new NominalTarget { Value = target, Order = orderIndex++ });
            }
            GenerateTargetSequence();
        }

        /// <summary>
        /// Calculates the target template from the targets.
        /// </summary>
        /// <param name="targets">The targets.</param>
        /// <param name="targetResolution">A resolution to use.</param>
        /// <remarks>If there is only 1 target, the interval will be set to 0.</remarks>
        public static TargetTemplate CalculateTargetTemplate(IEnumerable<double> targets, double targetResolution)
        {
            // Enumerates targets several times; a lazy sequence is evaluated on each call.
            if (targets.Count() == 0)
            {
                return new TargetTemplate();
            }

            double targetInterval = 0;
            if (targets.Count() > 1)
            {
                // Assumes evenly spaced targets: e.g. 0 to 100 with five targets gives |0-100|/4 =
                // 25. The interval is always positive, whatever the direction.
                targetInterval = Math.Abs(targets.First() - targets.Last()) / (targets.Count() - 1);
            }
            return new TargetTemplate
            {
                FirstTarget = targets.First(),
                LastTarget = targets.Last(),
                TargetInterval = targetInterval,
                TargetResolution = targetResolution
            };
        }
        #endregion //Public Methods
        #endregion //Construction

        /// <summary>
        /// Initialises the targets in the child p`roperties
        /// </summary>
        /// <param name="targetResolution">The target resolution</param>
        public void InitialiseTargets(double targetResolution)
        {
            // Sorting first makes the template's first and last targets the lowest and highest
            // order.
            SortNominalTargets();
            if (TargetTemplate == null)
            {
                // An existing template is kept and only a missing one is derived from the nominal
                // targets.
                TargetTemplate = CalculateTargetTemplate(Targets.Select(x => x.Value), targetResolution);
            }

            // Unlike GenerateTargetSequence, this calls the builder even when there are no
            // targets.
            TargetSequenceBuilder.CreateTargetSequence(this);

        }
    }
}
