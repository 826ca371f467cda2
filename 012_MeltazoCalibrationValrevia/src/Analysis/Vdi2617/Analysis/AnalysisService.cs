using System.Collections.Generic;
using System;

using Microsoft.Practices.Unity.Utility;

using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;

using Meltazo.Calibration.Valrevia.Model.Analysis;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.Model.Interface;

using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Analysis.Vdi2617.Analysis
{
    public class AnalysisService : IAnalysisService, ISupportFeatureBrowsing
	{
        private readonly IStringService m_stringService;
        private string m_charId;
        private IUnit m_measuredUnit;
        private Dictionary<string, MeasurementCollection> m_series;
        private IUnit m_targetUnit;
        private AnalysisTestDocument m_test;
        private Guid m_id = new Guid("5BF825EC-4BA2-4272-941A-1B10454CABA4");

		public IList<string> AnalysisFeatureList
		{
			// Only UMax is a browsable feature; the parallel lines and height marker are plot
			// series.
			get { return new List<string> { FeatureNames.UMax }; }
		}

		public AnalysisDocument AnalysisResult { get; set; }

        public Guid Id { get { return m_id; } set { m_id = value; } }
        public IUnit MeasurementUnit { get { return m_measuredUnit; } set { m_measuredUnit = value; } }

        public string Name { get { return "VDI 2617"; } }

        public string Number { get { return ""; } }

        public string Organization { get { return "VDI 2617"; } }

        
        public IDictionary<string, MeasurementCollection> Series { get { return m_series; } }

        public string ShortName { get { return "VDI 2617 Plot"; } }

        public IUnit TargetUnit { get { return m_targetUnit; } set { m_targetUnit = value; } }

		/// <summary>
		/// The source code of input that the service must analyze.
		/// This is used to store the information in AnalysisDoc class after analysis.
		/// </summary>
		public AnalysisTestDocument TestDocument { get { return m_test; } }
		
		public string Version { get { return "3"; } }

		public int Year { get { return 1989; } }
        public IUnitService UnitService { get; set; }

        public AnalysisService(IStringService stringService)
        {
            m_stringService = stringService;
        }

		/// <summary>
		/// Analyses the given test with one selected channel
		/// </summary>
		/// <param name="test">Loaded, unanalysed test to be analysed</param>
		/// <param name="characteristic">Name of the Channel in test to work on</param>
		public void Analyse(AnalysisTestDocument test, string characteristic)
		{
			Guard.ArgumentNotNull(test, "test");
            
			m_test = PreprocessInput(test, characteristic);
			
			// Checked after preprocessing, on the cloned test; a one-directional test throws
			// before any result is created.
			if (!m_test.TestDoc.Method.TargetInfo.IsBidirectional)
			{
				throw new System.ArgumentException(m_stringService.GetString("VDI3441OnlyforBiDirMessage"));
			}

			m_charId = characteristic;

			// A new series dictionary on each call, so SetAnalysisDetails can add the same keys
			// again without a duplicate-key error.
			m_series = new System.Collections.Generic.Dictionary<string, MeasurementCollection>();

            List<ChannelRecord> channelRecords = new List<ChannelRecord>();
            channelRecords.Add(new ChannelRecord() { ChannelName = characteristic, TestId = m_test.TestDoc.Id });
            AnalysisResult = new AnalysisDocument(System.DateTime.Now, this, channelRecords);
            
            // A unit set before Analyse is kept; otherwise the channel's own unit is used.
            if (m_measuredUnit == null)
            {
                m_measuredUnit = m_test.TestDoc.Channels[characteristic].Unit;
            }
			PerformVDI2617StraightnessAnalysis();
		}

        /// <summary>
        /// Changes the units in which the analysis results are calculated and displayed
        /// </summary>
        /// <param name="newUnit">New display and calculation units for the analysis results</param>
        public void ChangeAnalysisUnits(IUnit newUnit)
        {
            //Convert the feature
            foreach (IAnalysisFeature feature in AnalysisResult.Results.Values)
            {
                if (feature is AnalysisFeature)
                {
                    (feature as AnalysisFeature).Value = feature.Value.ToUnit(newUnit);
                }
            }
        }

        #region Protected methods

		/// <summary>
		/// Converts the input raw or resampled measurements into required format.
		/// </summary>
		/// <param name="test">Loaded, unanalysed test to be analysed</param>
		/// <param name="channel">Name of the Channel in test to work on (or null)</param>
        protected virtual AnalysisTestDocument PreprocessInput(AnalysisTestDocument test, string channel)
		{
			//We work with detrended data, so we detrend a clone, and leave original untouched
            AnalysisTestDocument clonedTest = test.Clone() as AnalysisTestDocument;
			// Only the clone is detrended, so the caller's test keeps its raw data.
			clonedTest.Detrend(channel, DetrendMethod.LeastSquaresFit, TrendAvgCalcType.RunByRun, SettingsManager.Instance.GetDefaultSlopeUnit());
			
			return clonedTest;
		}

        #endregion Protected methods

		#region Private methods

        /// <summary>
        /// For slope m, gives the lowest and highest intercept of lines with that slope through
        /// every point of every run; max_c - min_c is the band height. Example: m = 0.5, points (0,
        /// 1) and (2, 1) give intercepts 1 and 0, height 1.
        /// </summary>
        private void CalcMaxMinC(double m, ref double min_c, ref double max_c)
		{
			int number_of_points = m_test.TestDoc.Method.TargetInfo.NumberOfTargets;
            ITestResult testRes = m_test.TestDoc.Result;
            double sum = 0.0;
            max_c = double.MinValue;
			min_c = double.MaxValue;

            // according to VDI 3441, "a straight line is drawn through each with the slope received..." 

			for (int j = 0; j < number_of_points; j++)
            {
                foreach (ITestRun run in testRes.Runs)
                {
                    // use C for these variables because VDI 2617 originally used English
                    double measured_c;
                    Measurement target_c;
                    Measurement meas_c = run.ChannelMeasurements[m_charId][j].Value.ValueOf;
                    meas_c = meas_c.ToUnit(this.MeasurementUnit);
                    measured_c = (double)meas_c.Quantity;
                    target_c = run.NominalTargets[j];
                    target_c = target_c.ToUnit(m_targetUnit);
                    // Both units are converted before this subtraction, so m must be in measured
                    // units per target unit.
                    sum = measured_c - m * (double)target_c.Quantity;

                    if (sum > max_c) max_c = sum;
                    if (sum < min_c) min_c = sum;
                }
			}
		}

		/// <summary>
		/// Core VDI 2617 analysis method.
		/// </summary>
		private void PerformVDI2617StraightnessAnalysis()
		{
			int i;

			// convert the target unit as necessary
            TargetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test.TestDoc, out i);

			// local vars
			double xtym;
			// Target and measured units must be set before the search, because both CalcMaxMinC
			// and the scaler use them.
			double max_c = double.MinValue;
			double min_c = double.MaxValue;
			double xty_min_c = double.MaxValue;
			double xty_max_c = double.MinValue;
			double xty_min = double.MaxValue;
            double calculatedSlope = 0;

            double displayScaler = 1;

            if (m_targetUnit != m_measuredUnit)
            {
                Measurement target = new Measurement(1, m_targetUnit);
                // Scales the limits to the measured unit per target unit; for example, when one
                // target unit equals 1000 measured units, the final step limit becomes 0.25e-3.
                displayScaler = target.ToUnit(m_measuredUnit).Quantity;
            }
            
            //Calculated units are now always in match with the unit assigned to the UMax analysis feature
            double boundarySensitivity = 0.25e-6 * displayScaler; //required sensitivity of the bounding straight lines
            // The first step is 1000 times the final limit and is divided by 3 each pass, so about
            // seven passes are made.
            double sensitivity = boundarySensitivity * 1000; //required sensitivity of the parallel straight lines

            xtym = GetStartForSearch(calculatedSlope);
            // Sets the starting band height that every later slope must match or improve on.
            CalcMaxMinC(xtym, ref min_c, ref max_c);
            double xty_min_prev = max_c - min_c; // vertical distance between rectangle of edges of measured deviations

            // Find minimum permissable height of bounding parallel lines       
            do
            {
                calculatedSlope = xtym;

                //Start search up
                while (true)
                {
                    CalcMaxMinC(calculatedSlope, ref min_c, ref max_c);
                    xty_min = max_c - min_c;
                    // Rounding to 8 decimals lets equal heights count as no worse, so the search
                    // keeps moving across a flat minimum and stops only when the height grows.
                    if (!(System.Math.Round(xty_min_prev, 8) >= System.Math.Round(xty_min, 8)))
                    {
                        break;
                    }
                    xty_min_prev = xty_min;
                    xtym = calculatedSlope;
                    calculatedSlope += sensitivity;
                }

                //Search down
                calculatedSlope = xtym;
                while (true)
                {
                    CalcMaxMinC(calculatedSlope, ref min_c, ref max_c);
                    xty_min = max_c - min_c;
                    if (!(System.Math.Round(xty_min_prev, 8) >= System.Math.Round(xty_min, 8)))
                    {
                        break;
                    }
                    xty_min_prev = xty_min;
                    xtym = calculatedSlope;
                    calculatedSlope -= sensitivity;
                }

                // Each pass searches around the best slope found so far with a step three times
                // smaller.
                sensitivity = sensitivity / 3.0;
            } while (sensitivity > boundarySensitivity);

            // Now have got the height of the parallel lines, so calculate the bounding straight lines
            CalcMaxMinC(xtym, ref xty_min_c, ref xty_max_c);
            // Passes the best height found, not xty_min, which holds the last, worse trial.
            SetAnalysisDetails(xty_min_c, xty_max_c, xty_min_prev, xtym);
        }

        private void SetAnalysisDetails(double xty_min_c, double xty_max_c, double xty_min, double xty_m)
        {
            int np = m_test.TestDoc.Method.TargetInfo.NumberOfTargets;
            ITestMethod testMethod = m_test.TestDoc.Method;

            // Uses the first and last targets, so the method needs at least one target.
            Measurement target = testMethod.TargetInfo.Targets[0];
            double target_start = target.ToUnit(m_targetUnit).Quantity;

            target = testMethod.TargetInfo.Targets[np - 1];
            double target_end = target.ToUnit(m_targetUnit).Quantity;

            // Get the outer parallel lines
            double[] xty_start_yline_low = { xty_m * target_start + xty_min_c, xty_m * target_end + xty_min_c };
            double[] xty_start_yline_high = { xty_m * target_start + xty_max_c, xty_m * target_end + xty_max_c };

            // Get the height markers 
            int mid_point = np / 2;

            target = testMethod.TargetInfo.Targets[mid_point];
            double mid_target = target.ToUnit(m_targetUnit).Quantity;
            // The vertical height marker at the middle target; for np = 10 it uses Targets[5].
            double[] xty_middle_yline_low = { xty_m * mid_target + xty_max_c, xty_m * mid_target + xty_min_c };

            Measurement umaxMeasurement = new Measurement(xty_min, m_measuredUnit);
            
            AnalysisFeature feature_umax = new AnalysisFeature(FeatureNames.UMax, m_measuredUnit, umaxMeasurement.ToUnit(m_measuredUnit).Quantity);

			MeasurementCollection lowParallelLine = new MeasurementCollection(xty_start_yline_low, m_measuredUnit);
            m_series.Add(FeatureNames.ParallelLine1, lowParallelLine);

            MeasurementCollection highParallelLine = new MeasurementCollection(xty_start_yline_high, m_measuredUnit);
            m_series.Add(FeatureNames.ParallelLine2, highParallelLine);

            MeasurementCollection UMaxBand = new MeasurementCollection(xty_middle_yline_low, m_measuredUnit);
            m_series.Add(FeatureNames.HeightMarker, UMaxBand);

            // Only UMax is stored as a feature, so ChangeAnalysisUnits converts only UMax, and the
            // plotted series stay in the measured unit.
            AnalysisResult.Results.Add(FeatureNames.UMax, feature_umax);
        }

        private double GetStartForSearch(double xty_m)
		{
            //The trend is kept as a ratio; the search starts from it in channel units per test target unit, as the measured data
            if (m_test.TestDoc.Channels[m_charId].Trend.HasValue)
            {
                xty_m = m_test.TestDoc.Channels[m_charId].Trend.Value.Quantity * m_test.TestDoc.Method.TargetInfo.TargetUnit.Converter.ConvertToPrimary(1) / m_test.TestDoc.Channels[m_charId].Unit.Converter.ConvertToPrimary(1);
            }

            if (m_targetUnit != m_test.TestDoc.Method.TargetInfo.TargetUnit)
            {
                Measurement target = new Measurement(1, m_test.TestDoc.Method.TargetInfo.TargetUnit);
                double scaler = target.ToUnit(m_targetUnit).Quantity;

                // Dividing by the size of one test target unit in the local target unit changes a
                // slope per test unit into a slope per local unit.
                xty_m /= scaler;
            }

            IUnit testChannelTargetUnit = m_test.TestDoc.Channels[m_charId].Unit;
            Measurement temp = new Measurement(xty_m, testChannelTargetUnit);
            // Units are compared by name here but by reference in
            // PerformVDI2617StraightnessAnalysis.
            if (testChannelTargetUnit.Name != MeasurementUnit.Name)
            {
                xty_m = temp.ToUnit(MeasurementUnit).Quantity;
            }

			return xty_m;
		}
		#endregion Private methods
	}
}
