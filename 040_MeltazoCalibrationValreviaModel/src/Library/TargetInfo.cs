using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Linq;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Valrevia.Model.Constants;

namespace Meltazo.Calibration.Valrevia.Model.Library
{
    /// <summary>
    /// Calibration information about the target points and run sequence
    /// </summary>
    public class TargetInfo : ICloneable
    {
        #region constructors
        /// <summary>
        /// Constructs a <see cref="TargetInfo"/> object.
        /// </summary>
        /// <param name="targetUnit">The unit for the target values.</param>
        public TargetInfo(IUnit targetUnit)
            : this((IEnumerable<double>)null, targetUnit)
        {
        }

        /// <summary>
        /// Constructs a <see cref="TargetInfo"/> object.
        /// </summary>
        /// <param name="first">The first target value.</param>
        /// <param name="last">The last target value.</param>
        /// <param name="absInterval">The absolute interval between targets.</param>
        /// <param name="targetUnit">The unit for the target values.</param>
        public TargetInfo(double first, double last, double absInterval, IUnit targetUnit)
            : this(targetUnit)
        {
            // This check is too late to prevent a failure, because the chained constructor has
            // already called MeasurementCollection with this unit.
            Guard.ArgumentNotNull(targetUnit, "targetUnit");

            // The range is inclusive of both ends, and the direction is set by whichever end is
            // larger. For example, first 0, last 10 and interval 4 give 0, 4, 8, 10.
            var targets = GenerateTargets(first, last, absInterval, targetUnit.DefaultPrecision);
            Initialize(new MeasurementCollection(targets, targetUnit));
        }

        /// <summary>
        /// This produces numberOfTargs targets, always counting upward from first. For example,
        /// first 5, count 3 and interval -2 give 5, 7, 9, because the sign of the interval is
        /// dropped.
        /// </summary>
        public TargetInfo(double first, int numberOfTargs, double absInterval, IUnit targetUnit)
            : this(targetUnit)
        {
            Guard.ArgumentNotNull(targetUnit, "targetUnit");

            var targets = GenerateTargets(first, numberOfTargs, absInterval, targetUnit.DefaultPrecision);
            Initialize(new MeasurementCollection(targets, targetUnit));
        }

        /// <summary>
        /// A null targets argument is passed straight to MeasurementCollection. The single-unit
        /// constructor depends on this to create a collection that is empty of targets.
        /// </summary>
        public TargetInfo(IEnumerable<double> targets, IUnit targetUnit)
        {
            Guard.ArgumentNotNull(targetUnit, "targetUnit");
            Initialize(new MeasurementCollection(targets, targetUnit));
        }

