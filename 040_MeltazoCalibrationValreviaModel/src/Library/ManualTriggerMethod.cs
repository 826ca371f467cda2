/*
 * Trigger setting for manually triggered capture, which reports its mode as a name-value
 * dictionary.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Library
{
    public class ManualTriggerMethod : ITriggerMethod
    {
        public ManualTriggerMethod() {
            TriggerMode = "Manual";
        }

        #region Properties

        public IDictionary<string, object> Properties {
            get {
                // A new dictionary is built on each read, so edits to it never reach TriggerMode,
                // while setting TriggerMode changes what later reads report.
                return new Dictionary<string, object> { { "TriggerMode", TriggerMode } };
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
