/*
 * Holds one calibration test's method, result runs, channels, tags and comments, and repairs
 * invalid readings before analysis. PostProcessMissingData first checks that each run has the
 * configured number of nominal targets, unless the target type is ISO-10360. It then scans every
 * run and channel for readings that are NaN or equal to -1e20, groups their indices by channel and
 * run, and replaces each with a value linearly interpolated from its nearest valid neighbours.
 * UpdateDerivedInfo rewrites each channel's display and volumetric names from its raw name and the
 * axes under test. Clone returns a copy whose tags, comments, channels, method, result and axes
 * are new instances rather than shared with the source.
 */
namespace Meltazo.Calibration.Valrevia.Model.Test
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text.RegularExpressions;
    using System.Xml.Serialization;

    using Meltazo.Calibration.Valrevia.Model.Constants;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Library;
    using Meltazo.Calibration.Valrevia.Model.Machine;
    using Meltazo.Calibration.UnitService.Interface;

    /// <summary>
    /// Calibration test document.
    /// </summary>
    public class CalibrationTestDocument : ITestDocument, ICloneable, IIdentifyable
    {
        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="CalibrationTestDocument"/> class.
        /// </summary>
        public CalibrationTestDocument()
        {
            // The collections and sub-objects start non-null, so callers and the post-processing
            // methods can use them at once without null checks.
            this.Tags = new List<string>();
            this.SystemTags = new List<string>();
            this.Comments = new Dictionary<string, string>();
            this.Channels = new Dictionary<string, ChannelInfo>();
            this.Method = new TestMethod();
            this.Result = new TestResult();
            this.AxesUnderTest = new MachineAxes();
            this.SoftwareRecord = new SoftwareRecord(string.Empty, string.Empty, new Version());
        }
        #endregion Constructor

        #region ITestDocument Members

        /// <summary>
        /// Gets the channels.
        /// </summary>
        /// <value>The channels.</value>
        public IDictionary<string, ChannelInfo> Channels { get; set; }

        /// <summary>
        /// Gets the comments.
        /// </summary>
        /// <value>The comments.</value>
        public IDictionary<string, string> Comments { get; set; }

        /// <summary>
        /// Gets the method.
        /// </summary>
        /// <value>The method.</value>
        public ITestMethod Method { get; set; }

        /// <summary>
        /// Gets the result.
        /// </summary>
        /// <value>The result.</value>
        public ITestResult Result { get; set; }

        /// <summary>
        /// Gets the tags.
        /// </summary>
        /// <value>The tags.</value>
        public IList<string> Tags { get; set; }

        /// <summary>
        /// Gets the system tags.
        /// </summary>
        /// <value>The tags.</value>
        public IList<string> SystemTags { get; set; }

        /// <summary>
        /// Gets the axes under test.
        /// </summary>
        public MachineAxes AxesUnderTest { get; set; }

        /// <summary>
        /// Gets the software record.
        /// </summary>
        public SoftwareRecord SoftwareRecord { get; set; }

        /// <summary>
        /// Gets a value indicating whether this instance contains a result.
        /// </summary>
        /// <value><c>true</c> if this instance contains a test result; otherwise, <c>false</c>.</value>
        public bool ContainsTestResult { get; private set; }

        /// <summary>
        /// Gets the date.
        /// </summary>
        /// <value>The date.</value>
        public DateTime Date { get; set; }

        /// <summary>
        /// Gets the identifier.
        /// </summary>
        /// <value>The identifier.</value>
        public Guid Id { get; set; }

        /// <summary>
        /// Gets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name { get; set; }

        /// <summary>
        /// Gets the URI.
        /// </summary>
        /// <value>The URI.</value>
        [XmlIgnore]
        public Uri Uri { get; set; }

        #endregion ITestDocument Members

        /// <summary>
        /// Returns a new <see cref="T:System.Object" /> that is a copy of the current instance.
        /// </summary>
        /// <returns>
        /// A new <see cref="T:System.Object" /> that is a copy of this instance.
        /// </returns>
        public object Clone()
        {
            // MemberwiseClone copies every field, including references. The steps below swap the
            // reference-typed members for fresh copies so that edits to the clone do not reach
            // this instance.
            var clone = this.MemberwiseClone() as CalibrationTestDocument;

            // Each temporary starts as an empty default. If the source member is null, the clone
            // gets this empty instance rather than null.
            IList<string> tempTags = new List<string>();

            ITestMethod tempMethon = new TestMethod();
            ITestResult tempResult = new TestResult();
            IDictionary<string, ChannelInfo> tempChannel = new Dictionary<string, ChannelInfo>();
            IDictionary<string, string> tempComments = new Dictionary<string, string>();
            MachineAxes tempAxesUnderTest = new MachineAxes();

            if (this.Tags != null)
            {
                tempTags = new List<string>();

                foreach (var tag in this.Tags)
                {
                    tempTags.Add(tag);
                }
            }

            if (this.Method != null)
            {
                // Method, Result and AxesUnderTest are copied through their own Clone methods, so
                // how deep each copy goes depends on those types.
                tempMethon = this.Method.Clone() as ITestMethod;
            }

            if (this.Result != null)
            {
                tempResult = this.Result.Clone() as ITestResult;
            }

            if (this.AxesUnderTest != null)
            {
                tempAxesUnderTest = this.AxesUnderTest.Clone() as MachineAxes;
            }

            // The two dictionaries are filled in place by the helper, which is why they are
            // created empty above and passed in.
            this.GetCloneChannelsAndComments(tempChannel, tempComments);

            clone.Tags = tempTags;
            clone.Method = tempMethon;
            clone.Result = tempResult;
            clone.AxesUnderTest = tempAxesUnderTest;
            clone.Comments = tempComments;
            clone.Channels = tempChannel;

            return clone;
        }

        /// <summary>
        /// Post processes the missing data.
        /// If target is malformed then exception is thrown.
        /// If target has NaN then data is interpolated.
        /// </summary>
        /// <exception cref="System.Exception">The test data is missing some data points. Cannot proceed further with Analysis.</exception>
        public void PostProcessMissingData()
        {
            // Every later step indexes readings from 0 to NumberOfTargets - 1. A run with a
            // different nominal target count would break that indexing, so such runs are rejected
            // before any reading is touched.
            var numPoints = this.Method.TargetInfo.NumberOfTargets;
            var malformedTarget = new List<int>();

            var runIdx = 0;

            foreach (var run in this.Result.Runs)
            {
                // ISO-10360 tests skip the count check, so their runs pass through with whatever
                // number of nominal targets they hold.
                if (run.NominalTargets.Count != numPoints && this.Method.TargetInfo.TargetType != "ISO-10360")
                {
                    malformedTarget.Add(runIdx);
                }

                runIdx++;
            }

            // A single malformed run is enough to stop the whole document from being processed,
            // and no interpolation takes place.
            if (malformedTarget.Count > 0)
            {
                throw new Exception("The test data is missing some data points. Cannot proceed further with Analysis.");
            }

            this.PostProcessMissingNanData();
        }

        /// <summary>
        /// Updates the derived information related with channels.
        /// </summary>
        public void UpdateDerivedInfo()
        {
            // For each channel the display name is computed first and then given the "Dynamic "
            // prefix when needed. The volumetric name is built separately from the raw Name and
            // never carries the prefix.
            foreach (var channel in this.Channels)
            {
                channel.Value.DisplayName = this.GetChannelDisplayName(this.AxesUnderTest, channel.Value.Name);

                if (channel.Value.IsDynamic)
                {
                    channel.Value.DisplayName = "Dynamic " + channel.Value.DisplayName;
                }

                channel.Value.VolumetricName = this.GetChannelVolumetricName(this.AxesUnderTest, channel.Value.Name);
            }
        }

        /// <summary>
        /// Replaces the placeholder letters A, B and C with the names of the first, second and
        /// third axes, skipping any axis that is missing or unnamed. With axes X, Y and Z, the name
        /// "ABC" becomes "XYZ".
        /// </summary>
        private static string GetChannelForNonAngular(MachineAxes machineAxes, string newName)
        {
            if (machineAxes.Axes.Count > 0 && !string.IsNullOrEmpty(machineAxes.Axes[0].Name))
            {
                newName = newName.Replace("A", machineAxes.Axes[0].Name);
            }

            if (machineAxes.Axes.Count > 1 && !string.IsNullOrEmpty(machineAxes.Axes[1].Name))
            {
                newName = newName.Replace("B", machineAxes.Axes[1].Name);
            }

            if (machineAxes.Axes.Count > 2 && !string.IsNullOrEmpty(machineAxes.Axes[2].Name))
            {
                newName = newName.Replace("C", machineAxes.Axes[2].Name);
            }

            return newName;
        }

        /// <summary>
        /// Comment strings are copied by value. Channel entries are cloned, and a null ChannelInfo
        /// stays null under the same key in the copy.
        /// </summary>
        private void GetCloneChannelsAndComments(IDictionary<string, ChannelInfo> clone_Channels, IDictionary<string, string> clone_Comments)
        {
            if (this.Comments != null)
            {
                foreach (var comment in this.Comments)
                {
                    clone_Comments.Add(comment.Key, comment.Value);
                }
            }

            if (this.Channels != null)
            {
                foreach (var channel in this.Channels)
                {
                    ChannelInfo tempChannelInfo = null;
                    if (channel.Value != null)
                    {
                        tempChannelInfo = channel.Value.Clone() as ChannelInfo;
                    }

                    clone_Channels.Add(channel.Key, tempChannelInfo);
                }
            }
        }

        /// <summary>
        /// Finds the nearest valid readings below and above missing index m and the fraction of the
        /// nominal distance from the lower target to m. For targets at 0, 10 and 20 with readings
        /// 2, NaN and 4, and m = 1: low is 2 (j = 0), high is 4 (k = 2), and parametricPos is 10 /
        /// 20 = 0.5, which gives 3.
        /// </summary>
        private void ComputeBestTargetsFor(string channel, int runIndex, int m, out double high, out double low, out double parametricPos)
        {
            var numPoints = this.Method.TargetInfo.NumberOfTargets;
            var run = this.Result.Runs[runIndex];
            // high and low start as the last and first readings. They keep these values only when
            // the search helpers find no valid neighbour.
            high = run.ChannelMeasurements[channel][numPoints - 1].Value.ValueOf.Quantity;
            low = run.ChannelMeasurements[channel][0].Value.ValueOf.Quantity;
            parametricPos = 1.0;
            double mean = 0;
            int validCount = 0;
            for (int n = 0; n < numPoints; n++)
            {
                var val = run.ChannelMeasurements[channel][n].Value.ValueOf.Quantity;
                if (!(this.IsInvalid(val)))
                {
                    mean = mean + val;
                    validCount++;
                }
            }

            // The sum covers only valid readings and is divided by their count. With readings 2,
            // NaN and 4 the mean is 3.
            mean = validCount > 0 ? mean / validCount : 0;

            int j = 0;

            this.GetLowIndex(channel, m, ref low, run, ref j);

            int k = numPoints - 1;
            this.GetHighIndex(channel, m, ref high, numPoints, run, ref k);

            // When nothing valid lies below m (for example m = 0), j is still m. Both ends then
            // collapse onto the upper neighbour, so the high == low check below returns
            // parametricPos 1 and the value is copied from that neighbour.
            if (m == j)
            {
                j = k;
                low = high;
            }

            // In the same way, a missing last point takes the value of the nearest valid reading
            // below it.
            if (m == k)
            {
                k = j;
                high = low;
            }

            // If the start value was never replaced by a valid neighbour, the mean of the valid
            // readings is used instead. When no reading is valid, both ends become 0.
            if (this.IsInvalid(high))
            {
                high = mean;
                parametricPos = 1.0;
            }

            if (this.IsInvalid(low))
            {
                low = mean;
                parametricPos = 1.0;
            }

            // Equal ends also guard the division below, since j == k would give a zero
            // denominator.
            if (high == low)
            {
                parametricPos = 1.0;
                return;
            }

            parametricPos = Math.Abs(run.NominalTargets[m].Quantity - run.NominalTargets[j].Quantity) / Math.Abs(run.NominalTargets[k].Quantity - run.NominalTargets[j].Quantity);
        }

        /// <summary>
        /// Scans upward from m + 1 and stops at the first valid reading. highIndex and high stay
        /// unchanged if none is found or if m is already the last index.
        /// </summary>
        private void GetHighIndex(string channel, int m, ref double high, int numTargs, ITestRun run, ref int highIndex)
        {
            if (m < numTargs - 1)
            {
                var k = m + 1;
                do
                {
                    var tempHigh = run.ChannelMeasurements[channel][k].Value.ValueOf.Quantity;
                    if (!this.IsInvalid(tempHigh))
                    {
                        high = tempHigh;
                        highIndex = k;
                        return;
                    }

                    k++;
                }
                while (k < numTargs);
            }
        }

        /// <summary>
        /// Scans downward from m - 1 and stops at the first valid reading. lowIndex and low stay
        /// unchanged if none is found or if m is 0.
        /// </summary>
        private void GetLowIndex(string channel, int m, ref double low, ITestRun run, ref int lowIndex)
        {
            if (m > 0)
            {
                var l = m - 1;
                do
                {
                    var tempLow = run.ChannelMeasurements[channel][l].Value.ValueOf.Quantity;
                    if (!this.IsInvalid(tempLow))
                    {
                        low = tempLow;
                        lowIndex = l;
                        return;
                    }

                    l--;
                }
                while (l >= 0);
            }
        }

        /// <summary>
        /// Angular channels get the first axis name appended. Three-character names are mapped
        /// through KnownChannels and then have their A, B and C placeholders replaced. Any other
        /// name is split before each capital letter or digit, so "StraightnessHorizontal" becomes
        /// "Straightness Horizontal".
        /// </summary>
        private string GetChannelDisplayName(MachineAxes machineAxes, string channelName)
        {
            var modifiedChannelName = channelName;

            if (channelName.Equals("Angular", StringComparison.OrdinalIgnoreCase))
            {
                if (machineAxes.Axes.Count > 0 && !string.IsNullOrEmpty(machineAxes.Axes[0].Name))
                {
                    modifiedChannelName = modifiedChannelName + " " + machineAxes.Axes[0].Name;
                }
            }
            else if (machineAxes != null && machineAxes.Axes != null && modifiedChannelName.Count() == 3)
            {
                modifiedChannelName = KnownChannels.DisplayChannelNames()[channelName];

                modifiedChannelName = GetChannelForNonAngular(machineAxes, modifiedChannelName);
            }
            else
            {
                modifiedChannelName = Regex.Replace(modifiedChannelName, "([A-Z0-9])", " $1", RegexOptions.Compiled).Trim();
            }

            return modifiedChannelName;
        }

        /// <summary>
        /// Follows the same rules as the display name, except that three-character names keep their
        /// raw letters before the A, B and C replacement instead of being mapped through
        /// KnownChannels first.
        /// </summary>
        private string GetChannelVolumetricName(MachineAxes machineAxes, string channelName)
        {
            var modifiedChannelName = channelName;

            if (channelName.Equals("Angular", StringComparison.OrdinalIgnoreCase))
            {
                if (machineAxes.Axes.Count > 0 && !string.IsNullOrEmpty(machineAxes.Axes[0].Name))
                {
                    modifiedChannelName = modifiedChannelName + " " + machineAxes.Axes[0].Name;
                }
            }
            else if (machineAxes != null && machineAxes.Axes != null && modifiedChannelName.Count() == 3)
            {
                modifiedChannelName = GetChannelForNonAngular(machineAxes, modifiedChannelName);
            }
            else
            {
                modifiedChannelName = Regex.Replace(modifiedChannelName, "([A-Z0-9])", " $1", RegexOptions.Compiled).Trim();
            }

            return modifiedChannelName;
        }

        /// <summary>
        /// A reading counts as invalid when it is NaN or exactly equal to -1e20. Both interpolation
        /// and the neighbour search use this single test.
        /// </summary>
        private bool IsInvalid(double data)
        {
            if (data == -1e20 || double.IsNaN(data))
            {
                return true;
            }

            return false;
        }

        private void PostProcessMissingNanData()
        {
            var numPoints = this.Method.TargetInfo.NumberOfTargets;
            // The map is keyed in advance from Channels. Every channel found in a run's
            // measurements must therefore also be a key in Channels, or the dictionary lookup
            // further down throws.
            var missingData = new Dictionary<string, List<MissingData>>();

            foreach (var x in this.Channels)
            {
                missingData.Add(x.Key, new List<MissingData>());
            }

            int runIndex = 0;
            foreach (var run in this.Result.Runs)
            {
                foreach (var channel in run.ChannelMeasurements)
                {
                    var indices = new List<int>();

                    for (int n = 0; n < numPoints; n++)
                    {
                        if (this.IsInvalid(channel.Value[n].Value.ValueOf.Quantity))
                        {
                            indices.Add(n);
                        }
                    }

                    // Only channels in a run that actually have invalid readings get an entry, so
                    // clean runs add nothing to the map.
                    if (indices.Count > 0)
                    {
                        var data = new MissingData()
                        {
                            RunIndex = runIndex,
                            Indices = indices
                        };

                        missingData[channel.Key].Add(data);
                    }
                }

                runIndex++;
            }

            this.InterpolateForMissingData(missingData);
        }

        private void InterpolateForMissingData(Dictionary<string, List<MissingData>> channelMissingData)
        {
            foreach (var channel in channelMissingData)
            {
                foreach (var missing in channel.Value)
                {
                    // The "MissingData" test parameter is added once, and only when at least one
                    // run has a gap, which records that interpolation changed the data.
                    if (!this.Result.TestParameters.ContainsKey("MissingData"))
                    {
                        this.Result.TestParameters.Add(new KeyValuePair<string, object>("MissingData", true));
                    }

                    // Indices are filled in ascending order and written back straight away, so a
                    // filled value can serve as the lower neighbour of the next gap. Readings 2,
                    // NaN, NaN and 8 at targets 0 to 3 become 4 and then 6.
                    foreach (var missingIndex in missing.Indices)
                    {
                        double high;
                        double low;
                        double parametricPos;
                        this.ComputeBestTargetsFor(channel.Key, missing.RunIndex, missingIndex, out high, out low, out parametricPos);

                        var run = this.Result.Runs[missing.RunIndex];

                        var interpolatedValue = (low * (1.0 - parametricPos)) + (high * parametricPos);
                        // The whole reading is replaced rather than edited. It keeps the original
                        // timestamp and unit and takes the interpolated quantity.
                        run.ChannelMeasurements[channel.Key][missingIndex] = new ChannelReading()
                        {
                            TimeStamp = run.ChannelMeasurements[channel.Key][missingIndex].TimeStamp,
                            Value = new Reading<Measurement>(new Measurement(interpolatedValue, run.ChannelMeasurements[channel.Key][missingIndex].Value.ValueOf.Unit), false)
                        };
                    }
                }
            }
        }
    }
}