        /// <summary>
        /// Each Measurement carries its own unit, so no separate unit argument is needed here.
        /// </summary>
        public TargetInfo(IEnumerable<Measurement> targets)
        {
            Guard.ArgumentNotNull(targets, "targets");
            Initialize(new MeasurementCollection(targets));
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        public TargetInfo(TargetInfo targetInfo)
        {
            // ContainsPseudoTargets, OriginalTargetInterval and TargetType are not copied. The
            // copy gets their defaults, unlike a copy made by Clone.
            NumberOfRuns = targetInfo.NumberOfRuns;
            TargetSequenceKind = targetInfo.TargetSequenceKind;
            RunSequenceKind = targetInfo.RunSequenceKind;
            IsBidirectional = targetInfo.IsBidirectional;
            // This builds a new collection, so changes made to the copy's targets do not affect
            // the source.
            m_targets = new MeasurementCollection(targetInfo.m_targets);
            m_machineResolution = targetInfo.m_machineResolution;
        }

        #endregion

        #region public properties

        /// <summary>
        /// Gets or sets true if the targets list contains psuedo targets not actually visited
        /// </summary>
        public bool ContainsPseudoTargets { get; set; }

        /// <summary>
        /// Gets the first (Index = 0) target value.
        /// </summary>
        public Measurement FirstTarget
        {
            get
            {
                // An empty target list makes this indexer fail.
                return m_targets[0];
            }
        }

        /// <summary>
        /// Gets or sets whether this calibration is performed bidirectionally.
        /// </summary>
        public bool IsBidirectional {get; set;}

        /// <summary>
        /// Gets the last (Index = Count-1) target value.
        /// </summary>
        public Measurement LastTarget
        {
            get
            {
                // Like FirstTarget, this needs at least one target. With a count of 0 the index
                // would be -1.
                var count = m_targets.Count;
                return m_targets[count - 1];

            }
        }


        /// <summary>
        /// Gets or sets the resolution which the targets are captured to at the start of the test.
        /// </summary>
        public int MachineResolution
        {
            get
            {
                return m_machineResolution;
            }
            set
            {
                // Zero is accepted; only negative values are rejected.
                if (value<0)
                {
                    throw new ArgumentOutOfRangeException();
                }
                m_machineResolution = value;
            }
        }


        /// <summary>
        /// Gets or sets the run count.
        /// </summary>
        public int NumberOfRuns { get; set; }

        /// <summary>
        /// Gets the number of targets which have been set
        /// </summary>
        public int NumberOfTargets { get { return m_targets.Count; } }

        
        /// <summary>
        /// Gets or sets the original target interval.
        /// </summary>
        public Measurement OriginalTargetInterval { get; set; }

        /// <summary>
        /// Gets or sets the run sequence kind.
        /// </summary>
        public RunSequenceKind RunSequenceKind {get; set;}

        /// <summary>
        /// Gets the targets.
        /// </summary>
        public IList<Measurement> Targets
        {
            get
            {
                // The getter returns a new read-only snapshot on each call. Callers cannot add or
                // remove targets through it, and later changes to the targets are not reflected in
                // a snapshot already taken.
                return m_targets.ToList().AsReadOnly();
            }
        }


        /// <summary>
        /// Gets or sets the target sequence kind.
        /// </summary>
        public TargetSequenceKind TargetSequenceKind { get; set;}

        /// <summary>
        /// Target Type Standard record
        /// </summary>
        public string TargetType { get; set; }

        /// <summary>
        /// Gets the unit.
        /// </summary>
        public IUnit TargetUnit
        {
            get { return m_targets.Unit; }
        }

        #endregion

        #region non-public members

        /// <summary>
        /// the machines preccison level
        /// </summary>
        int m_machineResolution;

        /// <summary>
        /// The calibration targets.
        /// </summary>
        private MeasurementCollection m_targets;
        #endregion
        #region public methods

        /// <summary>
        /// Creates a deep copy of the object.
        /// </summary>
        /// <returns></returns>
        public object Clone()
        {
            // MemberwiseClone copies every field, including ContainsPseudoTargets, TargetType and
            // OriginalTargetInterval. Only the targets collection is then replaced with its own
            // clone.
            var result = this.MemberwiseClone() as TargetInfo;
            MeasurementCollection targetCopy = null;
            if (m_targets != null)
            {
                targetCopy = m_targets.Clone() as MeasurementCollection;
            }
            result.m_targets = targetCopy;

            return result;
        }

        /// <summary>
        /// Returns true if the specified <paramref name="obj"/> is equal to this object.
        /// </summary>
        /// <param name="obj">The <see cref="System.Object"/> to compare with the current <see cref="System.Object"/>.</param>
        public override bool Equals(object obj)
        {
            var other = obj as TargetInfo;

            if (other == null)
            {
                return false;
            }

            // Only these fields are compared. ContainsPseudoTargets, TargetType and
            // OriginalTargetInterval do not affect equality.
            return (NumberOfRuns == other.NumberOfRuns
                && TargetSequenceKind == other.TargetSequenceKind
                && RunSequenceKind == other.RunSequenceKind
                && IsBidirectional == other.IsBidirectional
                && m_machineResolution == other.m_machineResolution
                && TargetsEqual(other.m_targets));
        }

        /// <summary>
        /// Serves as a hash function for a particular type.
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            // This keeps the reference-based hash, so two objects that compare equal can still
            // have different hash codes. Avoid using this type as a dictionary key or in a set
            // when value equality is expected.
            return base.GetHashCode();
        }

        
        /// <summary>
        /// Converts the targets to the current machine locale/precision. NOTE: Converting to the machine locale will introduce rounding errors.
        /// </summary>
        /// <param name="scaleName">The name of the scale to use for conversision. Pass empty string to not use any scale.</param>
        public void ToScale(string scaleName)
        {
            // This changes the stored targets in place. Because rounding is applied, repeated
            // conversions can drift away from the original values.
            m_targets.ToScale(scaleName);
        }
        #endregion

