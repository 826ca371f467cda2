using System;
using System.ComponentModel;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Maths;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Test
{
    /// <summary>
    /// Calibration test document for keeping all data relevant to tests
    /// Added to support aXLe.
    /// </summary>
    public class AnalysisTestDocument : ITest, INotifyPropertyChanged, ICloneable
    {
        #region Fields
        // private members for private properties
        private IUnit m_defaultSlopeUnit;
        private Guid m_id;

        // Events
        // event for property changed
        public event PropertyChangedEventHandler PropertyChanged = delegate 
        {
        };
        #endregion

        #region Constructor

        /// <summary>
        /// IMPORTANT - do not use this default constructor - it is for serialization purposes only.
        /// Initializes a new instance of the AnalysisTestDocument class.
        /// </summary>
        public AnalysisTestDocument()
        {
            // The constructor leaves Id as Guid.Empty; only the document's Id is set by the other
            // constructor, so the two can differ.
            this.TestDoc = new CalibrationTestDocument();

            // No parameter flags
            this.TestDoc.Method = new TestMethod();
        }

        /// <summary>
        /// Initializes a new instance of the AnalysisTestDocument class.
        /// </summary>
        public AnalysisTestDocument(Guid id, string name)
        {
            this.TestDoc = new CalibrationTestDocument();
            this.TestDoc.Id = id;
            this.TestDoc.Name = name;

            // No parameter flags
            this.TestDoc.Method = new TestMethod();
        }
        #endregion

        #region Properties
        /// <summary>
        /// Gets or sets unique Id.
        /// </summary>
        public Guid Id
        {
            // This Id is separate from TestDoc.Id and is not kept in step with it.
            get
            {
                return m_id;
            }

            set
            {
                m_id = value;
            }
        }

        /// <summary>
        /// Gets or sets the CalibrationTest Document
        /// </summary>
        public CalibrationTestDocument TestDoc { get; set; }

        #endregion

        #region Methods

        /// <summary>
        /// Calculates the trend for a specified channel without actually detrending it.
        /// </summary>
        /// <param name="channelKey">key of the channel whose runs should be detrended</param>
        /// <param name="method">method to use for calculating the trend</param>
        /// <param name="defaultSlopeUnit">The default slope unit</param>
        /// <returns>slope of the detrended data.</returns>
        public Measurement CalculateTrend(string channelKey, DetrendMethod method, IUnit defaultSlopeUnit)
        {
            // Every run must hold at least this many nominal targets and readings on the channel,
            // or the indexing below throws.
            int targetCount = this.TestDoc.Method.TargetInfo.NumberOfTargets;
            IUnit slopeOutputUnits = defaultSlopeUnit;       
            
            // Average the runs
            var targets = new double[targetCount]; // in target units
            var readings = new double[targetCount]; // in channel units

            // HACK !!! overwrites readings and targets with the average in the correct 
            // order beginning with the zeroth target

            foreach (var run in this.TestDoc.Result.Runs)
            {
                for (int i = 0; i < targetCount; i++)
                {
                    // Sums per target across runs; with zero runs the divisions below give NaN.
                    targets[i] += run.NominalTargets[i].Quantity;
                    readings[i] += run.ChannelMeasurements[channelKey][i].Value.ValueOf.Quantity;
                }
            }

            for (int i = 0; i < targetCount; i++)
            {
                // Per-target mean; for example readings 1.0 and 3.0 from two runs average to 2.0
                // at that target.
                readings[i] = readings[i] / this.TestDoc.Result.Runs.Count;
                targets[i] = targets[i] / this.TestDoc.Result.Runs.Count;
            }

            // Detrend
            LinearTrend trend = null;
            // Any method other than the two handled leaves trend null, and reading Slope then
            // throws.
            switch (method)
            {
                case DetrendMethod.EndPointFit:
                    trend = DataDetrender.EndpointFit(targets, readings);
                    break;
                case DetrendMethod.LeastSquaresFit:
                    trend = DataDetrender.LeastSquares(targets, readings);
                    break;
            }

            // return slope
            return this.SlopeIn(channelKey, trend.Slope, slopeOutputUnits);
        }

        /// <summary>
        /// Return a clone of the test document.
        /// </summary>
        /// <returns>a clone of the calibration test document we have.</returns>
        public object Clone()
        {
            // MemberwiseClone copies m_id, m_defaultSlopeUnit and the PropertyChanged delegate, so
            // subscribers of the original also receive events raised by the clone.
            var clone_analysisDoc = this.MemberwiseClone() as AnalysisTestDocument;
            
            // A null TestDoc becomes a new empty document in the clone rather than staying null.
            var clone_testDoc = new CalibrationTestDocument();
            if (this.TestDoc != null)
            {
                clone_testDoc = this.TestDoc.Clone() as CalibrationTestDocument;
            }

            clone_analysisDoc.TestDoc = clone_testDoc;
            return clone_analysisDoc;
        }

        /// <summary>
        /// Detrends the runs for a specified channel.
        /// </summary>
        /// <param name="channelKey">key of the channel whose runs should be detrended</param>
        /// <param name="method">method to use for the detrending</param>
        /// <param name="trendCalcType">How to calculate the detrend Trend value (individually or average all).</param>
        /// <param name="defaultSlopeUnit">The default slope unit</param>
        public void Detrend(string channelKey, DetrendMethod method, TrendAvgCalcType trendCalcType, IUnit defaultSlopeUnit)
        {
            double trendSlope = 0.0;
            int numberOfRuns = 0;

            // A null unit keeps the one from an earlier call, so the stored Trend may carry the
            // previous call's slope unit, or null on first use.
            if (defaultSlopeUnit != null)
            {
                m_defaultSlopeUnit = defaultSlopeUnit;
            }

            if (trendCalcType == TrendAvgCalcType.AveragingAll)
            {
                trendSlope = this.DetrendByAveragingAll(channelKey, method);
            }
            else
            {
                // Each run is fitted and detrended on its own; the stored trend is the mean of the
                // per-run slopes.
                foreach (var run in this.TestDoc.Result.Runs)
                {
                    int targetCount = this.TestDoc.Method.TargetInfo.NumberOfTargets;
                    var targets = new double[targetCount]; // in target units
                    var readings = new double[targetCount]; // in channel units
                    int i = 0;
                    int targIndex = 0;

                    while (i < targetCount)
                    {
                        targets[targIndex] = run.NominalTargets[i].Quantity;
                        readings[targIndex] = run.ChannelMeasurements[channelKey][i].Value.ValueOf.Quantity;
                        i++;
                        targIndex++;
                    }

                    // Detrend
                    LinearTrend trend = null;
                    switch (method)
                    {
                        case DetrendMethod.EndPointFit:
                            // The DetrendBy methods are expected to rewrite the readings array in
                            // place, as it is written back below without further change.
                            trend = DataDetrender.DetrendByEndpoints(targets, readings);
                            break;
                        case DetrendMethod.LeastSquaresFit:
                            trend = DataDetrender.DetrendByLeastSquares(targets, readings);
                            break;
                    }

                    // HACK!!! use the already existing arrays
                    for (int targIndex1 = 0, i1 = 0; targIndex1 < targetCount; targIndex1++, i1++)
                    {
                        // Written-back readings take the channel's unit, not the unit of the
                        // original reading.
                        var readingMeasure = new Measurement(readings[i1], this.TestDoc.Channels[channelKey].Unit);
                        run.ChannelMeasurements[channelKey][targIndex1].Value =
                            new Reading<Measurement>(readingMeasure.ToUnit(this.TestDoc.Channels[channelKey].Unit), run.ChannelMeasurements[channelKey][targIndex1].Value.Valid);
                    }

                    numberOfRuns++;
                    trendSlope += trend.Slope;
                }

                // Take average of detrend of all runs
                trendSlope = trendSlope / numberOfRuns;
            }

            // Store trend value for option to revert back to original reading stored as an external object.
            this.TestDoc.Channels[channelKey].Trend = this.SlopeIn(channelKey, trendSlope, m_defaultSlopeUnit);
            // Raised only on this path; the property name "detrend" is not a property of this
            // class.
            this.PropertyChanged(this, new PropertyChangedEventArgs("detrend"));
        }

        /// <summary>
        /// Detrend by averaging all channel readings and using this value to detrend the original reading.
        /// </summary>
        /// <param name="channelKey">The key of the selected channel to be detrended</param>
        /// <param name="method">The method used to perform the detrend</param>
        /// <returns>The slope of trend of all detrended readings for this channel.</returns>
        private double DetrendByAveragingAll(string channelKey, DetrendMethod method)
        {
            // Shares the averaging step with CalculateTrend but then removes that one averaged
            // trend from every run.
            int targetCount = this.TestDoc.Method.TargetInfo.NumberOfTargets;

            var readingCols = new double[targetCount]; // in channel units
            var targetCols = new double[targetCount]; // in target units
            double trendSlope = 0.0f;
            foreach (var run in this.TestDoc.Result.Runs)
            {
                for (int targIndex = 0; targIndex < targetCount; targIndex++)
                {
                    targetCols[targIndex] += run.NominalTargets[targIndex].Quantity;
                    readingCols[targIndex] += run.ChannelMeasurements[channelKey][targIndex].Value.ValueOf.Quantity;
                }
            }

            for (int i = 0; i < targetCount; i++)
            {
                readingCols[i] = readingCols[i] / this.TestDoc.Result.Runs.Count;
                targetCols[i] = targetCols[i] / this.TestDoc.Result.Runs.Count;
            }

            // Detrend
            LinearTrend trend = null;
            switch (method)
            {
                case DetrendMethod.EndPointFit:
                    trend = DataDetrender.EndpointFit(targetCols, readingCols);
                    break;
                case DetrendMethod.LeastSquaresFit:
                    trend = DataDetrender.LeastSquares(targetCols, readingCols);
                    break;
            }

            // Only the slope is returned; the intercept used for correction stays in trend.
            trendSlope = trend.Slope;

            foreach (var run in this.TestDoc.Result.Runs)
            {
                targetCount = this.TestDoc.Method.TargetInfo.NumberOfTargets;

                // Fresh arrays per run, because DataDetrender.Detrend rewrites readingCols in
                // place.
                readingCols = new double[targetCount]; // in channel units
                targetCols = new double[targetCount]; // in target units

                for (int targIndex = 0; targIndex < targetCount; targIndex++)
                {
                    targetCols[targIndex] = run.NominalTargets[targIndex].Quantity;
                    readingCols[targIndex] = run.ChannelMeasurements[channelKey][targIndex].Value.ValueOf.Quantity;
                }

                // Detrenending in Model Library
                DataDetrender.Detrend(targetCols, readingCols, trend);

                for (int i1 = 0; i1 < targetCount; i1++)
                {
                    // Unlike the per-run path, readings keep their own unit here.
                    var readingMeasure = new Measurement(readingCols[i1], run.ChannelMeasurements[channelKey][i1].Value.ValueOf.Unit);
                    run.ChannelMeasurements[channelKey][i1].Value = new Reading<Measurement>(readingMeasure, run.ChannelMeasurements[channelKey][i1].Value.Valid);
                }
            }

            // Store trend value for option to revert back to original reading stored as an external object.
            this.TestDoc.Channels[channelKey].Trend = this.SlopeIn(channelKey, trendSlope, m_defaultSlopeUnit);

            return trendSlope;
        }

        /// <summary>
        /// The fitted slope is in channel units per target unit (e.g. µm/mm from a straightness
        /// file); as a plain ratio (in/in) 0.005 µm/mm is 5E-06, returned in the slope unit
        /// given: 5E-06 in/in (the default slope unit) or 5 µm/m.
        /// </summary>
        private Measurement SlopeIn(string channelKey, double slope, IUnit slopeUnit)
        {
            double ratio = this.TestDoc.Channels[channelKey].Unit.Converter.ConvertToPrimary(slope) / this.TestDoc.Method.TargetInfo.TargetUnit.Converter.ConvertToPrimary(1);
            return new Measurement(ratio, slopeUnit.ParentDimension.Units["inches_per_inch"]).ToUnit(slopeUnit);
        }
        #endregion
    }
}
