using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Sensors;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Test
{
    /// <summary>
    /// Stores the results of a test run.
    /// </summary>
    public class TestResult : ITestResult, ICloneable
    {
        #region Fields
        private IList<TestMeasurement> m_measurements;

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="TestResult"/> class.
        /// </summary>
        public TestResult()
        {
            m_measurements = new List<TestMeasurement>();
            Equipment = new List<EquipmentItem>();
            Features = new Dictionary<string, object>();
            EnvironmentalLog  = new Dictionary<string, List<ChannelReading>>();
            StartPosition = new Dictionary<string, Measurement>();
            TestParameters = new Dictionary<string, object>();
            Runs = new List<ITestRun>();
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets/sets a dictionary of environmental conditions used during the test. There should be at most one entry per environmental sensor.
        /// </summary>
        public IDictionary<string, List<ChannelReading>> EnvironmentalLog { get; set; }

        /// <summary>
        /// Gets/sets the list of equipment used during the test.
        /// </summary>
        public IList<EquipmentItem> Equipment { get; set; }

        /// <summary>
        /// Gets/sets a dictionary of features used within the test analysis.
        /// </summary>
        public IDictionary<string, object> Features { get; set; }

        /// <summary>
        /// Gets/sets the engineer who carried out the test.
        /// </summary>
        public string Operator { get; set; }

        /// <summary>
        /// Gets/sets the list of test run results.
        /// </summary>
        public IList<ITestRun> Runs { get; set; }

        /// <summary>
        /// Gets/sets the axis position at the start of the test.
        /// </summary>
        public IDictionary<string, Measurement> StartPosition { get; set; }

        /// <summary>
        /// Gets/sets a dictionary of parameters used to categorise the test for the test analysis.
        /// </summary>
        public IDictionary<string, object> TestParameters { get; set; }
        #endregion

        #region Methods
        /// <summary>
        /// Returns a clone of the current test result.
        /// </summary>
        /// <returns>A clone of the current test result.</returns>
        public object Clone()
        {
            // The result of this constructor is overwritten by MemberwiseClone below, so the new
            // collections it allocates are discarded.
            var cloneResults = new TestResult();
            IList<EquipmentItem> clone_EquipmentItems = null;
            IDictionary<string, List<ChannelReading>> clone_EnvLog = null;
            IDictionary<string, Measurement> clone_startPos = null;
            IList<Meltazo.Calibration.Valrevia.Model.Interface.ITestRun> clone_Runs = null;
            IDictionary<string, object> clone_TestParams = null;

            // MemberwiseClone copies Operator, Features and m_measurements by reference; only the
            // collections reassigned below get their own copies, so Features is shared between
            // original and clone.
            cloneResults = this.MemberwiseClone() as TestResult;
        
            // clone the start position object
            SetTestRunsAndStartPosition(ref clone_startPos, ref clone_Runs);

            // A null collection stays null in the clone rather than becoming empty, because the
            // clone_ locals start as null and are assigned unconditionally below.
            if (this.EnvironmentalLog != null)
            {
                clone_EnvLog = new Dictionary<string, List<ChannelReading>>();
                foreach (var logEntry in this.EnvironmentalLog)
                {
                    var valueList = new List<ChannelReading>();
                    // Each reading list is copied element by element so that detrending or
                    // offsetting the clone's environmental log cannot change this result's
                    // readings.
                    foreach (var chanReading in logEntry.Value)
                    {
                        valueList.Add(chanReading.Clone() as ChannelReading);
                    }
                    clone_EnvLog.Add(logEntry.Key, valueList);
                }
            }

            if (this.Equipment != null)
            {
                clone_EquipmentItems = new List<EquipmentItem>();
                foreach (var equipItem in Equipment)
                {
                    clone_EquipmentItems.Add(equipItem.Clone() as EquipmentItem);
                }
            }

            // do a shallow clone of test parameters (effectively string values only)
            if (this.TestParameters != null)
            {
                // The copy is a DirtyDictionary while the constructor uses a plain Dictionary;
                // values are shared by reference, so a mutable parameter value such as a
                // Measurement is seen by both instances.
                clone_TestParams = new DirtyDictionary<string, object>();
                foreach (var testParam in this.TestParameters)
                {
                    clone_TestParams.Add(testParam.Key, testParam.Value);
                }
            }

            cloneResults.Equipment = clone_EquipmentItems;
            cloneResults.EnvironmentalLog = clone_EnvLog;

            cloneResults.Runs = clone_Runs;
            cloneResults.StartPosition = clone_startPos;
            cloneResults.TestParameters = clone_TestParams;

            return cloneResults;
        }

        /// <summary>
        /// Returns the environmental log entry at the specified index
        /// </summary>
        /// <param name="index">The index of the environmental log entry to return.</param>
        /// <returns>An environmental log test entry</returns>
        public EnvironmentalLogEntry GetEnvLog(int index)
        {
            // An empty log yields null rather than an empty entry; an index past the end of any
            // logged sensor's list throws.
            if (this.EnvironmentalLog.Keys.Count == 0)
            {
                return null;
            }
            var envLogEntry = new EnvironmentalLogEntry();

            var matSensors = new List<SensorReading<Measurement>>();

            foreach (var logEntry in this.EnvironmentalLog)
            {
                // Keys are matched exactly and case-sensitively; any key not listed here is
                // ignored.
                if (logEntry.Key == "AirTemperature")
                {
                    // The second argument is always 0, so the entry carries no per-reading
                    // uncertainty whatever was logged.
                    envLogEntry.AirTemperature = new SensorReading<Measurement>(logEntry.Value[index].Value.ValueOf, 0);
                }

                if (logEntry.Key == "AirPressure")
                {
                    envLogEntry.AirPressure = new SensorReading<Measurement>(logEntry.Value[index].Value.ValueOf, 0);
                }

                if (logEntry.Key == "AirHumidity")
                {
                    envLogEntry.AirHumidity = new SensorReading<Measurement>(logEntry.Value[index].Value.ValueOf, 0);
                }

                // Every key starting with this prefix adds one entry, so several material sensors
                // appear in dictionary enumeration order.
                if (logEntry.Key.StartsWith("MaterialTemperature"))
                {
                    envLogEntry.MaterialTemperature.Add(new SensorReading<Measurement>(logEntry.Value[index].Value.ValueOf, 0));
                }              
            }
            
            return envLogEntry;
        }
        
        /// <summary>
        /// Retrieves a feature from the dictionary, casting to the specified type.
        /// </summary>
        /// <typeparam name="T">Type to cast the feature to.</typeparam>
        /// <param name="key">The feature key.</param>
        /// <returns>The feature stored against the specified key.</returns>
        public T GetFeature<T>(string key)
        {
            // A missing key throws rather than returning default(T), so callers must check
            // ContainsKey when a feature is optional.
            if (!Features.ContainsKey(key))
            {
                throw new KeyNotFoundException();
            }

            object obj = Features[key];

            // If it's already the correct type then just cast and return
            if (obj is T)
            {
                return (T)obj;
            }

            // Attempt to convert to the specified type and store for future use
            var converter = TypeDescriptor.GetConverter(typeof(T));
            // The converted value replaces the stored one, so later calls take the direct-cast
            // path; a value that cannot be converted makes the converter throw and the stored
            // value is left unchanged.
            Features[key] = converter.ConvertFrom(null, CultureInfo.InvariantCulture, obj);
            return (T)Features[key];
        }

        /// <summary>
        /// Retrieves a parameter from the dictionary, casting to the specified type.
        /// </summary>
        /// <typeparam name="T">Type to cast the parameter to.</typeparam>
        /// <param name="name">The parameter name.</param>
        /// <returns>The parameter stored against the specified name.</returns>
        public T GetParam<T>(string name)
        {
            // A missing name throws rather than returning default(T).
            if (!TestParameters.ContainsKey(name))
            {
                throw new KeyNotFoundException();
            }

            object obj = TestParameters[name];

            // If it's already the correct type then just cast and return
            if (obj is T)
            {
                return (T)obj;
            }

            // Attempt to convert to the specified type and store for future use
            var converter = TypeDescriptor.GetConverter(typeof(T));
            // Stored values are converted once with the invariant culture and written back; for
            // example a string "2.5" read as double becomes the double 2.5 from then on,
            // regardless of the machine's locale.
            TestParameters[name] = converter.ConvertFrom(null, CultureInfo.InvariantCulture, obj);
            return (T)TestParameters[name];
        }

        /// <summary>
        /// Returns a list of test runs based on approach direction.
        /// </summary>
        /// <param name="approachDir">The approach direction used to filter the test runs.</param>
        /// <returns>A list of test runs with a specified approach direction.</returns>
        public IList<ITestRun> GetRuns(ApproachDirectionKind approachDir)
        {
            // Returns a new list in the original run order; an empty list when no run matches.
            var runsForDir = new List<ITestRun>();

            foreach (var run in this.Runs)
            {
                if (run.ApproachDirection == approachDir)
                {
                    runsForDir.Add(run);
                }
            }

            return runsForDir;
        }

        /// <summary>
        /// Sets the runs and start position for cloning.
        /// </summary>
        /// <param name="clone_StartPosition">The dictionary that will contain each runs start position.</param>
        /// <param name="clone_RunList">The dictionary that will contain each runs test data.</param>
        private void SetTestRunsAndStartPosition(ref IDictionary<string, Measurement> clone_StartPosition, ref IList<Meltazo.Calibration.Valrevia.Model.Interface.ITestRun> clone_RunList)
        {
            if (this.Runs != null)
            {
                clone_RunList = new List<Meltazo.Calibration.Valrevia.Model.Interface.ITestRun>();
                foreach (var testRun in this.Runs)
                {
                    clone_RunList.Add(testRun.Clone() as Meltazo.Calibration.Valrevia.Model.Interface.ITestRun);
                }
            }

            // clone the start position object
            if (this.StartPosition != null)
            {
                clone_StartPosition = new Dictionary<string, Measurement>();
                foreach (var kvp in this.StartPosition)
                {
                    var val = kvp.Value;
                    // String.Clone returns the same instance, so the key is effectively reused as
                    // is.
                    clone_StartPosition.Add(kvp.Key.Clone().ToString(), val);
                }
            }
        }
        #endregion
    }
}
