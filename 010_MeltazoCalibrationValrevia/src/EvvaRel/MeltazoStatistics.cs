/*
 * Builds statistics tables and summary figures for one channel of a calibration test, as an
 * IAnalysisService. Analyse is the single entry point. It resets the output lists, creates the
 * result document and a MathUtility over the test, then takes the bidirectional or unidirectional
 * path according to the method's target info. Both paths get per-target mean and standard
 * deviation, mean ± 3σ bands and min/max deviation spreads from MathUtility, append labelled
 * MeasurementTableColumn objects to the statistics tables, and add named AnalysisFeature values to
 * AnalysisResult.Results. The helpers share state through fields (forward arrays, running
 * extremes, Targets and the display precisions), so their call order within each path matters.
 */
namespace Meltazo.Calibration.Valrevia.EvvaRel
{
    using System;
    using System.Collections.Generic;
    using Infrastructure.Entities;
    using Infrastructure.Library.ViewModels;
    using Infrastructure.Maths;
    using Infrastructure.Services;
    using Model.Analysis;
    using Model.Interface;
    using Model.Test;
    using UnitService.Interface;

    /// <summary>
    /// Analysis service producing the statistics tables.
    /// </summary>
    public class MeltazoStatistics : IAnalysisService
    {
        /// <summary>
        /// The characteristic id.
        /// </summary>
        private string m_charId;

        #region Fields

        /// <summary>
        /// The datapoints series.
        /// </summary>
        private IDictionary<string, MeasurementCollection> m_dataSeries;

        /// <summary>
        /// Member to carry out maths utilities.
        /// </summary>
        private MathUtility m_mathUtil;

        /// <summary>
        /// string service.
        /// </summary>
        private readonly IStringService m_stringService;

        /// <summary>
        /// Test target unit.
        /// </summary>
        private IUnit m_targetUnit;

        /// <summary>
        /// The target column name.
        /// </summary>
        private string m_targetColumnName = string.Empty;

        /// <summary>
        /// The test document.
        /// </summary>
        private AnalysisTestDocument m_test;

        /// <summary>
        /// Chosn measurement unit.
        /// </summary>
        private IUnit m_unit;

        /// <summary>
        /// Mean deviations variable.
        /// </summary>
        private double[] m_meanDeviationsFw;

        /// <summary>
        /// Standard deviations variable.
        /// </summary>
        private double[] m_stdDeviationsFw;

        /// <summary>
        /// forward direction repeatability.
        /// </summary>
        private double m_fwdRep;

        /// <summary>
        /// reverse direction repeatability.
        /// </summary>
        private double m_bwdRep;

        /// <summary>
        /// Bidirectional repeatability.
        /// </summary>
        private double m_bidirRep;

        /// <summary>
        /// Max deviation values.
        /// </summary>
        private double m_maxAcc;

        /// <summary>
        /// Min deviation values.
        /// </summary>
        private double m_minAcc;

        /// <summary>
        /// target factional digit allowed for display.
        /// </summary>
        private int m_targetRes;

        /// <summary>
        /// Measurement factional digit allowed for display.
        /// </summary>
        private int m_measurementRes;

        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="MeltazoStatistics"/> class.
        /// </summary>
        /// <param name="stringService">string service object.</param>
        public MeltazoStatistics(IStringService stringService)
        {
            // Labels and the short title are looked up through this service, while display
            // precisions come from SettingsManager.Instance during analysis.
            m_stringService = stringService;
        }

        #region IAnalysisService Members
        /// <summary>
        /// Gets or sets the result document.
        /// </summary>
        /// <value>Result document.</value>
        public AnalysisDocument AnalysisResult { get; set; }

        /// <summary>
        /// Gets or sets the result biidirectional statistics.
        /// </summary>
        /// <value>The bidirectional statistics.</value>
        public List<MeasurementTableColumn> BidirStatistics { get; set; }

