/*
 * Turns the forward and reverse approach runs of a test into per-target statistics and summary
 * results for the analysis named ISO 230-2, 1988. PerformAnalysis first sizes the working arrays.
 * GetMeanAndStdDeviation then fills the per-target mean and standard deviation arrays through
 * MathUtil and publishes them, and the plot series are rebuilt. A second pass over the targets
 * folds those arrays into three-slot extrema, indexed forward, reverse and bidirectional, and
 * builds per-target reversal and combined-spread values. The extrema and per-target arrays are
 * then written out as named series entries and AnalysisFeature results. All arrays are instance
 * state that InitialisingTheVariables resets on each PerformAnalysis, so the helpers must run in
 * the order PerformAnalysis calls them.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model;
using Meltazo.Calibration.Valrevia.Model.Analysis;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.V1988.Analysis
{
    /// <summary>
    /// Class AnalysisService.
    /// </summary>
    public class AnalysisService : Meltazo.Calibration.Valrevia.Iso230.Part2.Analysis.AnalysisService
    {
        #region Private fields

        /// <summary>
        /// Per-target bidirectional repeatability. Entries stay 0 unless the test is bidirectional
        /// with more than one run.
        /// </summary>
        private double[] m_bidiRepeatability;
        /// <summary>
        /// Three slots indexed forward, reverse and bidirectional, holding the smallest and largest
        /// mean deviation seen. The bidirectional slot tracks the midpoint of the forward and
        /// reverse means.
        /// </summary>
        private double[] m_max_mean;
        /// <summary>
        /// Per-slot extremes of the mean plus and minus the scaled standard deviation; they feed
        /// the OverallAccuracy results.
        /// </summary>
        private double[] m_max_mean_plusXs;
        /// <summary>
        /// The per-target arrays are sized to the number of targets. The X and 2X variants are the
        /// standard deviation multiplied by StandardDeviationFactor and by twice that factor; the
        /// plus and minus variants are the mean shifted by the X value.
        /// </summary>
        private double[] m_meanDeviationsBw;
        private double[] m_meanDeviationsFw;
        private double[] m_meanMinusStdBwX;
        private double[] m_meanMinusStdFwX;
        private double[] m_meanPlusStdBwX;
        private double[] m_meanPlusStdFwX;
        private double[] m_min_mean;
        private double[] m_min_mean_plusXs;
        /// <summary>
        /// Largest repeatability per slot, with the matching target kept in the local repTargIndex
        /// array. It starts at double.MinValue so the first candidate always replaces it.
        /// </summary>
        private double[] m_repeatability;
        /// <summary>
        /// Per-target forward mean minus reverse mean, filled only for bidirectional tests.
        /// </summary>
        private double[] m_reversalReadings;
        private double[] m_stdDeviationsBw;
        private double[] m_stdDeviationsBw2X;
        private double[] m_stdDeviationsBwX;
        private double[] m_stdDeviationsFw;
        private double[] m_stdDeviationsFw2X;
        private double[] m_stdDeviationsFwX;
        /// <summary>
        /// Per-target sum of both scaled standard deviations and the absolute reversal.
        /// </summary>
        private double[] m_val3xStdSumAndReversal;

        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="AnalysisService"/> class.
        /// </summary>
        /// <param name="stringService">The string service.</param>
        public AnalysisService(IStringService stringService)
            : base(stringService)
        {
            // Fixes the identity reported for this analysis; version and organisation are left
            // empty.
            base.Name = "ISO 230-2";
            base.Year = 1988;
            base.Version = string.Empty;
            base.Organization = string.Empty;
        }

        #region Abstract overrides

        /// <summary>
        /// Performs the analysis.
        /// </summary>
        protected override void PerformAnalysis()
        {
            var numberOfTargets = this.Test.TestDoc.Method.TargetInfo.NumberOfTargets;
            //// variables calculating.
            this.InitialisingTheVariables(numberOfTargets);

            // GetMeanAndStdDeviation sets both counters to numberOfTargets or to 0, depending on
            // whether that direction has runs.
            int forwordCount = 0;
            int reverseCount = 0;
            int fwdRunCount = this.Test.TestDoc.Result.GetRuns(ApproachDirectionKind.Forward).Count;
            int bwdRunCount = this.Test.TestDoc.Result.GetRuns(ApproachDirectionKind.Reverse).Count;

            // Must run before the target loop below, which reads the mean and deviation arrays
            // this call fills.
            GetMeanAndStdDeviation(numberOfTargets, out forwordCount, out reverseCount, fwdRunCount, bwdRunCount);
            
            // Series is replaced with a new dictionary on each run, so the plot entries added
            // below and in GetAnalysisResult describe only this analysis.
            this.Series = new Dictionary<string, MeasurementCollection>();

            // add the forward deviations storage
            this.AddForwardDeviationToPlotSeries(this.StandardDeviationFactor, m_stdDeviationsFwX, m_stdDeviationsFw2X,m_meanPlusStdFwX, m_meanMinusStdFwX);
            
            // add the reverse deviations storage
            this.AddReverseDeviationToPlotSeries(this.StandardDeviationFactor,m_stdDeviationsBwX,m_stdDeviationsBw2X,m_meanPlusStdBwX,m_meanMinusStdBwX);
            ////analysis data.
            var reversalB = double.MinValue;  
            // reversalB starts at double.MinValue. Any non-NaN absolute reversal exceeds that, so
            // the first target always replaces it, and it stays MinValue only when there are no
            // targets.
            var reversalTarg = 0;
            var sumReversal = 0.0;
            //  Direction indexes: Up = forward, NBH = reverse, BH = bidirectional
            const int Up = 0;
            const int NBH = 1;
            const int BH = 2;
            // Holds the target of the largest repeatability per slot. A slot no target set keeps
            // -1, which is then reported as MaxTargetNumber.
            var repTargIndex = new int[] { -1, -1, -1 };

            for (var i = 0; i < numberOfTargets; i++)
            {
                // A direction with no runs leaves its mean and scaled deviation at 0, so the
                // reversal and sum below then reflect only the other direction.
                double meanFwX = 0;
                double meanBwX = 0;
                double stdFwX = 0;
                double stdBwX = 0;

                if (fwdRunCount > 0)
                {
                    // Reads index i from the forward arrays. That matches where
                    // GetMeanAndStdDeviation stored them, because its counter rises with every
                    // target whenever forward runs exist.
                    CalculateMeanDeviationForFwdDirection(Up, BH, repTargIndex, i, ref meanFwX, ref stdFwX);
                }

                if (bwdRunCount > 0)
                {
                   CalculateMeanDeviationForRevDirection(NBH, BH, repTargIndex, i, ref meanBwX, ref stdBwX);

                }

                // Only bidirectional tests update the midpoint extremes and the Reversals series;
                // the reversal below is computed either way.
                if (this.Test.TestDoc.Method.TargetInfo.IsBidirectional)
                {
                    GetReversalReading(BH, i,  meanFwX, meanBwX);
                }


                var reversal = meanFwX - meanBwX;
                // Keeps the largest absolute reversal and its target. On a tie the earlier target
                // stays, because the comparison is strict.
                if (Math.Abs(reversal) > reversalB)
                {
                    reversalB = Math.Abs(reversal);
                    reversalTarg = i;
                }

                // For example, meanFwX 3, meanBwX 1, stdFwX 1 and stdBwX 0.5 give 1 + 0.5 + |2| =
                // 3.5.
                m_val3xStdSumAndReversal[i] = stdFwX + stdBwX + Math.Abs(meanFwX - meanBwX);
                // With those numbers tmp is max(3.5, 2, 1) = 3.5. It reads the value stored just
                // above, so these two steps must keep this order.
                var tmp = GetTempRepeatability(i, stdFwX, stdBwX);

                GetBiDirRepeatability(i, tmp);

                // Candidate for the bidirectional repeatability slot. The forward and reverse
                // maxima are merged into that slot only after the loop.
                GetRepTargIndex(BH, repTargIndex, i, tmp);

                // Signed reversals are summed, so targets with opposite signs cancel in
                // MeanReversal.
                sumReversal += reversal;
            }

            // Emits the series, OverallAccuracy and systematic deviation results. Repeatability
            // and reversal results are added later, after their final adjustments.
            GetAnalysisResult(Up, NBH, BH);
                        
            // Order matters here. The bidirectional slot is first raised to the forward and
            // reverse maxima, then directions without runs are zeroed, then the single-target
            // bidirectional case zeroes all three slots.
            CalculatingRepTargetIndex(Up, NBH, BH, m_repeatability, repTargIndex);
            CalculateRepeatability(fwdRunCount, bwdRunCount, Up, NBH);

            GetRepeatabilityWhenNumOfTargetsIsOne(numberOfTargets, Up, NBH, BH);

            // save calculation on result properties.
            AddAnalysisResultForRepeatibility(Up, NBH, BH, m_repeatability, repTargIndex);

            // The returned value is reversalB, with MinValue replaced by NaN.
            reversalB = AddAnalysisResultForReversal(numberOfTargets, reversalB, sumReversal, reversalTarg);
        }

        /// <summary>
        /// Raises the bidirectional slot to the larger of the forward and reverse repeatabilities
        /// and takes that direction's target index; on equal values the slot keeps its own index.
        /// For example, up 2, down 1.5 and bi 1.8 end with bi 2 and up's target.
        /// </summary>
        private static void CalculatingRepTargetIndex(int up, int down, int bi, double[] repeatability, int[] repTargIndex)
        {
            if (repeatability[up] > repeatability[bi])
            {
                repeatability[bi] = repeatability[up];
                repTargIndex[bi] = repTargIndex[up];
            }

            if (repeatability[down] > repeatability[bi])
            {
                repeatability[bi] = repeatability[down];
                repTargIndex[bi] = repTargIndex[down];
            }
        }

        /// <summary>
        /// Uses fixed zero OverallAccuracy results for bidirectional single-run tests and
        /// range-based results otherwise.
        /// </summary>
        private void AddAnalysisResult(int up, int down, int bi, double[] min_mean_plusXs, double[] max_mean_plusXs)
        {
            //// When bi directional and number of runs is 1
            if (this.Test.TestDoc.Method.TargetInfo.IsBidirectional && this.Test.TestDoc.Method.TargetInfo.NumberOfRuns == 1)
            {
                AddAnalysisResultForBiDirAndNumOfRunsIsOne();
                return;
            }

            AddAnalysisResultWhenNumOfRunsIsNotOne(up, down, bi, min_mean_plusXs, max_mean_plusXs);
        }

        /// <summary>
        /// Adds the three OverallAccuracy features with value 0 and no target number.
        /// </summary>
        private void AddAnalysisResultForBiDirAndNumOfRunsIsOne()
        {
            //// store our calculation on result properties.
                AnalysisFeature af = new AnalysisFeature("OverallAccuracy", this.ChannelUnit, 0);
                this.AnalysisResult.Results.Add("OverallAccuracy", af);
                AnalysisFeature afUp = new AnalysisFeature("OverallAccuracy +", this.ChannelUnit, 0);
                this.AnalysisResult.Results.Add("OverallAccuracy +", afUp);
                AnalysisFeature afDown = new AnalysisFeature("OverallAccuracy -", this.ChannelUnit, 0);
                this.AnalysisResult.Results.Add("OverallAccuracy -", afDown);
        }

        /// <summary>
        /// Publishes the final repeatability values. A slot that no target set reports
        /// MaxTargetNumber -1.
        /// </summary>
        private void AddAnalysisResultForRepeatibility(int up, int down, int bi, double[] repeatability, int[] repTargIndex)
        {
            AnalysisFeature af = new AnalysisFeature("RepeatabilityR", this.ChannelUnit, repeatability[bi]) { MaxTargetNumber = repTargIndex[bi] };
            this.AnalysisResult.Results.Add("RepeatabilityR", af);
            AnalysisFeature afUp = new AnalysisFeature("RepeatabilityR +", this.ChannelUnit, repeatability[up]) { MaxTargetNumber = repTargIndex[up] };
            this.AnalysisResult.Results.Add("RepeatabilityR +", afUp);
            AnalysisFeature afDown = new AnalysisFeature("RepeatabilityR -", this.ChannelUnit, repeatability[down]) { MaxTargetNumber = repTargIndex[down] };
            this.AnalysisResult.Results.Add("RepeatabilityR -", afDown);
        }

        private double AddAnalysisResultForReversal(int numberOfTargets, double reversalB, double sumReversal, int reversalTarg)
        {
            // MinValue here means no target was processed, so it becomes NaN. With zero targets
            // the mean below divides 0 by 0, which in double arithmetic also gives NaN.
            if (reversalB == double.MinValue)
            {
                reversalB = double.NaN;
            }

            AnalysisFeature af = new AnalysisFeature("LblReversal", this.ChannelUnit, reversalB) { MaxTargetNumber = reversalTarg };
            this.AnalysisResult.Results.Add("LblReversal", af);
            AnalysisFeature afMean = new AnalysisFeature("MeanReversal", this.ChannelUnit, sumReversal / numberOfTargets);
            this.AnalysisResult.Results.Add("MeanReversal", afMean);
            return reversalB;
        }

        /// <summary>
        /// SysDevE spans from the lowest forward or reverse mean to the highest of either. The
        /// signed variants each use one direction, and MeanDeviation uses the bidirectional
        /// midpoints. For example, forward means 1..3 and reverse means 0..2 give SysDevE 3,
        /// SysDevE + 2 and SysDevE - 2.
        /// </summary>
        private void AddAnalysisResultForSysDeviation(int up, int down, int bi, double[] min_mean, double[] max_mean)
        {
            AnalysisFeature af = new AnalysisFeature("SysDevE", this.ChannelUnit, GetRange(Math.Min(min_mean[up], min_mean[down]), Math.Max(max_mean[up], max_mean[down])));
            this.AnalysisResult.Results.Add("SysDevE", af);
            AnalysisFeature afUp = new AnalysisFeature("SysDevE +", this.ChannelUnit, GetRange(min_mean[up], max_mean[up]));
            this.AnalysisResult.Results.Add("SysDevE +", afUp);
            AnalysisFeature afDown = new AnalysisFeature("SysDevE -", this.ChannelUnit, GetRange(min_mean[down], max_mean[down]));
            this.AnalysisResult.Results.Add("SysDevE -", afDown);
            AnalysisFeature afBi = new AnalysisFeature("MeanDeviation", this.ChannelUnit, GetRange(min_mean[bi], max_mean[bi]));
            this.AnalysisResult.Results.Add("MeanDeviation", afBi);
        }

        /// <summary>
        /// Worked case: an entry touched by exactly one target has min equal to max and also gives
        /// 0.
        /// </summary>
        private static double GetRange(double min, double max)
        {
            // An entry that no target updated still holds its start values and reports 0.
            return max < min ? 0 : max - min;
        }

        /// <summary>
        /// Each value is the spread from the lowest mean minus scaled deviation to the highest mean
        /// plus scaled deviation in that slot. The bidirectional slot covers both directions
        /// because both directional helpers widen it.
        /// </summary>
        private void AddAnalysisResultWhenNumOfRunsIsNotOne(int up, int down, int bi, double[] min_mean_plusXs, double[] max_mean_plusXs)
        {
            AnalysisFeature af = new AnalysisFeature("OverallAccuracy", this.ChannelUnit, GetRange(min_mean_plusXs[bi], max_mean_plusXs[bi]));
            this.AnalysisResult.Results.Add("OverallAccuracy", af);
            AnalysisFeature afUp = new AnalysisFeature("OverallAccuracy +", this.ChannelUnit, GetRange(min_mean_plusXs[up], max_mean_plusXs[up]));
            this.AnalysisResult.Results.Add("OverallAccuracy +", afUp);
            AnalysisFeature afDown = new AnalysisFeature("OverallAccuracy -", this.ChannelUnit, GetRange(min_mean_plusXs[down], max_mean_plusXs[down]));
            this.AnalysisResult.Results.Add("OverallAccuracy -", afDown);
        }

        /// <summary>
        /// Adds three per-target series. Dictionary.Add throws on an existing key, so these names
        /// must not already be present in Series.
        /// </summary>
        private void AddMeanAndIntermediateResult(double[] reversalReadings, 
            double[] val3xStdSumAndReversal, 
            double[] bidiRepeatability)
        {
            this.Series.Add("Reversals", new MeasurementCollection(reversalReadings, this.ChannelUnit));
            this.Series.Add("3Sj+ + 3Sj- + |Bj|", new MeasurementCollection(val3xStdSumAndReversal, this.ChannelUnit));
            this.Series.Add("Bidirectional Repeatability", new MeasurementCollection(bidiRepeatability, this.ChannelUnit));
        }

        /// <summary>
        /// Fills the forward arrays at slot forwordCount for target i. The directionFlag argument
        /// is overwritten with the forward code and returned. With StandardDeviationFactor 2, mean
        /// 3 and deviation 0.5, it stores X 1, 2X 2, plus 4 and minus 2.
        /// </summary>
        private int? CalculateDeviationsOfFwdDirection(int forwordCount, int i, int? directionFlag)
        {
            directionFlag = Convert.ToInt32(ApproachDirectionKind.Forward);

            //// Mean deviation for a specific target in fwd Directions.
            this.m_meanDeviationsFw[forwordCount] = this.MathUtil.GetMeanDeviation(i, directionFlag);
            
            //// std deviation for a specific target in fwd Direction.
            this.m_stdDeviationsFw[forwordCount] = this.MathUtil.GetStdDeviation(i, this.m_meanDeviationsFw[forwordCount], directionFlag);
            this.m_stdDeviationsFwX[forwordCount] = this.StandardDeviationFactor * this.m_stdDeviationsFw[forwordCount];
            this.m_stdDeviationsFw2X[forwordCount] = 2 * this.StandardDeviationFactor * this.m_stdDeviationsFw[forwordCount];
            this.m_meanPlusStdFwX[forwordCount] = this.m_meanDeviationsFw[forwordCount] + this.m_stdDeviationsFwX[forwordCount];
            this.m_meanMinusStdFwX[forwordCount] = this.m_meanDeviationsFw[forwordCount] - this.m_stdDeviationsFwX[forwordCount];
            return directionFlag;
        }

        /// <summary>
        /// Reverse counterpart of the forward method, writing the Bw arrays at slot reverseCount.
        /// </summary>
        private int? CalculateDeviationsOfRevDirection(int reverseCount, int i, int? directionFlag)
        {
            directionFlag = Convert.ToInt32(ApproachDirectionKind.Reverse);

            //// Mean deviation for a specific target in bwd Directions.
            this.m_meanDeviationsBw[reverseCount] = this.MathUtil.GetMeanDeviation(i, directionFlag);
            
            //// std deviation for a specific target in bwd Direction.
            this.m_stdDeviationsBw[reverseCount] = this.MathUtil.GetStdDeviation(i, this.m_meanDeviationsBw[reverseCount], Convert.ToInt32(ApproachDirectionKind.Reverse));
            this.m_stdDeviationsBwX[reverseCount] = this.StandardDeviationFactor * this.m_stdDeviationsBw[reverseCount];
            this.m_stdDeviationsBw2X[reverseCount] = 2 * this.StandardDeviationFactor * this.m_stdDeviationsBw[reverseCount];
            this.m_meanPlusStdBwX[reverseCount] = this.m_meanDeviationsBw[reverseCount] + this.m_stdDeviationsBwX[reverseCount];
            this.m_meanMinusStdBwX[reverseCount] = this.m_meanDeviationsBw[reverseCount] - this.m_stdDeviationsBwX[reverseCount];
            return directionFlag;
        }

        /// <summary>
        /// Reads target targetPos from the forward arrays and returns its mean and scaled deviation
        /// through the ref parameters. It also folds them into the forward slot of the extrema and
        /// repeatability. With factor 2, mean 3 and deviation 0.5: stdFwX 1, band 2 to 4,
        /// repeatability 2.
        /// </summary>
        private void CalculateMeanDeviationForFwdDirection(int up, int bi, int[] repTargIndex, int targetPos, ref double meanFw, ref double stdFwX)
        {
            stdFwX = this.StandardDeviationFactor * this.m_stdDeviationsFw[targetPos];
            meanFw = this.m_meanDeviationsFw[targetPos];

            this.m_min_mean[up] = Math.Min(this.m_min_mean[up], meanFw);
            this.m_max_mean[up] = Math.Max(this.m_max_mean[up], meanFw);
            this.m_min_mean_plusXs[up] = Math.Min(this.m_min_mean_plusXs[up], meanFw - stdFwX);
            this.m_max_mean_plusXs[up] = Math.Max(this.m_max_mean_plusXs[up], meanFw + stdFwX);
            // Widens the bidirectional band from the forward slot's running extremes, so it ends
            // up covering both directions.
            this.m_min_mean_plusXs[bi] = Math.Min(this.m_min_mean_plusXs[bi], this.m_min_mean_plusXs[up]);
            this.m_max_mean_plusXs[bi] = Math.Max(this.m_max_mean_plusXs[bi], this.m_max_mean_plusXs[up]);
            var repeatability = 2 * stdFwX;

            // The strict comparison keeps the first target on ties.
            if (repeatability > this.m_repeatability[up])
            {
                this.m_repeatability[up] = repeatability;
                repTargIndex[up] = targetPos;
            }
        }

        /// <summary>
        /// Mirror of the forward method for the reverse slot and the Bw arrays.
        /// </summary>
        private void CalculateMeanDeviationForRevDirection(int down, int bi, int[] repTargIndex, int targetPos, ref double meanBw, ref double stdBwX)
        {
            stdBwX = this.StandardDeviationFactor * this.m_stdDeviationsBw[targetPos];
            meanBw = this.m_meanDeviationsBw[targetPos];

            this.m_min_mean[down] = Math.Min(this.m_min_mean[down], meanBw);
            this.m_max_mean[down] = Math.Max(this.m_max_mean[down], meanBw);
            this.m_min_mean_plusXs[down] = Math.Min(this.m_min_mean_plusXs[down], meanBw - stdBwX);
            this.m_max_mean_plusXs[down] = Math.Max(this.m_max_mean_plusXs[down], meanBw + stdBwX);
            this.m_min_mean_plusXs[bi] = Math.Min(this.m_min_mean_plusXs[bi], this.m_min_mean_plusXs[down]);
            this.m_max_mean_plusXs[bi] = Math.Max(this.m_max_mean_plusXs[bi], this.m_max_mean_plusXs[down]);
            var repeatability = 2 * stdBwX;

            if (repeatability > this.m_repeatability[down])
            {
                this.m_repeatability[down] = repeatability;
                repTargIndex[down] = targetPos;
            }
        }

        /// <summary>
        /// Zeroes a direction's repeatability when it has no runs, replacing the double.MinValue
        /// start value that would otherwise be reported.
        /// </summary>
        private void CalculateRepeatability(int fwdRunCount, int bwdRunCount, int up, int down)
        {
            if (fwdRunCount <= 0)
            {
                this.m_repeatability[up] = 0;
            }

            if (bwdRunCount <= 0)
            {
                this.m_repeatability[down] = 0;
            }
        }

        private void GetAnalysisResult(int up, int down, int bi)
        {
            //// intermediate result.
            AddMeanAndIntermediateResult(m_reversalReadings, m_val3xStdSumAndReversal, m_bidiRepeatability);
            
            AddAnalysisResult(up, down, bi, this.m_min_mean_plusXs, this.m_max_mean_plusXs);

            //// Add systematic deviation E
            AddAnalysisResultForSysDeviation(up, down, bi, this.m_min_mean, this.m_max_mean);
        }

        /// <summary>
        /// Stores the absolute combined value for the target only for bidirectional tests with more
        /// than one run; otherwise the entry stays 0.
        /// </summary>
        private void GetBiDirRepeatability(int targetPos, double tmp)
        {
            var runs = this.Test.TestDoc.Method.TargetInfo.NumberOfRuns;
            if (this.Test.TestDoc.Method.TargetInfo.IsBidirectional && runs > 1)
            {
                this.m_bidiRepeatability[targetPos] = Math.Abs(tmp);
            }
        }

        /// <summary>
        /// Besides computing deviations, appends each target index and target quantity to Indexes
        /// and Targets on every call.
        /// </summary>
        private void GetMeanAndStdDeviation(int numberOfTargets, out int forwordCount, out int reverseCount , int fwdRunCount, int bwdRunCount)
        {
            forwordCount = 0;
            reverseCount = 0;
            int? directionFlag = null;

            for (var i = 0; i < numberOfTargets; i++)
            {
                this.Indexes.Add(i);
                this.Targets.Add(this.Test.TestDoc.Method.TargetInfo.Targets[i].Quantity);

                if (fwdRunCount > 0)
                {
                    directionFlag = CalculateDeviationsOfFwdDirection(forwordCount, i, directionFlag);
                    forwordCount++;
                }

                if (bwdRunCount > 0)
                {
                    directionFlag = CalculateDeviationsOfRevDirection(reverseCount, i, directionFlag);
                    reverseCount++;
                }
            }

            // Publishes the mean and unscaled standard deviation arrays once all targets are
            // filled.
            MeanAndStdDeviations();
        }

        /// <summary>
        /// A bidirectional test with a single target reports all three repeatabilities as 0,
        /// overriding whatever the loop set.
        /// </summary>
        private void GetRepeatabilityWhenNumOfTargetsIsOne(int numberOfTargets, int up, int down, int bi)
        {
            if (this.Test.TestDoc.Method.TargetInfo.IsBidirectional && numberOfTargets == 1)
            {
                this.m_repeatability[up] = this.m_repeatability[down] = this.m_repeatability[bi] = 0; 
            }
        }

        /// <summary>
        /// The bidirectional slot takes tmp only when tmp strictly exceeds the current value, and
        /// records the target with it.
        /// </summary>
        private void GetRepTargIndex(int bi, int[] repTargIndex, int targetPos, double tmp)
        {
            if (tmp > this.m_repeatability[bi])
            {
                this.m_repeatability[bi] = tmp;
                repTargIndex[bi] = targetPos;
            }
        }

        /// <summary>
        /// Bidirectional extremes use the midpoint of the forward and reverse means. For example,
        /// meanFw 3 and meanBw 1 give midpoint 2 and reversal reading 2.
        /// </summary>
        private void GetReversalReading(int bi, int targetPos, double meanFw, double meanBw)
        {
            this.m_min_mean[bi] = Math.Min(this.m_min_mean[bi], (meanFw + meanBw) / 2);
            this.m_max_mean[bi] = Math.Max(this.m_max_mean[bi], (meanFw + meanBw) / 2);
            this.m_reversalReadings[targetPos] = meanFw - meanBw;
        }

        /// <summary>
        /// Returns the largest of the per-target combined value and twice each scaled deviation.
        /// m_val3xStdSumAndReversal[targetPos] must be set before this is called.
        /// </summary>
        private double GetTempRepeatability(int targetPos, double stdFwX, double stdBwX)
        {
            return Math.Max(
                    Math.Max(this.m_val3xStdSumAndReversal[targetPos], 2 * stdFwX),
                        2 * stdBwX);
        }        

        /// <summary>
        /// Allocates fresh per-target arrays on every analysis. It seeds the three-slot extrema at
        /// the opposite limits, so the first Min or Max always replaces them; repeatability starts
        /// at MinValue for the same reason.
        /// </summary>
        private void InitialisingTheVariables(int numberOfTargets)
        {
            this.m_meanDeviationsFw = new double[numberOfTargets];
            this.m_stdDeviationsFw = new double[numberOfTargets];
            this.m_stdDeviationsFwX = new double[numberOfTargets];
            this.m_stdDeviationsFw2X = new double[numberOfTargets];
            this.m_meanPlusStdFwX = new double[numberOfTargets];
            this.m_meanMinusStdFwX = new double[numberOfTargets];
            this.m_meanDeviationsBw = new double[numberOfTargets];
            this.m_stdDeviationsBw = new double[numberOfTargets];
            this.m_stdDeviationsBwX = new double[numberOfTargets];
            this.m_stdDeviationsBw2X = new double[numberOfTargets];
            this.m_meanPlusStdBwX = new double[numberOfTargets];
            this.m_meanMinusStdBwX = new double[numberOfTargets];
            this.m_reversalReadings = new double[numberOfTargets];
            this.m_val3xStdSumAndReversal = new double[numberOfTargets];

            this.m_bidiRepeatability = new double[numberOfTargets];

            this.m_min_mean = new[] { double.MaxValue, double.MaxValue, double.MaxValue };
            this.m_max_mean = new[] { double.MinValue, double.MinValue, double.MinValue };
            this.m_min_mean_plusXs = new[] { double.MaxValue, double.MaxValue, double.MaxValue };
            this.m_max_mean_plusXs = new[] { double.MinValue, double.MinValue, double.MinValue };
            this.m_repeatability = new[] { double.MinValue, double.MinValue, double.MinValue };
        }

        /// <summary>
        /// Wraps the unscaled forward and reverse mean and deviation arrays as
        /// MeasurementCollection properties in the channel unit.
        /// </summary>
        private void MeanAndStdDeviations()
        {
            this.ForwardMeanDeviations = new MeasurementCollection(this.m_meanDeviationsFw, this.ChannelUnit);
            this.ForwardStd2Deviations = new MeasurementCollection(this.m_stdDeviationsFw, this.ChannelUnit);
            this.ReverseMeanDeviations = new MeasurementCollection(this.m_meanDeviationsBw, this.ChannelUnit);
            this.ReverseStd2Deviations = new MeasurementCollection(this.m_stdDeviationsBw, this.ChannelUnit);
        }

        #endregion
    }
}