        #region non-public methods
        /// <summary>
        /// Generates the target positions.
        /// </summary>
        /// <param name="first">The first position.</param>
        /// <param name="count">The count.</param>
        /// <param name="interval">The interval.</param>
        /// <param name="dp">The dp.</param>
        /// <returns></returns>
        private IList<double> GenerateTargets(double first, int count, double interval, int dp)
        {
            IList<double> results = new List<double>();
            // Only the magnitude of the interval is used, so the targets always ascend from first.
            interval = Math.Abs(interval);
            for (int i = 0; i < count; i++)
            {
                var val = first + i*interval;
                results.Add(val);
            }
            return results;
        }

        /// <summary>
        /// Generates the target positions.
        /// </summary>
        /// <param name="first">The first position.</param>
        /// <param name="last">The last position.</param>
        /// <param name="interval">The interval.</param>
        /// <param name="dp">The dp.</param>
        /// <returns></returns>
        private IList<double> GenerateTargets(double first, double last, double interval, int dp)
        {
            // The tolerance is half of one step at dp decimal places. For example, dp 3 gives
            // 0.0005.
            double tolerance = Math.Pow(10, -dp)/2;
            IList<double> results = new List<double>();
            interval = Math.Abs(interval);
            if (interval == 0 && Math.Abs(last - first) > tolerance)
            {
                throw new ArgumentOutOfRangeException("interval");
            }
            // i is the direction sign. It makes (last - value) * i positive while value is still
            // short of last, in either direction.
            int i = 1;
            if (first > last)
                i = -1;
            int count = 0;
            double value = first;

            // The loop stops once value is within tolerance of last or has passed it. A zero
            // interval with first not equal to last is rejected above, because value would never
            // move.
            while (Math.Abs(last - value) > tolerance && (last - value) * i > 0)
            {
                results.Add(value);
                count++;
                // Each value is computed from first rather than by repeated addition, which keeps
                // floating-point error from building up.
                value = first + count*i*interval;
            }
            // The exact last value is always appended, so the final gap can be shorter than the
            // interval. When first equals last, the result holds last alone.
            results.Add(last);
            return results;
        }


        /// <summary>
        /// Initializes the object with the specified <see cref="Measurement"/> targets.
        /// </summary>
        /// <param name="targets">The targets.</param>
        private void Initialize(MeasurementCollection targets)
        {
            m_targets = targets;
            // Values are converted to the locale before the resolution is read from the unit, and
            // before the defaults are set.
            m_targets.ToLocale();

            // These defaults are applied by every constructor except the copy constructor.
            m_machineResolution = m_targets.Unit.DefaultPrecision;
            NumberOfRuns = 1;
            TargetSequenceKind = TargetSequenceKind.Linear;
            RunSequenceKind = RunSequenceKind.Alternate;
            IsBidirectional = true;
        }

        private bool TargetsEqual(MeasurementCollection other)
        {
            if (m_targets == null)
                return other == null;

            // The unit is compared by reference. Equivalent but separate unit instances are
            // treated as different.
            if ((m_targets.Unit == other.Unit
                && m_targets.Resolution == other.Resolution
                && (m_targets.Count == other.Count)))
            {
                // Check each target value for differences.
                for (int i = 0; i < m_targets.Count; i++)
                {
                    // This relies on the != operator that Measurement defines.
                    if (m_targets[i] != other[i])
                    {
                        return false;
                    }
                }

                // All values are identical.
                return true;
            }
            return false;
        }
        #endregion
    }

}
