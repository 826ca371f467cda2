using System;
using System.Collections.Generic;
using ErrorCompensation.ViewModels;
using Meltazo.Calibration.Valrevia.Model;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.UnitService.Interface;
using Microsoft.Practices.Unity.Utility;

namespace ErrorCompensation
{
    /// <summary>
    /// Calculates compensation values.
    /// </summary>
    public class CompensationCalculator
    {
        /// <summary>
        /// Test document to use for calculations.
        /// </summary>
        private readonly ITestDocument m_test;

        /// <summary>
        /// Channel to used in compensation.
        /// </summary>
        private string m_channel;

        /// <summary>
        /// User defined value for compensation resolution.
        /// </summary>
        private double m_compensationResolution;

        /// <summary>
        /// Maximum value of compensation range.
        /// </summary>
        private double m_high;

        /// <summary>
        /// Minimum value of compensation range.
        /// </summary>
        private double m_low;

        /// <summary>
        /// Units of the data.
        /// </summary>
        private IUnit m_measuredUnit;

        /// <summary>
        /// Units for compensation values.
        /// </summary>
        private IUnit m_targUnits;

        /// <summary>
        /// Initializes a new instance of the <see cref="CompensationCalculator"/> class.
        /// </summary>
        /// <param name="test">Test document used for calculation, valid object expected but not verified.</param>
        /// <param name="targetUnits">The units of the compensation values, must be valid.</param>
        public CompensationCalculator(ITestDocument test, IUnit targetUnits)
        {
            m_test = test;
        }

        /// <summary>
        /// Gets Absolute Errors for first set of data.
        /// </summary>
        public IList<double> AbsError1 { get; private set; }

        /// <summary>
        /// Gets Absolute Errors for second set of data.
        /// </summary>
        public IList<double> AbsError2 { get; private set; }