        /// <summary>
        /// Gets or sets forward statistics for result document.
        /// </summary>
        /// <value>Forward statistics.</value>
        public List<MeasurementTableColumn> ForwardStatistics { get; set; }

        /// <summary>
        /// Gets the id of the document.
        /// </summary>
        /// <value>The id.</value>
        public Guid Id
        {
            // Id is always Guid.Empty, and the setter discards any value assigned to it.
            get { return Guid.Empty; }
            set { }
        }

        /// <summary>
        /// Gets the name of standard analysis type.
        /// </summary>
        /// <value>Analysis Type.</value>
        public string Name
        {
            // A fixed literal, unlike ShortName, which is looked up through the string service.
            get { return "Meltazo Statistics Table"; }
        }

        /// <summary>
        /// Gets the number of standard.
        /// </summary>
        /// <value>Standard number.</value>
        public string Number
        {
            get { return string.Empty; }
        }

        /// <summary>
        /// Gets the organization awarding the analysis type.
        /// </summary>
        /// <value>Organization name.</value>
        public string Organization
        {
            get { return "Meltazo plc"; }
        }

        /// <summary>
        /// Gets the Reverse direction Statistics.
        /// </summary>
        /// <value>The reverse statistics.</value>
        public List<MeasurementTableColumn> ReverseStatistics { get; set; }

        /// <summary>
        /// Gets the main data series.
        /// </summary>
        /// <value>The series.</value>
        public IDictionary<string, MeasurementCollection> Series
        {
            // Null until Analyse runs; each Analyse call replaces it with a new empty dictionary,
            // and nothing in this class adds entries to it.
            get { return m_dataSeries; }
        }

        /// <summary>
        /// Gets the short name.
        /// </summary>
        /// <value>The short name.</value>
        public string ShortName
        {
            // Looked up again on every read, so the title follows the string service's current
            // resources.
            get { return m_stringService.GetString("StatisticsTableTitle"); }
        }

        /// <summary>
        /// Gets the test document.
        /// </summary>
        /// <value>Test document.</value>
        public ITestDocument TestDocument
        {
            // Reads m_test, so it throws NullReferenceException until Analyse has run; after that
            // it returns the document produced by PreprocessInput.
            get { return m_test.TestDoc; }
        }

        /// <summary>
        /// Gets the unit.
        /// </summary>
        /// <value>The unit.</value>
        public IUnit Unit
        {
            // Null until Analyse sets it from the analysed channel's unit; every deviation
            // Measurement built here uses this unit.
            get { return m_unit; }
        }

        /// <summary>
        /// Gets the version of the analysis method.
        /// </summary>
        public string Version
        {
            get { return string.Empty; }
        }

        /// <summary>
        /// Gets the year of the analysis method.
        /// </summary>
        public int Year
        {
            // Built from a fixed date, so the value never depends on the current clock.
            get { return new DateTime(2012, 1, 1).Year; }
        }

        /// <summary>
        /// Gets or sets targets.
        /// </summary>
        /// <value>The targets.</value>
        private List<double> Targets { get; set; }
        #endregion

        #region Method

