/*
 * Computes the VDI 3441 positioning statistics for one bidirectional channel of a test, and
 * exposes them both as graph series and as named result features. Analyse checks its inputs,
 * stores the test, builds a MathUtility for the chosen characteristic and a fresh
 * AnalysisDocument, and then calls PerformVdiAnalysis. That method runs PerformCalculations, which
 * fills one array per statistic with one slot per target through SetValuesForTargets,
 * SetDeviations and SetMinMaxValues. It then wraps the arrays as series and writes six summary
 * features through SetAnalysisFeatures. All intermediate values live in instance fields, so each
 * run overwrites the results of the one before it.
 */
using System;
using System.Collections.Generic;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Maths;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Analysis;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Vdi3341.Analysis
{
   public class AnalysisService : IAnalysisService, ISupportFeatureBrowsing
   {

      #region Private fields
      /// <summary>
      /// Per-target arrays, each reallocated in PerformCalculations with length NumberOfTargets and
      /// indexed by the zero-based target number used in SetValuesForTargets.
      /// </summary>
      private double[] forwardPositionalUncertainty;

      private double[] forwardScatter;

      private double[] forwardStdDeviationsAdd2;

      private double[] forwardStdDeviationsAdd3;

      private double[] forwardStdDeviationsSub2;

      private double[] forwardStdDeviationsSub3;
      private double[] meanDeviationsBw;
      private double[] meanDeviationsFw;
      /// <summary>
      /// Sums of reversal error and of scatter over all targets, divided by the target count at the
      /// end of PerformCalculations to give the means.
      /// </summary>
      private double meanReversal;
      private double meanScatter;
      private double[] positionalDeviations;
      private double[] reversalError;
      private double[] reversalPositionalUncertainty;
      private double[] reversalScatter;
      private double[] reversalStdDeviationsAdd2;
      private double[] reversalStdDeviationsAdd3;
      private double[] reversalStdDeviationsSub2;
      private double[] reversalStdDeviationsSub3;
      /// <summary>
      /// Combined scatter per target: the scatter factor times the sum of both directions' standard
      /// deviations; it feeds MaxScatter and MeanScatter but is not added as a series.
      /// </summary>
      private double[] scatter;
      private double[] stdDeviationsBw;
      private double[] stdDeviationsFw;
      #endregion Private fields


      #region Public constructors

      /// <summary>
      /// Initializes a new instance of the AnalysisService class.
      /// </summary>
      public AnalysisService(IStringService stringService)
      {
         // The default factor of 3 multiplies the summed standard deviations in
         // SetValuesForTargets; the plus and minus 2s and 3s bands in SetDeviations use fixed
         // multipliers and do not read it.
         m_scatterFactor = 3;
         m_meanDevSign = 1;
         m_stringService = stringService;
      }
      #endregion Public constructors
      #region Private fields

      /// <summary>
      /// Fixed identifier that Id returns until a caller assigns another.
      /// </summary>
      private Guid m_id = new Guid("53a80ae7-f8b1-4c8e-a110-4b7dc68e13f2");
      private string m_name = "VDI 3441";
      private string m_organization = "VDI 3441";
      private string m_version = "2";
      private int m_year = 1977;
      #endregion Private fields

      #region Public properties


      /// <summary>
      /// Gets the list of feature resource keys. 
      /// </summary>
      public IList<string> AnalysisFeatureList
      {
         get
         {
            // A new list is built on each read, so a caller that edits it changes nothing here;
            // its six keys are the same ones SetAnalysisFeatures writes into
            // AnalysisResult.Results.
            List<string> returnValue = new List<string> { FeatureNames.MaxReversal, FeatureNames.MaxScatter, FeatureNames.MeanReversal, FeatureNames.MeanScatter, FeatureNames.PositionalUncertainty, FeatureNames.PositionalDeviation };
            return returnValue;
         }
      }

      /// <summary>
      /// Gets or sets the analysis results document.
      /// </summary>
      public AnalysisDocument AnalysisResult { get; set; }

      /// <summary>
      /// Global identifier for the analysis.
      /// </summary>
      public Guid Id
      {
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
      /// Gets or sets sign of deviation to keep VDI 3441 graphs starting from 0 - in case of movement to another point that was 0 as a starting point
      /// </summary>
      public int MeanDevSign
      {
         get { return m_meanDevSign; }
         set { m_meanDevSign = value; }
      }

      /// <summary>
      /// The name of the analysis for display.
      /// </summary>
      public string Name
      {
         get
         {
            return m_name;
         }

         protected set
         {
            m_name = value;
         }
      }

      public string Number
      {
         get
         {
            return string.Empty;
         }
      }
      /// <summary>
      /// The analysis governing bodies organization.
      /// </summary>
      public string Organization
      {
         get
         {
            return m_organization;
         }

         protected set
         {
            m_organization = value;
         }
      }
      /// <summary>
      /// Gets or sets scatter factor 
      /// </summary>
      public int ScatterFactor
      {
         // Read during each calculation, so a change takes effect at the next PerformVdiAnalysis
         // call.
         get { return m_scatterFactor; }
         set { m_scatterFactor = value; }
      }

      /// <summary>
      /// Contains the result of the method expressed as a series of measurements.
      /// </summary>
      public IDictionary<string, MeasurementCollection> Series
      {
         get
         {
            // Null until the first PerformVdiAnalysis; each run replaces the dictionary with a new
            // one, so a reference taken earlier keeps the old series.
            return m_series;
         }
      }

      /// <summary>
      /// The short name for the analysis for display.
      /// </summary>
      public string ShortName
      {
         get
         {
            return "VDI Plot";
         }
      }

      /// <summary>
      /// Gets or sets the target unit.
      /// </summary>
      public IUnit TargetUnit
      {
         get
         {
            // Overwritten from SettingsManager at the start of every calculation, so a value set
            // from outside is replaced before it is used.
            return m_targetUnit;
         }
         set
         {
            m_targetUnit = value;
         }
      }

      /// <summary>
      /// The analysis specification number (not 'edition').
      /// </summary>
      public string Version
      {
         get
         {
            return m_version;
         }

         protected set
         {
            m_version = value;
         }
      }

      /// <summary>
      /// The issue number of the analysis specification.
      /// </summary>
      public int Year
      {
         get
         {
            return m_year;
         }

         protected set
         {
            m_year = value;
         }
      }

      /// <summary>
      /// Created anew by each Analyse call for that test and characteristic; PerformVdiAnalysis
      /// relies on it being set.
      /// </summary>
      protected MathUtility MathUtility { get; set; }

      protected IUnit MeasuredUnit
      {
         get
         {
            return m_measuredUnit;
         }
         set
         {
            m_measuredUnit = value;
         }
      }

      protected AnalysisTestDocument Test
      {
         get
         {
            return m_test;
         }
         set
         {
            m_test = value;
         }
      }
      #endregion Public properties

      #region Public methods

      /// <summary>
      /// Analyses the test using the analysis interface.
      /// </summary>
      /// <param name="test">Test to analyse.</param>
      /// <param name="characteristic">Characteristic under test.</param>
      public virtual void Analyse(AnalysisTestDocument test, string characteristic)
      {
         // Both guards run before the direction check, which dereferences test.TestDoc.Method.
         Guard.ArgumentNotNull(test, "test");
         Guard.ArgumentNotNull(test.TestDoc, "test.TestDoc");

         // The analysis needs both directions (indexes 0 and 1 in the MathUtility calls), so a
         // one-way test is rejected with a localised message before any field changes.
         if (test.TestDoc.Method.TargetInfo.IsBidirectional == false)
         {
            
            throw new ArgumentException(m_stringService.GetString("VDI3441OnlyforBiDirMessage"));
         }
         m_test = test;
         // The same characteristic names the single channel recorded in the result document and
         // the channel whose unit becomes the measured unit.
         MathUtility = new MathUtility(test.TestDoc, characteristic);

         List<ChannelRecord> channels = new List<ChannelRecord>();
         channels.Add(new ChannelRecord() { ChannelName = characteristic, TestId = test.TestDoc.Id });
         // A new document per call, stamped with local time, so features from an earlier Analyse
         // are not carried over.
         AnalysisResult = new AnalysisDocument(DateTime.Now, this, channels);
         m_measuredUnit = test.TestDoc.Channels[characteristic].Unit;
         PerformVdiAnalysis();
      }

      /// <summary>
      /// Converts each stored feature value in place to newUnit and leaves entries that are not
      /// AnalysisFeature instances as they are. The series and m_measuredUnit are untouched, so the
      /// graphs stay in the measured unit. AnalysisResult must already exist, so Analyse has to run
      /// first.
      /// </summary>
      public void ChangeAnalysisUnits(IUnit newUnit)
      {
         foreach (IAnalysisFeature item in AnalysisResult.Results.Values)
         {
            AnalysisFeature feature = item as AnalysisFeature;
            if (feature != null)
            {
               feature.Value = item.Value.ToUnit(newUnit);
            }
         }
      }

      /// <summary>
      /// Performs VDI analysis. It must be called explicitly after Analyse method when we want to perform analysis once more with the same input data.
      /// </summary>
      public void PerformVdiAnalysis()
      {
         // The calculations must come first: the series below wrap the arrays that this call
         // reallocates, and SetAnalysisFeatures reads the extremes it computes.
         PerformCalculations();

         // Dictionary.Add throws on a repeated key, so every GraphSeriesNames value used here must
         // stay distinct.
         m_series = new Dictionary<string, MeasurementCollection>();
         m_series.Add(GraphSeriesNames.FwStandardDeviations, new MeasurementCollection(stdDeviationsFw, m_measuredUnit));
         m_series.Add(GraphSeriesNames.FwMeanAdd3S, new MeasurementCollection(forwardStdDeviationsAdd3, m_measuredUnit));
         m_series.Add(GraphSeriesNames.FwMeanSub3S, new MeasurementCollection(forwardStdDeviationsSub3, m_measuredUnit));
         m_series.Add(GraphSeriesNames.FwMeanAdd2S, new MeasurementCollection(forwardStdDeviationsAdd2, m_measuredUnit));
         m_series.Add(GraphSeriesNames.FwMeanSub2S, new MeasurementCollection(forwardStdDeviationsSub2, m_measuredUnit));
         // The forward and reverse positional scatter series hold the upper and lower scatter
         // limits from SetValuesForTargets, not the combined scatter array.
         m_series.Add(GraphSeriesNames.FwPositionalScatter, new MeasurementCollection(forwardScatter, m_measuredUnit));
         m_series.Add(GraphSeriesNames.FwMeanDeviations, new MeasurementCollection(meanDeviationsFw, m_measuredUnit));
         m_series.Add(GraphSeriesNames.BwStandardDeviations, new MeasurementCollection(stdDeviationsBw, m_measuredUnit));
         m_series.Add(GraphSeriesNames.BwMeanAdd3S, new MeasurementCollection(reversalStdDeviationsAdd3, m_measuredUnit));
         m_series.Add(GraphSeriesNames.BwMeanSub3S, new MeasurementCollection(reversalStdDeviationsSub3, m_measuredUnit));
         m_series.Add(GraphSeriesNames.BwMeanAdd2S, new MeasurementCollection(reversalStdDeviationsAdd2, m_measuredUnit));
         m_series.Add(GraphSeriesNames.BwMeanSub2S, new MeasurementCollection(reversalStdDeviationsSub2, m_measuredUnit));
         m_series.Add(GraphSeriesNames.BwMeanDeviations, new MeasurementCollection(meanDeviationsBw, m_measuredUnit));
         m_series.Add(GraphSeriesNames.BwPositionalScatter, new MeasurementCollection(reversalScatter, m_measuredUnit));
         m_series.Add(GraphSeriesNames.PositionalDeviations, new MeasurementCollection(positionalDeviations, m_measuredUnit));
         // SetAnalysisFeatures sets keys in the results dictionary, so calling PerformVdiAnalysis
         // again without a new Analyse call replaces the earlier features in the same document.
         SetAnalysisFeatures();
         
      }
      private void PerformCalculations()
      {
         // Every accumulator is reset here so that a repeated PerformVdiAnalysis starts from
         // scratch; maxima start at double.MinValue and minima at double.MaxValue, so the first
         // target always replaces them.
         int numTargs = m_test.TestDoc.Method.TargetInfo.NumberOfTargets;
         maxReversalError = double.MinValue;
         maxScatter = double.MinValue;
         maxPositionalUncertainty = double.MinValue;
         maxPositionalDeviation = double.MinValue;
         minPositionalUncertainty = double.MaxValue;
         minPositionalDeviation = double.MaxValue;
         meanReversal = 0;
         meanScatter = 0;

         // Initialise arrays
         meanDeviationsFw = new double[numTargs];
         meanDeviationsBw = new double[numTargs];
         stdDeviationsFw = new double[numTargs];
         stdDeviationsBw = new double[numTargs];
         scatter = new double[numTargs];
         forwardStdDeviationsAdd3 = new double[numTargs];
         reversalStdDeviationsAdd3 = new double[numTargs];
         forwardStdDeviationsSub3 = new double[numTargs];
         reversalStdDeviationsSub3 = new double[numTargs];
         forwardStdDeviationsAdd2 = new double[numTargs];
         reversalStdDeviationsAdd2 = new double[numTargs];
         forwardStdDeviationsSub2 = new double[numTargs];
         reversalStdDeviationsSub2 = new double[numTargs];
         forwardPositionalUncertainty = new double[numTargs];
         reversalPositionalUncertainty = new double[numTargs];
         reversalError = new double[numTargs];
         forwardScatter = new double[numTargs];
         reversalScatter = new double[numTargs];
         positionalDeviations = new double[numTargs];

         List<double> targets = new List<double>();
         ITestMethod method = m_test.TestDoc.Method;

         // User can choose which target unit is used for analysis. We had to get the targetUnit so we can convert targets where necessary.

         int targetUnitCounter;
         // The target unit must be fetched before SetValuesForTargets, which converts each target
         // to it; the counter output is not used further.
         m_targetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test.TestDoc, out targetUnitCounter);
         SetValuesForTargets(numTargs, method, targets);
         // Ranges across all targets: positional uncertainty runs from the lowest lower scatter
         // limit to the highest upper scatter limit, and positional deviation from the lowest to
         // the highest average of the two directional means.
         positionalUncertainty = maxPositionalUncertainty - minPositionalUncertainty;
         positionalDeviation = maxPositionalDeviation - minPositionalDeviation;
         // With zero targets this is 0 divided by 0, which yields NaN for both means.
         meanReversal /= numTargs;
         meanScatter /= numTargs;
      }

      private void SetValuesForTargets(int numTargs, ITestMethod method, List<double> targets)
      {
         for (int target = 0; target < numTargs; target++)
         {
            Measurement targetValue = method.TargetInfo.Targets[target];

            targets.Add(targetValue.ToUnit(TargetUnit).Quantity);
            // Direction 0 is stored as forward and direction 1 as backward, and both means are
            // scaled by m_meanDevSign.
            meanDeviationsFw[target] = MathUtility.GetMeanDeviation(target, 0) * m_meanDevSign;
            meanDeviationsBw[target] = MathUtility.GetMeanDeviation(target, 1) * m_meanDevSign;
            // For a sign of 1 or -1, multiplying the stored mean by the sign again gives back the
            // value MathUtility returned; with sign -1, a mean of 0.004 is stored as -0.004 and
            // passed here as 0.004.
            stdDeviationsFw[target] = MathUtility.GetStdDeviation(target, meanDeviationsFw[target] * m_meanDevSign, 0);
            stdDeviationsBw[target] = MathUtility.GetStdDeviation(target, meanDeviationsBw[target] * m_meanDevSign, 1);
            SetDeviations(target);
            // Example: with a forward mean of 0.010 and a backward mean of 0.004, the positional
            // deviation is 0.007 and the reversal error is 0.006; with standard deviations of
            // 0.001 and 0.002 and factor 3, the scatter is 0.009.
            positionalDeviations[target] = (meanDeviationsFw[target] + meanDeviationsBw[target]) / 2;
            reversalError[target] = Math.Abs(meanDeviationsFw[target] - meanDeviationsBw[target]);
            meanReversal += reversalError[target];
            scatter[target] = m_scatterFactor * (stdDeviationsFw[target] + stdDeviationsBw[target]);
            meanScatter += scatter[target];
            // Continuing the example, the upper limit is 0.007 + (0.006 + 0.009) / 2 = 0.0145 and
            // the lower limit is 0.007 - 0.0075 = -0.0005.
            forwardScatter[target] = positionalDeviations[target] + ((reversalError[target] + scatter[target]) / 2d);
            reversalScatter[target] = positionalDeviations[target] - ((reversalError[target] + scatter[target]) / 2d);
            // Adding and subtracting half the reversal error to the average gives the larger and
            // the smaller of the two directional means: 0.010 and 0.004 in the example.
            forwardPositionalUncertainty[target] = positionalDeviations[target] + (reversalError[target] / 2);
            reversalPositionalUncertainty[target] = positionalDeviations[target] - (reversalError[target] / 2);

            // Must run after every per-target value above is set, because it compares them against
            // the running extremes.
            SetMinMaxValues(target);
         }
      }
      /// <summary>
      /// Strict comparisons keep the first target on ties, so the reported target number is the
      /// lowest index that reaches the extreme. Target numbers are zero-based and are not reset
      /// between runs; they change only when a target beats the current extreme.
      /// </summary>
      private void SetMinMaxValues(int target)
      {
         // Set the maximum reversal based on the  simple worst case approach.
         if (maxReversalError < reversalError[target])
         {
            maxReversalTargetNo = target;
            maxReversalError = reversalError[target];
         }
         if (maxScatter < scatter[target])
         {
            maxScatterTargetNo = target;
            maxScatter = scatter[target];
         }
         // Calculate max and min positional uncertainty
         if (maxPositionalUncertainty < forwardScatter[target])
         {
            maxPosUTargetNo = target;
            maxPositionalUncertainty = forwardScatter[target];
         }
         // The lower bound of positional uncertainty comes from the lower scatter limit, so the
         // range spans both scatter envelopes.
         if (minPositionalUncertainty > reversalScatter[target])
         {
            minPosUTargetNo = target;
            minPositionalUncertainty = reversalScatter[target];
         }
         if (maxPositionalDeviation < positionalDeviations[target])
         {
            maxPosDevTargetNo = target;
            maxPositionalDeviation = positionalDeviations[target];
         }
         if (minPositionalDeviation > positionalDeviations[target])
         {
            minPosDevTargetNo = target;
            minPositionalDeviation = positionalDeviations[target];
         }

      }
      /// <summary>
      /// Builds the plus and minus 2s and 3s bands around each direction's mean deviation with
      /// fixed multipliers that ScatterFactor does not affect; a mean of 0.010 with s of 0.001
      /// gives 0.013, 0.007, 0.012 and 0.008.
      /// </summary>
      private void SetDeviations(int target)
      {
         // Scatter factors
         double stdDevFw3 = 3 * stdDeviationsFw[target];
         double stdDevBw3 = 3 * stdDeviationsBw[target];
         double stdDevFw2 = 2 * stdDeviationsFw[target];
         double stdDevBw2 = 2 * stdDeviationsBw[target];

         // Series
         forwardStdDeviationsAdd3[target] = meanDeviationsFw[target] + stdDevFw3;
         forwardStdDeviationsSub3[target] = meanDeviationsFw[target] - stdDevFw3;
         forwardStdDeviationsAdd2[target] = meanDeviationsFw[target] + stdDevFw2;
         forwardStdDeviationsSub2[target] = meanDeviationsFw[target] - stdDevFw2;
         reversalStdDeviationsAdd3[target] = meanDeviationsBw[target] + stdDevBw3;
         reversalStdDeviationsSub3[target] = meanDeviationsBw[target] - stdDevBw3;
         reversalStdDeviationsAdd2[target] = meanDeviationsBw[target] + stdDevBw2;
         reversalStdDeviationsSub2[target] = meanDeviationsBw[target] - stdDevBw2;
      }
      private void SetAnalysisFeatures()
      {
         // Reversal errors are absolute values, so the sentinel survives only when no target
         // raised it, as with zero targets; it is then reported as NaN rather than as the large
         // negative start value.
         if (maxReversalError == double.MinValue)
         {
            maxReversalError = double.NaN;
         }

         // Each feature is stored in the measured unit, which ChangeAnalysisUnits can convert
         // later; the indexer assignment overwrites any feature already under that key.
         Measurement localMaximumReversalError = new Measurement(maxReversalError, m_measuredUnit);
         AnalysisFeature localMaximumReversal = new AnalysisFeature(FeatureNames.MaxReversal, m_measuredUnit, localMaximumReversalError.ToUnit(m_measuredUnit).Quantity);
         localMaximumReversal.MaxTargetNumber = maxReversalTargetNo;
         AnalysisResult.Results[FeatureNames.MaxReversal] = localMaximumReversal;

         Measurement localMaximumScatterError = new Measurement(maxScatter, m_measuredUnit);
         AnalysisFeature localMaximumScatter = new AnalysisFeature(FeatureNames.MaxScatter, m_measuredUnit, localMaximumScatterError.ToUnit(m_measuredUnit).Quantity);
         localMaximumScatter.MaxTargetNumber = maxScatterTargetNo;
         AnalysisResult.Results[FeatureNames.MaxScatter] = localMaximumScatter;

         // The means are averages over all targets, so they carry no target number.
         Measurement localMeanReversalError = new Measurement(meanReversal, m_measuredUnit);
         AnalysisFeature localMeanReversal = new AnalysisFeature(FeatureNames.MeanReversal, m_measuredUnit, localMeanReversalError.ToUnit(m_measuredUnit).Quantity);
         AnalysisResult.Results[FeatureNames.MeanReversal] = localMeanReversal;

         Measurement localMeanScatterError = new Measurement(meanScatter, m_measuredUnit);
         AnalysisFeature localMeanScatter = new AnalysisFeature(FeatureNames.MeanScatter, m_measuredUnit, localMeanScatterError.ToUnit(m_measuredUnit).Quantity);
         AnalysisResult.Results[FeatureNames.MeanScatter] = localMeanScatter;

         // Uncertainty and deviation are ranges, so both the target giving the maximum and the one
         // giving the minimum are recorded.
         Measurement localPositionalUncertaintyError = new Measurement(positionalUncertainty, m_measuredUnit);
         AnalysisFeature localPositionalUncertainty = new AnalysisFeature(FeatureNames.PositionalUncertainty, m_measuredUnit, localPositionalUncertaintyError.ToUnit(m_measuredUnit).Quantity);
         localPositionalUncertainty.MaxTargetNumber = maxPosUTargetNo;
         localPositionalUncertainty.MinTargetNumber = minPosUTargetNo;
         AnalysisResult.Results[FeatureNames.PositionalUncertainty] = localPositionalUncertainty;

         Measurement localPositionalDeviationError = new Measurement(positionalDeviation, m_measuredUnit);
         AnalysisFeature localPositionalDeviation = new AnalysisFeature(FeatureNames.PositionalDeviation, m_measuredUnit, localPositionalDeviationError.ToUnit(m_measuredUnit).Quantity);
         localPositionalDeviation.MaxTargetNumber = maxPosDevTargetNo;
         localPositionalDeviation.MinTargetNumber = minPosDevTargetNo;
         AnalysisResult.Results[FeatureNames.PositionalDeviation] = localPositionalDeviation;
      }
      #endregion Public methods



      #region Private fields
      /// <summary>
      /// Running extremes and the zero-based targets where they occur; every value here is reset at
      /// the start of each calculation except the target numbers.
      /// </summary>
      private int maxPosDevTargetNo;
      private double maxPositionalDeviation = Double.MinValue;
      private int maxPosUTargetNo;
      private double maxPositionalUncertainty = Double.MinValue;
      private double maxReversalError = Double.MinValue;
      private int maxReversalTargetNo;
      private double maxScatter = Double.MinValue;
      private int maxScatterTargetNo;
      private int minPosDevTargetNo;
      private double minPositionalDeviation = Double.MaxValue;
      private int minPosUTargetNo;
      private double minPositionalUncertainty = Double.MaxValue;
      /// <summary>
      /// Ranges derived at the end of PerformCalculations from the extremes above.
      /// </summary>
      private double positionalDeviation;
      private double positionalUncertainty;
      private int m_meanDevSign = 1;
      private IUnit m_measuredUnit;
      private int m_scatterFactor;
      private Dictionary<string, MeasurementCollection> m_series;
      private IUnit m_targetUnit;
      private AnalysisTestDocument m_test;
      private readonly IStringService m_stringService;
      #endregion Private fields
   }
}
