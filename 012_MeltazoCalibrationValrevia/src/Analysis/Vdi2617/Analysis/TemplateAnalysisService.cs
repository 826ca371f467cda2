/*
 * Runs a template-style analysis on one measurement channel of a test. Readings are sign-flipped
 * and compared with a band around a template centre. The band's half-width grows with each
 * target's distance from an origin target and is capped by a maximum. Analyse copies targets and
 * runs into fields and builds the per-target widths in FindCriticalPoint. It then searches for the
 * centre that leaves the fewest readings outside and counts outliers per target and per run. Last
 * it turns those counts into percentages. FindWorstCaseOriginPosition reuses the same fields, so
 * it needs a prior Analyse call.
 */
using Microsoft.Practices.Unity.Utility;

using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Analysis;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;
using System;
using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.Analysis.Vdi2617.Analysis
{
    public class TemplateAnalysisService : IAnalysisService, IAnalysisInfo, IIdentifyable
    {
        private AnalysisTestDocument m_test;
        private Guid m_id = new Guid("619BA5F8-59E8-4702-A3E8-407F2D9B84AA");
        /// <summary>
        /// Every reading is multiplied by this factor before comparison, so the band is applied to
        /// negated values.
        /// </summary>
        private int m_devSignFactor = -1;
        /// <summary>
        /// Pass counter for the centre search: FindExtremeandClosestPointsFromTemplateLines updates
        /// m_maxDevAbove only while it is 0.
        /// </summary>
        private int cnter = -1;
        private string m_channel;
        private int m_numberOfTargets;
        private int m_numberOfRuns;
        private int m_minOut;
        private int m_maxOut;
        private int m_worstOut;
        private decimal m_maxDevAbove;
        private decimal m_maxDevBelow;
        private decimal m_minDivInside;
        private decimal m_templateMaxValue;
        /// <summary>
        /// Keyed by run.ToString(). Each run's list gets one entry per target in target order, true
        /// when that reading was outside the band. Runs with equal strings share one list.
        /// </summary>
        IDictionary<string, List<bool>> m_outPositionStatuses;
        int m_WorstPosition;
        /// <summary>
        /// Half-width of the band at each target index. FindCriticalPoint rebuilds it for the
        /// origin being tried.
        /// </summary>
        decimal[] m_templateValue;
        private IList<ITestRun> m_runResults;
        private IList<Measurement> m_targets;

        public AnalysisDocument AnalysisResult { get; set; }

        public IDictionary<string, UnitService.Interface.MeasurementCollection> Series => null;

        public string Organization => "VDI 2617";

        public string Number => "";

        /// <summary>
        /// Gets the graph analyser name.
        /// </summary>
        public string Name => "VDI 2617 Template";


        /// <summary>
        /// Gets the graph analyser short name.
        /// </summary>
        public string ShortName => Name;

        public string Version => "2.0";

        public int Year => 1989;

        /// <summary>
        /// The setter discards its value, so the id stays fixed.
        /// </summary>
        public Guid Id { get => m_id; set { } }

        //Characteristic Value P Aw At Worst Out Position of Workpiece
        public double PercentageOutAtRefPosition { get; private set; }

        //Characteristic Value P Aw At Worst Out Position
        public double PercentageOutAtWorstPosition { get; private set; }

        //Characteristic Value P M 
        public double PercentageMeanOut { get; private set; }

        //Characteristic Value P Ab Min Out Position
        public double PercentageBestOut { get; private set; }


        public IDictionary<string, List<bool>> OutPositionStatuses { get { return m_outPositionStatuses; } }

        //Measurements outside (outliers count at worpiece position)
        public int OutAtRefPosition { get; set; }

        //Template Centre position used for the analysis
        public decimal TemplateCenter { get; set; }


        //Total Measurements outside
        public int TotalPointsOutside { get; set; }

        //Template Origin Position from the Method
        public int OriginPosition { get; set; }

        //Worst Position on the work piece
        public int WorstPosition
        {
            get
            {
                // Stored zero-based by FindWorstCaseOriginPosition and returned one-based. The
                // setter stores its value unchanged, so a value that is set reads back one higher.
                return m_WorstPosition + 1;
            }
            set
            {
                m_WorstPosition = value;
            }
        }

        //A parameter
        public double Ap { get; set; }

        //K Parameter
        public double Kp { get; set; }

        //B Parameter
        public double Bp { get; set; }

        //Magnification Unit
        public IUnit MeasurementUnit { get; set; }

        //Position Unit
        public IUnit TargetUnit { get; set; }

        /// <summary>
        /// Ap, Kp, Bp, OriginPosition, MeasurementUnit and TargetUnit must be set before this call,
        /// because the analysis reads them directly. The run data must hold the characteristic as a
        /// channel key, with one reading per target.
        /// </summary>
        public void Analyse(AnalysisTestDocument test, string characteristic)
        {
            Guard.ArgumentNotNull(test, "test");

            m_test = test;

            m_channel = characteristic;

            m_numberOfTargets = m_test.TestDoc.Method.TargetInfo.NumberOfTargets;

            m_numberOfRuns = m_test.TestDoc.Result.Runs.Count;

            m_runResults = m_test.TestDoc.Result.Runs;

            m_targets = m_test.TestDoc.Method.TargetInfo.Targets;

            List<ChannelRecord> channelRecords = new List<ChannelRecord>();

            channelRecords.Add(new ChannelRecord() { ChannelName = characteristic, TestId = m_test.TestDoc.Id });

            // The result document is created before the analysis runs. It only references this
            // instance, whose properties hold the computed values.
            AnalysisResult = new AnalysisDocument(DateTime.Now, this, channelRecords);

            PerformVDI2617TemplateAnalysis();
        }

        public void ChangeAnalysisUnits(IUnit newUnit)
        {
        }

        private void PerformVDI2617TemplateAnalysis()
        {
            // Cap for every half-width. For example, Bp=5 and Ap=2 give 4.
            m_templateMaxValue = (decimal)(this.Bp - this.Ap / 2.0);

            //Find Template Center
            TemplateCenter = CalculateTemplateCentrePosition(OriginPosition);

            //Find Points out finding
            FindTotalMeasurementsOutsideTemplate(TemplateCenter);

            //Calculates All Other Characteristics using previous calculations
            CalculateCharacteristicValues();
        }

        /// <summary>
        /// Returns the chosen centre and leaves m_templateValue filled for the given origin. The
        /// start is the mean of the sign-flipped readings at the origin target over all runs. If
        /// any reading lies outside the band there, the start moves up by the largest overshoot
        /// above. The centre then steps down, keeping the position with the fewest outliers. Needs
        /// at least one run.
        /// </summary>
        private decimal CalculateTemplateCentrePosition(int templateOriginPosition)
        {
            decimal runSum = 0;
            int runCount = 0;

            for (int i = 0; i < m_numberOfRuns; i++)
            {
                runSum = runSum + ((decimal)m_runResults[i].ChannelMeasurements[m_channel][templateOriginPosition].Value.ValueOf.ToUnit(MeasurementUnit).Quantity * m_devSignFactor);
                runCount++;
            }

            runSum /= runCount;

            decimal templatecenter = runSum;
            decimal result = runSum;

            // Resetting here lets the first counting pass record m_maxDevAbove. Later passes leave
            // it at 0.
            cnter = 0;

            FindCriticalPoint(templateOriginPosition);

            int noOfpTotal;

            int minNoOfPoints = FindExtremeandClosestPointsFromTemplateLines(templatecenter);

            if (minNoOfPoints > 0)
            {
                // Start above the mean, far enough that the reading furthest above the first band
                // would just fit.
                templatecenter += m_maxDevAbove;

                do
                {
                    cnter++;
                    noOfpTotal = FindExtremeandClosestPointsFromTemplateLines(templatecenter);

                    // Strictly fewer is required, so a tie keeps the earlier, higher centre. If no
                    // step beats the mean, the mean is returned.
                    if (noOfpTotal < minNoOfPoints)
                    {
                        minNoOfPoints = noOfpTotal;
                        result = templatecenter;
                    }

                    // Step down by the larger of the smallest gap below the upper edge and the
                    // nearest miss below the band. The loop ends once a pass finds no reading
                    // below the band, which sets m_maxDevBelow to 0.
                    templatecenter -= Math.Max(m_minDivInside, m_maxDevBelow);

                } while (m_maxDevBelow > 0);
            }

            return result;
        }

        /// <summary>
        /// Builds a band that is narrowest at the origin and widens linearly with target distance.
        /// </summary>
        private void FindCriticalPoint(int templateOriginPos)
        {
            m_templateValue = new decimal[m_numberOfTargets];

            int i;

            for (i = 0; i < m_numberOfTargets; i++)
            {
                m_templateValue[i] = m_templateMaxValue;
            }

            for (i = 0; i < m_numberOfTargets; i++)
            {
                double targetQuantity = m_targets[i].ToUnit(TargetUnit).Quantity;
                double origQuantity = m_targets[templateOriginPos].ToUnit(TargetUnit).Quantity;

                decimal tmpTemplateValue = (decimal)(Math.Abs(targetQuantity - origQuantity) * this.Kp + this.Ap / 2.0);

                // Widths above the cap keep the cap filled in by the first loop. With Kp=0.01,
                // Ap=2 and Bp=5, distance 100 gives 2 and distance 400 gives 5, so it stays at 4.
                if (!(tmpTemplateValue > m_templateMaxValue))
                {
                    m_templateValue[i] = (decimal)(Math.Abs(targetQuantity - origQuantity) * this.Kp + this.Ap / 2.0);
                }
            }
        }

        private void FindTotalMeasurementsOutsideTemplate(decimal templateCenter)
        {
            int numberOfPointsOutside;

            int targetsCounter = 0;

            m_maxOut = int.MinValue;
            m_minOut = int.MaxValue;
            m_outPositionStatuses = new Dictionary<string, List<bool>>();
            this.TotalPointsOutside = 0;

            decimal tmpTemplateValue;
            decimal devSign;
            decimal targetQuantity;

            for (targetsCounter = 0; targetsCounter < m_numberOfTargets; targetsCounter++)
            {
                tmpTemplateValue = m_templateValue[targetsCounter];

                numberOfPointsOutside = 0;

                for (int i = 0; i < m_numberOfRuns; i++)
                {
                    var run = m_test.TestDoc.Result.Runs[i];

                    // The run's list is created on its first use, so every run has a key even when
                    // no reading of that run is outside.
                    if (!m_outPositionStatuses.ContainsKey(run.ToString()))
                    {
                        m_outPositionStatuses.Add(run.ToString(), new List<bool>());
                    }

                    targetQuantity = (decimal)(m_runResults[i].ChannelMeasurements[m_channel][targetsCounter].Value.ValueOf.ToUnit(MeasurementUnit).Quantity);

                    devSign = targetQuantity * m_devSignFactor;

                    // Readings exactly on an edge count as inside.
                    if (devSign < templateCenter - tmpTemplateValue || devSign > templateCenter + tmpTemplateValue)
                    {
                        numberOfPointsOutside++;
                        m_outPositionStatuses[run.ToString()].Add(true);
                    }
                    else
                    {
                        m_outPositionStatuses[run.ToString()].Add(false);
                    }

                    // Set inside the run loop, so the value that remains is the total for the
                    // origin target after its last run.
                    if (targetsCounter == this.OriginPosition)
                    {
                        this.OutAtRefPosition = numberOfPointsOutside;
                    }
                }

                // TotalPointsOutside is reset at the start of this method, so each Analyse call
                // on one instance counts only its own readings.
                this.TotalPointsOutside += numberOfPointsOutside;
                // Smallest and largest per-target outlier counts, used for the best and worst
                // percentages.
                m_minOut = Math.Min(m_minOut, numberOfPointsOutside);
                m_maxOut = Math.Max(m_maxOut, numberOfPointsOutside);
            }
        }

        /// <summary>
        /// Counts readings outside the band for a given centre and records three distances used to
        /// step the search. These are the largest overshoot above (first pass only), the smallest
        /// miss below, and the smallest gap from an inside reading to the upper edge. Each call
        /// resets these fields first.
        /// </summary>
        private int FindExtremeandClosestPointsFromTemplateLines(decimal templateCenter)
        {
            m_maxDevAbove = 0;
            m_maxDevBelow = 1000000;
            m_minDivInside = 1000000;

            int totalPoints = 0;

            decimal tmpTemplateValue;
            decimal templateUpper;
            decimal templateLower;

            decimal devSign;

            for (int i = 0; i < m_numberOfTargets; i++)
            {
                tmpTemplateValue = m_templateValue[i];

                templateUpper = templateCenter + tmpTemplateValue;
                templateLower = templateCenter - tmpTemplateValue;

                for (int j = 0; j < m_numberOfRuns; j++)
                {
                    devSign = (decimal)(m_runResults[j].ChannelMeasurements[m_channel][i].Value.ValueOf.ToUnit(MeasurementUnit).Quantity);

                    devSign *= m_devSignFactor;

                    if (devSign > templateUpper)
                    {
                        totalPoints++;

                        if (cnter == 0)
                        {
                            m_maxDevAbove = Math.Max(m_maxDevAbove, (devSign - templateUpper));
                        }
                    }
                    else if (devSign < templateLower)
                    {
                        totalPoints++;
                        m_maxDevBelow = Math.Min(m_maxDevBelow, (templateLower - devSign));
                    }
                    else
                    {
                        // Distance to the upper edge only. It is the step that brings the nearest
                        // inside reading onto the edge when the centre moves down.
                        m_minDivInside = Math.Min(m_minDivInside, (templateUpper - devSign));
                    }
                }
            }

            // The 1000000 sentinels mean that no reading fell in that case. They become 0, and a 0
            // m_maxDevBelow ends the search loop.
            if (m_minDivInside == 1000000)
            {
                m_minDivInside = 0;
            }

            if (m_maxDevBelow == 1000000)
            {
                m_maxDevBelow = 0;
            }

            return totalPoints;
        }

        private void CalculateCharacteristicValues()
        {
            // Each percentage divides a per-target count by the run count. For example, 10 runs
            // and a worst target with 3 outliers give 30%.
            this.PercentageOutAtRefPosition = ((double)(this.OutAtRefPosition) / m_numberOfRuns) * 100.0;

            this.PercentageOutAtWorstPosition = ((((double)m_maxOut) / m_numberOfRuns)) * 100.0;

            this.PercentageBestOut = ((double)(m_minOut) / m_numberOfRuns) * 100.0;

            // Uses all readings as the base. For example, 7 outliers across 10 runs and 5 targets
            // give 14%.
            this.PercentageMeanOut = ((double)(this.TotalPointsOutside) / (this.m_numberOfRuns * m_numberOfTargets)) * 100.0;
        }

        /// <summary>
        /// Tries each target as the template origin, recomputing the band and centre each time, and
        /// counts outliers over all targets. The origin with the highest total is stored
        /// zero-based, and ties keep the earlier index. It overwrites m_templateValue and the
        /// search fields that Analyse left.
        /// </summary>
        public void FindWorstCaseOriginPosition()
        {
            decimal val;
            decimal templateCenter;
            decimal tmpTemplateValue;

            int noOfPointsOutside;
            m_worstOut = 0;
            m_WorstPosition = 0;

            for (int i = 0; i < m_numberOfTargets; i++)
            {
                templateCenter = CalculateTemplateCentrePosition(i);

                int totalOutside = 0;

                int j;

                for (j = 0; j < m_numberOfTargets; j++)
                {
                    noOfPointsOutside = 0;

                    tmpTemplateValue = m_templateValue[j];

                    var upper = (templateCenter + tmpTemplateValue);
                    var lower = (templateCenter - tmpTemplateValue);

                    for (int k = 0; k < m_numberOfRuns; k++)
                    {
                        val = (decimal)(m_runResults[k].ChannelMeasurements[m_channel][j].Value.ValueOf.ToUnit(MeasurementUnit).Quantity);

                        val *= m_devSignFactor;

                        if (val < lower || val > upper)
                        {
                            noOfPointsOutside++;
                        }
                    }

                    totalOutside += noOfPointsOutside;

                }

                // Starts from 0, so if no origin yields any outliers, position 0 remains.
                if (m_worstOut < totalOutside)
                {
                    m_worstOut = totalOutside;
                    m_WorstPosition = i;
                }

            }
        }
    }
}