        /// <summary>
        /// Gets or sets backlash error.
        /// </summary>
        public double BacklashError { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether to use combined table.
        /// </summary>
        public bool CombinedTable { get; set; }

        /// <summary>
        /// Gets or sets the Compensation interval.
        /// </summary>
        public double CompensationInterval { get; set; }

        /// <summary>
        /// Gets or sets the Compensation resolution.
        /// </summary>
        public double CompensationResolution
        {
            get
            {
                return m_compensationResolution;
            }

            set
            {
                m_compensationResolution = value;
                int dp;
                // Finds the fewest decimal places (0 to 9) that represent the resolution exactly.
                // For example, 0.025 equals Math.Round(0.025, 3) but not Math.Round(0.025, 2), so
                // Resolution becomes 3.
                for (dp = 0; dp < 10; dp++)
                {
                    if (value == Math.Round(value, dp))
                    {
                        Resolution = dp;
                        break;
                    }
                }

                // Repeats the assignment made before the break, so Resolution also holds dp when
                // the loop runs to the end without breaking.
                Resolution = dp;
            }
        }

        /// <summary>
        /// Gets or sets the type of the compensation.
        /// </summary>
        public string CompensationType { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the compensation is computed to full precision.
        /// </summary>
        public bool ComputeRawErrorsWithFullPrecision { get; set; }

        /// <summary>
        /// Gets or sets End Position.
        /// </summary>
        public double EndPosition { get; set; }

        /// <summary>
        /// Gets incremental Errors for first set of data.
        /// </summary>
        public IList<double> IncrError1 { get; private set; }

        /// <summary>
        /// Gets incremental Errors for second set of data.
        /// </summary>
        public IList<double> IncrError2 { get; private set; }

        /// <summary>
        /// Gets Positions to be compensated.
        /// </summary>
        public IList<Measurement> Positions { get; protected set; }

        /// <summary>
        /// Gets or sets Reference Position.
        /// </summary>
        public double ReferencePosition { get; set; }

        /// <summary>
        /// Gets or sets Resolution, must be 0-9 inclusive.
        /// </summary>
        public int Resolution { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether to use reverse sign convention.
        /// </summary>
        public bool SignConventionError { get; set; }

        /// <summary>
        /// Gets or sets Start Position.
        /// </summary>
        public double StartPosition { get; set; }

        /// <summary>
        /// Calculates backlash error.
        /// </summary>
        /// <param name="channel">Channel to compute backlash for.</param>
        /// <param name="unit">Unit to user for backlash error.</param>
        /// <returns>Backlash error value.</returns>
        public double ComputeBacklashError(string channel, IUnit unit)
        {
            Guard.ArgumentNotNull(m_test, "Test document");
            BacklashError = 0;
            int numTargs = m_test.Method.TargetInfo.NumberOfTargets;
            int numRuns = m_test.Method.TargetInfo.NumberOfRuns;

            // Only bidirectional tests give backlash. Otherwise BacklashError stays 0.
            if (m_test.Method.TargetInfo.IsBidirectional)
            {
                // Runs are stored with both directions per run, so the run count is doubled to
                // cover forward and reverse runs.
                numRuns *= 2;
                double forwardErr = 0, reverseErr = 0;
                for (int run = 0; run < numRuns; run++)
                {
                    for (int targ = 0; targ < numTargs; targ++)
                    {
                        // Directions alternate by run index. Comparing the run's parity with the
                        // first run's direction sends each run to the right sum.
                        if (run % 2 == GetFirstRunDirection())
                        {
                            forwardErr += m_test.Result.Runs[run].ChannelMeasurements[channel][targ].Value.ValueOf.ToUnit(unit).Quantity;
                        }
                        else
                        {
                            reverseErr += m_test.Result.Runs[run].ChannelMeasurements[channel][targ].Value.ValueOf.ToUnit(unit).Quantity;
                        }
                    }
                }

                // The divisor is the number of readings in one direction. For example, 5 targets
                // and 2 runs each way give 20 readings, so the divisor is 10 and the result is the
                // mean reverse-minus-forward difference.
                BacklashError = (reverseErr - forwardErr) / ((numTargs * numRuns) * 0.5);
            }

            // Rounded to the decimal places found from CompensationResolution.
            BacklashError = Math.Round(BacklashError, Resolution);
            return BacklashError;
        }

        /// <summary>
        /// Generates compensation values.
        /// </summary>
        /// <param name="channel">Channel to use to generate compensation values.</param>
        /// <param name="errUnit">Unit with which to measure error.</param>
        /// <param name="targetUnit">Target unit for compensation data.</param>
        public void GenerateCompensationValues(string channel, IUnit errUnit, IUnit targetUnit)
        {
            // These fields must be set before ComputePositions and Interpolate, because both read
            // them to convert units.
            m_channel = channel;
            m_measuredUnit = errUnit;
            m_targUnits = targetUnit;

            ComputePositions(out m_high, out m_low);
            double refErr1 = 0;
            double refErr2 = 0;
            AbsError1 = new List<double>();

            // A combined table uses one reference error from all runs. Separate tables take a
            // reference from each direction so each table can start from its own zero.
            if (CombinedTable)
            {
                refErr1 = Interpolate(ReferencePosition, Direction.Both);
            }
            else
            {
                AbsError2 = new List<double>();
                refErr1 = Interpolate(ReferencePosition, Direction.Forward);
                refErr2 = Interpolate(ReferencePosition, Direction.Reverse);
            }

            // Absolute errors must exist before incremental ones, because the incremental pass
            // reads AbsError1 and AbsError2.
            CalculateAbsoluteError(refErr1, refErr2);
            CalculateIncrementalErrors();

            // The sign is applied only after the incremental values are built from the unsigned
            // absolute errors.
            double sign = GetSign();

            // Full precision keeps values in error units. Otherwise absolute values become whole
            // counts of resolution steps. Incremental values are already step counts here, because
            // the incremental pass divided by the resolution.
            if (ComputeRawErrorsWithFullPrecision)
            {
                for (int i = 0; i < Positions.Count; i++)
                {
                    // A NaN, such as one from interpolating with no runs, is stored as 0.
                    AbsError1[i] = GetValidCompValue(AbsError1[i] * sign);
                    IncrError1[i] = GetValidCompValue(IncrError1[i] * sign);
                    if (!CombinedTable)
                    {
                        AbsError2[i] = GetValidCompValue(AbsError2[i] * sign);
                        IncrError2[i] = GetValidCompValue(IncrError2[i] * sign);
                    }
                }
            }
            else
            {
                for (int i = 0; i < Positions.Count; i++)
                {
                    // For example, an error of 0.027 with a resolution of 0.01 becomes 3 steps
                    // before the sign is applied.
                    AbsError1[i] = GetValidCompValue(Math.Round(AbsError1[i] / m_compensationResolution, 0) * sign);
                    IncrError1[i] = GetValidCompValue(IncrError1[i] * sign);
                    if (!CombinedTable)
                    {
                        AbsError2[i] = GetValidCompValue(Math.Round(AbsError2[i] / m_compensationResolution, 0) * sign);
                        IncrError2[i] = GetValidCompValue(IncrError2[i] * sign);
                    }
                }
            }
        }

        /// <summary>
        /// Gets the best targets to interpolate between..
        /// </summary>
        /// <param name="position">Current position.</param>
        /// <param name="leftTargIndex">Index of first target.</param>
        /// <param name="rightTargIndex">Index of second target.</param>
        /// <param name="parametricPos">Parametric distance.</param>
        public void GetBestTargets(double position, out int leftTargIndex, out int rightTargIndex, out double parametricPos)
        {
            leftTargIndex = 0;
            rightTargIndex = 0;
            parametricPos = 0.5;
            int numOfTargs = m_test.Method.TargetInfo.NumberOfTargets;
            // With forward-first data the targets are scanned upward from index 1. Otherwise they
            // are scanned downward from the second-last index. Either way at least two targets are
            // needed.
            if (GetFirstRunDirection() == 0)
            {
                int middle = 0;
                int top = numOfTargs - 1;
                double pos = 0;
                do
                {
                    middle++;
                    Measurement m = (m_test.Method.TargetInfo.Targets[middle]);
                    m = m.ToUnit(m_targUnits);
                    pos = m.Quantity;
                }
                while (pos < position && middle < top);

                // The scan stops at the first target at or beyond the position, or at the end of
                // the list. A position outside the targets therefore uses the end pair, and the
                // result is extrapolated.
                rightTargIndex = middle;
                leftTargIndex = middle - 1;
            }
            else
            {
                int middle = numOfTargs - 1;
                double pos = 0;
                do
                {
                    middle--;
                    Measurement m = m_test.Method.TargetInfo.Targets[middle].ToUnit(m_targUnits);
                    pos = m.Quantity;
                }
                while (pos < position && middle > 0);

                leftTargIndex = middle + 1;
                rightTargIndex = middle;
            }

            Measurement target1 = m_test.Method.TargetInfo.Targets[leftTargIndex];
            Measurement sm1 = target1.ToUnit(m_targUnits);
            double target1Num = sm1.Quantity;
            Measurement target2 = m_test.Method.TargetInfo.Targets[rightTargIndex];
            Measurement sm2 = target2.ToUnit(m_targUnits);
            double target2Num = sm2.Quantity;

            // Gives 0 at the left target and 1 at the right target. For example, targets at 10 and
            // 20 with position 15 give 0.5. Values below 0 or above 1 mean extrapolation.
            parametricPos = (position - target1Num) / (target2Num - target1Num);
        }

        /// <summary>
        /// Gets a value interpolated from the measured data.
        /// </summary>
        /// <param name="position">Target of value to find.</param>
        /// <param name="direction">Direction of interpolation.</param>
        /// <returns>Interpolated value.</returns>
        public double Interpolate(double position, Direction direction)
        {
            GetBestTargets(position, out int leftTargIndex, out int rightTargIndex, out double parametricPos);
            double aveValue = 0;

            // Both averages every run in both directions at the same parametric point.
            if (direction == Direction.Both)
            {
                int numRuns = m_test.Method.TargetInfo.NumberOfRuns;
                if (m_test.Method.TargetInfo.IsBidirectional)
                {
                    numRuns *= 2;
                }

                double sumVal = 0;
                int valCount = 0;
                for (int run = 0; run < numRuns; run++)
                {
                    Measurement m = (m_test.Result.Runs[run].ChannelMeasurements[m_channel][leftTargIndex].Value.ValueOf);
                    m = m.ToUnit(m_measuredUnit);

                    double val1 = m.Quantity;
                    m = (m_test.Result.Runs[run].ChannelMeasurements[m_channel][rightTargIndex].Value.ValueOf);
                    m = m.ToUnit(m_measuredUnit);

                    double val2 = m.Quantity;
                    sumVal += ((1 - parametricPos) * val1) + (parametricPos * val2);
                    valCount++;
                }

                // With no runs this is 0/0, giving NaN.
                aveValue = sumVal / valCount;
            }
            else
            {
                // This cast relies on Direction and ApproachDirectionKind sharing numeric values
                // for Forward and Reverse.
                ApproachDirectionKind dirKind = (ApproachDirectionKind)direction;
                IList<ITestRun> runs = m_test.Result.GetRuns(dirKind);
                int numRuns = runs.Count;
                double sumVal = 0;
                int valCount = 0;

                for (int run = 0; run < numRuns; run++)
                {
                    Measurement m = (runs[run].ChannelMeasurements[m_channel][leftTargIndex].Value.ValueOf);
                    m = m.ToUnit(m_measuredUnit);

                    double val1 = m.Quantity;
                    m = (runs[run].ChannelMeasurements[m_channel][rightTargIndex].Value.ValueOf);
                    m = m.ToUnit(m_measuredUnit);

                    double val2 = m.Quantity;
                    sumVal += ((1 - parametricPos) * val1) + (parametricPos * val2);
                    valCount++;
                }

                aveValue = sumVal / valCount;
            }

            return aveValue;
        }

        /// <summary>
        /// Computes the positions to compensate.
        /// </summary>
        /// <param name="high">High point of positions for compensation.</param>
        /// <param name="low">Low point of positions for compensation.</param>
        protected virtual void ComputePositions(out double high, out double low)
        {
            // Start and end may be given in either order. The range is normalised to low and high
            // first.
            high = Math.Max(StartPosition, EndPosition);
            low = Math.Min(StartPosition, EndPosition);

            double temphigh = high;
            double templow = low;
            const int margin = 0;

            // Calculate the range within which the compensation will be applied.
            // Compensation applied: low < x < high
            // N.B. it's important that these calculations round correctly at the edges of their useful range.
            low = ReferencePosition - (CompensationInterval * Math.Ceiling(Math.Round((ReferencePosition - templow) / CompensationInterval, Resolution) + margin));
            high = ReferencePosition + (CompensationInterval * Math.Ceiling(Math.Round((temphigh - ReferencePosition) / CompensationInterval, Resolution) + margin));

            // calculate the number of targets with which to apply the compensation
            // N.B. Here we round to the comp table specification's resolution.
            // We also round up and add margin to ensure we never truncate when we shouldn't.
            int numOfTargs = (int)Math.Ceiling(Math.Round((high - low) / CompensationInterval, m_targUnits.DefaultPrecision)) + margin;

            // add the possiblility of a bottom measurement
            numOfTargs++;

            // calculate the spacing
            double spacing = CompensationInterval;

            // Clear the list of compensation positions
            Positions = new List<Measurement>();
            for (int i = 0; i < numOfTargs; i++)
            {
                // Positions are low plus whole multiples of the interval. The reference index is
                // computed later on the same grid.
                double newPos = low + (i * spacing);

                // If we are in range, save this value
                // This comparison relies on ordered numbers, so the high and low values become the inclusive bounds of the data to compensate
                // N.B. it's important that these calculations round correctly at the edges of their useful range.
                if (StartPosition < EndPosition)
                {
                    // Rounding to the unit precision stops accumulated floating error from
                    // dropping or adding a position at the edge. Positions up to one interval
                    // beyond the end are kept.
                    if (Math.Round(newPos, m_targUnits.DefaultPrecision) > EndPosition + spacing)
                    {
                        return;
                    }
                }
                else
                {
                    if (Math.Round(newPos, m_targUnits.DefaultPrecision) > StartPosition + spacing)
                    {
                        break;
                    }
                }

                // we don't round when setting compensation values (as these are as given) but we must round when displaying compensation values
                Positions.Add(new Measurement(newPos, m_targUnits));
            }
        }

        /// <summary>
        /// Calculates incremental errors.
        /// </summary>
        private void CalculateIncrementalErrors()
        {
            double[] incrErr1 = new double[Positions.Count];
            double[] incrErr2 = new double[Positions.Count];

            double incSign = 1;

            // A decreasing run (start above end) flips the sign of each increment.
            if (StartPosition > EndPosition)
            {
                incSign = -1;
            }

            if (!ComputeRawErrorsWithFullPrecision)
            {
                // incSign now also carries the step size. Dividing by it turns an error into steps
                // of resolution, and multiplying by it turns steps back into an error.
                incSign *= m_compensationResolution;
            }

            // Index of the reference position in Positions. It is exact because ComputePositions
            // builds the grid in whole intervals from the reference.
            int refIndex = (int)Math.Round((ReferencePosition - m_low) / CompensationInterval, 0);

            // The walk goes outward from the reference in both directions, and each side must
            // start with zero accumulated error. Both passes write refIndex, so the forward pass's
            // value is the one kept.
            GoReverse(incrErr1, incrErr2, incSign, refIndex, out double accum1, out double accum2);
            accum1 = accum2 = 0;
            GoForward(incrErr1, incrErr2, incSign, refIndex, ref accum1, ref accum2);

            IncrError1 = new List<double>(incrErr1);
            IncrError2 = new List<double>(incrErr2);
        }

        /// <summary>
        /// Calculates data from reference point to the end of the compensation volume.
        /// </summary>
        /// <param name="incrError1">Incremental errors of first data set.</param>
        /// <param name="incrError2">Incremental errors of second data set.</param>
        /// <param name="incSign">Increment sign.</param>
        /// <param name="refIndex">Index of reference position.</param>
        /// <param name="accumulate1">Accumulator of incremental errors 1.</param>
        /// <param name="accumulate2">Accumulator of incremental errors 2.</param>
        private void GoForward(double[] incrError1, double[] incrError2, double incSign, int refIndex, ref double accumulate1, ref double accumulate2)
        {
            for (int i = refIndex; i < Positions.Count; i++)
            {
                // Each step is taken against the accumulated, already-rounded total rather than
                // the previous raw error, so rounding never drifts. For example, with a resolution
                // of 0.01, absolute errors of 0.013 and 0.027 give 1 step and then round(1.7) = 2
                // steps, for a total of 0.03.
                double incErr = AbsError1[i] - accumulate1;
                if (!ComputeRawErrorsWithFullPrecision)
                {
                    incErr = Math.Round(incErr / incSign, 0);
                }

                accumulate1 += incErr * incSign;
                incrError1[i] = incErr;
                // The second table is filled only for separate tables on bidirectional data.
                // Otherwise IncrError2 stays all zeros.
                if (!CombinedTable && m_test.Method.TargetInfo.IsBidirectional)
                {
                    incErr = AbsError2[i] - accumulate2;
                    if (!ComputeRawErrorsWithFullPrecision)
                    {
                        incErr = Math.Round(incErr / incSign, 0);
                    }

                    accumulate2 += incErr * incSign;
                    incrError2[i] = incErr;
                }
            }
        }

        /// <summary>
        /// Calculates data from reference point to the beginning of the compensation volume.
        /// </summary>
        /// <param name="incrError1">Incremental errors of first data set.</param>
        /// <param name="incrError2">Incremental errors of second data set.</param>
        /// <param name="incSign">Increment sign.</param>
        /// <param name="refIndex">Index of reference position.</param>
        /// <param name="accumulate1">Accumulator of incremental errors 1.</param>
        /// <param name="accumulate2">Accumulator of incremental errors 2.</param>
        private void GoReverse(double[] incrError1, double[] incrError2, double incSign, int refIndex, out double accumulate1, out double accumulate2)
        {
            accumulate1 = 0;
            accumulate2 = 0;
            for (int i = refIndex; i >= 0; i--)
            {
                // Walking toward lower indices, the difference is taken the other way round, so a
                // step holds the change going up from i to i+1.
                double incErr = accumulate1 - AbsError1[i];
                if (!ComputeRawErrorsWithFullPrecision)
                {
                    incErr = Math.Round(incErr / incSign, 0);
                }

                accumulate1 -= incErr * incSign;
                incrError1[i] = incErr;
                if (!CombinedTable && m_test.Method.TargetInfo.IsBidirectional)
                {
                    incErr = accumulate2 - AbsError2[i];
                    if (!ComputeRawErrorsWithFullPrecision)
                    {
                        incErr = Math.Round(incErr / incSign, 0);
                    }

                    accumulate2 -= incErr * incSign;
                    incrError2[i] = incErr;
                }
            }
        }

        /// <summary>
        /// Gets the closest direction of the first run.
        /// </summary>
        /// <returns>Value representing the direction; 0 for forward, 1 for reverse.</returns>
        private int GetFirstRunDirection()
        {
            // Only the first run is inspected, and alternation is assumed for the rest.
            if (m_test.Result.Runs[0].ApproachDirection == ApproachDirectionKind.Forward)
            {
                return 0;
            }
            else
            {
                return 1;
            }
        }

        /// <summary>
        /// Gets the sign of error.
        /// </summary>
        /// <returns>Sign of the error.</returns>
        private double GetSign()
        {
            // SignConventionError set keeps the measured sign. Otherwise values are negated so
            // they oppose the measured error.
            if (SignConventionError)
            {
                return 1;
            }
            else
            {
                return -1;
            }
        }

        /// <summary>
        /// Gets valid compensation values.
        /// </summary>
        /// <param name="err">Value to check.</param>
        /// <returns>A valid compensation value.</returns>
        private double GetValidCompValue(double err)
        {
            if (double.IsNaN(err))
            {
                return 0;
            }
            else
            {
                return err;
            }
        }

        /// <summary>
        /// Calculates absolute error.
        /// </summary>
        /// <param name="refErr1">Reference error of first data.</param>
        /// <param name="refErr2">Reference error of second data.</param>
        private void CalculateAbsoluteError(double refErr1, double refErr2)
        {
            for (int pos = 0; pos < Positions.Count; pos++)
            {
                if (CombinedTable)
                {
                    double absErr = Interpolate(Positions[pos].Quantity, Direction.Both);
                    absErr -= refErr1;
                    AbsError1.Add(absErr);
                }
                else
                {
                    double absErr = Interpolate(Positions[pos].Quantity, Direction.Forward);
                    absErr -= refErr1;
                    AbsError1.Add(absErr);

                    double absErrR = Interpolate(Positions[pos].Quantity, Direction.Reverse);
                    // On bidirectional data, reverse errors are measured from the forward
                    // reference, so the gap between directions (backlash) stays in the second
                    // table. On unidirectional data, each direction uses its own reference.
                    if (!m_test.Method.TargetInfo.IsBidirectional)
                    {
                        double absErr2 = absErrR - refErr2;
                        AbsError2.Add(absErr2);
                    }
                    else
                    {
                        double absErr2 = absErrR - refErr1;
                        AbsError2.Add(absErr2);
                    }
                }
            }
        }
    }
}