        /// <summary>
        /// Analyses the specified test.
        /// </summary>
        /// <param name="test">The test.</param>
        /// <param name="charId">The channel.</param>
        public void Analyse(AnalysisTestDocument test, string charId)
        {
            // New lists on every call, so a second Analyse on the same instance replaces the
            // previous tables rather than appending to them.
            ForwardStatistics = new List<MeasurementTableColumn>();
            ReverseStatistics = new List<MeasurementTableColumn>();
            BidirStatistics = new List<MeasurementTableColumn>();
            Targets = new List<double>();
            m_charId = charId;
            // Every calculation below reads m_test, which a subclass may replace through
            // PreprocessInput, while the unit, record id, target unit and bidirectional flag are
            // read from the passed-in test.
            m_test = PreprocessInput(test, charId);
            m_unit = test.TestDoc.Channels[charId].Unit;

            // The result document records exactly one channel: the analysed characteristic of this
            // test.
            var recordSet = new List<ChannelRecord>();
            recordSet.Add(new ChannelRecord { ChannelName = charId, TestId = test.TestDoc.Id });
            AnalysisResult = new AnalysisDocument(DateTime.Now, this, recordSet);
            // Results are keyed by feature name; Dictionary.Add throws on a duplicate key, and
            // each path adds each of its keys once.
            AnalysisResult.Results = new Dictionary<string, IAnalysisFeature>();

            m_dataSeries = new Dictionary<string, MeasurementCollection>();
            m_targetUnit = test.TestDoc.Method.TargetInfo.TargetUnit;
            // This localized label heads the target column that starts each table.
            m_targetColumnName = m_stringService.GetSettingsCultureString("LblTargets");
            // Bound to the preprocessed document and channel; every mean, standard deviation,
            // min/max pair and per-run measurement below comes from this object.
            m_mathUtil = new MathUtility(m_test.TestDoc, m_charId);
            // The bidirectional path fills all three tables and reports FwRep, BwRep and
            // BidirectionalRepeatability, while the unidirectional path leaves ReverseStatistics
            // empty and reports UnidirectionalRepeatability instead.
            if (test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                //// If the target is bi-directional
                AnalyseBidirStatistics();
            }
            else
            {
                //// If the target is unidirectional
                AnalyseUnidirStatistics();
            }
        }

        /// <summary>
        /// Changes the analysis units.
        /// </summary>
        /// <param name="newUnit">The new unit.</param>
        public void ChangeAnalysisUnits(IUnit newUnit)
        {
        }

        /// <summary>
        /// Preprocesses the input.
        /// </summary>
        /// <param name="test">The test.</param>
        /// <param name="channel">The channel.</param>
        /// <returns>analysistest document.</returns>
        protected virtual AnalysisTestDocument PreprocessInput(AnalysisTestDocument test, string channel)
        {
            // Returns the input unchanged; a subclass can override this to supply a different
            // document, which Analyse then stores in m_test.
            return test;
        }
        #endregion

        /// <summary>
        /// Do analysis of bidirectioanl statistics.
        /// </summary>
        private void AnalyseBidirStatistics()
        {
            // One slot per target, indexed like TargetInfo.Targets; the forward pair lives in
            // fields so SetFwdRevStatastics can read it, and the backward pair is passed to both
            // helpers explicitly.
            m_meanDeviationsFw = new double[m_test.TestDoc.Method.TargetInfo.NumberOfTargets];
            m_stdDeviationsFw = new double[m_test.TestDoc.Method.TargetInfo.NumberOfTargets];
            var meanDeviationsBw = new double[m_test.TestDoc.Method.TargetInfo.NumberOfTargets];
            var stdDeviationsBw = new double[m_test.TestDoc.Method.TargetInfo.NumberOfTargets];
            // Running maxima start at double.MinValue and the minimum at double.MaxValue, so the
            // first target always replaces them.
            m_fwdRep = double.MinValue;
            m_bwdRep = double.MinValue;
            m_bidirRep = double.MinValue;
            m_maxAcc = double.MinValue;
            m_minAcc = double.MaxValue;

            // Consider repeatability values
            int measurementRes = SetBidirStatistics(meanDeviationsBw, stdDeviationsBw);

            // Must follow SetBidirStatistics, which fills the mean and standard deviation arrays
            // read here and returns the measurement precision, a value set only inside
            // SetStatsForFwdDeviation.
            SetFwdRevStatastics(meanDeviationsBw, stdDeviationsBw, measurementRes);

            // Overall accuracy is the width of the envelope of all min and max deviations across
            // every target and both directions; extremes of -2 and 5 give 7.
            var analysisFeature = new AnalysisFeature("OverallAccuracy", m_unit, m_maxAcc - m_minAcc);
            AnalysisResult.Results.Add("OverallAccuracy", analysisFeature);

            var fwdAnalysisFeature = new AnalysisFeature("FwRep", m_unit, m_fwdRep);
            AnalysisResult.Results.Add("FwRep", fwdAnalysisFeature);

            // With zero targets the loop never runs and the sentinel survives, so BwRep is
            // reported as NaN in that case.
            if (m_bwdRep == double.MinValue)
            {
                m_bwdRep = double.NaN;
            }

            var bwdAnalysisFeature = new AnalysisFeature("BwRep", m_unit, m_bwdRep);
            AnalysisResult.Results.Add("BwRep", bwdAnalysisFeature);

            // Largest per-target spread with both directions pooled, as accumulated in
            // SetBidirStatistics.
            var bidirAnalysisFeature = new AnalysisFeature("BidirectionalRepeatability", m_unit, m_bidirRep);
            AnalysisResult.Results.Add("BidirectionalRepeatability", bidirAnalysisFeature);
        }

