using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Maths
{
    /// <summary>
    /// Offset zero point data by index to reference run.
    /// </summary>
    public class DataOffsetter
    {
        #region Fields

        /// <summary>
        /// The key to store the zero point offset amount as a test parameter
        /// </summary>
        public const string KeyZPOffsetAmount = "Zero_point_offset_amount";

        /// <summary>
        /// The key to store the zero point offset position as a test parameter.
        /// </summary>
        public const string KeyZPOffsetPosition = "Zero_point_offset_position";

        /// <summary>
        /// The key to store the zero point offset reference run as a test parameter
        /// </summary>
        public const string KeyZPOffsetRun = "Zero_point_offset_run";

        /// <summary>
        /// The key to store the zero point offset type as a test parameter
        /// </summary>
        public const string KeyZPOffsetType = "Zero_point_offset_type";

        /// <summary>
        /// How much the zero point readings of each channel were offset by
        /// </summary>
        private static IDictionary<string, double> m_channelOffsetAmount = new Dictionary<string, double>();

        /// <summary>
        /// The list of keys for the channels to apply the zero point offset to
        /// </summary>
        private IList<string> m_channels;
        
        /// <summary>
        /// Set by WriteOffsetInfo to the current channel's unit and used as the unit of the stored
        /// offset amount.
        /// </summary>
        private IUnit m_measurementUnit;
        
        private ITestDocument m_test;

        /// <summary>
        /// The unit of the test targets
        /// </summary>
        private IUnit m_targUnits;
        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="DataOffsetter"/> class.
        /// </summary>
        /// <param name="test">The test whose results should be offset</param>
        /// <param name="channels">The list of keys of the channels whose readings should be offset</param>
        public DataOffsetter(ITestDocument test, IList<string> channels)
        {
            this.m_test = test;
            this.m_channels = channels;
            // The target unit is read once here; a later change to the test's target unit is not
            // picked up.
            this.m_targUnits = test.Method.TargetInfo.TargetUnit;
        }
        #endregion

        #region Methods

        /// <summary>
        /// Offsets the readings for specified channels to place the zero point readings within a bigband axis segment
        /// on their reference run.
        /// </summary>
        /// <param name="type">decides if the entire test or a single run should be corrected</param>
        /// <param name="position">new zero point, i.e. the target position to be corrected</param>
        /// <param name="run">the index of the run to base the correction off.</param>
        /// <param name="currentChannel">The key of the currently selected channel.</param>
        public void OffsetZeroPoint(ZeroPointOffsetTypes type, double position, int run, string currentChannel)
        {
            double interpolatedReading = 0;
            // Static, so it is shared by all instances; it is started afresh when the test has no
            // offset recorded and otherwise accumulates, so UndoOffset sees all amounts.
            if (!m_test.Result.TestParameters.ContainsKey(KeyZPOffsetAmount))
            {
                m_channelOffsetAmount = new Dictionary<string, double>();
            }
            
            // Find the targets the position lies within and find the fraction of the way the
            // position lies between the targets leftMostTargInd and rightOfTargInd
            int leftOfTargInd;
            int rightOfTargInd;
            double parametricPos;
            // The interval is computed once from target positions and reused for every channel.
            this.GetBestTargets(position, out leftOfTargInd, out rightOfTargInd, out parametricPos);

            // Check each channel to see if a correction is required then do the correction
            foreach (string chan in this.m_channels)
            {
                // For each channel the offset is the reading interpolated at the position;
                // subtracting it makes that position read zero.
                interpolatedReading = this.CalculateMeasurementOffset(type, run, position, chan, leftOfTargInd, rightOfTargInd, parametricPos);
                this.ApplyOffset(interpolatedReading, chan);

                // Store the amount the readings has been modified by
                if (!m_channelOffsetAmount.ContainsKey(chan))
                {
                    // Amounts for a channel are summed, so undo restores every offset applied.
                    m_channelOffsetAmount.Add(chan, interpolatedReading);
                }
                else
                {
                    m_channelOffsetAmount[chan] += interpolatedReading;
                }
            }

            // The amount written is the last channel's, not the sum over all channels.
            this.WriteOffsetInfo(type, position, run, interpolatedReading, currentChannel);
        }

        /// <summary>
        /// Remove all measurement adjustments made by correcting the zero point
        /// </summary>
        public void UndoOffset()
        {
            // Does nothing unless an offset is recorded in the parameters; amounts come from the
            // static map, so undo works only within the same process after OffsetZeroPoint.
            if (m_test.Result.TestParameters.ContainsKey(KeyZPOffsetAmount))
            {
                foreach (string key in m_channels)
                {
                    if (m_channelOffsetAmount.ContainsKey(key))
                    {
                        double correctionAmount = m_channelOffsetAmount[key];
                        foreach (var run in m_test.Result.Runs)
                        {
                            for (int targ = 0; targ < run.ChannelMeasurements[key].Count; targ++)
                            { 
                                Measurement orig = run.ChannelMeasurements[key][targ].Value.ValueOf;
                                // The reading is replaced rather than modified in place; validity
                                // is recomputed from NaN, so an earlier invalid flag on a non-NaN
                                // value is lost.
                                run.ChannelMeasurements[key][targ] = new ChannelReading
                                                                         {
                                                                             TimeStamp = run.ChannelMeasurements[key][targ].TimeStamp,
                                                                             Value =
                                                                                 new Reading<Measurement>(
                                                                                 new Measurement(orig.Quantity + correctionAmount, orig.Unit),
                                                                                 !double.IsNaN(orig.Quantity))
                                                                         };
                            }
                        }
                    }

                    // Removed even for channels with no recorded amount.
                    m_channelOffsetAmount.Remove(key);
                }

                // Remove the offset info from the test parameters
                this.RemoveOffsetInfo();
            }
        }

        /// <summary>
        /// Adds the correction to the specified channel.
        /// </summary>
        /// <param name="offsetAmount">The correction amount to subtract from the readings.</param>
        /// <param name="currentChannel">The key of the selected channel to apply the offset to.</param>
        private void ApplyOffset(double offsetAmount, string currentChannel)
        {
            // Apply offset
            foreach (ITestRun run in m_test.Result.Runs)
            {
                // Applies to every run, also for a single-run offset; the run only selects the
                // reference reading.
                for (int targ = 0; targ < run.ChannelMeasurements[currentChannel].Count; targ++)
                {
                    Measurement orig = run.ChannelMeasurements[currentChannel][targ].Value.ValueOf;
                    // Validity is recomputed from NaN, as in UndoOffset.
                    run.ChannelMeasurements[currentChannel][targ] = new ChannelReading
                                                                    {
                                                                        TimeStamp = run.ChannelMeasurements[currentChannel][targ].TimeStamp,
                                                                        Value =
                                                                            new Reading<Measurement>(
                                                                            new Measurement(orig.Quantity - offsetAmount, orig.Unit), !double.IsNaN(orig.Quantity))
                                                                    };
                }
            }
        }

        /// <summary>
        /// Calculates the amount the measurements are off set by.
        /// </summary>
        /// <param name="type">The type of zero point correction to perform (single run or entire test)</param>
        /// <param name="run">If a single run correction is specified, the run number this correction should be applied to. This is the reference run.</param>
        /// <param name="position">The target position we want to correct to be the new zero point</param>
        /// <param name="currentChannel">The key of the selected channel/ channel we are operating on to find a zero point on</param>
        /// <param name="left">The index of the first target</param>
        /// <param name="right">The index of the second target</param>
        /// <param name="parametericPos">How far along the target vector the position lies</param>
        /// <returns>An amount the measurements are off set by.</returns>
        private double CalculateMeasurementOffset(ZeroPointOffsetTypes type, int run, double position, string currentChannel, int left, int right, double parametericPos)
        {
            double interpolatedReading = 0.0;
            // Run is an index into Runs, not the run Number.
            if (type == ZeroPointOffsetTypes.SingleRun)
            {
                double original;
                original = m_test.Result.Runs[run].ChannelMeasurements[currentChannel][left].Value.ValueOf.Quantity;

                // Interpolate to the required position
                interpolatedReading = m_test.Result.Runs[run].ChannelMeasurements[currentChannel][right].Value.ValueOf.Quantity * parametericPos;
                // Linear interpolation; for example left 2.0, right 4.0 and parametricPos 0.25
                // give 0.25*4.0 + 0.75*2.0 = 2.5.
                interpolatedReading += (1 - parametericPos) * original;
            }
            else
            {
                // Repeat this for every run to retain slopes
                double measurement = 0.0;
                // With no runs this divides by zero and gives NaN.
                for (var runCount = 0; runCount < m_test.Result.Runs.Count; runCount++)
                {
                    double orig = m_test.Result.Runs[runCount].ChannelMeasurements[currentChannel][left].Value.ValueOf.Quantity;
                    measurement = m_test.Result.Runs[runCount].ChannelMeasurements[currentChannel][right].Value.ValueOf.Quantity;

                    // Interpolate to the required position (parametric form)
                    measurement = measurement * parametericPos;
                    measurement += (1 - parametericPos) * orig;
                    
                    // Accumulate reading for averaging
                    interpolatedReading += measurement;
                }

                // Average
                interpolatedReading = interpolatedReading / m_test.Result.Runs.Count;
            }

            return interpolatedReading;
        }

        /// <summary>
        /// Finds the two targets specified position is between.
        /// </summary>
        /// <param name="position">The position whose targets we are looking for</param>
        /// <param name="leftTargIndex">The index of the target to the left of the position.</param>
        /// <param name="rightTargIndex">The index of the target to the right of the position.</param>
        /// <param name="parametricPos">How far along the target vector the position lies.</param>
        private void GetBestTargets(double position, out int leftTargIndex, out int rightTargIndex, out double parametricPos)
        {
            int targetCount = this.m_test.Method.TargetInfo.NumberOfTargets;
            double leftTarg;
            double rightTarg;

            // Convert position to target units
            if (GetFirstRunDirection() == 0)
            {
                int targIndex = 0;
                // Caps the search at the last target so a position past the end extrapolates from
                // the final pair.
                int firstNonReverse = targetCount - 1;
                double ttPos = 0;
                do
                {
                    // Find the right targets
                    targIndex++;
                    var targMeasure = m_test.Method.TargetInfo.Targets[targIndex];
                    var convertedMeasure = targMeasure.ToUnit(m_targUnits);
                    // Round to the unit's default precision
                    ttPos = Math.Round(convertedMeasure.Quantity, m_targUnits.DefaultPrecision);
                }
                while ((ttPos < position) && (targIndex < firstNonReverse));

                rightTargIndex = targIndex;
                leftTargIndex = targIndex - 1;
            }
            else
            {
                // Start at the last target
                int targInd = targetCount - 1;
                double ttPos;
                do
                {
                    // Find the left targets
                    targInd--;
                    var targMeasure = this.m_test.Method.TargetInfo.Targets[targInd].ToUnit(m_targUnits);
                    ttPos = Math.Round(targMeasure.Quantity, m_targUnits.DefaultPrecision);
                }
                while ((ttPos < position) && (targInd > 0));

                leftTargIndex = targInd + 1;
                rightTargIndex = targInd;
            }

            var leftTargMeasure = this.m_test.Method.TargetInfo.Targets[leftTargIndex];
            var leftConvMeasure = leftTargMeasure.ToUnit(m_targUnits);
            leftTarg = leftConvMeasure.Quantity;
            
            var rightTargMeasure = this.m_test.Method.TargetInfo.Targets[rightTargIndex];
            var rightConvMeasure = rightTargMeasure.ToUnit(m_targUnits);
            rightTarg = rightConvMeasure.Quantity;

            // For pseudotargets, futher adjust the left and right hand targets as they are not
            // representative of the way these profiles are used ie as two consecutive targets on
            // which to apply detrend or offset zero.
            if (this.m_test.Method.TargetInfo.ContainsPseudoTargets)
            {
                // Pseudotargets replace the real pair by a unit-wide interval ending at the
                // position, which always gives parametricPos 1.
                leftTarg = position - 1;
                rightTarg = position;
            }

            // Fraction of the way from left to right; for example targets 10 and 20 and position
            // 12.5 give 0.25. Values outside 0 to 1 extrapolate; equal targets divide by zero.
            parametricPos = (position - leftTarg) / (rightTarg - leftTarg);
        }

        /// <summary>
        /// Gets the approach direction.
        /// </summary>
        /// <returns>The approach direction 0 if the first run was a forward run, otherwise 1</returns>
        private int GetFirstRunDirection()
        {
            // Throws when there are no runs.
            ApproachDirectionKind direction = m_test.Result.Runs[0].ApproachDirection;
            if (direction == ApproachDirectionKind.Forward)
            {
                return 0;
            }

            // Every direction other than Forward counts as reverse.
            return 1;
        }

        /// <summary>
        /// Removes any offset info from the test parameters
        /// </summary>
        private void RemoveOffsetInfo()
        {
            if (m_test.Result.TestParameters.ContainsKey(KeyZPOffsetType))
            {
                m_test.Result.TestParameters.Remove(KeyZPOffsetType);
            }

            if (m_test.Result.TestParameters.ContainsKey(KeyZPOffsetPosition))
            {
                m_test.Result.TestParameters.Remove(KeyZPOffsetPosition);
            }

            if (m_test.Result.TestParameters.ContainsKey(KeyZPOffsetAmount))
            {
                m_test.Result.TestParameters.Remove(KeyZPOffsetAmount);
            }

            if (m_test.Result.TestParameters.ContainsKey(KeyZPOffsetRun))
            {
                m_test.Result.TestParameters.Remove(KeyZPOffsetRun);
            }
        }

        /// <summary>
        /// Write test parameters to record that an offset has been applied.
        /// </summary>
        /// <param name="type">The type of zero point correction to perform</param>
        /// <param name="position">The target position we want to correct to be the new zero point</param>
        /// <param name="run">If a single run correction is specified, the run number this correction should be applied to. This is the reference run.</param>
        /// <param name="interpolatedReading">How much all the readings should be off set by.</param>
        /// <param name="currentChannel">The key of the currently selected channel</param>
        private void WriteOffsetInfo(ZeroPointOffsetTypes type, double position, int run, double interpolatedReading, string currentChannel)
        {
            if (string.IsNullOrEmpty(currentChannel))
            {
                // An empty channel list throws here.
                currentChannel = m_channels[0];
            }

            this.m_measurementUnit = m_test.Channels[currentChannel].Unit;

            // Add new test parameters for zero point correction
            if (!m_test.Result.TestParameters.ContainsKey(KeyZPOffsetType))
            {
                m_test.Result.TestParameters.Add(KeyZPOffsetType, type.ToString());
            }
            else
            {
                m_test.Result.TestParameters[KeyZPOffsetType] = type.ToString();
            }

            // new zero point
            if (!m_test.Result.TestParameters.ContainsKey(KeyZPOffsetPosition))
            {
                m_test.Result.TestParameters.Add(KeyZPOffsetPosition, new Measurement(position, this.m_targUnits));
            } 
            else
            {
                m_test.Result.TestParameters[KeyZPOffsetPosition] = new Measurement(position, this.m_targUnits);
            }

            if (!m_test.Result.TestParameters.ContainsKey(KeyZPOffsetAmount))
            {
                m_test.Result.TestParameters.Add(KeyZPOffsetAmount, new Measurement(interpolatedReading, this.m_measurementUnit));
            }
            else
            {
                // We need to repeatedly accumulate the offset, not just assign it!
                double offsetSum = interpolatedReading + m_test.Result.GetParam<Measurement>(KeyZPOffsetAmount).Quantity;
                m_test.Result.TestParameters[KeyZPOffsetAmount] = new Measurement(offsetSum, this.m_measurementUnit);
            }

            AddTestParametersForKeyZPOffsetRun(type, run);
        }

        private void AddTestParametersForKeyZPOffsetRun(ZeroPointOffsetTypes type, int run)
        {
            if (!m_test.Result.TestParameters.ContainsKey(KeyZPOffsetRun))
            {
                if (type == ZeroPointOffsetTypes.SingleRun)
                {
                    // Stores the display text of the run, such as "Run 2 (+)", not its index.
                    m_test.Result.TestParameters.Add(KeyZPOffsetRun, m_test.Result.Runs[run].ToString());
                }
            }
            else
            {
                if (type == ZeroPointOffsetTypes.SingleRun)
                {
                    m_test.Result.TestParameters[KeyZPOffsetRun] = m_test.Result.Runs[run].ToString();
                }
                else
                {
                    // A whole-test offset after a single-run one drops the reference run, since it
                    // no longer applies.
                    m_test.Result.TestParameters.Remove(KeyZPOffsetRun);
                }
            }
        }
        #endregion
    }
}
