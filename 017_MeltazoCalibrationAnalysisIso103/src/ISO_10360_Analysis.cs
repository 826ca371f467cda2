/*
 * Computes two accuracy figures for one channel of a calibration test: the largest difference
 * within pairs of consecutive readings, and the largest scaled spread of those differences across
 * runs. Analyse stores the test and channel and creates a fresh AnalysisDocument.
 * PerformIso10360Analysis then runs PerformCalculations, publishes the per-pair range series and
 * writes both maxima into the document as analysis features. PerformCalculations fills the per-run
 * columns in m_summaryStatistics that GetRepeatabilityRangeError reads, so it must run first.
 * ChangeAnalysisUnits can afterwards convert the stored features to another unit.
 */
namespace Meltazo.Calibration.Analysis.Iso10360
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using UnitService.Interface;
    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
    using Meltazo.Calibration.Valrevia.Model.Analysis;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Library;
    using Meltazo.Calibration.Valrevia.Model.Test;

    public class ISO_10360_Analysis : Meltazo.Calibration.Valrevia.Infrastructure.Services.IAnalysisService, IAnalysisInfo, IIdentifyable
    {
        private const double RepeatabilityFactor = 1.73;
        private ChannelInfo m_channel;
        private string m_charId;
        private int m_errorRes;
        private IUnit m_errUnit;
        private double m_maxPermissibleError;
        private double m_maxRepeatabilityRange;
        private IUnit m_measuredUnit;
        private Measurement m_repeatabilityFactor;
        private Dictionary<string, MeasurementCollection> m_series;
        private IStringService m_stringService;
        private List<MeasurementTableColumn> m_summaryStatistics;
        private int m_targetRes;
        private IUnit m_targetUnit;
        private AnalysisTestDocument m_test;
        private Meltazo.Calibration.Valrevia.Infrastructure.Maths.MathUtility m_util;

        /// <summary>
        /// One scaled range per reading pair, filled by PerformCalculations and published as the
        /// "RepeatabilityRangeError" series.
        /// </summary>
        private List<double> repeatabilityRangeError;

        private Guid m_id = new Guid("2F7302E4-AC99-4FA7-A920-2F6E02BF425F");
        private string m_name = "ISO 10360-1";
        private string m_organization = "ISO 10360-1 2000";
        private string m_shortName = "ISO 10360-1 2000";
        private string m_version = "1";
        private int m_year = 2000;

        public ISO_10360_Analysis(IStringService stringService)
        {
            m_stringService = stringService;
        }

        public AnalysisDocument AnalysisResult { get; set; }

        public Guid Id
        {
            get { return m_id; }
            set { m_id = value; }
        }

        public string Name
        {
            get { return m_name; }
            protected set { m_name = value; }
        }

        public string Number
        {
            get
            {
                return "";
            }
        }

        public string Organization
        {
            get { return m_organization; }
            protected set { m_organization = value; }
        }

        public IDictionary<string, MeasurementCollection> Series
        {
            get
            {
                return m_series;
            }
        }

        public string ShortName
        {
            get { return "ISO 10360-1 2000"; }
            protected set { m_shortName = value; }
        }

        public List<MeasurementTableColumn> SummaryStatistics
        {
            get
            {
                return m_summaryStatistics;
            }
        }

        public IUnit TargetUnit
        {
            get { return m_targetUnit; }
            set { m_targetUnit = value; }
        }

        public string Version
        {
            get { return m_version; }
            protected set { m_version = value; }
        }

        public int Year
        {
            get { return m_year; }
            protected set { m_year = value; }
        }

        protected Meltazo.Calibration.Valrevia.Infrastructure.Maths.MathUtility MathsUtility
        {
            set { m_util = value; }
        }

        protected IUnit MeasuredUnit
        {
            set { m_measuredUnit = value; }
        }

        protected AnalysisTestDocument Test
        {
            set { m_test = value; }
        }

        /// <summary>
        /// Each call replaces AnalysisResult with a new document holding one channel record, so the
        /// two feature keys are added to an empty result set.
        /// </summary>
        public virtual void Analyse(AnalysisTestDocument test, string characteristic)
        {
            m_charId = characteristic;
            m_test = test;
            m_util = new Meltazo.Calibration.Valrevia.Infrastructure.Maths.MathUtility(test.TestDoc, characteristic);

            // so now we build the analysis documnet
            List<ChannelRecord> records = new List<ChannelRecord>();
            records.Add(new ChannelRecord { ChannelName = characteristic, TestId = test.TestDoc.Id });
            AnalysisResult = new AnalysisDocument(DateTime.Now, this, records);
            m_measuredUnit = test.TestDoc.Channels[characteristic].Unit;
            PerformIso10360Analysis();
        }
        /// <summary>
        /// Needs a prior Analyse call, since AnalysisResult is otherwise unset; results that are
        /// not AnalysisFeature keep their unit.
        /// </summary>
        public void ChangeAnalysisUnits(IUnit newUnit)
        {
            foreach (var item in AnalysisResult.Results.Values)
            {
                var analFeature = item as AnalysisFeature;
                if (analFeature != null)
                    analFeature.Value = item.Value.ToUnit(newUnit);
            }
        }

        /// <summary>
        /// Reads row i of every run column and returns (max − min) × 1.73 for that row. For
        /// example, pair errors of 0.010, 0.014 and 0.012 over three runs give 0.004 × 1.73 =
        /// 0.00692. With no columns it returns an empty list, and before PerformCalculations the
        /// columns are unset.
        /// </summary>
        public List<double> GetRepeatabilityRangeError()
        {
            List<double> error = new List<double>();

            if (m_summaryStatistics.Count > 0)
            {
                for (int i = 0; i < m_summaryStatistics[0].Values.Count; i++)
                {
                    List<double> targetError = new List<double>();
                    for (int j = 0; j < m_summaryStatistics.Count; j++)
                    {
                        targetError.Add(m_summaryStatistics[j].Values[i].Quantity);
                    }
                    error.Add((targetError.Max() - targetError.Min()) * m_repeatabilityFactor.Quantity);
                }
            }
            return error;
        }

        /// <summary>
        /// The series and features depend on the fields PerformCalculations sets, so this order
        /// must hold.
        /// </summary>
        public void PerformIso10360Analysis()
        {
            PerformCalculations();
            m_series = new Dictionary<string, MeasurementCollection>();
            m_series.Add("RepeatabilityRangeError", new MeasurementCollection(repeatabilityRangeError, m_errUnit));
            SetAnalysisFeatures();
        }

        private void PerformCalculations()
        {
            List<double> targetY = new List<double>();
            List<double> runError = new List<double>();

            m_channel = m_test.TestDoc.Channels[m_charId];

            // The error unit and its decimal resolution come from settings for this channel; all
            // pair differences are converted to this unit.
            m_errUnit = SettingsManager.Instance.GetMeasurementUnit(m_channel, out m_errorRes);
            m_targetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test.TestDoc, out m_targetRes);
            m_repeatabilityFactor = new Measurement(RepeatabilityFactor, m_errUnit);

            // These starting values are replaced by the first absolute difference; with fewer than
            // two targets no pair exists and m_maxPermissibleError stays at Double.MinValue.
            m_maxPermissibleError = Double.MinValue;
            m_maxRepeatabilityRange = Double.MinValue;

            Measurement nominalTarget;
            Measurement test;
            double run;
            double target;
            // Run 0's nominal targets, converted and rounded to the target resolution, set the
            // number of readings that later loops pair up.
            for (int i = 0; i < m_test.TestDoc.Result.Runs[0].NominalTargets.Count; i++)
            {
                nominalTarget = m_test.TestDoc.Result.Runs[0].NominalTargets[i];
                test = nominalTarget.ToUnit(m_targetUnit);
                target = Math.Round(test.Quantity, m_targetRes);

                targetY.Add(target);              
            }

            m_summaryStatistics = new List<MeasurementTableColumn>();
            for (int j = 0; j < m_test.TestDoc.Method.TargetInfo.NumberOfRuns; j++)
            {
                List<Measurement> run1Errors = new List<Measurement>();
                // Every run is read with run 0's target count, so each run needs at least that
                // many measurements for this channel.
                for (int i = 0; i < m_test.TestDoc.Result.Runs[0].NominalTargets.Count; i++)
                {
                    Measurement errorMeasurement = m_test.TestDoc.Result.Runs[j].ChannelMeasurements[m_charId][i].Value.ValueOf;
                    run1Errors.Add(errorMeasurement);
                }

                // Readings are taken in pairs (0,1), (2,3) and so on, and each error is reading i
                // minus reading i−1. Six targets give three errors per run; with an odd count the
                // last reading is left unpaired.
                for (int i = 1; i < targetY.Count; i += 2)
                {
                    test = run1Errors.ElementAt(i);
                    test = test.ToUnit(m_errUnit);

                    double mean = test.Quantity;
                    test = run1Errors.ElementAt(i - 1);
                    test = test.ToUnit(m_errUnit);

                    run = mean - test.Quantity;

                    runError.Add(run);
                    // The largest absolute pair difference across all runs becomes the maximum
                    // permissible error.
                    if (m_maxPermissibleError < Math.Abs(run))
                        m_maxPermissibleError = Math.Abs(run);
                }
                
                // Each run becomes one column labelled with the culture string "LblRuns" and the
                // run number, such as "... 1", at the error resolution.
                m_summaryStatistics.Add(new MeasurementTableColumn(string.Format("{0} {1}", m_stringService.GetSettingsCultureString("LblRuns"), j + 1), new MeasurementCollection(runError, m_errUnit), m_errorRes, false));
                // The shared list is emptied so the next run's column starts with no errors.
                runError.Clear();
            }
            repeatabilityRangeError = GetRepeatabilityRangeError();
            // Max throws on an empty list, so at least one run and one pair of readings are
            // required.
            m_maxRepeatabilityRange = (repeatabilityRangeError.Max());
        }

        /// <summary>
        /// Both maxima are already in the error unit, so the ToUnit conversion leaves the stored
        /// quantities unchanged.
        /// </summary>
        private void SetAnalysisFeatures()
        {
            var maxPermanentError = new Measurement(m_maxPermissibleError, m_errUnit);
            var maxPermanentErrorAnalFeature = new AnalysisFeature("MaxPermissibleError", m_errUnit, maxPermanentError.ToUnit(m_errUnit).Quantity);
            AnalysisResult.Results.Add("MaxPermissibleError", maxPermanentErrorAnalFeature);

            var maxRepeatabilityRange = new Measurement(m_maxRepeatabilityRange, m_errUnit);
            var maxRepeatabilityRangeAnalFeature = new AnalysisFeature("MaxRepeatabilityRange", m_errUnit, maxRepeatabilityRange.ToUnit(m_errUnit).Quantity);
            AnalysisResult.Results.Add("MaxRepeatabilityRange", maxRepeatabilityRangeAnalFeature);
        }
    }
}