        /// <summary>
        /// Calculates rang of forward and backward directions.
        /// </summary>
        /// <param name="measurementRes">patch value.</param>
        /// <param name="meanDeviationsBw">mean data set.</param>
        /// <param name="stdDeviationsBw">standard deviation data set.</param>
        private void SetFwdRevStatastics(double[] meanDeviationsBw, double[] stdDeviationsBw, int measurementRes)
        {
            // Upper and lower 3σ bands per target for each direction, in the same order as
            // Targets.
            var fwStatMaxDev = new List<Measurement>();
            var fwStatMinDev = new List<Measurement>();
            var rvsStatMaxDev = new List<Measurement>();
            var rvsStatMinDev = new List<Measurement>();
            double bdRange = double.MinValue;
            double rFwd = double.MinValue;
            double mDiff = 0;

            for (int index = 0; index < m_test.TestDoc.Method.TargetInfo.NumberOfTargets; index++)
            {
                // Three standard deviations, so the bands below are mean ± 3σ; a forward mean of
                // 1.2 with σ 0.5 gives 2.7 and -0.3.
                double sdFw = 3d * m_stdDeviationsFw[index];
                double sdBw = 3d * stdDeviationsBw[index];
                double mDeviationFw = m_meanDeviationsFw[index];
                double mDeviationBw = meanDeviationsBw[index];
                double mDevDiff = mDeviationFw - mDeviationBw;
                double repB = 2d * sdFw;
                double repR = 2d * sdBw;
                bdRange = Math.Max(Math.Max(repB, repR), bdRange);
                rFwd = Math.Max((sdFw + sdBw) + Math.Abs(mDevDiff), rFwd);
                rFwd = Math.Max(bdRange, rFwd);
                mDiff = mDiff + mDevDiff;

                fwStatMaxDev.Add(new Measurement(mDeviationFw + sdFw, m_unit));
                fwStatMinDev.Add(new Measurement(mDeviationFw - sdFw, m_unit));
                rvsStatMaxDev.Add(new Measurement(mDeviationBw + sdBw, m_unit));
                rvsStatMinDev.Add(new Measurement(mDeviationBw - sdBw, m_unit));
            }

            // One column per run in each direction, titled with the localized runs label plus the
            // 1-based run number; direction argument 0 feeds the forward table and 1 the reverse
            // table.
            for (int index = 0; index < m_test.TestDoc.Method.TargetInfo.NumberOfRuns; index++)
            {
                // These run columns follow the target column already added by
                // SetStatsForFwdDeviation, so each table reads: targets, runs, mean, standard
                // deviation, mean + 3s, mean - 3s.
                ForwardStatistics.Add(new MeasurementTableColumn(
                    m_stringService.GetSettingsCultureString("LblRuns") + " " + (index + 1),
                    new MeasurementCollection(m_mathUtil.GetMeasurements(index, 0)), measurementRes, false));

                ReverseStatistics.Add(new MeasurementTableColumn(
                    m_stringService.GetSettingsCultureString("LblRuns") + " " + (index + 1),
                    new MeasurementCollection(m_mathUtil.GetMeasurements(index, 1)), measurementRes, false));
            }

            // Fwd Values
            ForwardStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("MeanDeviations"), new MeasurementCollection(m_meanDeviationsFw, m_unit), measurementRes, false));
            // The standard deviation arrays hold plain σ, not the 3σ used for the bands.
            ForwardStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("StandardDeviations"), new MeasurementCollection(m_stdDeviationsFw, m_unit), measurementRes, false));
            ForwardStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("MeanAdd3s"), new MeasurementCollection(fwStatMaxDev), measurementRes, false));
            ForwardStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("MeanSub3s"), new MeasurementCollection(fwStatMinDev), measurementRes, false));

            // Rvs Values
            ReverseStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("MeanDeviations"), new MeasurementCollection(meanDeviationsBw, m_unit), measurementRes, false));
            // Same column set and order as the forward table, so the two tables line up column for
            // column.
            ReverseStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("StandardDeviations"), new MeasurementCollection(stdDeviationsBw, m_unit), measurementRes, false));
            ReverseStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("MeanAdd3s"), new MeasurementCollection(rvsStatMaxDev), measurementRes, false));
            ReverseStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("MeanSub3s"), new MeasurementCollection(rvsStatMinDev), measurementRes, false));
        }

        /// <summary>
        /// Calculate Bialanced and forward direction values of Analysis.
        /// </summary>
        /// <param name="meanDeviationsBw">mean data values.</param>
        /// <param name="stdDeviationsBw">standard deviation values.</param>
        /// <returns>measure with fraction digit value.</returns>
        private int SetBidirStatistics(double[] meanDeviationsBw, double[] stdDeviationsBw)
        {
            // fwMaxDev receives each target's minimum and fwMinDev its maximum; they are passed to
            // SetStatsForFwdDeviation as its min and max parameters in that order, so the Max (+)
            // column ends up holding the maxima.
            var fwMaxDev = new List<Measurement>();
            var fwMinDev = new List<Measurement>();
            var bwMaxDev = new List<Measurement>();
            var bwMinDev = new List<Measurement>();
            // fwStatMaxDev collects the pooled two-direction spread per target, and
            // fwStatRepeatability collects the reverse spread.
            var fwStatMaxDev = new List<Measurement>();
            var repeatability = new List<Measurement>();
            var fwStatRepeatability = new List<Measurement>();

            // Both indices advance with index, so the arrays fill in target order; the backward
            // index moves only when the flag is set, which the caller has already checked on the
            // passed-in test.
            int indexUndiLoc = 0;
            int indexBiLoc = 0;
            // These locals receive each target's extremes through the ref arguments of
            // GetMinMaxDeviations and are reused for every target.
            double maxDev = 0, minDev = 0;
            double maxDevBi = 0, minDevBi = 0;
            for (int index = 0; index < m_test.TestDoc.Method.TargetInfo.NumberOfTargets; index++)
            {
                // Nominal target quantities, used as the first column of every table.
                Targets.Add(m_test.TestDoc.Method.TargetInfo.Targets[index].Quantity);

                // Calculate mean deviations.
                m_meanDeviationsFw[indexUndiLoc] = m_mathUtil.GetMeanDeviation(index, 0);

                // Calculate standard deviations.
                m_stdDeviationsFw[indexUndiLoc] = m_mathUtil.GetStdDeviation(index, m_meanDeviationsFw[indexUndiLoc], 0);

                // Calculate min and max deviations.
                m_mathUtil.GetMinMaxDeviations(index, ref minDev, ref maxDev, 0);
                fwMaxDev.Add(new Measurement(minDev, m_unit));
                fwMinDev.Add(new Measurement(maxDev, m_unit));
                // Forward repeatability is the largest per-target spread; a target with min -2 and
                // max 3 contributes 5.
                m_fwdRep = Math.Max(maxDev - minDev, m_fwdRep);
                repeatability.Add(new Measurement(maxDev - minDev, m_unit));

                // Consider reverse direction
                m_mathUtil.GetMinMaxDeviations(index, ref minDevBi, ref maxDevBi, 1);
                // bwMinDev holds the reverse maxima and bwMaxDev the minima, so the Max (-) column
                // added below shows maxima.
                bwMaxDev.Add(new Measurement(minDevBi, m_unit));
                bwMinDev.Add(new Measurement(maxDevBi, m_unit));
                fwStatRepeatability.Add(new Measurement(maxDevBi - minDevBi, m_unit));
                // Same rule for the reverse direction; a target with reverse min -1 and max 5
                // contributes 6.
                m_bwdRep = Math.Max(maxDevBi - minDevBi, m_bwdRep);

                m_maxAcc = Math.Max(Math.Max(maxDev, maxDevBi), m_maxAcc);
                m_minAcc = Math.Min(Math.Min(minDev, minDevBi), m_minAcc);
                // Pools both directions per target: with forward -2..3 and reverse -1..5 the
                // spread is 5 - (-2) = 7, which is never less than either single-direction spread.
                m_bidirRep = Math.Max(Math.Max(maxDev, maxDevBi) - Math.Min(minDev, minDevBi), m_bidirRep);
                fwStatMaxDev.Add(new Measurement(Math.Max(maxDev, maxDevBi) - Math.Min(minDev, minDevBi), m_unit));

                indexUndiLoc++;
                if (m_test.TestDoc.Method.TargetInfo.IsBidirectional)
                {
                    meanDeviationsBw[indexBiLoc] = m_mathUtil.GetMeanDeviation(index, 1);
                    stdDeviationsBw[indexBiLoc] = m_mathUtil.GetStdDeviation(index, meanDeviationsBw[indexBiLoc], 1);
                    indexBiLoc++;
                }
            }

            // Set the stats for targets and forward direction
            SetStatsForFwdDeviation(fwMaxDev, fwMinDev, repeatability);

            // Must run after SetStatsForFwdDeviation, which sets m_measurementRes and adds the
            // target, Max (+), Min (+) and FwRep columns; these reverse and pooled columns follow
            // them.
            BidirStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("LblMax") + " (-)", new MeasurementCollection(bwMinDev), m_measurementRes, false));
            BidirStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("LblMin") + " (-)", new MeasurementCollection(bwMaxDev), m_measurementRes, false));
            BidirStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("BwRep"), new MeasurementCollection(fwStatRepeatability), m_measurementRes, false));
            BidirStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("BidirectionalRepeatability"), new MeasurementCollection(fwStatMaxDev), m_measurementRes, false));
            // Returns the precision that SetStatsForFwdDeviation loaded, so SetFwdRevStatastics
            // formats its columns the same way.
            return m_measurementRes;
        }

        /// <summary>
        /// Fills up the statistics display.
        /// </summary>
        /// <param name="fwdStdMinDev">min dev values.</param>
        /// <param name="fwdStdMaxDev">max dev values.</param>
        /// <param name="fwdStdRepeatability">repeatability.</param>
        private void SetStatsForFwdDeviation(List<Measurement> fwdStdMinDev, List<Measurement> fwdStdMaxDev, List<Measurement> fwdStdRepeatability)
        {
            // Get precision setting for TARGET value
            SettingsManager.Instance.GetLocalTargetUnit(m_test.TestDoc, out m_targetRes);

            // Get precision setting for MEASUREMENT value
            SettingsManager.Instance.GetMeasurementUnit(m_test.TestDoc.Channels[m_charId], out m_measurementRes);

            // The same Targets list and target precision head all three tables, so their rows line
            // up by target; m_targetRes and m_measurementRes are the out values loaded just above.
            ForwardStatistics.Add(new MeasurementTableColumn(m_targetColumnName, new MeasurementCollection(Targets, m_targetUnit), m_targetRes, false));
            ReverseStatistics.Add(new MeasurementTableColumn(m_targetColumnName, new MeasurementCollection(Targets, m_targetUnit), m_targetRes, false));
            BidirStatistics.Add(new MeasurementTableColumn(m_targetColumnName, new MeasurementCollection(Targets, m_targetUnit), m_targetRes, false));
            // The (+) suffix marks forward-direction columns; the (-) columns for the reverse
            // direction are appended by the caller.
            BidirStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("LblMax") + " (+)", new MeasurementCollection(fwdStdMaxDev), m_measurementRes, false));
            BidirStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("LblMin") + " (+)", new MeasurementCollection(fwdStdMinDev), m_measurementRes, false));
            BidirStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("FwRep"), new MeasurementCollection(fwdStdRepeatability), m_measurementRes, false));
        }

        /// <summary>
        /// Do only undirecitonal analysis.
        /// </summary>
        private void AnalyseUnidirStatistics()
        {
            // AddStatisticsStdMeanDeviation must run first: it loads both precisions, fills
            // Targets and starts ForwardStatistics with the target, run, mean and standard
            // deviation columns that the columns below extend.
            Measurement[] meanDeviationsFw;
            Measurement[] stdDeviationsFw;
            AddStatisticsStdMeanDeviation(out meanDeviationsFw, out stdDeviationsFw);
            // Each extreme starts at the opposite end of the double range so the first target
            // replaces it.
            double maxAcc = double.MinValue;
            double minAcc = double.MaxValue;
            double maxRange = double.MinValue;
            double minRange = double.MaxValue;
            double maxR = double.MinValue;

            var fwStatMaxDev = new List<Measurement>();
            var fwStatMinDev = new List<Measurement>();
            var fwMaxDev = new List<Measurement>();
            var fwMinDev = new List<Measurement>();
            var repeatability = new List<Measurement>();

            double maxDev = 0, minDev = 0;
            for (int index = 0; index < m_test.TestDoc.Method.TargetInfo.NumberOfTargets; index++)
            {
                // Mean ± 3σ band per target; a mean of -0.4 with σ 0.2 gives 0.2 and -1.0.
                double sdFw = 3d * stdDeviationsFw[index].Quantity;
                double mDeviationFw = meanDeviationsFw[index].Quantity;
                maxAcc = Math.Max(mDeviationFw, maxAcc);
                minAcc = Math.Min(mDeviationFw, minAcc);
                fwStatMaxDev.Add(new Measurement(mDeviationFw + sdFw, m_unit));
                fwStatMinDev.Add(new Measurement(mDeviationFw - sdFw, m_unit));

                // The unidirectional path passes null as the direction argument in every
                // MathUtility call.
                m_mathUtil.GetMinMaxDeviations(index, ref minDev, ref maxDev, null);
                // Envelope of all per-target extremes, used below for OverallAccuracy.
                maxRange = Math.Max(maxDev, maxRange);
                minRange = Math.Min(minDev, minRange);
                // fwMaxDev receives the minimum and fwMinDev the maximum, so the Max (+) column
                // below, built from fwMinDev, holds the maxima.
                fwMaxDev.Add(new Measurement(minDev, m_unit));
                fwMinDev.Add(new Measurement(maxDev, m_unit));
                // Largest per-target spread; targets spanning 0.8 and 1.3 give 1.3.
                maxR = Math.Max(maxDev - minDev, maxR);
                repeatability.Add(new Measurement(maxDev - minDev, m_unit));
            }

            ForwardStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("MeanAdd3s"), new MeasurementCollection(fwStatMaxDev), m_measurementRes, false));
            ForwardStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("MeanSub3s"), new MeasurementCollection(fwStatMinDev), m_measurementRes, false));

            // On this path BidirStatistics gets its target column here, after ForwardStatistics is
            // complete, and ends with the forward Max, Min and repeatability columns.
            BidirStatistics.Add(new MeasurementTableColumn(m_targetColumnName, new MeasurementCollection(Targets, m_targetUnit), m_targetRes, false));
            BidirStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("LblMax") + " (+)", new MeasurementCollection(fwMinDev), m_measurementRes, false));
            BidirStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("LblMin") + " (+)", new MeasurementCollection(fwMaxDev), m_measurementRes, false));
            BidirStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("FwRep"), new MeasurementCollection(repeatability), m_measurementRes, false));

            // Width of the min/max envelope over all targets; extremes of -1.5 and 2.0 give 3.5.
            var analysisFeature = new AnalysisFeature("OverallAccuracy", m_unit, maxRange - minRange);
            AnalysisResult.Results.Add("OverallAccuracy", analysisFeature);

            // The repeatability keys in Results differ between paths, so the set of keys present
            // depends on which path ran.
            var analysisRep = new AnalysisFeature("UnidirectionalRepeatability", m_unit, maxR);
            AnalysisResult.Results.Add("UnidirectionalRepeatability", analysisRep);
        }

        /// <summary>
        /// Add only statistics standard deviation and mean deviation.
        /// </summary>
        /// <param name="meanDeviationsFw">mean deviation values.</param>
        /// <param name="stdDeviationsFw">Standard deviation data.</param>
        private void AddStatisticsStdMeanDeviation(out Measurement[] meanDeviationsFw, out Measurement[] stdDeviationsFw)
        {
            // One slot per target, handed back through the out parameters in target order.
            meanDeviationsFw = new Measurement[this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets];
            stdDeviationsFw = new Measurement[this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets];

            // Get precision setting for TARGET value
            SettingsManager.Instance.GetLocalTargetUnit(this.m_test.TestDoc, out m_targetRes);

            // Get precision setting for MEASUREMENT value
            SettingsManager.Instance.GetMeasurementUnit(this.m_test.TestDoc.Channels[this.m_charId], out m_measurementRes);

            // indexLoc advances in step with index, so element i belongs to target i.
            int indexLoc = 0;
            for (int index = 0; index < m_test.TestDoc.Method.TargetInfo.NumberOfTargets; index++)
            {
                Targets.Add(this.m_test.TestDoc.Method.TargetInfo.Targets[index].Quantity);
                // Each value is wrapped with the channel unit, so the columns below need no
                // separate unit argument.
                meanDeviationsFw[indexLoc] = new Measurement(m_mathUtil.GetMeanDeviation(index, null), m_unit);
                stdDeviationsFw[indexLoc] = new Measurement(m_mathUtil.GetStdDeviation(index, meanDeviationsFw[indexLoc].Quantity, null), m_unit);
                indexLoc++;
            }

            // The target column goes first, ahead of the run columns, fixing the forward table's
            // column order.
            ForwardStatistics.Add(new MeasurementTableColumn(m_targetColumnName, new MeasurementCollection(Targets, m_targetUnit), m_targetRes, false));
            for (int i = 0; i < this.m_test.TestDoc.Method.TargetInfo.NumberOfRuns; i++)
            {
                // One column per run, titled with the localized runs label and the 1-based run
                // number.
                ForwardStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("LblRuns") + " " + (i + 1),
                                                                 new MeasurementCollection(m_mathUtil.GetMeasurements(i, null)), m_measurementRes, false));
            }

            // Mean and standard deviation close this helper's columns; AnalyseUnidirStatistics
            // then appends the ±3σ bands.
            ForwardStatistics.Add(new MeasurementTableColumn(
                                      m_stringService.GetSettingsCultureString("MeanDeviations"),
                                      new MeasurementCollection(meanDeviationsFw), m_measurementRes, false));
            // Plain σ, not the 3σ used for the bands.
            ForwardStatistics.Add(new MeasurementTableColumn(
                                      m_stringService.GetSettingsCultureString("StandardDeviations"),
                                      new MeasurementCollection(stdDeviationsFw), m_measurementRes, false));
        }
    }
}
