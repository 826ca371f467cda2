namespace Meltazo.Calibration.Valrevia.Infrastructure.Maths
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Meltazo.Calibration.UnitService.Interface;
    using Meltazo.Calibration.Valrevia.Model.Constants;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Test;

    /// <summary>
    /// The approach direction of runs, as the integer direction argument of <see cref="MathUtility"/>.
    /// </summary>
    public enum DirectionFlag
    {
        Forward = ApproachDirectionKind.Forward,
        Reverse = ApproachDirectionKind.Reverse
    }

    /// <summary>
    /// Statistics of the deviations of one channel of a test, per target and approach direction.
    /// A direction argument is an <see cref="ApproachDirectionKind"/> value; null takes every run.
    /// </summary>
    public class MathUtility
    {
        private readonly CalibrationTestDocument m_test;
        private readonly string m_characteristic;

        public MathUtility(CalibrationTestDocument test, string characteristic)
        {
            m_test = test;
            m_characteristic = characteristic;
        }

        /// <summary>Gets the deviations of one run (by its index among the runs of the direction).</summary>
        public IList<Measurement> GetMeasurements(int runIndex, int? direction)
        {
            return Runs(direction).ElementAt(runIndex).ChannelMeasurements[m_characteristic].Select(r => r.Value.ValueOf).ToList();
        }

        /// <summary>Gets the mean of the valid deviations at a target.</summary>
        public double GetMeanDeviation(int targetIndex, int? direction)
        {
            var values = TargetDeviations(targetIndex, direction);
            return values.Count == 0 ? double.NaN : values.Average();
        }

        /// <summary>Gets the sample standard deviation (n - 1) of the valid deviations at a target about the given mean.</summary>
        public double GetStdDeviation(int targetIndex, double mean, int? direction)
        {
            var values = TargetDeviations(targetIndex, direction);
            if (values.Count < 2)
            {
                return 0;
            }

            return Math.Sqrt(values.Sum(v => (v - mean) * (v - mean)) / (values.Count - 1));
        }

        /// <summary>Gets the smallest and largest valid deviation at a target.</summary>
        public void GetMinMaxDeviations(int targetIndex, ref double min, ref double max, int? direction)
        {
            var values = TargetDeviations(targetIndex, direction);
            if (values.Count > 0)
            {
                min = values.Min();
                max = values.Max();
            }
        }

        private IEnumerable<ITestRun> Runs(int? direction)
        {
            return m_test.Result.Runs.Where(r => direction == null || r.ApproachDirection == (ApproachDirectionKind)direction.Value);
        }

        private List<double> TargetDeviations(int targetIndex, int? direction)
        {
            return Runs(direction)
                .Select(r => r.ChannelMeasurements[m_characteristic])
                .Where(readings => targetIndex < readings.Count && readings[targetIndex].Value.Valid)
                .Select(readings => readings[targetIndex].Value.ValueOf.Quantity)
                .Where(v => !double.IsNaN(v))
                .ToList();
        }
    }
}
