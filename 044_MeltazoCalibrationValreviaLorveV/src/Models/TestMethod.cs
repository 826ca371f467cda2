namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using Microsoft.Practices.Unity.Utility;

    #region NominalTarget

    /// <summary>Class NominalTarget.</summary>
    /// <seealso cref="Meltazo.Calibration.Valrevia.LorveVik.Models.Orderable" />
    [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass")]
    public class NominalTarget : Orderable
    {
        /// <summary>Initializes a new instance of the <see cref="NominalTarget" /> class.</summary>
        public NominalTarget()
        {
        }

        /// <summary>Initializes a new instance of the <see cref="NominalTarget" /> class.</summary>
        /// <param name="target">The target.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public NominalTarget(NominalTarget target)
        {
            // Throws ArgumentNullException on a null source; value and order are copied, identity
            // is not.
            Guard.ArgumentNotNull(target, "target");
            this.Value = target.Value;
            this.Order = target.Order;
        }

        /// <summary>Gets or sets the value.</summary>
        /// <value>The value.</value>
        public double Value { get; set; }
    }

    #endregion

    #region TestMethod

    /// <summary>TestMethod.</summary>
    /// <seealso cref="Meltazo.Calibration.Valrevia.LorveVik.Models.Identifiable" />
    [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass")]
    public class TestMethod : Identifiable
    {
        /// <summary>The target sequence.</summary>
        private List<Target> m_targetSequence;

        /// <summary>The targets.</summary>
        private List<NominalTarget> m_targets;

        /// <summary>Initializes a new instance of the <see cref="TestMethod" /> class.</summary>
        public TestMethod()
        {
            // A new method always gets its own copy of the default trigger settings, so editing it
            // never changes the shared defaults.
            this.m_targetSequence = new List<Target>();
            this.m_targets = new List<NominalTarget>();
            // Default builds a fresh instance each call, and the copy constructor copies it again.
            this.TriggerSettings = new TriggerSettings(TriggerSettings.Default);
            this.TargetTemplate = new TargetTemplate();
        }

        /// <summary>Initializes a new instance of the <see cref="TestMethod" /> class.</summary>
        /// <param name="targets">The targets.</param>
        /// <param name="targetResolution">The target resolution.</param>
        public TestMethod(IEnumerable<double> targets, double targetResolution)
            : this(CalculateTargetTemplate(targets, targetResolution), targets)
        {
        }

        /// <summary>Initializes a new instance of the <see cref="TestMethod" /> class.</summary>
        /// <param name="targetTemplate">The target template.</param>
        /// <param name="targets">The targets.</param>
        /// <exception cref="System.ArgumentNullException">targets</exception>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public TestMethod(TargetTemplate targetTemplate, IEnumerable<double> targets)
        {
            // Both arguments are checked before any state is set; the template is kept by
            // reference, not copied.
            Guard.ArgumentNotNull(targets, "targets");
            Guard.ArgumentNotNull(targetTemplate, "targetTemplate");
            this.TargetTemplate = targetTemplate;

            this.m_targetSequence = new List<Target>();
            this.m_targets = new List<NominalTarget>();
            this.TriggerSettings = new TriggerSettings(TriggerSettings.Default);

            // Order is the zero-based position in the input, so targets 0, 10, 20 get orders 0, 1,
            // 2.
            int c = 0;
            foreach (double t in targets)
            {
                this.m_targets.Add(new NominalTarget { Value = t, Order = c++ });
            }
        }

        /// <summary>Gets or sets the averaging period.</summary>
        /// <value>The averaging period.</value>
        public double AveragingPeriod { get; set; }

        /// <summary>Gets or sets the axis definition.</summary>
        /// <value>The axis definition.</value>
        public AxisDefinition AxisDefinition { get; set; }

        /// <summary>Gets or sets a value indicating whether this instance is bidirectional.</summary>
        /// <value> <c>true</c> if this instance is bidirectional; otherwise, <c>false</c>. </value>
        public bool IsBidirectional { get; set; }

        /// <summary>Gets or sets the material expansion coefficient.</summary>
        /// <value>The material expansion coefficient.</value>
        public double MaterialExpansionCoefficient { get; set; }

        /// <summary>Gets or sets the measurement mode.</summary>
        /// <value>The measurement mode.</value>
        public MeasurementMode MeasurementMode { get; set; }

        /// <summary>Gets or sets the number of runs.</summary>
        /// <value>The number of runs.</value>
        public int NumberOfRuns { get; set; }

        /// <summary>Gets or sets the overrun.</summary>
        /// <value>The overrun.</value>
        public double Overrun { get; set; }

        /// <summary>Gets the targets.</summary>
        /// <value> The targets. </value>
        public IList<NominalTarget> Targets
        {
            get
            {
                return this.m_targets;
            }
        }

        /// <summary>Gets the target sequence.</summary>
        /// <value>The target sequence.</value>
        public IList<Target> TargetSequence
        {
            get
            {
                return this.m_targetSequence;
            }
        }

        /// <summary>Gets or sets the target sequence kind.</summary>
        /// <value>The target sequence kind.</value>
        public String TargetSequenceKind { get; set; }

        /// <summary>Gets or sets the target template.</summary>
        /// <value>The target template.</value>
        public TargetTemplate TargetTemplate { get; set; }

        /// <summary>Gets or sets the trigger settings.</summary>
        /// <value>The trigger settings.</value>
        public TriggerSettings TriggerSettings { get; set; }

        /// <summary>Gets or sets a value indicating whether the material temperature is fixed.</summary>
        /// <value><c>true</c> if the material temperature is fixed; otherwise, <c>false</c>.</value>
        public bool IsMaterialTemperatureFixed { get; set; }

        /// <summary>Gets or sets the fixed material temperature.</summary>
        /// <value>The fixed material temperature.</value>
        public double FixedMaterialTemperature { get; set; }

        /// <summary>Gets or sets a value indicating whether the targets are random.</summary>
        /// <value>The random targets property.</value>
        public bool RandomTargets { get; set; }

        /// <summary>Calculates the target template.</summary>
        /// <param name="targets">The targets.</param>
        /// <param name="targetResolution">The target resolution.</param>
        /// <returns>A <see cref="TargetTemplate" />.</returns>
        public static TargetTemplate CalculateTargetTemplate(IEnumerable<double> targets, double targetResolution)
        {
            // With no targets the template stays at its zero defaults, which also keeps the
            // interval division below off a zero count.
            if (targets.Count() == 0)
            {
                return new TargetTemplate();
            }

            // The interval assumes evenly spaced targets, e.g. 0 to 100 over 11 targets gives 100
            // / 10 = 10. A single target divides by zero and yields NaN, or infinity if first and
            // last differ.
            return new TargetTemplate
            {
                FirstTarget = targets.First(),
                LastTarget = targets.Last(),
                TargetInterval = Math.Abs(targets.First() - targets.Last()) / (targets.Count() - 1),
                TargetResolution = targetResolution
            };
        }

        /// <summary>Modifies the targets.</summary>
        /// <param name="targets">The targets.</param>
        /// <exception cref="ArgumentNullException">targets</exception>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public void ModifyTargets(IEnumerable<double> targets)
        {
            Guard.ArgumentNotNull(targets, "targets");
            // The executed sequence is cleared together with the nominal targets, since it was
            // built from the old ones.
            this.m_targetSequence.Clear();
            this.m_targets.Clear();
            // Orders restart at zero, matching the numbering used by the constructor.
            int c = 0;
            foreach (double t in targets)
            {
                this.m_targets.Add(new NominalTarget { Value = t, Order = c++ });
            }
        }
    }

    #endregion
}
