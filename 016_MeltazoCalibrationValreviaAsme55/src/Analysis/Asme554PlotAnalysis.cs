namespace Meltazo.Calibration.Valrevia.Asme554.Analysis
{
    using System;
    using System.Collections.Generic;
    using Meltazo.Calibration.Valrevia.Infrastructure.Maths;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using Meltazo.Calibration.Valrevia.Model.Analysis;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Test;
    using Meltazo.Calibration.UnitService.Interface;
	
    /// <summary>
    /// Implements the ASME 5.54 style plot analysis.
    /// </summary>
    public class Asme554PlotAnalysis : IAnalysisService
    {
        #region Fields

        /// <summary>
        /// Fixed identifier for this analysis type; it is returned through Id unless a caller
        /// overwrites it.
        /// </summary>
        private Guid m_id = new Guid("8A7A47B7-4668-4F7E-B006-3FC1B9651E3E");

        private double[] m_bidirRepeatability;

        private double m_linearDispAcc;

        private int m_maxLdaSeries;

        private double[] m_maxReversal;

        private double m_maxReversalError;

        private int m_maxRevTargetNo;

        /// <summary>
        /// Target and series indices start at -1, meaning none found yet, and are set during
        /// feature computation.
        /// </summary>
        private int m_maxTarget;

        // backward/descending
        private double[] m_meanDeviationsBw;

        // forward/ascending
        private double[] m_meanDeviationsFw;

        private IUnit m_measuredUnit;

        private int m_minLdaSeries;

        private int m_minTarget;

        // Total targets per Run
        private int m_numTargs;

        private double[] m_repeatabilityBw;

        private double[] m_repeatabilityFw;

        /// <summary>
        /// Plot series, keyed "FwMean" and, for two-direction tests, "BwMean".
        /// </summary>
        private Dictionary<string, MeasurementCollection> m_series;

        /// <summary>
        /// Statistics series keyed by the names listed in AsmeFeatureNames.
        /// </summary>
        private Dictionary<string, MeasurementCollection> m_statsSeries;

        private double[] m_stdDeviationsAdd3Bw;

        private double[] m_stdDeviationsAdd3Fw;

        private double[] m_stdDeviationsBw;

        private double[] m_stdDeviationsFw;

        private double[] m_stdDeviationsSub3Bw;

        private double[] m_stdDeviationsSub3Fw;

        private List<double> m_targets;

        private IUnit m_targetUnit;

        private AnalysisTestDocument m_test;

        private MathUtility m_util;
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the analysis result data
        /// </summary>
        public AnalysisDocument AnalysisResult { get; set; }

        /// <summary>
        /// Gets or sets the unique identifier.
        /// </summary>
        public Guid Id
        {
            get
            {
                return this.m_id;
            }

            set
            {
                this.m_id = value;
            }
        }

        /// <summary>
        /// Gets the name of the analysis.
        /// </summary>
        public string Name
        {
            get
            {
                return "ASME B5.54";
            }
        }

        /// <summary>
        /// Gets the analysis number.
        /// </summary>
        public string Number
        {
            get
            {
                return "5.54";
            }
        }

        /// <summary>
        /// Gets the analysis organization name.
        /// </summary>
        public string Organization
        {
            get
            {
                return "ASME";
            }
        }

        /// <summary>
        /// Gets the analysis result data
        /// </summary>
        public IDictionary<string, MeasurementCollection> Series
        {
            get
            {
                return this.m_series;
            }
        }

        /// <summary>
        /// Gets the short name.
        /// </summary>
        public string ShortName
        {
            get
            {
                return "Graph Plot";
            }
        }

        /// <summary>
        /// Gets the analysis result data
        /// </summary>
        public Dictionary<string, MeasurementCollection> StatsSeries
        {
            get
            {
                return this.m_statsSeries;
            }
        }

        /// <summary>
        /// Gets or sets the target unit to use in the graph and when generating reports.
        /// </summary>
        public IUnit TargetUnit
        {
            get
            {
                return this.m_targetUnit;
            }

            set
            {
                this.m_targetUnit = value;
            }
        }

        /// <summary>
        /// Gets the version number.
        /// </summary>
        public string Version
        {
            get
            {
                return "1992";
            }
        }

        /// <summary>
        /// Gets the year.
        /// </summary>
        public int Year
        {
            get
            {
                return 1992;
            }
        }
        #endregion

        #region Public Methods and Operators

        /// <summary>
        /// Perform analysis according to ASME b5.54
        /// </summary>
        /// <param name="test">the test used for the analysis</param>
        /// <param name="characteristic">Name of the channel to analyse</param>
        /// <exception cref="ArgumentNullException">if the test is null</exception>
        public void Analyse(AnalysisTestDocument test, string characteristic)
        {
            // The unit used for targets comes from TargetUnit, which must be set before calling
            // this, because the target conversion uses it.
            if (test == null)
            {
                throw new ArgumentNullException("test");
            }

            this.m_test = test;

            // get total sets/targets per test
            this.m_numTargs = this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets;
            this.m_util = new MathUtility(test.TestDoc, characteristic);

            var channels = new List<ChannelRecord> { new ChannelRecord { ChannelName = characteristic, TestId = test.TestDoc.Id } };

            this.AnalysisResult = new AnalysisDocument(DateTime.Now, this, channels);

            // Deviations are reported in the channel's own unit, while targets use TargetUnit.
            this.m_measuredUnit = test.TestDoc.Channels[characteristic].Unit;

            var isBidirectional = this.m_test.TestDoc.Method.TargetInfo.IsBidirectional;

            // Both dictionaries are recreated on each call, so repeating Analyse does not hit
            // duplicate keys.
            this.m_statsSeries = new Dictionary<string, MeasurementCollection>();
            this.m_series = new Dictionary<string, MeasurementCollection>();

            // Two-direction tests give linear displacement accuracy and reversal; one-direction
            // tests give only periodic error.
            if (isBidirectional)
            {
                this.PerformLdaAnalysis();
            }
            else
            {
                this.PerformPeriodicAnalysis();
            }
        }

        /// <summary>
        /// Changes the analysis measured units.
        /// </summary>
        /// <param name="newUnit">The new unit.</param>
        public void ChangeAnalysisUnits(IUnit newUnit)
        {
            
        }

        /// <summary>
        /// Performs the ASME LDA analysis
        /// </summary>
        public void PerformLdaAnalysis()
        {
            // All results are reset before computing, because the loops only overwrite values they
            // find.
            this.m_maxLdaSeries = -1;
            this.m_minLdaSeries = -1;
            this.m_maxTarget = -1;
            this.m_minTarget = -1;
            this.m_meanDeviationsFw = new double[this.m_numTargs];
            this.m_meanDeviationsBw = new double[this.m_numTargs];
            this.m_stdDeviationsFw = new double[this.m_numTargs];
            this.m_stdDeviationsBw = new double[this.m_numTargs];
            this.m_maxReversal = new double[this.m_numTargs];
            this.m_repeatabilityFw = new double[this.m_numTargs];
            this.m_repeatabilityBw = new double[this.m_numTargs];
            this.m_bidirRepeatability = new double[this.m_numTargs];
            this.m_stdDeviationsAdd3Fw = new double[this.m_numTargs];
            this.m_stdDeviationsAdd3Bw = new double[this.m_numTargs];
            this.m_stdDeviationsSub3Fw = new double[this.m_numTargs];
            this.m_stdDeviationsSub3Bw = new double[this.m_numTargs];
            // Starts at MinValue, so with zero targets the reported accuracy stays at MinValue
            // instead of zero.
            this.m_linearDispAcc = double.MinValue;

            // Compute features for LDA
            this.ComputeLdaFeatures();

            // Add to statistics series
            this.LoadStatsSeriesForLdaAnalysis();
            
            // Add mean deviations series
            var meanDev = new MeasurementCollection(this.m_meanDeviationsFw, this.m_measuredUnit);
            // The plot series reuse the same arrays as the statistics series, so later edits to
            // the arrays show in both.
            this.m_series.Add("FwMean", meanDev);

            meanDev = new MeasurementCollection(this.m_meanDeviationsBw, this.m_measuredUnit);
            this.m_series.Add("BwMean", meanDev);

            this.LoadAnalysisResultForLdaAnalysis();
        }

        /// <summary>
        /// Performs the ASME Periodic analysis
        /// </summary>
        public void PerformPeriodicAnalysis()
        {
            // Only forward arrays are allocated here; backward arrays from an earlier
            // two-direction run are neither used nor cleared.
            this.m_maxTarget = -1;
            this.m_minTarget = -1;
            this.m_meanDeviationsFw = new double[this.m_numTargs];
            this.m_stdDeviationsFw = new double[this.m_numTargs];
            this.m_repeatabilityFw = new double[this.m_numTargs];
            this.m_stdDeviationsAdd3Fw = new double[this.m_numTargs];
            this.m_stdDeviationsSub3Fw = new double[this.m_numTargs];

            // Compute features for PeriodicAnalysis
            this.ComputePeriodicFeatures();

            // Add to statistics series
            this.LoadStatsSeriesForPeriodicAnalysis();
            
            // Clear Series from Base to avoid duplicate keys if periodic analysis is performed after an LDA analysis
            this.m_series = new Dictionary<string, MeasurementCollection>();

            // Add to series for Plot drawing 
            var  meanDev = new MeasurementCollection(this.m_meanDeviationsFw, this.m_measuredUnit);
            // The periodic result reuses m_linearDispAcc, which here is the spread of the forward
            // means only.
            this.m_series.Add("FwMean", meanDev);

            // Set analysis result for Periodic
            this.LoadAnalysisResultForPeriodicAnalysis();
        }

        #endregion

        #region Methods

        /// <summary>
        /// Calculates the repeatability for the specified forward target.
        /// </summary>
        /// <param name="target">The forward target to calculate repeatability for.</param>
        private void CalculateBidirectionalRepeatability(int target)
        {
            // The last argument picks the direction: 0 is forward and 1 is backward.
            double minfwdev = 0, maxfwdev = 0;
            this.m_util.GetMinMaxDeviations(target, ref minfwdev, ref maxfwdev, 0);
            double minbwdev = 0, maxbwdev = 0;
            this.m_util.GetMinMaxDeviations(target, ref minbwdev, ref maxbwdev, 1);
            this.m_repeatabilityFw[target] = maxfwdev - minfwdev;
            this.m_repeatabilityBw[target] = maxbwdev - minbwdev;

            // Repeatability is the overall spread of measurements over all available channels
            this.m_bidirRepeatability[target] = Math.Max(maxfwdev, maxbwdev) - Math.Min(minfwdev, minbwdev);
        }

        /// <summary>
        /// Computes the LDA features.
        /// </summary>
        private void ComputeLdaFeatures()
        {
            this.m_targets = new List<double>();

            var method = this.m_test.TestDoc.Method;

            // The running extremes start at the opposite limits, so the first target always sets
            // both the maximum and the minimum.
            double maxFwMean = double.MinValue;
            double minFwMean = double.MaxValue;
            double maxBwMean = double.MinValue;
            double minBwMean = double.MaxValue;
            double maxReversalErr = double.MinValue;

            // used temporarily to determine the LDA min/max series
            int max_fw_target = -1, min_fw_target = -1;
            int max_bw_target = -1, min_bw_target = -1;

            // loop through all targets
            for (var i = 0; i < this.m_numTargs; i++)
            {
                double fwdev, bwdev;

                // record the targets
                this.m_targets.Add(method.TargetInfo.Targets[i].ToUnit(this.TargetUnit).Quantity);

                // calculate bidirectional repeatability
                this.CalculateBidirectionalRepeatability(i);

                // calculate the forward mean deviation
                fwdev = this.m_util.GetMeanDeviation(i, 0);
                this.m_meanDeviationsFw[i] = fwdev;

                // determine the forward max and min target
                if (maxFwMean < fwdev)
                {
                    max_fw_target = i;
                    maxFwMean = fwdev;
                }

                if (minFwMean > fwdev)
                {
                    min_fw_target = i;
                    minFwMean = fwdev;
                }

                // calculate the reverse mean deviation
                bwdev = this.m_util.GetMeanDeviation(i, 1);
                this.m_meanDeviationsBw[i] = bwdev;

                // determine the reverse max and min target
                if (maxBwMean < bwdev)
                {
                    max_bw_target = i;
                    maxBwMean = bwdev;
                }

                if (minBwMean > bwdev)
                {
                    minBwMean = bwdev;
                    min_bw_target = i;
                }
                                
                // record the reversal values
                this.m_maxReversal[i] = Math.Abs(fwdev - bwdev);

                // determine the max reversal error
                if (maxReversalErr < Math.Abs(fwdev - bwdev))
                {
                    this.m_maxReversalError = maxReversalErr = Math.Abs(fwdev - bwdev);
                    this.m_maxRevTargetNo = i;
                }

                // calculate the standard deviation
                this.CalculateBidirectionalStdDeviation(i);

                // find the max LDA target and series
                this.SetMaxTargetAndLdaSeries(max_fw_target, max_bw_target, maxFwMean, maxBwMean);

                // find the min LDA target and series
                this.SetMinTargetAndLdaSeries(min_fw_target, min_bw_target, minFwMean, minBwMean);

                // calculate LDA through the spread of the mean deviations
                this.m_linearDispAcc = Math.Max(maxFwMean, maxBwMean) - Math.Min(minFwMean, minBwMean);

            }
        }

        /// <summary>
        /// Sets the minimum target and the corresponding bidirectional series number.
        /// </summary>
        /// <param name="min_fw_target">The min_fw_target.</param>
        /// <param name="min_bw_target">The min_bw_target.</param>
        /// <param name="min_Fw_mean">The min_Fw_mean.</param>
        /// <param name="min_Bw_mean">The min_Bw_mean.</param>
        private void SetMinTargetAndLdaSeries(
            int min_fw_target, int min_bw_target, double min_Fw_mean, double min_Bw_mean)
        {
            // On equal minima the backward series wins, because the test is strict.
            if (min_Fw_mean < min_Bw_mean)
            {
                this.m_minTarget = min_fw_target;
                this.m_minLdaSeries = 0;
            }
            else
            {
                this.m_minTarget = min_bw_target;
                this.m_minLdaSeries = 1;
            }
        }

        /// <summary>
        /// Sets the maximum target and the corresponding bidirectional series number.
        /// </summary>
        /// <param name="max_fw_target">The maximum Fw target.</param>
        /// <param name="max_bw_target">The maximum Bw target.</param>
        /// <param name="max_Fw_mean">The maximum Fw mean.</param>
        /// <param name="max_Bw_mean">The maximum Bw mean.</param>
        private void SetMaxTargetAndLdaSeries(
            int max_fw_target, int max_bw_target, double max_Fw_mean, double max_Bw_mean)
        {
            // On equal maxima the backward series wins, because the test is strict.
            if (max_Fw_mean > max_Bw_mean)
            {
                this.m_maxTarget = max_fw_target;
                this.m_maxLdaSeries = 0;
            }
            else
            {
                this.m_maxTarget = max_bw_target;
                this.m_maxLdaSeries = 1;
            }
        }

        /// <summary>
        /// Calculates the bidirectional standard deviation, +/- 3 sigma's.
        /// </summary>
        /// <param name="target">The target.</param>
        private void CalculateBidirectionalStdDeviation(int target)
        {
            this.m_stdDeviationsFw[target] = this.m_util.GetStdDeviation(
                target, this.m_meanDeviationsFw[target], 0);

            this.m_stdDeviationsBw[target] = this.m_util.GetStdDeviation(
                target, this.m_meanDeviationsBw[target], 1);

            // Worked example: a mean of 1.0 with a sigma of 0.2 gives a band from 0.4 to 1.6.
            var stdthreetimesfw = 3 * this.m_stdDeviationsFw[target];
            var stdthreetimesbw = 3 * this.m_stdDeviationsBw[target];

            this.m_stdDeviationsAdd3Fw[target] = this.m_meanDeviationsFw[target] + stdthreetimesfw;
            this.m_stdDeviationsSub3Fw[target] = this.m_meanDeviationsFw[target] - stdthreetimesfw;
            this.m_stdDeviationsAdd3Bw[target] = this.m_meanDeviationsBw[target] + stdthreetimesbw;
            this.m_stdDeviationsSub3Bw[target] = this.m_meanDeviationsBw[target] - stdthreetimesbw;
        }

        /// <summary>
        /// Loads the LDA analysis result.
        /// </summary>
        private void LoadAnalysisResultForLdaAnalysis()
        {
            // LDA analysis output
            var ldaMeasurement = new Measurement(this.m_linearDispAcc, this.m_measuredUnit);
            
            // Converting to the same unit it was created in leaves the value unchanged; the run
            // numbers 0 and 1 mean forward and backward.
            var lda = new AnalysisFeature(
                "LinearDisplacementAccuracy", 
                this.m_measuredUnit, 
                ldaMeasurement.ToUnit(this.m_measuredUnit).Quantity)
                      {
                          MaxTargetNumber = this.m_maxTarget, 
                          MinTargetNumber = this.m_minTarget, 
                          MaxRunNumber = this.m_maxLdaSeries, 
                          MinRunNumber =  this.m_minLdaSeries
                      };

            var reverslMeasurement = new Measurement(this.m_maxReversalError, this.m_measuredUnit);

            var reversal = new AnalysisFeature(
                "MaxReversalError", 
                this.m_measuredUnit, 
                reverslMeasurement.ToUnit(this.m_measuredUnit).Quantity)
                           {
                               MaxTargetNumber = this.m_maxRevTargetNo
                           };

            // Results.Add throws if the key already exists, so this runs only once for each
            // AnalysisResult, which Analyse recreates.
            this.AnalysisResult.Results.Add("LinearDisplacementAccuracy", lda);
            this.AnalysisResult.Results.Add("MaxReversalError", reversal);
            
        }

        /// <summary>
        /// Loads the Periodic analysis result.
        /// </summary>
        private void LoadAnalysisResultForPeriodicAnalysis()
        {
            // Periodic analysis output
            var periodicMeasurement = new Measurement(this.m_linearDispAcc, this.m_measuredUnit);

            // Run numbers are always 0, because a periodic test has only the forward series.
            var periodic = new AnalysisFeature(
                "PeriodicError",
                this.m_measuredUnit,
                periodicMeasurement.ToUnit(this.m_measuredUnit).Quantity)
                                {
                                    MaxTargetNumber = this.m_maxTarget,
                                    MinTargetNumber = this.m_minTarget,
                                    MaxRunNumber = 0,
                                    MinRunNumber = 0
                                };

            this.AnalysisResult.Results.Add("PeriodicError", periodic);
        }

        /// <summary>
        /// Loads the LDA analysis statistics series.
        /// </summary>
        private void LoadStatsSeriesForLdaAnalysis()
        {
            // Load only asme required stats statistics series
            this.m_statsSeries.Add("LblTargets", new MeasurementCollection(this.m_targets, this.TargetUnit));

            // Forward and reverse runs
            for (var run = 0; run < this.m_test.TestDoc.Method.TargetInfo.NumberOfRuns; run++)
            {
                // Run names are numbered from 1, for example ForwardRun1, and one name is added
                // for each run in the method.
                this.m_statsSeries.Add(
                    "ForwardRun" + (run + 1).ToString(), new MeasurementCollection(this.m_util.GetMeasurements(run, 0)));
                this.m_statsSeries.Add(
                    "ReverseRun" + (run + 1).ToString(), new MeasurementCollection(this.m_util.GetMeasurements(run, 1)));
            }

            // Forward and reverse
            this.m_statsSeries.Add(
                "ForwardMeanDeviations", new MeasurementCollection(this.m_meanDeviationsFw, this.m_measuredUnit));
            this.m_statsSeries.Add(
                "ForwardStandardDeviations", new MeasurementCollection(this.m_stdDeviationsFw, this.m_measuredUnit));
            this.m_statsSeries.Add(
                "ForwardMeanAdd3s", new MeasurementCollection(this.m_stdDeviationsAdd3Fw, this.m_measuredUnit));
            this.m_statsSeries.Add(
                "ForwardMeanSub3s", new MeasurementCollection(this.m_stdDeviationsSub3Fw, this.m_measuredUnit));
            this.m_statsSeries.Add(
                "ReverseMeanDeviations", new MeasurementCollection(this.m_meanDeviationsBw, this.m_measuredUnit));
            this.m_statsSeries.Add(
                "ReverseStandardDeviations", new MeasurementCollection(this.m_stdDeviationsBw, this.m_measuredUnit));
            this.m_statsSeries.Add(
                "ReverseMeanAdd3s", new MeasurementCollection(this.m_stdDeviationsAdd3Bw, this.m_measuredUnit));
            this.m_statsSeries.Add(
                "ReverseMeanSub3s", new MeasurementCollection(this.m_stdDeviationsSub3Bw, this.m_measuredUnit));

            // Repeatabilities and reversal
            this.m_statsSeries.Add("FwRep", new MeasurementCollection(this.m_repeatabilityFw, this.m_measuredUnit));
            this.m_statsSeries.Add("BwRep", new MeasurementCollection(this.m_repeatabilityBw, this.m_measuredUnit));
            this.m_statsSeries.Add("BidiRep", new MeasurementCollection(this.m_bidirRepeatability, this.m_measuredUnit));
            this.m_statsSeries.Add("Reversal", new MeasurementCollection(this.m_maxReversal, this.m_measuredUnit));
        }

        /// <summary>
        /// Loads the Periodic analysis statistics series.
        /// </summary>
        private void LoadStatsSeriesForPeriodicAnalysis()
        {
            // Load only asme required stats statistics series
            this.m_statsSeries.Add("LblTargets", new MeasurementCollection(this.m_targets, this.m_targetUnit));

            for (var run = 0; run < this.m_test.TestDoc.Method.TargetInfo.NumberOfRuns; run++)
            {
                // No direction is given here (all runs), because a one-direction test has no
                // backward series to select.
                this.m_statsSeries.Add(
                    "ForwardRun" + (run + 1).ToString(), new MeasurementCollection(this.m_util.GetMeasurements(run, null)));
            }
            // Forward run
            this.m_statsSeries.Add(
                "ForwardMeanDeviations", new MeasurementCollection(this.m_meanDeviationsFw, this.m_measuredUnit));
            this.m_statsSeries.Add(
                "ForwardStandardDeviations", new MeasurementCollection(this.m_stdDeviationsFw, this.m_measuredUnit));
            this.m_statsSeries.Add(
                "ForwardMeanAdd3s", new MeasurementCollection(this.m_stdDeviationsAdd3Fw, this.m_measuredUnit));
            this.m_statsSeries.Add(
                "ForwardMeanSub3s", new MeasurementCollection(this.m_stdDeviationsSub3Fw, this.m_measuredUnit));

            // Repeatability
            this.m_statsSeries.Add("FwRep", new MeasurementCollection(this.m_repeatabilityFw, this.m_measuredUnit));
        }
               
        /// <summary>
        /// Computes the Periodic features.
        /// </summary>
        private void ComputePeriodicFeatures()
        {            
            // The initial fwdev value is always overwritten before it is read in the loop.
            double fwdev = double.MinValue, max_fw_mean = double.MinValue, min_fw_mean = double.MaxValue;
            
            this.m_linearDispAcc = double.MinValue;

            this.m_targets = new List<double>();

            var method = this.m_test.TestDoc.Method;

            for (var i = 0; i < this.m_numTargs; i++)
            {
                this.m_targets.Add(method.TargetInfo.Targets[i].ToUnit(this.TargetUnit).Quantity);

                double minFwDev = 0, maxFwDev = 0;
                // In a periodic test the repeatability is just the forward spread at each target.
                this.m_util.GetMinMaxDeviations(i, ref minFwDev, ref maxFwDev, null);
                this.m_repeatabilityFw[i] = maxFwDev - minFwDev;

                // Determine max and min target
                fwdev = this.m_util.GetMeanDeviation(i, null);
                // Ties keep the first target, because the tests are strict.
                if (fwdev > max_fw_mean)
                {
                    this.m_maxTarget = i;
                    max_fw_mean = fwdev;
                }

                if (fwdev < min_fw_mean)
                {
                    this.m_minTarget = i;
                    min_fw_mean = fwdev;
                }

                // Compute mean deviations
                this.m_meanDeviationsFw[i] = fwdev;

                // Compute deviation
                this.m_stdDeviationsFw[i] =
                    this.m_util.GetStdDeviation(i, this.m_meanDeviationsFw[i], null);

                // Compute LDA (part of the compute stats requirement)
                this.m_linearDispAcc = max_fw_mean - min_fw_mean;

                // Calculate +/- 3 sigma's. 
                var stdthreetimesfw = 3 * this.m_stdDeviationsFw[i];
                this.m_stdDeviationsAdd3Fw[i] = this.m_meanDeviationsFw[i] + stdthreetimesfw;
                this.m_stdDeviationsSub3Fw[i] = this.m_meanDeviationsFw[i] - stdthreetimesfw;
            }
        }

        #endregion
    }
}
