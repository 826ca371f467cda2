/*
 * Trigger setting for position-based capture that holds dwell, width and stability values and
 * reports them with the mode as a name-value dictionary.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Library
{
    public class PositionalTriggerMethod : ITriggerMethod
    {
        /// <summary>
        /// The width argument comes before stability in this parameter list, even though the fields
        /// are assigned in a different order, so callers must pass the arguments in parameter
        /// order.
        /// </summary>
        public PositionalTriggerMethod( Measurement dwellInSeconds, Measurement width, Measurement stability ) {
            TriggerMode = "PositionBased";
            Dwell = dwellInSeconds;
            Stability = stability;
            Width = width;
        }

        #region Properties

        public Measurement Dwell { get; set; }

        public IDictionary<string, object> Properties {
            get {
                // Each read returns a new dictionary keyed TriggerMode, TriggerDwell,
                // TriggerStability and TriggerWidth, and consumers look values up by these key
                // strings.
                return new Dictionary<string, object> {
                        { "TriggerMode", TriggerMode },
                        { "TriggerDwell", Dwell },
                        { "TriggerStability", Stability },
                        { "TriggerWidth", Width }
                    };
            }
        }

        public Measurement Stability { get; set; }

        public string TriggerMode { get; set; }

        public Measurement Width { get; set; }

        #endregion

        #region Methods

        /// <summary>
        /// see <see cref="ICloneable.Clone"/>
        /// </summary>
        public object Clone() {
            return MemberwiseClone();
        }

        #endregion
    }
}
