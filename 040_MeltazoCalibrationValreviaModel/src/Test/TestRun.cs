using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Test
{
    /// <summary>
    /// The data collected for a single pass of the stage or laser as part of a test.
    /// </summary>
    public class TestRun : ITestRun, ICloneable
    {
        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="TestRun"/> class.
        /// </summary>
        public TestRun(IUnit targetUnit)
        {
            // Both collections start empty in the given unit; targets are later matched to
            // readings by index.
            ActualTargets = new MeasurementCollection(new List<double>(), targetUnit);
            NominalTargets = new MeasurementCollection(new List<double>(), targetUnit);
            ChannelMeasurements = new Dictionary<string, List<ChannelReading>>();
        }
        #endregion

        #region Properties
        /// <summary>
        /// Gets/sets the positions that the axis has stopped at during this test run.
        /// </summary>
        public MeasurementCollection ActualTargets { get; set; }

        /// <summary>
        /// Gets/sets the direction of movement of the axis during the test run.
        /// </summary>
        public ApproachDirectionKind ApproachDirection { get; set; }

        /// <summary>
        /// Gets/sets the measurements from each channel (not comparisons or derived channels) taken
        /// during the test run. These are mapped to each actual target position by index.
        /// </summary>
        public IDictionary<string, List<ChannelReading>> ChannelMeasurements { get; set; }

        /// <summary>
        /// Gets/sets the key of the comparison that generated the targets for this test run.
        /// </summary>
        public string Key { get; set; }

        /// <summary>
        /// Gets/sets the positions that the axis should stop at during this test run.
        /// </summary>
        public MeasurementCollection NominalTargets { get; set; }

        /// <summary>
        /// Gets/sets the number of this test run.
        /// </summary>
        public int Number { get; set; }

        #endregion

        #region Methods

        /// <summary>
        /// Returns a clone of the test run.
        /// </summary>
        /// <returns>Clone of the current run.</returns>
        public object Clone()
        {
            // Built even when ChannelMeasurements is null, so a clone always has a non-null,
            // possibly empty, dictionary.
            var clone_chanMeasure = new Dictionary<string, List<ChannelReading>>();
            // Key, Number and ApproachDirection are copied by value through MemberwiseClone; the
            // reference members are replaced below.
            var cloneRun = this.MemberwiseClone() as TestRun;

            if (this.NominalTargets != null)
            {
                cloneRun.NominalTargets = this.NominalTargets.Clone() as MeasurementCollection;
            }

            if (this.ActualTargets != null)
            {
                cloneRun.ActualTargets = this.ActualTargets.Clone() as MeasurementCollection;
            }

            if (this.ChannelMeasurements != null)
            {
                foreach (var chanMeasure in this.ChannelMeasurements)
                {
                    var valueEntryList = new List<ChannelReading>();

                    // A null reading list becomes an empty list in the clone, so the clone never
                    // holds null lists.
                    if (chanMeasure.Value != null)
                    {
                        foreach (var chanMeasureValue in chanMeasure.Value)
                        {
                            valueEntryList.Add(chanMeasureValue.Clone() as ChannelReading);
                        }
                    }

                    clone_chanMeasure.Add(chanMeasure.Key, valueEntryList);
                }
            }

            cloneRun.ChannelMeasurements = clone_chanMeasure;
            return cloneRun;
        }

        /// <summary>
        /// Overrides the test run ToString() method to return "Run" (+/-).
        /// </summary>
        public override string ToString()
        {
            var stringOut = "Run " + Number;

            // Any direction other than Reverse, including Forward, is shown as "(+)"; for example
            // run 3 in reverse gives "Run 3 (-)".
            if (this.ApproachDirection == ApproachDirectionKind.Reverse)
            {
                stringOut += " (-)";
            }
            else
            {
                stringOut += " (+)";
            }

            return stringOut;
        }

        /// <summary>
        /// Overrides the test run ToString(string) method to return "Run" (+/-) - localized 
        /// </summary>
        public string ToString(string localizedRun)
        {
            // The caller supplies the translated word; the number and sign follow the same rules
            // as ToString().
            var stringOut = localizedRun + " " + Number;

            if (this.ApproachDirection == ApproachDirectionKind.Reverse)
            {
                stringOut += " (-)";
            }
            else
            {
                stringOut += " (+)";
            }

            return stringOut;
        }
        #endregion
    }
}
