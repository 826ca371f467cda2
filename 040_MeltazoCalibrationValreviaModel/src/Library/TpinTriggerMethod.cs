/*
 * Trigger settings for the TPin mode. The constructor fixes the mode, Properties exposes it as a
 * one-entry dictionary for the sensor or machine, and Clone returns a member-wise copy.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Constants;

namespace Meltazo.Calibration.Valrevia.Model.Library
{
    public class TpinTriggerMethod : ITriggerMethod
    {
        public TpinTriggerMethod()
        {
            TriggerMode = TriggerModeKind.TPin;
        }

        #region ITriggerMethod Members

        public IDictionary<string, object> Properties
        {
            get 
            {
                // A new dictionary is built on each get, so changes made to it by a caller do not
                // affect TriggerMode.
                Dictionary<string, object> result = new Dictionary<string, object>();
                result.Add("TriggerMode", TriggerMode);
                return result;
            }
        }

        /// <summary>
        /// This is settable, so a caller can replace the TPin mode set by the constructor.
        /// </summary>
        public string TriggerMode { get; set; }

        #endregion

        #region ICloneable Members

        public object Clone()
        {
            return this.MemberwiseClone();
        }

        #endregion
    }

}
