/*
 * Value equality for test summaries, so that collections and hash-based lookups can treat
 * separately loaded summaries with the same configuration as one. Equals compares sixteen fields,
 * plus the tags through TagComparer. GetHashCode combines a subset of those fields.
 */
using System.Collections.Generic;
using Meltazo.Calibration.Jalvifen.Models;

namespace Meltazo.Calibration.Jalvifen.Data
{
    class TestSummaryComparer : IEqualityComparer<TestSummary>
    {
        public bool Equals(TestSummary x, TestSummary y)
        {
            // Two null summaries are equal; a null and a non-null summary are not.
            if (x == null)
            {
                return (y == null);
            }

            if (y == null)
            {
                return false;
            }

            return x.AxisName == y.AxisName
                && x.AutoDetectAxis == y.AutoDetectAxis
                && x.ChannelName == y.ChannelName
                && x.FirstTarget == y.FirstTarget
                && x.FixedMaterialTemperature == y.FixedMaterialTemperature
                && x.Interval == y.Interval
                && x.IsBidirectional == y.IsBidirectional
                && x.IsMaterialTemperatureFixed == y.IsMaterialTemperatureFixed
                && x.LastTarget == y.LastTarget
                && x.MachineName == y.MachineName
                && x.MeasurementMode == y.MeasurementMode
                && x.NumberOfRuns == y.NumberOfRuns
                && x.RandomTargets == y.RandomTargets
                && x.SerialNumber == y.SerialNumber
                && x.TargetSequenceKind == y.TargetSequenceKind
                && x.TriggerMode == y.TriggerMode
                && TagComparer.Equals(x.Tags, y.Tags);
        }

        /// <summary>
        /// AutoDetectAxis and Tags are left out of the hash. Every hashed field is also compared in
        /// Equals, so summaries that Equals accepts always get the same hash.
        /// </summary>
        public int GetHashCode(TestSummary obj)
        {
            if (obj == null)
            {
                // A null summary hashes to 0, which matches Equals treating two nulls as equal.
                return 0;
            }

            // XOR ignores which field a hash came from, and two equal hashes cancel. For example,
            // IsBidirectional and IsMaterialTemperatureFixed both true give 1 ^ 1 = 0, the same as
            // both false.
            return GetStringHashCode(obj.AxisName)
                ^ GetStringHashCode(obj.ChannelName)
                ^ obj.FirstTarget.GetHashCode()
                ^ obj.FixedMaterialTemperature.GetHashCode()
                ^ obj.Interval.GetHashCode()
                ^ obj.IsBidirectional.GetHashCode()
                ^ obj.IsMaterialTemperatureFixed.GetHashCode()
                ^ obj.LastTarget.GetHashCode()
                ^ GetStringHashCode(obj.MachineName)
                ^ obj.MeasurementMode.GetHashCode()
                ^ obj.NumberOfRuns.GetHashCode()
                ^ obj.RandomTargets.GetHashCode()
                ^ GetStringHashCode(obj.SerialNumber)
                ^ GetStringHashCode(obj.TargetSequenceKind)
                ^ GetStringHashCode(obj.TriggerMode);
        }

        /// <summary>
        /// Null and empty strings both hash to 0 even though == tells them apart. This only lets
        /// such summaries share a hash.
        /// </summary>
        static int GetStringHashCode(string str)
        {
            if (!string.IsNullOrEmpty(str))
            {
                return str.GetHashCode();
            }

            return 0;
        }
    }
}
