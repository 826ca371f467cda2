/*
 * Models a stored test setup: the nominal targets, a target template that summarises them, trigger
 * settings and run options, plus a derived target sequence. Targets are numbered by position as
 * they are added, and the template is either passed in or derived from the first and last target
 * values. The sequence is built by handing the whole instance to TargetSequenceBuilder.
 * InitialiseTargets sorts targets by Order and fills in a missing template before building, and
 * ModifyTargets replaces the targets and rebuilds.
 */
namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Microsoft.Practices.Unity.Utility;

    [System.Diagnostics.CodeAnalysis.SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass")]
    public class TestMethod
    {
        /// <summary>
        /// Only ever cleared and never reassigned, so the list returned by TargetSequence stays the
        /// same object for the life of the instance.
        /// </summary>
        private List<Target> m_targetSequence;

        #region Constructors

        public TestMethod()
        {
            m_targetSequence = new List<Target>();
            Targets = new List<NominalTarget>();
            // TriggerSettings.Default builds a fresh instance, and the copy constructor then
            // copies it, so this object shares no settings instance with any other.
            TriggerSettings = new TriggerSettings(Persistence.Repositories.Mongo_1_0.Models.TriggerSettings.Default);
            TargetTemplate = new TargetTemplate();
        }

        /// <summary>
        /// The template is computed before the chained constructor's Guard checks run, so a null
        /// targets fails inside the LINQ Count call with its own ArgumentNullException.
        /// </summary>
        public TestMethod(IEnumerable<double> targets, double targetResolution) : this(CalculateTargetTemplate(targets, targetResolution), targets)
        {
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public TestMethod(TargetTemplate targetTemplate, IEnumerable<double> targets)
        {
            Guard.ArgumentNotNull(targets, "targets");
            Guard.ArgumentNotNull(targetTemplate, "targetTemplate");

            // Passes the given template to TargetTemplate's one-argument constructor instead of
            // storing the caller's instance.
            TargetTemplate = new TargetTemplate(targetTemplate);

            m_targetSequence = new List<Target>();
            Targets = new List<NominalTarget>();
            TriggerSettings = new TriggerSettings(Persistence.Repositories.Mongo_1_0.Models.TriggerSettings.Default);
            int order = 0;
            foreach (var value in targets)
            {
                // Order records input position starting at 0, e.g. {5, 10, 15} gives orders 0, 1,
                // 2; SortNominalTargets relies on it later.
                Targets.Add(new NominalTarget { Value = value, Order = order++ });
            }
        }

        #endregion

        #region Public members

        public double AveragingPeriod { get; set; }

        public bool AutoDetectAxis { get; set; }

        public AxisDefinition AxisDefinition { get; set; }

        public double FixedMaterialTemperature { get; set; }

        public bool IsBidirectional { get; set; }

        public bool IsMaterialTemperatureFixed { get; set; }

        public double MaterialExpansionCoefficient { get; set; }

        public MeasurementMode MeasurementMode { get; set; }

        public int NumberOfRuns { get; set; }

        public double Overrun { get; set; }

        public bool RandomTargets { get; set; }

        /// <summary>
        /// The setter is private because SortNominalTargets replaces the list with a new sorted
        /// one.
        /// </summary>
        public IList<NominalTarget> Targets { get; private set; }

        public IList<Target> TargetSequence
        {
            get
            {
                return m_targetSequence;
            }
        }

        public string TargetSequenceKind { get; set; }

        public TargetTemplate TargetTemplate { get; set; }

        public TriggerSettings TriggerSettings { get; set; }

        /// <summary>
        /// Derives an evenly spaced template from the end values only, so middle values are
        /// ignored: {0, 10, 20, 30} gives interval |0 - 30| / 3 = 10, and {0, 5, 30} gives 15. The
        /// absolute value keeps the interval positive for descending targets. With one target the
        /// interval stays 0, and with none an empty TargetTemplate is returned. The sequence may be
        /// enumerated several times, so a lazy query is evaluated again on each call.
        /// </summary>
        public static TargetTemplate CalculateTargetTemplate(IEnumerable<double> targets, double targetResolution)
        {
            if (targets.Count() == 0)
            {
                return new TargetTemplate();
            }

            double interval = 0.0;

            if (targets.Count() > 1)
            {
                interval = Math.Abs(targets.First() - targets.Last()) / (targets.Count() - 1);
            }

            return new TargetTemplate
                       {
                           FirstTarget = targets.First(),
                           LastTarget = targets.Last(),
                           TargetInterval = interval,
                           TargetResolution = targetResolution
                       };
        }

        public void GenerateTargetSequence()
        {
            // With no targets the builder is skipped, leaving the sequence as it is.
            if (Targets.Count > 0)
            {
                TargetSequenceBuilder.CreateTargetSequence(this);
            }
        }

        public void InitialiseTargets(double targetResolution)
        {
            // Sorting comes first so the template and the builder both see targets in Order order.
            SortNominalTargets();
            if (TargetTemplate == null)
            {
                TargetTemplate = CalculateTargetTemplate(Targets.Select(x => x.Value), targetResolution);
            }
          
            // Unlike GenerateTargetSequence, this calls the builder even when there are no
            // targets.
            TargetSequenceBuilder.CreateTargetSequence(this);
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public void ModifyTargets(IEnumerable<double> targets)
        {
            Guard.ArgumentNotNull(targets, "targets");

            // Both lists are cleared before the new targets are added, so nothing from the old
            // sequence survives.
            m_targetSequence.Clear();
            Targets.Clear();
            int order = 0;
            foreach (var value in targets)
            {
                Targets.Add(new NominalTarget { Value = value, Order = order++ });
            }

            GenerateTargetSequence();
        }

        protected void SortNominalTargets()
        {
            // OrderBy is a stable sort, so targets with equal Order keep their relative positions.
            // The result is a new list, so any caller still holding the old Targets list will not
            // see the sorted order.
            Targets = Targets.OrderBy(x => x.Order).ToList();
        }

        #endregion
    }
}
