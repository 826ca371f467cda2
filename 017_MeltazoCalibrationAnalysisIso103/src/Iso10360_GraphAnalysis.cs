namespace Meltazo.Calibration.Analysis.Iso10360 {
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Runtime.CompilerServices;
    using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library;
    using Meltazo.Calibration.Valrevia.Infrastructure.Maths;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using Meltazo.Calibration.Valrevia.Model.Analysis;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Test;
    using Meltazo.Calibration.UnitService.Interface;

    /// <summary>
    /// Fits a template of half-widths around the mean deviation at an origin target, then counts
    /// the valid measurements that fall outside it at each target and in each run.
    /// </summary>
    public class Iso10360_GraphAnalysis : IAnalysisService, IAnalysisInfo, IIdentifyable
    {
        #region Fields
        
        private double m_ap;

        private double m_bp;

        private int centre = -1;
        private string m_channel;
        private double m_kp;

        private decimal m_maxDevAbove;

        private decimal m_maxDevBelow;

        private int m_maxOut;
        private Guid m_id = new Guid("5787FFDF-A2BE-43FA-84D5-0DDC5ED0D88C"); 
        private IUnit m_measurementUnit;

        private decimal m_minDivInside;

        private int m_minOut;

        private int m_numberOfRuns;

        private int m_numberOfTargets;

        private List<OutPosition> m_outAtDiffOrigins;

        private int m_outAtRefPosition;
        private IDictionary<string, List<bool>> m_outPositionStatuses;

        private double m_percentageBestOut;

        private double m_percentageMeanOout;

        private double m_percentageOutAtRefPos;

        private double m_percentageOutAtWorstPos;
        private IList<ITestRun> m_runResults;

        private Dictionary<string, MeasurementCollection> m_series;

        private IList<Measurement> m_targets;

        /// <summary>
        /// Every measured value is multiplied by -1 before it is compared, so the template is
        /// fitted to the deviations with their sign reversed.
        /// </summary>
        private int m_devSignFactor = -1;

        private IUnit m_targetUnit;

        private MeasurementCollection m_templateBottomValues;

        private decimal m_templateCenter;

        private decimal m_templateMaxValue;

        private int m_templateOriginPosition;

        private MeasurementCollection m_templateTopValues;

        private decimal[] m_templateValue;

        private AnalysisTestDocument m_test;

        private int m_totalOut;

        private MathUtility m_util;

        private int m_worstOut;

        private int m_worstPosition;
        #endregion

        public AnalysisDocument AnalysisResult
        {
            get
            {
                // Always returns null and ignores what is set, so the AnalysisDocument that
                // Analyse builds is not kept.
                return null;
            }

            set
            {

            }
        }

        /// <summary>
        /// Gets or sets the parameter Ap
        ///</summary>
        ///<value> The ap.
        ///</value>
        public double Ap
        {
            get
            {
                return this.m_ap;
            }

            set
            {
                this.m_ap = value;
            }
        }

        /// <summary>
        /// Gets or sets the parameter Bp
        ///</summary>
        ///<value> The bp.
        ///</value>
        public double Bp
        {
            get
            {
                return this.m_bp;
            }

            set
            {
                this.m_bp = value;
            }
        }

        /// <summary>
        /// Gets or sets the parameter m_id
        ///</summary>
        ///<value> The paramter corresponding to the analysis id.
        ///</value>
        public Guid Id
        {
            get
            {
                return this.m_id;
            }

            // The setter ignores the value, so the Id never changes.
            set
            {
                
            }
        }

        /// <summary>
        /// Gets or sets the parameter Kp
        ///</summary>
        ///<value> The kp.
        ///</value>
        public double Kp
        {
            get
            {
                return this.m_kp;
            }

            set
            {
                this.m_kp = value;
            }
        }

        /// <summary>
        /// Gets or sets the measurementUnit in which it is later be processed between 
        /// different machine types of different measurmeent units
        ///</summary>
        ///<value> The targetUnit.
        ///</value>
        public IUnit MeasurementUnit
        {
            get
            {
                return this.m_measurementUnit;
            }

            set
            {
                this.m_measurementUnit = value;
            }
        }

        /// <summary>
        /// Gets the Name that identifies this current analysis object (and is in relation with the current domain)
        ///</summary>
        ///<value> A string that represents the name.
        ///</value>
        public string Name
        {
            get
            {
                return "ISO 10360-1-2000";
            }
        }
        
        /// <summary>
        /// Gets the Number according to the organisation which has issued, such as {15530-3}
        ///</summary>
        ///<value> A string that represents the number.
        ///</value>
        public string Number
        {
            get
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Gets the Name which is referred as ISO 10360
        ///</summary>
        ///<value> A string that represents the organization.
        ///</value>
        public string Organization
        {
            get
            {
                return "ISO 10360";
            }
        }

        /// <summary>
        /// Gets or sets the origin position of the template for calculating the graph values.
        ///</summary>
        ///<value> An integer that represents the origin position.
        ///</value>
        public int OriginPosition
        {
            get
            {
                return this.m_templateOriginPosition;
            }

            set
            {
                this.m_templateOriginPosition = value;
            }
        }

        /// <summary>
        /// Gets or sets the Out at different origins.
        ///</summary>
        ///<value> A list of out positions.
        ///</value>
        public List<OutPosition> OutAtDiffOrigins
        {
            get
            {
                return this.m_outAtDiffOrigins;
            }

            set
            {
                this.m_outAtDiffOrigins = value;
            }
        }

        /// <summary>
        /// Gets or sets the out at reference position.
        ///</summary>
        ///<value> A integer that specify the out at reference position.
        ///</value>
        public int OutAtRefPosition
        {
            get
            {
                return this.m_outAtRefPosition;
            }

            set
            {
                this.m_outAtRefPosition = value;
            }
        }

        /// <summary>
        /// Gets the dictionary of strings, List pairs containing the runs and their statuses of being out of the target boundary
        ///</summary>
        ///<value> A dictionary of out positions.
        ///</value>
        public IDictionary<string, List<bool>> OutPositionStatuses
        {
            get
            {
                return this.m_outPositionStatuses;
            }
        }

        /// <summary>
        /// Gets the specified series measurement collection object.
        ///</summary>
        ///<value> A collection of measurements that represents the graph.
        ///</value>
        public IDictionary<string, MeasurementCollection> Series
        {
            get
            {
                // Always returns null; the m_series dictionary built during Analyse is not exposed
                // here.
                return null; 
            }
        }

        /// <summary>
        /// Gets the short name the uniquely identifies the analysis.
        ///</summary>
        ///<value> A string that represnets the name.
        ///</value>
        public string ShortName
        {
            get
            {
                return this.Name; 
            }
        }

        /// <summary>
        /// Gets the targetUnit which is the unit for the template values for target points.
        ///</summary>
        ///<value> The targetUnit.
        ///</value>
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
        /// Gets or sets the list of bottom bottom template values
        ///</summary>
        ///<value> The template values.
        ///</value>
        public MeasurementCollection TemplateBottomValues
        {
            get
            {
                return this.m_templateBottomValues;
            }

            set
            {
                this.m_templateBottomValues = value;
            }
        }

        /// <summary>
        /// Gets the template center value
        ///</summary>
        ///<value> A decimal that specifies the template center value.
        ///</value>
        public decimal TemplateCenter
        {
            get
            {
                return m_templateCenter;
            }

            set
            {
                m_templateCenter = value;
            }
        }

        /// <summary>
        /// Gets or sets the list of top template values
        ///</summary>
        ///<value> The template values.
        ///</value>
        public MeasurementCollection TemplateTopValues
        {
            get
            {
                return this.m_templateTopValues;
            }

            set
            {
                this.m_templateTopValues = value;
            }
        }

        /// <summary>
        /// Gets or sets the total number of measurements out of the template for the specified ChannelName of the Test
        ///</summary>
        ///<value> An integer that represents the total number of out positions.
        ///</value>
        public int TotalOut
        {
            get
            {
                return this.m_totalOut;
            }

            set
            {
                this.m_totalOut = value;
            }
        }

        /// <summary>
        /// Gets the version number of the current analysis class
        ///</summary>
        ///<value> A string that represents the version.
        public string Version
        {
            get
            {
                return "1";
            }
        }

        /// <summary>
        /// Gets the worst position.
        ///</summary>
        ///<value> A integer that gives the worst position.
        ///</value>
        public int WorstPosition
        {
            get
            {
                // Returns a 1-based position from the stored 0-based index, so setting 3 reads
                // back as 4.
                return this.m_worstPosition + 1;
            }
            
            set
            {
                this.m_worstPosition = value; 
            }
        }

        /// <summary>
        /// Gets the year which shows the year, the current version of the anlysis algorithm has been modified last.
        ///</summary>
        ///<value> An integer that represents the year.
        ///</value>
        public int Year
        {
            get
            {
                return 2000;
            }
        }

        /// <summary>
        /// Performs analysis according to the specs and the data.
        ///</summary>
        ///<param name="test">
        /// specified <see cref="ITestDocument"/> which contains the analysis settings to follow and data to input.
        ///</param>
        /// <param name="characteristic">
        /// Specified The characteristic.
        ///</param>
        public void Analyse(AnalysisTestDocument test, string characteristic)
        {
            this.m_test = test;
            this.m_channel = characteristic;
            this.m_util = new MathUtility(this.m_test.TestDoc, characteristic);
            this.m_series = new Dictionary<string, MeasurementCollection>();
            // Ap, Bp, Kp, the two units and OriginPosition must be set before this call, because
            // the template is computed from them straight away.
            this.m_numberOfTargets = this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets;
            this.m_numberOfRuns = this.m_test.TestDoc.Result.Runs.Count;
            this.m_runResults = this.m_test.TestDoc.Result.Runs;
            this.m_targets = this.m_test.TestDoc.Method.TargetInfo.Targets;

            // Create the analysis channel.
            var analysisRecordCollection = new List<ChannelRecord>();
            analysisRecordCollection.Add(new ChannelRecord() { ChannelName = characteristic, TestId = this.m_test.TestDoc.Id });

            this.AnalysisResult = new AnalysisDocument(DateTime.Now, this, analysisRecordCollection);

            this.PerformISO10360TemplateAnalysis();
        }

        // Not applicable for this module.
        public void ChangeAnalysisUnits(IUnit newUnit)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Tries each target as the template origin and keeps the one with the most measurements
        /// outside the template. Only a strictly larger count replaces the stored one, so ties keep
        /// the earliest index, and index 0 is kept when no measurement is ever out.
        /// </summary>
        public void FindWorstCaseOriginPosition()
        {
            m_worstOut = 0;
            m_worstPosition = 0;

            decimal templateCenter;
            decimal dev;
            decimal meas;

            for (int j = 0; j < m_numberOfTargets; j++)
            {
                // Each candidate origin recomputes the template values through FindCriticalPoint,
                // so m_templateValue afterwards holds the values for the last target tried.
                templateCenter = CalculateTemplateCentrePosition(j);
                int totalOut = 0;
                int out2 = 0;
                for (out2 = 0; out2 < m_numberOfTargets; out2++)
                {
                    int thisPositionOut = 0;
                    dev = m_templateValue[out2];
                    decimal templateMax = templateCenter + dev;
                    decimal templateMin = templateCenter - dev;
                    for (int i = 0; i < m_numberOfRuns; i++)
                    {
                        if (m_runResults[i].ChannelMeasurements[m_channel][out2].Value.Valid)
                        {
                            Measurement thisMeasurement = m_runResults[i].ChannelMeasurements[m_channel][out2].Value.ValueOf;
                            thisMeasurement = thisMeasurement.ToUnit(m_measurementUnit);
                            meas = (decimal)thisMeasurement.Quantity;
                            meas = meas * m_devSignFactor;
                            if (meas < templateMin || meas > templateMax)
                            {
                                thisPositionOut++;
                            }
                        }
                    }
                    totalOut += thisPositionOut;
                }
                if (m_worstOut < totalOut)
                {
                    m_worstOut = totalOut;
                    m_worstPosition = j;
                }
            }
        }

        private void CalculateCharacteristicValues()
        {
            // Each percentage divides by the number of runs, and the mean divides by runs times
            // targets; for example, 2 out of 5 runs gives 40.
            m_percentageOutAtRefPos = (double)OutAtRefPosition / (double)m_numberOfRuns * 100;
            m_percentageOutAtWorstPos = (double)m_maxOut / (double)m_numberOfRuns * 100;
            m_percentageBestOut = (double)m_minOut / (double)m_numberOfRuns * 100;
            // m_totalOut holds only this call's count, because FindTotalMeasurementsOutsideTemplate
            // sets it back to zero before adding to it.
            m_percentageMeanOout = (double)this.m_totalOut / (double)(this.m_numberOfRuns * m_numberOfTargets) * 100;
        }

        /// <summary>
        /// Starts from the mean of the valid readings at the origin, then moves the centre downward
        /// step by step and keeps the centre that leaves the fewest measurements out of the
        /// template.
        /// </summary>
        private decimal CalculateTemplateCentrePosition(int templateOriginPosition)
        {
            decimal mean = new decimal();
            decimal bestCentre;
            decimal iCentre;
            int dev;
            int iDev;
            int found = 0;
            for (int i = 0; i < m_numberOfRuns; i++)
            {
                if (m_runResults[i].ChannelMeasurements[m_channel][templateOriginPosition].Value.Valid)
                {
                    Measurement thisMeasurement = m_runResults[i].ChannelMeasurements[m_channel][templateOriginPosition].Value.ValueOf;
                    thisMeasurement = thisMeasurement.ToUnit(m_measurementUnit);
                    mean += (decimal)(thisMeasurement.Quantity) * m_devSignFactor;
                    found++;
                }
            }
            // If no run has a valid reading at this position, the search starts from 0.
            if (found > 0) mean = mean / found; /* Average measurement at this position */
            /* Find the max and min template values and point nearest the centre */
            bestCentre = mean;
            iCentre = mean;
            // centre == 0 marks the first evaluation, which is the only one that records
            // m_maxDevAbove.
            centre = 0;
            FindCriticalPoint(templateOriginPosition);
            dev = FindExtremeandClosestPointsFromTemplateLines(iCentre, templateOriginPosition);
            if (dev > 0)
            {
                // The search starts by raising the centre by the largest overshoot above the
                // template, then moves it down by whichever is larger, the smallest gap inside or
                // the overshoot below.
                iCentre += m_maxDevAbove;
                do
                {
                    centre++;
                    iDev = FindExtremeandClosestPointsFromTemplateLines(iCentre, templateOriginPosition);
                    if (iDev < dev)
                    {
                        dev = iDev;
                        bestCentre = iCentre; /* We found a better centre */
                    }
                    iCentre -= Math.Max(m_minDivInside, m_maxDevBelow);
                } while (m_maxDevBelow > 0);
            }

            return bestCentre;
        }

        ///<summary>
        /// The find critical point.
        ///</summary>
        ///<param name="templateOriginPos">
        /// The ref point.
        ///</param>
        private void FindCriticalPoint(int templateOriginPos)
        {
            // Each target's half-width is Kp times its distance from the origin target plus Ap/2,
            // capped at the maximum. For example, Kp 0.001, distance 100, Ap 2 gives 0.1 + 1 =
            // 1.1.
            int i = 0;
            this.m_templateValue = new decimal[m_numberOfTargets];
            for (int j = 0; j < m_numberOfTargets; j++)
            {
                // Every half-width starts at the maximum, so any target whose computed value is
                // above the cap keeps the maximum.
                this.m_templateValue[j] = m_templateMaxValue;
            }

            for (i = 0; i < m_numberOfTargets; i++)
            {
                Measurement target = m_targets[i];
                target = target.ToUnit(m_targetUnit);
                double pp1 = target.Quantity;
                target = m_targets[templateOriginPos];
                target = target.ToUnit(m_targetUnit);
                if ((decimal)((Math.Abs(pp1 - target.Quantity) * this.m_kp) + (this.m_ap / 2)) <= this.m_templateMaxValue)
                {
                    this.m_templateValue[i] = (decimal)((Math.Abs(pp1 - target.Quantity) * this.m_kp) + (this.m_ap / 2));
                }
            }
        }
        private int FindExtremeandClosestPointsFromTemplateLines(decimal templateCenter, int templateOriginPos)
        {
            int totalOut;
            decimal meas;
            m_maxDevAbove = 0;
            // 1000000 acts as "not found" for the two minimums, and CheckMinMaxBoundsDeviation
            // turns any that remain into 0.
            m_maxDevBelow = 1000000;
            m_minDivInside = 1000000;
            totalOut = 0;

            for (int j = 0; j < m_numberOfTargets; j++)
            {
                decimal thisTemplateValue = m_templateValue[j];
                decimal templateMax = templateCenter + thisTemplateValue;
                decimal templateMin = templateCenter - thisTemplateValue;
                for (int i = 0; i < m_numberOfRuns; i++)
                {
                    if (m_runResults[i].ChannelMeasurements[m_channel][j].Value.Valid)
                    {
                        Measurement thisMeasurement = m_runResults[i].ChannelMeasurements[m_channel][j].Value.ValueOf;
                        thisMeasurement = thisMeasurement.ToUnit(m_measurementUnit);
                        meas = (decimal)thisMeasurement.Quantity;
                        meas *= m_devSignFactor;
                        if (meas > templateMax)
                        {
                            totalOut++;
                            if (centre == 0)
                            {
                                // The overshoot above is recorded only on the first evaluation,
                                // because it fixes how far the search raises the centre at the
                                // start.
                                m_maxDevAbove = Math.Max(m_maxDevAbove, meas - templateMax);
                            }
                        }
                        else if (meas < templateMin)
                        {
                            totalOut++;
                            m_maxDevBelow = Math.Min(m_maxDevBelow, templateMin - meas);
                        }
                        else
                        {
                            // This is the distance to the upper line only, and it sets the size of
                            // each downward step when it is larger than m_maxDevBelow.
                            m_minDivInside = Math.Min(m_minDivInside, templateMax - meas);                            
                        }
                    }
                }
                
            }
            CheckMinMaxBoundsDeviation();
            return totalOut;
        }

        private void CheckMinMaxBoundsDeviation()
        {
            if (m_minDivInside == 1000000)
            {
                m_minDivInside = 0;
            }

            if (m_maxDevBelow == 1000000)
            {
                m_maxDevBelow = 0;
            }
        }

        ///<summary>
        /// The find total measurements out of template.
        ///</summary>
        ///<param name="templateCenter">
        /// The template center.
        ///</param>
        ///<param name="templateOriginPos">
        /// The ref point.
        ///</param>
        private void FindTotalMeasurementsOutsideTemplate(decimal templateCenter, int templateOriginPos)
        {
            int pp;
            // These start at the extremes, so the first target always replaces them; with no
            // targets they stay at int.MinValue and int.MaxValue.
            m_maxOut = int.MinValue;
            m_minOut = int.MaxValue;
            m_totalOut = 0;
            m_outPositionStatuses = new Dictionary<string, List<bool>>();
            
            for (pp = 0; pp < m_numberOfTargets; pp++)
            {
                decimal templateDev = m_templateValue[pp];
                decimal meas;
                int totalOutAtThisTarget = 0;
                for (int rr = 0; rr < m_numberOfRuns; rr++)
                {
                    ITestRun thisRun = m_test.TestDoc.Result.Runs[rr];
                    // Runs are keyed by their ToString() text, so two runs with the same text
                    // share one status list.
                    if (!m_outPositionStatuses.ContainsKey(thisRun.ToString()))
                        m_outPositionStatuses.Add(thisRun.ToString(), new List<bool>());
                    // A status is added only for a valid reading, so the lists can be shorter than
                    // the number of targets and no longer line up with target indices.
                    if (m_runResults[rr].ChannelMeasurements[m_channel][pp].Value.Valid)
                    {
                        Measurement thisMeasurement = m_runResults[rr].ChannelMeasurements[m_channel][pp].Value.ValueOf;
                        thisMeasurement = thisMeasurement.ToUnit(m_measurementUnit);
                        meas = (decimal)thisMeasurement.Quantity;
                        meas *= m_devSignFactor;
                        if ((meas < (templateCenter - templateDev)) || (meas > (templateCenter + templateDev)))
                        {
                            totalOutAtThisTarget++;
                            m_outPositionStatuses[thisRun.ToString()].Add(true);
                        }
                        else
                            m_outPositionStatuses[thisRun.ToString()].Add(false);
                    }

                    // This is checked inside the run loop, so after the last run it holds the full
                    // count for the origin target.
                    if (pp == this.m_templateOriginPosition)
                    {
                        m_outAtRefPosition = totalOutAtThisTarget;
                    }
                }

                m_totalOut += totalOutAtThisTarget;
                m_minOut = Math.Min(m_minOut, totalOutAtThisTarget);
                m_maxOut = Math.Max(m_maxOut, totalOutAtThisTarget);
            }
        }

        private void PerformISO10360TemplateAnalysis()
        {
            // The maximum half-width is Bp minus Ap/2; for example, Bp 5 and Ap 2 give 4.
            m_templateMaxValue = (decimal)(Bp - Ap / 2);
            m_templateCenter = CalculateTemplateCentrePosition(this.m_templateOriginPosition);
            // The counting uses the m_templateValue left by the centre search for this same origin
            // position.
            FindTotalMeasurementsOutsideTemplate(m_templateCenter, m_templateOriginPosition);
            CalculateCharacteristicValues();
        }
    }
}
