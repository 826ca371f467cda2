/*
 * Computes accuracy statistics for one channel of a test document. It finds each target's mean
 * deviation and standard deviation for forward and reverse runs, then derives overall accuracy,
 * systematic deviation, repeatability and reversal figures. Analyse stores the test, creates a
 * fresh result document and a MathUtility for the channel, and calls PerformAnalysis.
 * PerformAnalysis resets every per-target array and running extreme, fills them target by target,
 * then writes twelve named features into the result and a set of named plot series. Results and
 * series stay on the instance until the next Analyse replaces them.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Infrastructure.Maths;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Analysis;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Iso230.Part2.Properties;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.Analysis
{
    public class AnalysisService : IAnalysisService, IAnalysisInfo, IIdentifyable, ISupportFeatureBrowsing
    {
        /// <summary>
        /// Unit of the analysed channel, read in Analyse before PerformAnalysis; every result
        /// feature and plot series is created in this unit.
        /// </summary>
        private IUnit m_channelUnit;
        private MathUtility m_mathUtil;
        /// <summary>
        /// Three-slot running extremes indexed by the PerformAnalysis locals down = 0, up = 1 and
        /// bi = 2: slot 0 gathers forward values, slot 1 reverse values and slot 2 combined ones.
        /// Minimums start at double.MaxValue and maximums at double.MinValue, so the first Math.Min
        /// or Math.Max always replaces the start value.
        /// </summary>
        private double[] m_max_mean;
        private double[] m_max_mean_plusXs;
        private double[] m_meanDeviationsBw;
        private double[] m_meanDeviationsFw;
        /// <summary>
        /// Per-target average of the forward and reverse means; filled only for bidirectional
        /// tests, otherwise left at zero, but still added as the Repeatability series.
        /// </summary>
        private double[] m_meanDevReadings;
        private double[] m_meanMinusStdBwX;
        private double[] m_meanMinusStdFwX;
        private double[] m_meanPlusStdBwX;
        private double[] m_meanPlusStdFwX;
        private double[] m_min_mean;
        private double[] m_min_mean_plusXs;
        /// <summary>
        /// Largest repeatability candidate per slot; starts at double.MinValue so any real
        /// candidate replaces it, and a slot for a direction without runs is later set to zero.
        /// </summary>
        private double[] m_repeatability;
        private double[] m_reversalReadings;
        /// <summary>
        /// Recreated in each PerformAnalysis and filled with Dictionary.Add, so a key can be added
        /// only once per analysis.
        /// </summary>
        private Dictionary<string, MeasurementCollection> m_series;
        private double[] m_stdDeviationsBw;
        private double[] m_stdDeviationsBw2X;
        private double[] m_stdDeviationsBwX;
        private double[] m_stdDeviationsFw;
        private double[] m_stdDeviationsFw2X;
        private double[] m_stdDeviationsFwX;
        private AnalysisTestDocument m_test;
        /// <summary>
        /// Per-target combined spread value, written only for bidirectional tests with more than
        /// one run; otherwise every entry stays zero.
        /// </summary>
        private double[] m_val3xStdSumAndReversal;
        private Guid m_id = new Guid("{8DC10A4C-A6F8-4244-9ACE-8C3D0A9E345B}");
        private string m_name = Resources.AnalysisName;
        private string m_number = Resources.Number;
        private string m_organization = Resources.Organization;
        /// <summary>
        /// Default multiplier k of 2 applied to each standard deviation.
        /// </summary>
        private int m_standardDeviationFactor = 2;
        private string m_version = Resources.Version;
        /// <summary>
        /// Parsed from the resources in the constructor; stays 0 when that string is not an
        /// integer.
        /// </summary>
        private int m_year = 0;

        private IStringService m_stringService;

        public AnalysisService(IStringService stringService)
        {
            m_stringService = stringService;
            if (!Int32.TryParse(Resources.Year, out m_year))
            {
                m_year = 0;
            }
        }

        /// <summary>
        /// Builds a new list on every get, naming the same twelve keys that PerformAnalysis adds to
        /// AnalysisResult.Results, so adding a feature means updating both places.
        /// </summary>
        public IList<string> AnalysisFeatureList
        {
            get
            {
                return new List<string>()
                    {
                        "OverallAccuracy",
                        "OverallAccuracy +",
                        "OverallAccuracy -",
                        "SysDevE",
                        "SysDevE +",
                        "SysDevE -",
                        "MeanDeviation",
                        "RepeatabilityR",
                        "RepeatabilityR +",
                        "RepeatabilityR -",
                        "LblReversal",
                        "MeanReversal"
                    };
            }
        }

        public AnalysisDocument AnalysisResult { get; set; }

        /// <summary>
        /// Set together by MeanAndStdDeviations after the per-target loop; the Std2 collections
        /// hold the unscaled standard deviation of each target.
        /// </summary>
        public MeasurementCollection BidirectionalMeanDeviations { get; set; }

        public MeasurementCollection ForwardMeanDeviations { get; set; }

        public MeasurementCollection ForwardStd2Deviations { get; set; }
        /// <summary>
        /// The setter discards its value, so the identifier always stays the constant from the
        /// field.
        /// </summary>
        public Guid Id { get { return m_id; } set { } }

        public string Name { get { return m_name; } protected set { m_name = value; } }

        public string Number { get { return m_number; } protected set { m_number = value; } }

        public string Organization { get { return m_organization; } protected set { m_organization = value; } }
        public MeasurementCollection ReverseMeanDeviations { get; set; }

        public MeasurementCollection ReverseStd2Deviations { get; set; }

        public IDictionary<string, MeasurementCollection> Series
        {
            get { return m_series; }
            // The setter copies the given dictionary, so later changes to the caller's dictionary
            // do not reach the stored series.
            protected set { m_series = new Dictionary<string, MeasurementCollection>(value); }
        }

        public string ShortName
        {
            get { return "Graph Plot"; }
        }

        /// <summary>
        /// Read while the analysis runs; only 2 and 3 add the named band series, and changing it
        /// after Analyse does not recompute stored results.
        /// </summary>
        public int StandardDeviationFactor { get { return m_standardDeviationFactor; } set { m_standardDeviationFactor = value; } }

        public string Version { get { return m_version; } protected set { m_version = value; } }

        public int Year { get { return m_year; } protected set { m_year = value; } }

        protected IUnit ChannelUnit { get { return m_channelUnit; } }

        /// <summary>
        /// Recreated in Analyse and filled in GetMeanAndStdDeviation with each target's index and
        /// its target quantity.
        /// </summary>
        protected List<int> Indexes { get; set; }

        protected MathUtility MathUtil { get { return m_mathUtil; } }

        protected List<double> Targets { get; set; }

        protected AnalysisTestDocument Test { get { return m_test; } }

        /// <summary>
        /// A null test throws ArgumentException with a localised message. characteristic is the
        /// channel key used both by MathUtility and for the unit lookup. Each call replaces the
        /// previous result document and series.
        /// </summary>
        public void Analyse(AnalysisTestDocument test, String characteristic)
        {
            if (test == null)
            {
                throw new ArgumentException(m_stringService.GetString("NullTestDocumentMessage"));
            }

            m_mathUtil = new MathUtility(test.TestDoc, characteristic);
            Indexes = new List<int>();
            Targets = new List<double>();

            m_test = test;
            // A single channel record ties the result document to this channel and to the test's
            // id.
            var ids = new List<ChannelRecord>() { new ChannelRecord { ChannelName = characteristic, TestId = test.TestDoc.Id } };
            AnalysisResult = new AnalysisDocument(
                DateTime.Now,
                this,
                ids);
            // Must be set before PerformAnalysis, because every MeasurementCollection and
            // AnalysisFeature created there takes this unit.
            m_channelUnit = test.TestDoc.Channels[characteristic].Unit;
            PerformAnalysis();
        }

        /// <summary>
        /// Converts each result feature's value to newUnit in place; entries that are not
        /// AnalysisFeature are skipped, and the plot series and deviation collections keep the old
        /// unit. AnalysisResult only exists after Analyse, so calling this first dereferences null.
        /// </summary>
        public void ChangeAnalysisUnits(IUnit newUnit)
        {
            foreach (IAnalysisFeature feature in AnalysisResult.Results.Values)
            {
                AnalysisFeature analysisFeature = feature as AnalysisFeature;
                if (analysisFeature != null)
                {
                    analysisFeature.Value = feature.Value.ToUnit(newUnit);
                }
            }
        }
        /// <summary>
        /// Needs m_series, which InitialisingTheVariables creates, and the forward collections from
        /// MeanAndStdDeviations. Factor 2 labels the kσ and 2kσ arrays X2 and X4, factor 3 labels
        /// them X3 and X6, and any other factor adds only the first two series.
        /// </summary>
        protected void AddForwardDeviationToPlotSeries(int factor, double[] standardDeviationForwardX, double[] standardDeviationForward2X, double[] meanPlusStandardForwardX, double[] meanMinusStandardForwardX)
        {
            m_series.Add("Forward Repeatability", ForwardStd2Deviations);
            m_series.Add("Fw Mean Deviations", ForwardMeanDeviations);

            if (factor == 2)
            {
                m_series.Add("Forward Repeatability X2", new MeasurementCollection(standardDeviationForwardX, m_channelUnit));
                m_series.Add("Forward Repeatability X4", new MeasurementCollection(standardDeviationForward2X, m_channelUnit));
                m_series.Add("Mean Plus 2StdFw", new MeasurementCollection(meanPlusStandardForwardX, m_channelUnit));
                m_series.Add("Mean Minus 2StdFw", new MeasurementCollection(meanMinusStandardForwardX, m_channelUnit));
            }

            if (factor == 3)
            {
                m_series.Add("Forward Repeatability X3", new MeasurementCollection(standardDeviationForwardX, m_channelUnit));
                m_series.Add("Forward Repeatability X6", new MeasurementCollection(standardDeviationForward2X, m_channelUnit));
                m_series.Add("Mean Plus 3StdFw", new MeasurementCollection(meanPlusStandardForwardX, m_channelUnit));
                m_series.Add("Mean Minus 3StdFw", new MeasurementCollection(meanMinusStandardForwardX, m_channelUnit));
            }
        }

        /// <summary>
        /// Mirrors the forward method for reverse runs, with Bw labels.
        /// </summary>
        protected void AddReverseDeviationToPlotSeries(int factor, double[] standardDeviationReverseX, double[] standardDeviationReverse2X, double[] meanPlusStandardReverseX, double[] meanMinusStandardReverseX)
        {
            m_series.Add("Reverse Repeatability", ReverseStd2Deviations);
            m_series.Add("Bw Mean Deviations", ReverseMeanDeviations);

            if (factor == 2)
            {
                m_series.Add("Reverse Repeatability X2", new MeasurementCollection(standardDeviationReverseX, m_channelUnit));
                m_series.Add("Reverse Repeatability X4", new MeasurementCollection(standardDeviationReverse2X, m_channelUnit));
                m_series.Add("Mean Plus 2StdBw", new MeasurementCollection(meanPlusStandardReverseX, m_channelUnit));
                m_series.Add("Mean Minus 2StdBw", new MeasurementCollection(meanMinusStandardReverseX, m_channelUnit));
            }

            if (factor == 3)
            {
                m_series.Add("Reverse Repeatability X3", new MeasurementCollection(standardDeviationReverseX, m_channelUnit));
                m_series.Add("Reverse Repeatability X6", new MeasurementCollection(standardDeviationReverse2X, m_channelUnit));
                m_series.Add("Mean Plus 3StdBw", new MeasurementCollection(meanPlusStandardReverseX, m_channelUnit));
                m_series.Add("Mean Minus 3StdBw", new MeasurementCollection(meanMinusStandardReverseX, m_channelUnit));
            }
        }

        /// <summary>
        /// Order matters. Per-target deviations are computed first, because the plot series wrap
        /// those arrays and the accumulation loop reads them by target index. The loop fills the
        /// running extremes, which GetAnalysisResult turns into features. The per-direction
        /// repeatability zeroing comes after the merge into slot bi.
        /// </summary>
        protected virtual void PerformAnalysis()
        {
            int numberOfTargets = m_test.TestDoc.Method.TargetInfo.NumberOfTargets;
            InitialisingTheVariables(numberOfTargets);
            // Each counter advances once per target while its direction has runs, so it always
            // equals the target index.
            int forwardCount = 0;
            int reverseCount = 0;
            int forwardRunCount = m_test.TestDoc.Result.GetRuns(ApproachDirectionKind.Forward).Count;
            int reverseRunCount = m_test.TestDoc.Result.GetRuns(ApproachDirectionKind.Reverse).Count;
            GetMeanAndStdDeviation(numberOfTargets, ref forwardCount, ref reverseCount, forwardRunCount, reverseRunCount);
            AddForwardDeviationToPlotSeries(StandardDeviationFactor, this.m_stdDeviationsFwX, this.m_stdDeviationsFw2X, this.m_meanPlusStdFwX,  this.m_meanMinusStdFwX);
            AddReverseDeviationToPlotSeries(StandardDeviationFactor, this.m_stdDeviationsBwX, this.m_stdDeviationsBw2X, this.m_meanPlusStdBwX, this.m_meanMinusStdBwX);
            // Any absolute reversal exceeds double.MinValue, so this stays MinValue only when
            // there are no targets.
            double reversalB = Double.MinValue;
            int[] repTargIndex = { -1, -1, -1 };
            double sumReversal = 0.0;
            int reversalTarg = 0;
            // These name slots 0, 1 and 2 of the three-slot arrays. The forward helper receives
            // down in its parameter named up, and the reverse helper receives up in its parameter
            // named down, so slot 0 holds forward statistics and slot 1 reverse. Later calls pass
            // them in the same crossed order, so every "+" feature reads slot 0.
            int down = 0;
            int up = 1;
            int bi = 2;
            for (int i = 0; i < numberOfTargets; i++)
            {
                // With no runs in a direction, its mean and scaled deviation stay 0 in the
                // reversal and combined value below.
                double meanFw = 0.0;
                double meanBw = 0.0;
                double stdFwX = 0.0;
                double stdBwX = 0.0;

                if ((forwardRunCount > 0))
                {
                    CalculateMeanDeviationForFwdDirection(repTargIndex, down, bi, i, ref meanFw, ref stdFwX);
                }
                if ((reverseRunCount > 0))
                {
                    CalculateMeanDeviationForRevDirection(repTargIndex, up, bi, i, ref meanBw, ref stdBwX);
                }
                if (m_test.TestDoc.Method.TargetInfo.IsBidirectional)
                {
                    GetReversalReading(bi, i, meanFw, meanBw);
                }
                // Computed whether or not the test is bidirectional; with only forward runs,
                // meanBw is 0 and the reversal equals the forward mean.
                double reversal = meanFw - meanBw;
                if (Math.Abs(reversal) > reversalB)
                {
                    reversalB = Math.Abs(reversal);
                    reversalTarg = i;
                }
                // Example: k = 2 and forward std 0.5 give stdFwX 1.0; with stdBwX 0.8, meanFw 3.0
                // and meanBw 2.5, tmp = 1.0 + 0.8 + 0.5 = 2.3. The helper compares this with 2.0
                // and 1.6, keeps 2.3, and that becomes the bidirectional repeatability candidate.
                double tmp = stdFwX + stdBwX + Math.Abs(meanFw - meanBw);
                tmp = Calculatingval3xStdSumAndReversal(m_val3xStdSumAndReversal, i, stdFwX, stdBwX, tmp);
                if (tmp > m_repeatability[bi])
                {
                    m_repeatability[bi] = tmp;
                    repTargIndex[bi] = i;
                }
                sumReversal += reversal;
            }
            // The parameter named up receives down (slot 0), matching the crossed order of the
            // loop.
            GetAnalysisResult(repTargIndex, down, up, bi);
            CalculateRepeatability(forwardRunCount, reverseRunCount, down, up);
            GetRepeatabilityWhenNumOfTargetsIsOne(numberOfTargets, down, up, bi);
            AddAnalysisResultForRepeatibility(down, up, bi, m_repeatability, repTargIndex);
            // With zero targets, reversalB is still MinValue and becomes NaN, and MeanReversal is
            // 0.0 / 0, also NaN.
            AddAnalysisResultForReversal(numberOfTargets, reversalB, sumReversal, reversalTarg);
        }

        /// <summary>
        /// Lifts the combined slot to whichever directional value exceeds it and takes that value's
        /// target index; on equality the existing value and index stay.
        /// </summary>
        private static void CalculatingRepeatability(int up, int down, int bi, double[] repeatability, int[] repTargIndex)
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
        /// A bidirectional test with exactly one run reports all three overall accuracy features as
        /// 0; every other case uses the mean ± kσ extremes.
        /// </summary>
        private void AddAnalysisResult(int up, int down, int bi, double[] min_mean_plusXs, double[] max_mean_plusXs)
        {
            if (m_test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                if (m_test.TestDoc.Method.TargetInfo.NumberOfRuns == 1)
                {
                    AddAnalysisResultForBiDirAndNumOfRunsIsOne();

                    return;
                }
            }
            AddAnalysisResultWhenNumOfRunsIsNotOne(up, down, bi, min_mean_plusXs, max_mean_plusXs);
        }

        private void AddAnalysisResultForBiDirAndNumOfRunsIsOne()
        {
            AnalysisFeature feature1 = new AnalysisFeature("OverallAccuracy", m_channelUnit, 0);
            AnalysisResult.Results.Add("OverallAccuracy", feature1);
            AnalysisFeature feature2 = new AnalysisFeature("OverallAccuracy +", m_channelUnit, 0);
            AnalysisResult.Results.Add("OverallAccuracy +", feature2);
            AnalysisFeature feature3 = new AnalysisFeature("OverallAccuracy -", m_channelUnit, 0);
            AnalysisResult.Results.Add("OverallAccuracy -", feature3);
        }

        /// <summary>
        /// MaxTargetNumber is the target index where the maximum occurred; it stays -1 for a slot
        /// that no target updated.
        /// </summary>
        private void AddAnalysisResultForRepeatibility(int up, int down, int bi, double[] repeatability, int[] repTargIndex)
        {
            AnalysisFeature feature1 = new AnalysisFeature("RepeatabilityR", m_channelUnit, repeatability[bi]) { MaxTargetNumber = repTargIndex[bi] };
            AnalysisResult.Results.Add("RepeatabilityR", feature1);
            AnalysisFeature feature2 = new AnalysisFeature("RepeatabilityR +", m_channelUnit, repeatability[up]) { MaxTargetNumber = repTargIndex[up] };
            AnalysisResult.Results.Add("RepeatabilityR +", feature2);
            AnalysisFeature feature3 = new AnalysisFeature("RepeatabilityR -", m_channelUnit, repeatability[down]) { MaxTargetNumber = repTargIndex[down] };
            AnalysisResult.Results.Add("RepeatabilityR -", feature3);
        }

        /// <summary>
        /// MeanReversal averages the signed reversals over all targets, so opposite signs cancel.
        /// For example, reversals 0.4 and -0.2 give LblReversal 0.4 at target 0 and MeanReversal
        /// 0.1.
        /// </summary>
        private void AddAnalysisResultForReversal(int numberOfTargets, double reversalB, double sumReversal, int reversalTarg)
        {
            if (reversalB == Double.MinValue)
            {
                reversalB = Double.NaN;
            }
            AnalysisFeature feature1 = new AnalysisFeature("LblReversal", m_channelUnit, reversalB) { MaxTargetNumber = reversalTarg };
            AnalysisResult.Results.Add("LblReversal", feature1);
            AnalysisFeature feature2 = new AnalysisFeature("MeanReversal", m_channelUnit, sumReversal / numberOfTargets);
            AnalysisResult.Results.Add("MeanReversal", feature2);
        }

        /// <summary>
        /// SysDevE spans the lowest minimum and the highest maximum of both directions. Forward
        /// means -1..2 and reverse means 0..3 give SysDevE 4, SysDevE + 3 and SysDevE - 3. An
        /// unused direction's start values never win these Min and Max calls. MeanDeviation uses
        /// slot bi, which only bidirectional tests fill, so otherwise GetRange yields 0.
        /// </summary>
        private void AddAnalysisResultForSysDeviation(int up, int down, int bi, double[] min_mean, double[] max_mean)
        {
            AnalysisFeature feature1 = new AnalysisFeature("SysDevE", m_channelUnit, GetRange(Math.Min(min_mean[up], min_mean[down]), Math.Max(max_mean[up], max_mean[down])));
            AnalysisResult.Results.Add("SysDevE", feature1);
            AnalysisFeature feature2 = new AnalysisFeature("SysDevE +", m_channelUnit, GetRange(min_mean[up], max_mean[up]));
            AnalysisResult.Results.Add("SysDevE +", feature2);
            AnalysisFeature feature3 = new AnalysisFeature("SysDevE -", m_channelUnit, GetRange(min_mean[down], max_mean[down]));
            AnalysisResult.Results.Add("SysDevE -", feature3);
            AnalysisFeature feature4 = new AnalysisFeature("MeanDeviation", m_channelUnit, GetRange(min_mean[bi], max_mean[bi]));
            AnalysisResult.Results.Add("MeanDeviation", feature4);
        }

        private static double GetRange(double min, double max)
        {
            // An entry that no target updated still holds its start values and reports 0.
            return max < min ? 0 : max - min;
        }

        /// <summary>
        /// Spread from the lowest mean - kσ to the highest mean + kσ. Forward means 1.0 and 2.0
        /// with kσ of 0.5 and 0.3 give a minimum of 0.5, a maximum of 2.3 and a result of 1.8.
        /// </summary>
        private void AddAnalysisResultWhenNumOfRunsIsNotOne(int up, int down, int bi, double[] min_mean_plusXs, double[] max_mean_plusXs)
        {
            AnalysisFeature feature1 = new AnalysisFeature("OverallAccuracy", m_channelUnit, GetRange(min_mean_plusXs[bi], max_mean_plusXs[bi]));
            AnalysisResult.Results.Add("OverallAccuracy", feature1);
            AnalysisFeature feature2 = new AnalysisFeature("OverallAccuracy +", m_channelUnit, GetRange(min_mean_plusXs[up], max_mean_plusXs[up]));
            AnalysisResult.Results.Add("OverallAccuracy +", feature2);
            AnalysisFeature feature3 = new AnalysisFeature("OverallAccuracy -", m_channelUnit, GetRange(min_mean_plusXs[down], max_mean_plusXs[down]));
            AnalysisResult.Results.Add("OverallAccuracy -", feature3);
        }

        /// <summary>
        /// Added whatever the test's direction mode; the arrays hold zeros where the loop did not
        /// write.
        /// </summary>
        private void AddMeanAndIntermediateResult(double[] reversalReadings, double[] val3xStdSumAndReversal, double[] meanDevReadings)
        {
            m_series.Add("Reversals", new MeasurementCollection(reversalReadings, m_channelUnit));
            m_series.Add("2Sj+ + 2Sj- + |Bj|", new MeasurementCollection(val3xStdSumAndReversal, m_channelUnit));
            m_series.Add("Repeatability", new MeasurementCollection(meanDevReadings, m_channelUnit));
        }

        /// <summary>
        /// The incoming flag is overwritten, and the caller keeps the returned Forward flag. The
        /// std is computed from the mean just stored, so the mean must come first. Example: k = 2,
        /// mean 1.5 and std 0.25 give kσ 0.5, 2kσ 1.0 and a band of 1.0..2.0.
        /// </summary>
        private int? CalculateDeviationsOfFwdDirection(int forwardCount, int i, int? directionFlag)
        {
            directionFlag = (int)DirectionFlag.Forward;
            m_meanDeviationsFw[forwardCount] = m_mathUtil.GetMeanDeviation(i, directionFlag);
            m_stdDeviationsFw[forwardCount] = m_mathUtil.GetStdDeviation(i, m_meanDeviationsFw[forwardCount], directionFlag);
            m_stdDeviationsFwX[forwardCount] = StandardDeviationFactor * m_stdDeviationsFw[forwardCount];
            m_stdDeviationsFw2X[forwardCount] = 2 * StandardDeviationFactor * m_stdDeviationsFw[forwardCount];
            m_meanPlusStdFwX[forwardCount] = m_meanDeviationsFw[forwardCount] + m_stdDeviationsFwX[forwardCount];
            m_meanMinusStdFwX[forwardCount] = m_meanDeviationsFw[forwardCount] - m_stdDeviationsFwX[forwardCount];
            return directionFlag;
        }

        /// <summary>
        /// Reverse counterpart of the forward calculation, writing the Bw arrays at reverseCount.
        /// </summary>
        private int? CalculateDeviationsOfRevDirection(int reverseCount, int i, int? directionFlag)
        {
            directionFlag = (int)DirectionFlag.Reverse;
            m_meanDeviationsBw[reverseCount] = m_mathUtil.GetMeanDeviation(i, directionFlag);
            m_stdDeviationsBw[reverseCount] = m_mathUtil.GetStdDeviation(i, m_meanDeviationsBw[reverseCount], (int?)DirectionFlag.Reverse);
            m_stdDeviationsBwX[reverseCount] = StandardDeviationFactor * m_stdDeviationsBw[reverseCount];
            m_stdDeviationsBw2X[reverseCount] = 2 * StandardDeviationFactor * m_stdDeviationsBw[reverseCount];
            m_meanPlusStdBwX[reverseCount] = m_meanDeviationsBw[reverseCount] + m_stdDeviationsBwX[reverseCount];
            m_meanMinusStdBwX[reverseCount] = m_meanDeviationsBw[reverseCount] - m_stdDeviationsBwX[reverseCount];
            return directionFlag;
        }

        /// <summary>
        /// PerformAnalysis passes slot 0 as up. After each update, the combined slot bi of the mean
        /// ± kσ extremes widens to cover this slot. 2kσ is this direction's repeatability
        /// candidate, and the strict comparison keeps the first target on ties.
        /// </summary>
        private void CalculateMeanDeviationForFwdDirection(int[] repTargIndex, int up, int bi, int i, ref double meanFw, ref double stdFwX)
        {
            stdFwX = StandardDeviationFactor * m_stdDeviationsFw[i];
            meanFw = m_meanDeviationsFw[i];
            m_min_mean[up] = Math.Min(m_min_mean[up], meanFw);
            m_max_mean[up] = Math.Max(m_max_mean[up], meanFw);
            m_min_mean_plusXs[up] = Math.Min(m_min_mean_plusXs[up], meanFw - stdFwX);
            m_max_mean_plusXs[up] = Math.Max(m_max_mean_plusXs[up], meanFw + stdFwX);
            m_min_mean_plusXs[bi] = Math.Min(m_min_mean_plusXs[bi], m_min_mean_plusXs[up]);
            m_max_mean_plusXs[bi] = Math.Max(m_max_mean_plusXs[bi], m_max_mean_plusXs[up]);
            double tmpVal = 2 * stdFwX;
            if (tmpVal > m_repeatability[up])
            {
                m_repeatability[up] = tmpVal;
                repTargIndex[up] = i;
            }
        }

        /// <summary>
        /// Reverse counterpart; PerformAnalysis passes slot 1 as down.
        /// </summary>
        private void CalculateMeanDeviationForRevDirection(int[] repTargIndex, int down, int bi, int i, ref double meanBw, ref double stdBwX)
        {
            stdBwX = StandardDeviationFactor * m_stdDeviationsBw[i];
            meanBw = m_meanDeviationsBw[i];
            m_min_mean[down] = Math.Min(m_min_mean[down], meanBw);
            m_max_mean[down] = Math.Max(m_max_mean[down], meanBw);
            m_min_mean_plusXs[down] = Math.Min(m_min_mean_plusXs[down], meanBw - stdBwX);
            m_max_mean_plusXs[down] = Math.Max(m_max_mean_plusXs[down], meanBw + stdBwX);
            m_min_mean_plusXs[bi] = Math.Min(m_min_mean_plusXs[bi], m_min_mean_plusXs[down]);
            m_max_mean_plusXs[bi] = Math.Max(m_max_mean_plusXs[bi], m_max_mean_plusXs[down]);
            double tmpVal = 2 * stdBwX;
            if (tmpVal > m_repeatability[down])
            {
                m_repeatability[down] = tmpVal;
                repTargIndex[down] = i;
            }
        }

        /// <summary>
        /// Zeros the slot of a direction that has no runs, so its feature reports 0 instead of
        /// double.MinValue; up here is slot 0 (forward).
        /// </summary>
        private void CalculateRepeatability(int forwardRunCount, int reverseRunCount, int up, int down)
        {
            if (forwardRunCount <= 0)
            {
                m_repeatability[up] = 0.0;
            }
            if (reverseRunCount <= 0)
            {
                m_repeatability[down] = 0.0;
            }
        }

        /// <summary>
        /// Raises the combined candidate to at least each direction's 2kσ. The array entry is
        /// stored only for bidirectional tests with more than one run, but the raised value is
        /// returned in every case.
        /// </summary>
        private double Calculatingval3xStdSumAndReversal(double[] val3xStdSumAndReversal, int i, double stdFwX, double stdBwX, double tmp)
        {
            tmp = Math.Max(tmp, 2 * stdFwX);
            tmp = Math.Max(tmp, 2 * stdBwX);
            if (m_test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                if ((m_test.TestDoc.Method.TargetInfo.NumberOfRuns > 1))
                {
                    val3xStdSumAndReversal[i] = Math.Abs(tmp);
                }
            }
            return tmp;
        }

        /// <summary>
        /// Adds the intermediate series, then the overall accuracy and systematic deviation
        /// features, and finally merges the directional repeatability into slot bi before the
        /// repeatability features are written.
        /// </summary>
        private void GetAnalysisResult(int[] repTargIndex, int up, int down, int bi)
        {
            AddMeanAndIntermediateResult(m_reversalReadings, m_val3xStdSumAndReversal, m_meanDevReadings);
            AddAnalysisResult(up, down, bi, m_min_mean_plusXs, m_max_mean_plusXs);
            AddAnalysisResultForSysDeviation(up, down, bi, m_min_mean, m_max_mean);
            CalculatingRepeatability(up, down, bi, m_repeatability, repTargIndex);
        }

        /// <summary>
        /// For each target it records the index and target quantity and computes the forward, then
        /// reverse, deviations; a direction with no runs leaves its arrays at zero. The four
        /// collections are built once, after every target is processed.
        /// </summary>
        private void GetMeanAndStdDeviation(int numberOfTargets, ref int forwardCount, ref int reverseCount, int forwardRunCount, int reverseRunCount)
        {
            for (int i = 0; i < numberOfTargets; i++)
            {
                Indexes.Add(i);
                Targets.Add(m_test.TestDoc.Method.TargetInfo.Targets[i].Quantity);
                int? directionFlag = null;
                if (forwardRunCount > 0)
                {
                    directionFlag = CalculateDeviationsOfFwdDirection(forwardCount, i, directionFlag);
                    forwardCount += 1;
                }
                if (reverseRunCount > 0)
                {
                    directionFlag = CalculateDeviationsOfRevDirection(reverseCount, i, directionFlag);
                    reverseCount += 1;
                }
            }
            MeanAndStdDeviations(m_meanDeviationsFw, m_stdDeviationsFw, m_meanDeviationsBw, m_stdDeviationsBw);
        }

        /// <summary>
        /// A bidirectional test with a single target reports all three repeatability values as 0;
        /// the recorded target indexes are kept.
        /// </summary>
        private void GetRepeatabilityWhenNumOfTargetsIsOne(int numberOfTargets, int up, int down, int bi)
        {
            if (m_test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                if (numberOfTargets == 1)
                {
                    m_repeatability[bi] = m_repeatability[down] = m_repeatability[up] = 0.0;
                }
            }
        }

        /// <summary>
        /// Example: meanFw 3.0 and meanBw 2.5 store 2.75 as the mean reading and in the slot bi
        /// extremes, and 0.5 as the reversal.
        /// </summary>
        private void GetReversalReading(int bi, int i, double meanFw, double meanBw)
        {
            m_min_mean[bi] = Math.Min(m_min_mean[bi], (meanFw + meanBw) / 2.0);
            m_max_mean[bi] = Math.Max(m_max_mean[bi], (meanFw + meanBw) / 2.0);
            m_meanDevReadings[i] = (meanFw + meanBw) / 2.0;
            m_reversalReadings[i] = meanFw - meanBw;
        }

        /// <summary>
        /// Reallocates every per-target array at the target count and reseeds the extremes, so
        /// nothing carries over from a previous analysis; it also creates m_series, which the
        /// series methods need.
        /// </summary>
        private void InitialisingTheVariables(int numberOfTargets)
        {
            m_meanDeviationsFw = new double[numberOfTargets];
            m_stdDeviationsFw = new double[numberOfTargets];
            m_stdDeviationsFwX = new double[numberOfTargets];
            m_stdDeviationsFw2X = new double[numberOfTargets];
            m_meanPlusStdFwX = new double[numberOfTargets];
            m_meanMinusStdFwX = new double[numberOfTargets];
            m_meanDeviationsBw = new double[numberOfTargets];
            m_stdDeviationsBw = new double[numberOfTargets];
            m_stdDeviationsBwX = new double[numberOfTargets];
            m_stdDeviationsBw2X = new double[numberOfTargets];
            m_meanPlusStdBwX = new double[numberOfTargets];
            m_meanMinusStdBwX = new double[numberOfTargets];
            m_reversalReadings = new double[numberOfTargets];
            m_val3xStdSumAndReversal = new double[numberOfTargets];
            m_meanDevReadings = new double[numberOfTargets];
            m_min_mean = new double[3] { double.MaxValue, double.MaxValue, double.MaxValue };
            m_max_mean = new double[3] { double.MinValue, double.MinValue, double.MinValue };
            m_min_mean_plusXs = new double[3] { double.MaxValue, double.MaxValue, double.MaxValue };
            m_max_mean_plusXs = new double[3] { double.MinValue, double.MinValue, double.MinValue };
            m_repeatability = new double[3] { double.MinValue, double.MinValue, double.MinValue };
            m_series = new Dictionary<string, MeasurementCollection>();
        }

        /// <summary>
        /// Wraps the per-target arrays in the channel unit; the Std2 properties receive the
        /// unscaled standard deviations.
        /// </summary>
        private void MeanAndStdDeviations(double[] meanDeviationsFw, double[] stdDeviationsFw, double[] meanDeviationsBw, double[] stdDeviationsBw)
        {
            ForwardMeanDeviations = new MeasurementCollection(meanDeviationsFw, m_channelUnit);
            ForwardStd2Deviations = new MeasurementCollection(stdDeviationsFw, m_channelUnit);
            ReverseMeanDeviations = new MeasurementCollection(meanDeviationsBw, m_channelUnit);
            ReverseStd2Deviations = new MeasurementCollection(stdDeviationsBw, m_channelUnit);
        }

    }
}
