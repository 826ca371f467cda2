/*
 * Trigger setting for time-based capture that carries a period and reports its mode and period as
 * a name-value dictionary.
 */
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.UnitService.Interface;
using System;
using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.Model.Library
{
    public class PeriodicTriggerMethod : ITriggerMethod
    {
        public PeriodicTriggerMethod( Measurement periodInSeconds ) {
            TriggerMode = "TimeBased";
            Period = periodInSeconds;
        }

        #region Properties
        public Measurement Period { get; set; }

        public IDictionary<string, object> Properties {
            get {
                // Built fresh on each read from the current TriggerMode and Period, so the result
                // is a snapshot and edits to it are not stored back.
                return new Dictionary<string, object> {
                    { "TriggerMode", TriggerMode },
                    { "TriggerPeriod", Period }
                };
            }
        }

        public string TriggerMode { get; set; }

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
