using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Interface
{
    /// <summary>
    /// This holds the results of a test.
    /// </summary>
    /// <remarks>
    /// The EnvironmentalLog and the ChannelMeasurements records the data during the run. The runs also separate the Features but Features are also available for results that span multiple runs. The TestParameters are used to save data recorded at the time of the test but not concerning the test measurement data - intermediate calculations and factors help with trouble shooting.
    /// </remarks>
    public interface ITestResult :ICloneable
    {
        /// <summary>
        /// The log is keyed by channel name and holds timed readings. ChannelValidator reads it to
        /// turn special values into warnings or errors.
        /// </summary>
        IDictionary<string, List<ChannelReading>> EnvironmentalLog { get; }
        
        /// <summary>
        /// The equipment that was used in the test.
        /// </summary>
        IList<EquipmentItem> Equipment { get; }
        
        /// <summary>
        /// The features (particularly analysis features) captured by the test.
        /// </summary>
        IDictionary<string, object> Features { get; }
        
        /// <summary>
        /// Get/Set the operator of the test.
        /// </summary>
        string Operator { get; set; }
        
        /// <summary>
        /// Patches of a test that move in the same direction for capturing data.
        /// </summary>
        IList<ITestRun> Runs { get; set; }

        /// <summary>
        /// Get/Set the start position of the test.
        /// </summary>
        IDictionary<string, Measurement> StartPosition { get; set; }
        
        /// <summary>
        /// List of miscellaneous recorded data items. Generally useful tp wipe as intermediatee calcuation results and stored so they are available to trouble shooting.
        /// </summary>
        IDictionary<string, object> TestParameters { get; set; }
        
        /// <summary>
        /// Gets an EnvironmentalLogEntry for a specified run index.
        /// </summary>
        /// <param name="index">The run index.</param>
        /// <returns></returns>
        EnvironmentalLogEntry GetEnvLog(int index);

        /// <summary>
        /// Gets the value of a feature by its key.
        /// </summary>
        /// <typeparam name="T"><see cref="Type"/> of the object to return.</typeparam>
        /// <param name="key">The key for the test feature.</param>
        /// <returns>An object of <see cref="Type"/>&gt;<typeparamref name="T"/>.</returns>
        T GetFeature<T>(string key);
        
        /// <summary>
        /// Gets a parameter that was set with <see cref="M:Meltazo.Calibration.Test.CalibrationTest.SetParam(System.String,System.Object)"/>.
        /// </summary>
        /// <typeparam name="T"><see cref="Type"/> of the object to return.</typeparam>
        /// <param name="name">The name key for the test parameter.</param>
        /// <returns></returns>
        T GetParam<T>(string name);
        
        /// <summary>
        /// Gets the <see cref="Run"/>s that have a specific <see cref="ApproachDirectionKind"/>.
        /// </summary>
        /// <param name="approachDir">The approach direction.</param>
        /// <returns>A list of matching <see cref="Run"/>.</returns>
        IList<ITestRun> GetRuns(ApproachDirectionKind approachDir);
    }
}
