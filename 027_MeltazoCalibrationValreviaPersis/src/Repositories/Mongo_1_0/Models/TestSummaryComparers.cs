/*
 * Provides a flat summary of one test's setup and a comparer that treats two summaries as equal
 * when their configuration matches. Id and StartDate take no part in the comparison, so summaries
 * of separate tests with identical settings compare equal. That lets the comparer group or
 * deduplicate summaries by setup, for example with LINQ's Distinct, or as a dictionary or hash set
 * comparer.
 */
namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models
{
    using System.Collections.Generic;

    public class TestSummary
    {
        public TestSummary()
        {
            Tags = new List<Tag>();
        }

        #region Public members

        public System.Guid Id { get; set; }

        public MeasurementMode MeasurementMode { get; set; }

        public bool AutoDetectAxis { get; set; }

        public string AxisName { get; set; }

        public double FirstTarget { get; set; }

        public double LastTarget { get; set; }

        public int NumberOfRuns { get; set; }

        public string MachineName { get; set; }

        public string SerialNumber { get; set; }

        public double Interval { get; set; }

        public bool IsBidirectional { get; set; }

        public bool IsMaterialTemperatureFixed { get; set; }

        public double FixedMaterialTemperature { get; set; }

        public string TargetSequenceKind { get; set; }

        public string TriggerMode { get; set; }

        public string ChannelName { get; set; }

        public System.DateTime StartDate { get; set; }

        public bool RandomTargets { get; set; }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
        public IList<Tag> Tags { get; set; }

        #endregion
    }

    public class TestSummaryComparer : IEqualityComparer<TestSummary>
    {
        #region Implementation of IEqualityComparer<TestSummary>

        /// <summary>
        /// Two nulls are equal, and a null never equals a non-null summary. Doubles are compared
        /// with exact ==, so values that differ only by rounding count as different. Tags are
        /// compared through TagComparer.Equals.
        /// </summary>
        public bool Equals(TestSummary x, TestSummary y)
        {
            if (x == null)
            {
                return y == null;
            }

            if (y == null)
            {
                return false;
            }

            return x.AxisName == y.AxisName &&
                x.AutoDetectAxis == y.AutoDetectAxis &&
                x.ChannelName == y.ChannelName &&
                x.FixedMaterialTemperature == y.FixedMaterialTemperature &&
                x.FirstTarget == y.FirstTarget &&
                x.Interval == y.Interval &&
                x.IsBidirectional == y.IsBidirectional &&
                x.IsMaterialTemperatureFixed == y.IsMaterialTemperatureFixed &&
                x.LastTarget == y.LastTarget &&
                x.MachineName == y.MachineName &&
                x.MeasurementMode == y.MeasurementMode &&
                x.NumberOfRuns == y.NumberOfRuns &&
                x.RandomTargets == y.RandomTargets &&
                x.SerialNumber == y.SerialNumber &&
                x.TargetSequenceKind == y.TargetSequenceKind &&
                x.TriggerMode == y.TriggerMode &&
                TagComparer.Equals(x.Tags, y.Tags);
        }

        /// <summary>
        /// Tags and AutoDetectAxis are left out of the hash. This stays consistent with Equals,
        /// because summaries that compare equal still get equal hashes. Null strings hash like
        /// empty strings, which only causes extra collisions, since Equals still tells null from
        /// empty.
        /// </summary>
        public int GetHashCode(TestSummary obj)
        {
            if (obj == null)
            {
                return 0;
            }

            return (obj.AxisName ?? string.Empty).GetHashCode()
                ^ (obj.ChannelName ?? string.Empty).GetHashCode()
                ^ obj.FirstTarget.GetHashCode()
                ^ obj.FixedMaterialTemperature.GetHashCode()
                ^ obj.Interval.GetHashCode()
                ^ obj.IsBidirectional.GetHashCode()
                ^ obj.IsMaterialTemperatureFixed.GetHashCode()
                ^ obj.LastTarget.GetHashCode()
                ^ (obj.MachineName ?? string.Empty).GetHashCode()
                ^ obj.MeasurementMode.GetHashCode()
                ^ obj.NumberOfRuns.GetHashCode()
                ^ obj.RandomTargets.GetHashCode()
                ^ (obj.SerialNumber ?? string.Empty).GetHashCode()
                ^ (obj.TargetSequenceKind ?? string.Empty).GetHashCode()
                ^ (obj.TriggerMode ?? string.Empty).GetHashCode();
        }

        #endregion
    }
}
