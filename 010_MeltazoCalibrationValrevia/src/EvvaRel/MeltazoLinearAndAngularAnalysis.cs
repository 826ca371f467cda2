/*
 * Computes accuracy and repeatability features for one measured channel of a calibration test
 * document and stores them in an AnalysisDocument. Analyse passes the test through
 * PreprocessInput, saves the characteristic, the working document and the channel's unit in
 * fields, then chooses the bidirectional or unidirectional calculation from the test's target
 * info. Both calculations read each run's measured error at each target and track the highest and
 * lowest error for that target. They then fold these into overall extremes and the largest
 * per-target spreads, recording the run and target indices where each occurs. The calculation
 * methods read only these fields, so Analyse must set them before either one runs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.Model.Analysis;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;

namespace Meltazo.Calibration.Valrevia.EvvaRel
{
    public class MeltazoLinearAndAngularAnalysis : IAnalysisService, IAnalysisInfo, IIdentifyable, ISupportFeatureBrowsing
    {
        #region Private members
        /// <summary>
        /// Key used to look up each run's ChannelMeasurements; set by Analyse before any
        /// calculation reads it.
        /// </summary>
        private string m_charId;
        /// <summary>
        /// Every AnalysisFeature built by the calculations is created in this unit.
        /// </summary>
        private IUnit m_measuredUnit;
        private IStringService m_stringService;
        /// <summary>
        /// Document returned by PreprocessInput; all calculation methods read targets, runs and
        /// measurements from it.
        /// </summary>
        private AnalysisTestDocument m_test;
        #endregion

        #region Constructor
        public MeltazoLinearAndAngularAnalysis(IStringService stringService)
        {
            m_stringService = stringService;
        }
        #endregion

        #region IAnalysisService Members

        #region IAnalysisInfo Members

        public IList<string> AnalysisFeatureList
        {
            get
            {
                // A new list is built on each read, and its four names are the same keys the
                // calculations add to AnalysisResult.Results.
                return new List<string>()
                {
                    "OverallAccuracy",
                    "FwRep",
                    "BwRep",
                    "BidirectionalRepeatability"
                };
            }
        }

        /// <summary>
        /// Null until Analyse runs; each call replaces it with a new document.
        /// </summary>
        public Model.Analysis.AnalysisDocument AnalysisResult
        {
            get;
        
            set;
        }
      
        public Guid Id
        {
            // The getter always returns Guid.Empty, and the setter discards the assigned value.
            get { return Guid.Empty; }
            set { }
        }
  
        public string Name
        {
            get { return "Meltazo Analysis"; }
        }
      
        public string Number
        {
            get { return ""; }
        }
       
        public string Organization
        {
            get { return "Meltazo plc"; }
        }
        
        public IDictionary<string, MeasurementCollection> Series
        {
            get { return null; }
        }
        
        public string ShortName
        {
            // Looked up through the string service on every read rather than cached.
            get { return m_stringService.GetString("GraphPlotTitle"); }
        }

        public AnalysisTestDocument TestDocument
        {
            // Null before Analyse; afterwards it is the preprocessed document, which a subclass
            // may make different from the one passed in.
            get { return m_test; }
        }
        
        public string Version
        {
            get { return ""; }
        }
       
        public int Year
        {
            get { return 2012; }
        }
        
        /// <summary>
        /// Throws ArgumentException when test is null; characteristic must name a channel in test's
        /// Channels and a key in every run's ChannelMeasurements.
        /// </summary>
        public void Analyse(AnalysisTestDocument test, string characteristic)
        {
            if (test == null)
            {
                throw new ArgumentException(m_stringService.GetString("NullTestDocumentMessage"));
            }


            // These two fields must be assigned before the calculation methods run, because those
            // methods read only the fields.
            m_test = PreprocessInput(test, characteristic);
            m_charId = characteristic;
            List<ChannelRecord> channels = new List<ChannelRecord>();
            // The channel record and its TestId come from the caller's document, not from the
            // preprocessed one.
            channels.Add(new ChannelRecord()
            {
                ChannelName = characteristic, 
                TestId = test.TestDoc.Id
            });

            AnalysisResult = new AnalysisDocument(DateTime.Now, this, channels);
            // The unit is also read from the caller's document rather than m_test.
            m_measuredUnit = test.TestDoc.Channels[characteristic].Unit;
            // The direction choice uses the preprocessed document's target info.
            if (m_test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                CalculateBidirectionalAnalysis();                
            }
            else
            {
                CalculateUnidirectionalAnalysis();
            }
        }
       

        /// <summary>
        /// Results stay in the unit taken from the channel when Analyse ran.
        /// </summary>
        public void ChangeAnalysisUnits(IUnit newUnit)
        {
            //no implementation as there is no requirement to change the units
        }

        #endregion
        #endregion

        /// <summary>
        /// Processes the input test document.
        /// This method could be overridden by subclasses to add processing for different types of test i.e. threshold and transition tests which are not simple runs 
        /// </summary>
        /// <param name="test">The test.</param>
        /// <param name="characteristic">The characteristic.</param>
        /// <returns></returns>
        protected virtual AnalysisTestDocument PreprocessInput(AnalysisTestDocument test, string characteristic)
        {
            // The base version returns the same object, so m_test and the caller's document are
            // one instance unless a subclass returns another.
            return test;
        }

        /// <summary>
        /// Folds one target's forward and reverse extremes into the running overall extremes and
        /// largest spreads. Because the spread refs start at double.MinValue, the first target
        /// always sets both repeatability features, and the strict comparisons keep the earliest
        /// target on ties.
        /// </summary>
        private static void SetRepeatability(AnalysisFeature featOverallAccuracy,
            AnalysisFeature featForwardRepeatability,
            AnalysisFeature featReverseRepeatability,
            AnalysisFeature featBidirectionalRepeatability,
            ref double maxError,
            ref double minError,
            double fwdTargetMaxError,
            double fwdTargetMinError,
            double reverseTargetMaxErr,
            double reverseTargetMinErr,
            ref double fwdSpread,
            ref double reverseSpread,
            int target,
            int minDFTRunNumber,
            int minDBTRunNumber,
            int maxDFTRunNumber,
            int maxDBTRunNumber)
        {
            if (fwdTargetMaxError > maxError)
            {
                maxError = fwdTargetMaxError;
                featOverallAccuracy.MaxRunNumber = maxDFTRunNumber;
                featOverallAccuracy.MaxTargetNumber = target;
            }

            if (fwdTargetMinError < minError)
            {
                minError = fwdTargetMinError;
                featOverallAccuracy.MinRunNumber = minDFTRunNumber;
                featOverallAccuracy.MinTargetNumber = target;
            }

            // Example: forward errors of 1 and 3 at this target give a spread of 2, which replaces
            // any smaller spread from earlier targets.
            double curFwdSpread = fwdTargetMaxError - fwdTargetMinError;
            if (curFwdSpread > fwdSpread)
            {
                fwdSpread = curFwdSpread;
                featForwardRepeatability.Value = featForwardRepeatability.Value.ModifyQuantity(curFwdSpread);
                // Only the forward feature gets a Position, which is the target's lowest forward
                // error.
                featForwardRepeatability.Position = fwdTargetMinError;
                featForwardRepeatability.MinTargetNumber = target;
                featForwardRepeatability.MinRunNumber = minDFTRunNumber;
                featForwardRepeatability.MaxTargetNumber = target;
                featForwardRepeatability.MaxRunNumber = maxDFTRunNumber;
            }

            if (reverseTargetMaxErr > maxError)
            {
                maxError = reverseTargetMaxErr;
                featOverallAccuracy.MaxRunNumber = maxDBTRunNumber;
                featOverallAccuracy.MaxTargetNumber = target;
            }

            if (reverseTargetMinErr < minError)
            {
                minError = reverseTargetMinErr;
                featOverallAccuracy.MinRunNumber = minDBTRunNumber;
                featOverallAccuracy.MinTargetNumber = target;
            }

            double curReverseSpread = reverseTargetMaxErr - reverseTargetMinErr;
            if (curReverseSpread > reverseSpread)
            {
                reverseSpread = curReverseSpread;
                featReverseRepeatability.Value = featReverseRepeatability.Value.ModifyQuantity(curReverseSpread);

                featReverseRepeatability.MinTargetNumber = target;
                featReverseRepeatability.MinRunNumber = minDBTRunNumber;
                featReverseRepeatability.MaxTargetNumber = target;
                featReverseRepeatability.MaxRunNumber = maxDBTRunNumber;
            }

            // Example: forward errors 1 to 3 and reverse errors 2 to 5 give a bidirectional spread
            // of 5 - 1 = 4.
            double curBiDirSpread = (Math.Max(fwdTargetMaxError, reverseTargetMaxErr) - Math.Min(fwdTargetMinError, reverseTargetMinErr));
            BidirectionalRepeatabilityMAxMinRunNumber(featBidirectionalRepeatability, fwdTargetMaxError, fwdTargetMinError, reverseTargetMaxErr, reverseTargetMinErr, target, minDFTRunNumber, minDBTRunNumber, maxDFTRunNumber, maxDBTRunNumber, curBiDirSpread);
        }

        private static void BidirectionalRepeatabilityMAxMinRunNumber(AnalysisFeature featBidirectionalRepeatability, double fwdTargetMaxError, double fwdTargetMinError, double reverseTargetMaxErr, double reverseTargetMinErr, int target, int minDFTRunNumber, int minDBTRunNumber, int maxDFTRunNumber, int maxDBTRunNumber, double curBiDirSpread)
        {
            // Compared against the feature's stored quantity, which starts at 0, so only a
            // positive spread replaces it and the earliest target wins a tie.
            if (curBiDirSpread > featBidirectionalRepeatability.Value.Quantity)
            {
                featBidirectionalRepeatability.Value = featBidirectionalRepeatability.Value.ModifyQuantity(curBiDirSpread);

                featBidirectionalRepeatability.MaxTargetNumber = target;
                featBidirectionalRepeatability.MinTargetNumber = target;

                // When the forward and reverse maxima are equal, the reverse run is recorded; the
                // same holds for equal minima below.
                if (fwdTargetMaxError > reverseTargetMaxErr)
                {
                    featBidirectionalRepeatability.MaxRunNumber = maxDFTRunNumber;
                }
                else
                {
                    featBidirectionalRepeatability.MaxRunNumber = maxDBTRunNumber;
                }

                if (fwdTargetMinError < reverseTargetMinErr)
                {
                    featBidirectionalRepeatability.MinRunNumber = minDFTRunNumber;
                }
                else
                {
                    featBidirectionalRepeatability.MinRunNumber = minDBTRunNumber;
                }
            }
        }

        /// <summary>
        /// Calculates the bidirectional analysis.
        /// </summary>
        private void CalculateBidirectionalAnalysis()
        {
            AnalysisFeature featOverallAccuracy = new AnalysisFeature(m_measuredUnit, 0) { Name = "OverallAccuracy" };
            // These two start at double.MinValue, but their quantities are overwritten as soon as
            // a target's spread exceeds the MinValue-seeded running spreads.
            AnalysisFeature featForwardRepeatability = new AnalysisFeature(m_measuredUnit, double.MinValue) { Name = "FwRep" };
            AnalysisFeature featReverseRepeatability = new AnalysisFeature(m_measuredUnit, double.MinValue) { Name = "BwRep" };
            AnalysisFeature featBidirectionalRepeatability = new AnalysisFeature(m_measuredUnit, 0) { Name = "BidirectionalRepeatability" };
           
            double maxError, minError;
            // Leaves maxError and minError as the highest and lowest errors over all targets and
            // both directions.
            SetRunAndTargetNumberOfTargets(featOverallAccuracy, featForwardRepeatability, featReverseRepeatability, featBidirectionalRepeatability, out maxError, out minError);                  
 
            // Overall accuracy is the full error band across every target and both directions.
            featOverallAccuracy.Value = featOverallAccuracy.Value.ModifyQuantity(maxError - minError);

            AnalysisResult.Results.Clear();
            AnalysisResult.Results.Add("OverallAccuracy", featOverallAccuracy);
            // Repeatability per direction needs at least two runs in each direction, so these
            // features are left out otherwise.
            if (m_test.TestDoc.Method.TargetInfo.NumberOfRuns >= 2)
            {
                 AnalysisResult.Results.Add("FwRep", featForwardRepeatability);
                 AnalysisResult.Results.Add("BwRep", featReverseRepeatability);
            }

            AnalysisResult.Results.Add("BidirectionalRepeatability", featBidirectionalRepeatability);

        }

        private void SetRunAndTargetNumberOfTargets(AnalysisFeature featOverallAccuracy, AnalysisFeature featForwardRepeatability, AnalysisFeature featReverseRepeatability, AnalysisFeature featBidirectionalRepeatability, out double maxError, out double minError)
        {
            // The extremes are seeded so that the first real error replaces them.
            maxError = double.MinValue;
            minError = double.MaxValue;
            double fwdTargetMaxError, fwdTargetMinError, reverseTargetMaxErr, reverseTargetMinErr;
            double curFwdSpread = double.MinValue;
            double curReverseSpread = double.MinValue;
            for (int target = 0; target < m_test.TestDoc.Method.TargetInfo.NumberOfTargets; target++)
            {
                // Per-target extremes and run indices are reset for each target, so nothing
                // carries over from the previous one.
                fwdTargetMaxError = double.MinValue;
                fwdTargetMinError = double.MaxValue;
                reverseTargetMaxErr = double.MinValue;
                reverseTargetMinErr = double.MaxValue;
                // An index stays -1 if a direction received no runs at this target.
                int minDFTRunNumber = -1;
                int minDBTRunNumber = -1;
                int maxDFTRunNumber = -1;
                int maxDBTRunNumber = -1;

                SetMaxMinDFTDBTRunNumber(ref fwdTargetMaxError, ref fwdTargetMinError, ref reverseTargetMaxErr, ref reverseTargetMinErr, target, ref minDFTRunNumber, ref minDBTRunNumber, ref maxDFTRunNumber, ref maxDBTRunNumber);
                SetRepeatability(featOverallAccuracy, featForwardRepeatability, featReverseRepeatability, featBidirectionalRepeatability, ref maxError, ref minError, fwdTargetMaxError, fwdTargetMinError, reverseTargetMaxErr, reverseTargetMinErr, ref curFwdSpread, ref curReverseSpread, target, minDFTRunNumber, minDBTRunNumber, maxDFTRunNumber, maxDBTRunNumber);                    
            }
        }

        private double SetMaxMinDFTDBTRunNumber(ref double fwdTargetMaxError, ref double fwdTargetMinError, ref double reverseTargetMaxErr, ref double reverseTargetMinErr, int target, ref int minDFTRunNumber, ref int minDBTRunNumber, ref int maxDFTRunNumber, ref int maxDBTRunNumber)
        {
            double error = double.MinValue;
            // Runs holds NumberOfRuns forward and NumberOfRuns reverse runs interleaved, so the
            // list must contain at least twice NumberOfRuns entries.
            for (int run = 0; run < m_test.TestDoc.Method.TargetInfo.NumberOfRuns * 2; run++)
            {
                error = m_test.TestDoc.Result.Runs[run].ChannelMeasurements[m_charId][target].Value.ValueOf.Quantity;
                SetMaxMinDFTDBTForError(ref fwdTargetMaxError, ref fwdTargetMinError, ref reverseTargetMaxErr, ref reverseTargetMinErr, ref minDFTRunNumber, ref minDBTRunNumber, ref maxDFTRunNumber, ref maxDBTRunNumber, error, run);
            }

            // Returns the error of the last run read, or double.MinValue when there are no runs.
            return error;
        }

        private void SetMaxMinDFTDBTForError(ref double fwdTargetMaxError, ref double fwdTargetMinError, ref double reverseTargetMaxErr, ref double reverseTargetMinErr, ref int minDFTRunNumber, ref int minDBTRunNumber, ref int maxDFTRunNumber, ref int maxDBTRunNumber, double error, int run)
        {
            int testDirection;
            // testDirection is the run's parity, 0 for even and 1 for odd.
            Math.DivRem(run, 2, out testDirection);
            // Direction is decided relative to run 0. If run 0 is Forward, runs 0, 2, 4 count as
            // forward; if it is Reverse, odd runs count as forward. Any other value on run 0 sends
            // every run to the reverse branch.
            if (((testDirection == 0) && (m_test.TestDoc.Result.Runs[0].ApproachDirection == ApproachDirectionKind.Forward)) || ((testDirection == 1) && (m_test.TestDoc.Result.Runs[0].ApproachDirection == ApproachDirectionKind.Reverse)))
            {
                // Strict comparisons keep the earliest run index when errors are equal.
                if (error > fwdTargetMaxError)
                {
                    fwdTargetMaxError = error;
                    maxDFTRunNumber = run;
                }

                if (error < fwdTargetMinError)
                {
                    fwdTargetMinError = error;
                    minDFTRunNumber = run;
                }
            }
            else
            {
                if (error > reverseTargetMaxErr)
                {
                    reverseTargetMaxErr = error;
                    maxDBTRunNumber = run;
                }

                if (error < reverseTargetMinErr)
                {
                    reverseTargetMinErr = error;
                    minDBTRunNumber = run;
                }
            }
        }   
        
        /// <summary>
        /// Calculates the unidirectional analysis.
        /// </summary>
        private void CalculateUnidirectionalAnalysis()
        {
            // The overall extremes and the spread start at the opposite ends of the double range
            // so that the first target always replaces them.
            double fullSetMaxTargetError = double.MinValue;
            double fullSetMinTargetError = double.MaxValue;
            double targetMaxError, targetMinError;
            double fwdSpread = double.MinValue;
            double curVal;
            int minRunNumber = -1;
            int maxTargetNumber = -1;
            int maxRunNumber = -1;
            int minTargetNumber = -1;
            // In this path FwRep starts at 0, and its final quantity is set from fwdSpread in
            // AddAnalysisResult.
            AnalysisFeature featOverallAccuracy = new AnalysisFeature(m_measuredUnit, 0) { Name = "OverallAccuracy" };
            AnalysisFeature featForwardRepeatability = new AnalysisFeature(m_measuredUnit, 0) { Name = "FwRep" };
            for (int target = 0; target < m_test.TestDoc.Method.TargetInfo.NumberOfTargets; target++)
            {
                targetMaxError = double.MinValue;
                targetMinError = double.MaxValue;
                // Only NumberOfRuns runs are read here, with no interleaving by direction.
                for (int run = 0; run < m_test.TestDoc.Method.TargetInfo.NumberOfRuns; run++)
                {
                    curVal = m_test.TestDoc.Result.Runs[run].ChannelMeasurements[m_charId][target].Value.ValueOf.Quantity;
                    // The target's extremes reset to the range ends, so the first run of each
                    // target always sets these indices; later runs change them only on a strictly
                    // larger or smaller value.
                    if (targetMaxError < curVal)
                    {
                        targetMaxError = curVal;
                        maxRunNumber = run;
                        maxTargetNumber = target;
                    }

                    if (targetMinError > curVal)
                    {
                        targetMinError = curVal;
                        minRunNumber = run;
                        minTargetNumber = target;
                    }
                }

                // The target index comes from the run loop and always equals the current target
                // here.
                if (fullSetMaxTargetError < targetMaxError)
                {
                    fullSetMaxTargetError = targetMaxError;
                    featOverallAccuracy.MaxRunNumber = maxRunNumber;
                    featOverallAccuracy.MaxTargetNumber = maxTargetNumber;
                }

                if (fullSetMinTargetError > targetMinError)
                {
                    fullSetMinTargetError = targetMinError;
                    featOverallAccuracy.MinRunNumber = minRunNumber;
                    featOverallAccuracy.MinTargetNumber = minTargetNumber;
                }

                // Example: errors of 0.2, -0.1 and 0.4 at one target give max 0.4 at run 2, min
                // -0.1 at run 1 and a spread of 0.5, which is recorded if it exceeds every earlier
                // target's spread.
                if (fwdSpread < targetMaxError - targetMinError)
                {
                    featForwardRepeatability.MaxRunNumber = maxRunNumber;
                    featForwardRepeatability.MaxTargetNumber = maxTargetNumber;
                    featForwardRepeatability.MinRunNumber = minRunNumber;
                    featForwardRepeatability.MinTargetNumber = minTargetNumber;
                    fwdSpread = targetMaxError - targetMinError;
                }
            }

            // With zero targets, both extremes keep their seeds, and MinValue minus MaxValue
            // overflows to negative infinity.
            double overallAccuracy = fullSetMaxTargetError - fullSetMinTargetError;
            AddAnalysisResult(fwdSpread, featOverallAccuracy, featForwardRepeatability, overallAccuracy);
        
        }

        /// <summary>
        /// Writes the computed quantities into the features and rebuilds the result set from empty,
        /// so each key is added once per analysis.
        /// </summary>
        private void AddAnalysisResult(double forwardSpread, AnalysisFeature overallAcc, AnalysisFeature forwardReapeatability, double overallAccuracy)
        {
            AnalysisResult.Results.Clear();
            overallAcc.Value = overallAcc.Value.ModifyQuantity(overallAccuracy);
            forwardReapeatability.Value = forwardReapeatability.Value.ModifyQuantity(forwardSpread);

            AnalysisResult.Results.Add("OverallAccuracy", overallAcc);
            // A single run has no spread to report, so FwRep is added only when there are at least
            // two runs.
            if (m_test.TestDoc.Method.TargetInfo.NumberOfRuns > 1)
            {
                AnalysisResult.Results.Add("FwRep", forwardReapeatability);
            }
        }
    }
}
