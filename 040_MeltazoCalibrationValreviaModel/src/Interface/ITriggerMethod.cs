using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Library;

namespace Meltazo.Calibration.Valrevia.Model.Interface
{
    /// <summary>
    /// Provides properties to the sensors and machine as to how the data should be collected.
    /// </summary>
    /// <remarks>
    /// TriggerMethod will need to be rewritten for each port in the future as different types of test sensors have different ways of triggering - they also have different properties associated with how the trigger is configured such as if the test is based by time (Ballbar) or position (Laser).
    /// </remarks>
    public interface ITriggerMethod: ICloneable
    {
        /// <summary>
        /// Indicates how the data collection is triggered.
        /// </summary>
        string TriggerMode { get; set; }

        /// <summary>
        /// Returns the a dictionary of properties that are used to send to the sensor or machine to configure the test.
        /// </summary>
        IDictionary<string, object> Properties { get; }
    }
}
