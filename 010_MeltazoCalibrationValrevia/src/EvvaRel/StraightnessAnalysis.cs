/*
 * Computes straightness features and plot series for one channel of a test. Analyse passes the
 * test through the virtual PreprocessData hook, builds a MathUtility over the result and creates a
 * fresh AnalysisDocument. It then branches on whether the test method is bidirectional. The
 * unidirectional path derives per-target mean and standard deviation and all its features in one
 * method. The bidirectional path fills the per-direction field arrays, then GetAnalysisResult
 * turns them into 3-sigma values, accuracy envelopes, repeatability and mean reversal. Both paths
 * add features to AnalysisResult.Results and series to the dictionary exposed by Series.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Infrastructure.Maths;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Analysis;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.EvvaRel
{
    public class StraightnessAnalysis : IAnalysisService, IAnalysisInfo, IIdentifyable, ISupportFeatureBrowsing
    {
        private string m_charId;

        /// <summary>
        /// Raw data series to plot
        /// </summary>
        private IDictionary<string, MeasurementCollection> m_dataSeries;

        /// <summary>
        /// Replaced on every Analyse call and built over the preprocessed test's data, so every
        /// mean and deviation below comes from the preprocessed values.
        /// </summary>
        private MathUtility m_mathUtil;

        private IStringService m_stringService;

        /// <summary>
        /// Test whose data is being analyse
        /// </summary>
        private AnalysisTestDocument m_test;

        /// <summary>
        /// Taken from the test passed to Analyse, not from the preprocessed m_test, and attached to
        /// every feature and series produced.
        /// </summary>
        private IUnit m_unit;

        private string m_name = "Meltazo Straightness Analysis";

        public StraightnessAnalysis(IStringService stringService)
        {
            m_stringService = stringService;
        }

        /// <summary>
        /// A new list is built on each read. The unidirectional path adds only OverallAccuracy,
        /// UnidirectionalRepeatability and StraightnessError to AnalysisResult, so consumers cannot
        /// expect every listed key to be present.
        /// </summary>
        public IList<string> AnalysisFeatureList
        {
            get
            {
                return new List<string>
                           {
                               StraightnessAnalysisFeatures.OverallAccuracy,
                               StraightnessAnalysisFeatures.UnidirectionalReapeatablity,
                               StraightnessAnalysisFeatures.BidirectionalRepeatability,
                               StraightnessAnalysisFeatures.MeanReversal,
                               StraightnessAnalysisFeatures.StraightnessError
                           };
            }
        }

        public AnalysisDocument AnalysisResult { get; set; }

        /// <summary>
        /// The getter always returns Guid.Empty and the setter discards its value.
        /// </summary>
        public Guid Id
        {
            get { return Guid.Empty; }
            set { }
        }

        public string Name
        {
            get { return m_name; }
            protected set { m_name = value; }
        }

        public string Number { get { return ""; } }

        public string Organization { get { return "Meltazo plc"; } }

        /// <summary>
        /// Raw data series to plot
        /// </summary>
        public IDictionary<string, MeasurementCollection> Series
        {
            // Null until Analyse has run. Each Analyse call replaces the dictionary rather than
            // clearing it.
            get { return m_dataSeries; }
        }

        public string ShortName { 
            // The text comes from the string service on every read, under the TripletPlotTitle
            // key.
            get { return m_stringService.GetString("TripletPlotTitle"); } 
        }

        /// <summary>
        /// Test whose data is being analysed
        /// </summary>
        public AnalysisTestDocument TestDocument
        {
            get { return m_test; }
            protected set { m_test = value; }
        }

        public string Version { get { return ""; } }

        public int Year { get { return 2012; } }

        /// <summary>
        /// Channel Id for which analysis is being performed
        /// </summary>
        protected string CharId
        {
            get { return m_charId; }
            set { m_charId = value; }
        }

        protected IDictionary<string, MeasurementCollection> DataSeries
        {
            get { return m_dataSeries; }
            set { m_dataSeries = value; }
        }

        protected MathUtility MathUtil
        {
            get { return m_mathUtil; }
            set { m_mathUtil = value; }
        }

        #region Members

        /// <summary>
        /// These per-target arrays are shared between AnalyseBidirStraightness, which allocates
        /// them and fills the means and standard deviations, and GetAnalysisResult, which reads
        /// those and fills the 3-sigma and accuracy arrays. The unidirectional path never touches
        /// them.
        /// </summary>
        private double[] meanDeviationsFw;

        private double[] stdDeviationsFw;

        /// <summary>
        /// Per target, the larger of forward mean plus 3 sigma and reverse mean plus 3 sigma.
        /// </summary>
        private double[] accuracyMaxSeries;

        private double[] accuracyMinSeries;

        private double[] meanDeviationsBw;

        private double[] stdDeviationsBw;

        /// <summary>
        /// Three times stdDeviationsBw, written by GetAnalysisResult and plotted as the reverse std
        /// series.
        /// </summary>
        private double[] stdDeviationsBw3;

        private double[] stdDeviationsFw3;

        #endregion

        #region IAnalysis Members

        /// <summary>
        /// Must run before Series, AnalysisResult or TestDocument are read. Preprocessing comes
        /// first so that MathUtility is built over the preprocessed document.
        /// </summary>
        public void Analyse(AnalysisTestDocument test, string charId)
        {
            // Remove poz / neg trends if required
            this.m_test = PreprocessData(test, charId);

            // The unit and the channel record below use the passed test, while the statistics use
            // the preprocessed m_test.
            m_unit = test.TestDoc.Channels[charId].Unit;
            this.m_charId = charId;

            List<ChannelRecord> channelList = new List<ChannelRecord>();

            // Create math util object
            m_mathUtil = new MathUtility(m_test.TestDoc, this.m_charId);

            // Add record of raw chan analysied
            channelList.Add(
                new ChannelRecord
                {
                    ChannelName = charId,
                    TestId = test.TestDoc.Id
                });

            // Create new document
            AnalysisResult = new AnalysisDocument(DateTime.Now, this, channelList);
            // A new dictionary per run, so each feature key can be added once with Add; a second
            // Add with the same key would throw.
            AnalysisResult.Results = new Dictionary<string, IAnalysisFeature>();

            // Create new series
            m_dataSeries = new Dictionary<string, MeasurementCollection>();

            // Call appropriate analysis
            if (test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                // The branch is chosen from the passed test's TargetInfo, whereas the target
                // counts and the inner direction check read the preprocessed m_test.
                AnalyseBidirStraightness();
            }
            else
            {
                AnalyseUnidirStraightness();
            }
        }

        public void ChangeAnalysisUnits(IUnit newUnit)
        {
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Example with two targets: means 1 and -2, standard deviations 0.5 and 1, give 3 sigma of
        /// 1.5 and 3. Overall accuracy is max(2.5, 1) - min(-0.5, -5) = 7.5. Repeatability is
        /// max(3, 6) = 6. Straightness error is 1 - (-2) = 3.
        /// </summary>
        protected void AnalyseUnidirStraightness()
        {
            // All arrays have one slot per target; with zero targets they are empty and both loops
            // are skipped.
            double[] meanDeviations = new double[m_test.TestDoc.Method.TargetInfo.NumberOfTargets];
            double[] stdDeviations = new double[m_test.TestDoc.Method.TargetInfo.NumberOfTargets];
            double[] stdDeviations3 = new double[m_test.TestDoc.Method.TargetInfo.NumberOfTargets];
            double[] maxAccuracySeries = new double[m_test.TestDoc.Method.TargetInfo.NumberOfTargets];
            double[] minAccuracySeries = new double[m_test.TestDoc.Method.TargetInfo.NumberOfTargets];

            // Start collecting mean and std
            int i = 0;

            // i advances in step with t, so slot i always belongs to target t. Here the direction
            // argument is null, whereas the bidirectional path passes 0 and 1.
            for (int t = 0; t < m_test.TestDoc.Method.TargetInfo.NumberOfTargets; t++)
            {
                meanDeviations[i] = m_mathUtil.GetMeanDeviation(t, null);
                stdDeviations[i] = m_mathUtil.GetStdDeviation(t, meanDeviations[i], null);
                i++;
            }

            // Now start collecting acuracy, max and min object
            double straightnessErrPos = double.MinValue, straightnessErrNeg = double.MaxValue;

            // Opposite-extreme starting values ensure the first target replaces them. With zero
            // targets they are never replaced and the features are computed from these sentinels.
            double accuracyPos = double.MinValue, accuracyNeg = double.MaxValue;

            double repeatabilityError = double.MinValue;

            for (int t = 0; t < m_test.TestDoc.Method.TargetInfo.NumberOfTargets; t++)
            {
                double sigma3 = 3 * stdDeviations[t];

                double mean = meanDeviations[t];

                stdDeviations3[t] = sigma3;

                double mean_add_sig3 = mean + sigma3;

                accuracyPos = Math.Max(accuracyPos, mean_add_sig3);

                maxAccuracySeries[t] = mean + sigma3;

                double mean_subtr_sig3 = mean - sigma3;

                accuracyNeg = Math.Min(accuracyNeg, mean_subtr_sig3);

                minAccuracySeries[t] = mean - sigma3;

                straightnessErrPos = Math.Max(mean, straightnessErrPos);

                straightnessErrNeg = Math.Min(mean, straightnessErrNeg);

                // Repeatability is the widest 6-sigma band (twice 3 sigma) found over all targets.
                repeatabilityError = Math.Max(2 * (sigma3), repeatabilityError);
            }

            // Create overall accuracy feature            
            var overallAccuacyFeature = new AnalysisFeature(StraightnessAnalysisFeatures.OverallAccuracy, m_unit, accuracyPos - accuracyNeg);
            // Overall accuracy is the spread between the highest upper bound and the lowest lower
            // bound over all targets.
            AnalysisResult.Results.Add(StraightnessAnalysisFeatures.OverallAccuracy, overallAccuacyFeature);

            // Create uni repeatability feature
            var meltazoUnidirRepeatability = new AnalysisFeature(StraightnessAnalysisFeatures.UnidirectionalReapeatablity, m_unit, repeatabilityError);
            AnalysisResult.Results.Add(StraightnessAnalysisFeatures.UnidirectionalReapeatablity, meltazoUnidirRepeatability);

            // create straightness error feature
            var meltazoStraightnessError = new AnalysisFeature(StraightnessAnalysisFeatures.StraightnessError, m_unit, straightnessErrPos - straightnessErrNeg);
            // Straightness error is the peak-to-valley spread of the mean deviations only,
            // ignoring sigma.
            AnalysisResult.Results.Add(StraightnessAnalysisFeatures.StraightnessError, meltazoStraightnessError);

            // Start adding series
            m_dataSeries.Add(StraightnessAnalysisSeries.MeanForwardSeries, new MeasurementCollection(meanDeviations, m_unit));
            // The Std Forward series holds the 3-sigma values, not the raw standard deviations.
            m_dataSeries.Add(StraightnessAnalysisSeries.StdForwardSeries, new MeasurementCollection(stdDeviations3, m_unit));
            m_dataSeries.Add(StraightnessAnalysisSeries.AccuracyMaxSeries, new MeasurementCollection(maxAccuracySeries, m_unit));
            m_dataSeries.Add(StraightnessAnalysisSeries.AccuracyMinSeries, new MeasurementCollection(minAccuracySeries, m_unit));
        }

        /// <summary>
        /// Subclasses override this hook; the base returns the same instance, so m_test is then the
        /// caller's object itself.
        /// </summary>
        protected virtual AnalysisTestDocument PreprocessData(AnalysisTestDocument test, string channel)
        {
            return test;
        }
        #endregion

        /// <summary>
        /// Method to start bidirectional straigtness calculation
        /// </summary>
        private void AnalyseBidirStraightness()
        {
            // The field arrays are reallocated on each bidirectional run, so results from a
            // previous run are not mixed in.
            this.meanDeviationsFw = new double[this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets];
            this.stdDeviationsFw = new double[this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets];
            this.accuracyMaxSeries = new double[this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets];
            this.accuracyMinSeries = new double[this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets];
            this.meanDeviationsBw = new double[this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets];
            this.stdDeviationsBw = new double[this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets];
            this.stdDeviationsBw3 = new double[this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets];
            this.stdDeviationsFw3 = new double[this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets];

            int i = 0;
            int j = 0;

            // Iterate for calculate mean deviations forward and bakcward run
            // The same for standard deviations
            for (int t = 0; t < this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets; t++)
            {
                // Direction argument 0 fills the forward arrays and 1 fills the reverse arrays.
                this.meanDeviationsFw[i] = this.m_mathUtil.GetMeanDeviation(t, 0);

                this.stdDeviationsFw[i] = this.m_mathUtil.GetStdDeviation(t, this.meanDeviationsFw[i], 0);

                i++;

                // This check reads the preprocessed m_test. If it were false, the reverse arrays
                // would stay all zeros, yet GetAnalysisResult would still read them as real
                // reverse data.
                if (this.m_test.TestDoc.Method.TargetInfo.IsBidirectional)
                {
                    this.meanDeviationsBw[j] = this.m_mathUtil.GetMeanDeviation(t, 1);
                    this.stdDeviationsBw[j] = this.m_mathUtil.GetStdDeviation(t, this.meanDeviationsBw[j], 1);
                    j++;
                }
            }

            // Now calculate maximum value, minimum value of straightness error and
            // Acuracy values, bidor err and max values of std for multiple targets
            double straightnessErrPos, straightnessErrNeg;

            // Must run after the loop above: it reads the mean and deviation arrays and fills the
            // 3-sigma and accuracy arrays that the series below plot.
            this.GetAnalysisResult(out straightnessErrPos, out straightnessErrNeg);

            // create straightness error feature
            var meltazoStraightnessError = new AnalysisFeature(StraightnessAnalysisFeatures.StraightnessError, m_unit, straightnessErrPos - straightnessErrNeg);
            // The peak and valley are taken over the means of both directions.
            AnalysisResult.Results.Add(StraightnessAnalysisFeatures.StraightnessError, meltazoStraightnessError);

            // Start adding series
            this.m_dataSeries.Add(
                StraightnessAnalysisSeries.MeanForwardSeries,
                new MeasurementCollection(this.meanDeviationsFw, this.m_unit));
            // The 3-sigma arrays only hold values after GetAnalysisResult, which is why the series
            // are added after that call.
            this.m_dataSeries.Add(
                StraightnessAnalysisSeries.StdForwardSeries,
                new MeasurementCollection(this.stdDeviationsFw3, this.m_unit));
            this.m_dataSeries.Add(
                StraightnessAnalysisSeries.MeanReverseSeries,
                new MeasurementCollection(this.meanDeviationsBw, this.m_unit));
            this.m_dataSeries.Add(
                StraightnessAnalysisSeries.StdReverseSeries,
                new MeasurementCollection(this.stdDeviationsBw3, this.m_unit));
            this.m_dataSeries.Add(
                StraightnessAnalysisSeries.AccuracyMaxSeries,
                new MeasurementCollection(this.accuracyMaxSeries, this.m_unit));
            this.m_dataSeries.Add(
                StraightnessAnalysisSeries.AccuracyMinSeries,
                new MeasurementCollection(this.accuracyMinSeries, this.m_unit));
        }

        /// <summary>
        /// Method to obtain straightness error max and min value
        /// </summary>
        /// <param name="maxErr"></param>
        /// <param name="minErr"></param>
        private void GetAnalysisResult(out double maxErr, out double minErr)
        {
            // Sum of the per-target forward-minus-reverse differences, averaged over targets at
            // the end.
            double meanRev = 0;

            maxErr = double.MinValue;

            minErr = double.MaxValue;

            double accuracyMax = double.MinValue, accuracyMin = double.MaxValue;

            double unidirRep = double.MinValue, bidirRep = double.MinValue;

            for (int t = 0; t < this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets; t++)
            {
                // Example target: forward mean 2 with sigma 0.5, reverse mean 1 with sigma 1,
                // gives 3 sigma of 1.5 and 3. The upper envelope is max(3.5, 4) = 4 and the lower
                // is min(0.5, -2) = -2. The reversal is 1, unidirRep becomes max(3, 6) = 6, and
                // bidirRep becomes max(1.5 + 3 + 1, 6) = 6.
                double sg_fw = 3 * this.stdDeviationsFw[t];
                double sg_bw = 3 * this.stdDeviationsBw[t];

                this.stdDeviationsFw3[t] = sg_fw;

                this.stdDeviationsBw3[t] = sg_bw;

                double mean_fw = this.meanDeviationsFw[t];

                double mean_bw = this.meanDeviationsBw[t];

                // The envelope per target takes whichever direction reaches further, upward here
                // and downward below.
                double mean_fw_pos_bw_pos = Math.Max(mean_fw + sg_fw, mean_bw + sg_bw);

                accuracyMax = Math.Max(accuracyMax, mean_fw_pos_bw_pos);

                this.accuracyMaxSeries[t] = mean_fw_pos_bw_pos;

                double mean_fw_neg_bw_neg = Math.Min(mean_fw - sg_fw, mean_bw - sg_bw);

                accuracyMin = Math.Min(accuracyMin, mean_fw_neg_bw_neg);

                this.accuracyMinSeries[t] = mean_fw_neg_bw_neg;

                maxErr = Math.Max(mean_fw, maxErr);
                maxErr = Math.Max(mean_bw, maxErr);
                minErr = Math.Min(mean_fw, minErr);
                minErr = Math.Min(mean_bw, minErr);

                // The signed reversal is kept for the average, and its absolute value is used for
                // bidirectional repeatability.
                double mean_rev_err = mean_fw - mean_bw;

                double repetability_err_PLUS_MINUS = 2 * sg_fw;

                double repetability_err_MINUS_PLUS = 2 * sg_bw;

                unidirRep = Math.Max(Math.Max(repetability_err_PLUS_MINUS, repetability_err_MINUS_PLUS), unidirRep);

                // Bidirectional repeatability is the forward and reverse 3-sigma bands plus the
                // gap between the two means.
                bidirRep = Math.Max(sg_fw + sg_bw + Math.Abs(mean_rev_err), bidirRep);

                // unidirRep already includes this target, so bidirRep never falls below the
                // largest unidirectional repeatability.
                bidirRep = Math.Max(unidirRep, bidirRep);

                meanRev += mean_rev_err;
            }

            // Create overall accuracy feature            
            var overallAccuacyFeature = new AnalysisFeature(StraightnessAnalysisFeatures.OverallAccuracy, m_unit, accuracyMax - accuracyMin);
            AnalysisResult.Results.Add(StraightnessAnalysisFeatures.OverallAccuracy, overallAccuacyFeature);

            // create unidirectional repeatability
            var unidirRepFeature = new AnalysisFeature(StraightnessAnalysisFeatures.UnidirectionalReapeatablity, m_unit, unidirRep);
            AnalysisResult.Results.Add(StraightnessAnalysisFeatures.UnidirectionalReapeatablity, unidirRepFeature);

            // create bidirectional repeatability
            var bidirRepFeature = new AnalysisFeature(StraightnessAnalysisFeatures.BidirectionalRepeatability, m_unit, bidirRep);
            AnalysisResult.Results.Add(StraightnessAnalysisFeatures.BidirectionalRepeatability, bidirRepFeature);

            // Create mean reversl feature
            var meanRevFeature = new AnalysisFeature(StraightnessAnalysisFeatures.MeanReversal, m_unit, meanRev / m_test.TestDoc.Method.TargetInfo.NumberOfTargets);
            // The mean reversal is the average signed forward-minus-reverse difference. With zero
            // targets this is 0.0 / 0, which gives NaN.
            AnalysisResult.Results.Add(StraightnessAnalysisFeatures.MeanReversal, meanRevFeature);
        }
    }
}
