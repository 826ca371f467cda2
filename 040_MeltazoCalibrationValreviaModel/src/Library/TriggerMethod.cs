/*
 * General trigger settings covering the mode, dwell, source, stability and width. Properties packs
 * them into a new dictionary for the sensor or machine on each call, and Clone returns a
 * member-wise copy in which the Measurement fields are copied as struct values.
 */
using System.Collections.Generic;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Constants;

namespace Meltazo.Calibration.Valrevia.Model.Library
{
    public class TriggerMethod : ITriggerMethod
    {
        public double TriggerDwell { get; set; }
        public string TriggerMode { get; set; }
        public string TriggerSource { get; set; }
        public Measurement TriggerStability { get; set; }
        public Measurement TriggerWidth { get; set; }

        public System.Collections.Generic.IDictionary<string, object> Properties
        {
            get 
            {
                Dictionary<string, object> result = new Dictionary<string, object>();
                
                // TriggerMode is added even when it is null, because no constructor sets a
                // default.
                result.Add("TriggerMode", this.TriggerMode);
                result.Add("TriggerDwell", this.TriggerDwell);

                // The source key is left out when it is null or whitespace, so consumers must not
                // expect it to be present.
                if (!string.IsNullOrWhiteSpace(this.TriggerSource))
                    result.Add("TriggerSource", this.TriggerSource);

                // Measurement values are boxed into the dictionary, so changing the returned
                // entries does not affect this object.
                result.Add("TriggerStability", this.TriggerStability);
                result.Add("TriggerWidth", this.TriggerWidth);

                return result;
            }
        }
        

        public object Clone()
        {
            return this.MemberwiseClone();
        }
    }
}
