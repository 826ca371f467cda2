namespace Meltazo.Calibration.Valrevia.Model.Test
{
    using System;
    using System.Collections.Generic;

    using Meltazo.Calibration.Valrevia.Model.Library;
    using Meltazo.Calibration.UnitService.Interface;

    /// <summary>
    /// Represents a collection of samples that are associated with a single target
    /// </summary>
    public class TestMeasurement : ICloneable
    {
        /// <summary>
        /// The measurement associated with this target.
        /// </summary>
        private readonly Target m_target;

        /// <summary>
        /// The position of this <see cref="m_target"/> as it was measured during this <see cref="TestMeasurement"/>.
        /// </summary>
        private Measurement m_actualTargetPosition;

        /// <summary>
        /// Initializes a new instance of the <see cref="TestMeasurement"/> class.
        /// </summary>
        /// <param name="channelValues">The channel values.</param>
        /// <param name="target">The target.</param>
        public TestMeasurement(IDictionary<string, ChannelReading> channelValues, Target target)
        {
            // The parameter name passed here, "values", differs from the actual name
            // channelValues.
            Guard.ArgumentNotNull(channelValues, "values");
            Guard.ArgumentNotNull(target, "target");

            // A target with no nominal position is rejected, since it also becomes the starting
            // actual position.
            if (target.NominalPosition == Measurement.Null)
            {
                throw new ArgumentNullException("target");
            }

            this.Channels = channelValues;
            this.m_target = target;
            // The actual position starts at the nominal until a measured position is assigned.
            this.m_actualTargetPosition = this.m_target.NominalPosition;
        }

        /// <summary>
        /// Gets or sets the position of the target that has been recorded for this measurement this test.
        /// </summary>
        /// <value>The position of this <see cref="m_target"/> as it was measured during this <see cref="TestMeasurement"/>.</value>
        public Measurement ActualTargetPosition
        {
            get
            {
                return this.m_actualTargetPosition;
            }

            set
            {
                // The same rule as the constructor applies: a Null position is never stored.
                if (value == Measurement.Null)
                {
                    throw new ArgumentNullException("target");
                }

                this.m_actualTargetPosition = value;
            }
        }

        /// <summary>
        /// Gets the channel values keyed against the channel name for which they were captured during this test.
        /// </summary>
        /// <value>The channel values keyed against the channel name for which they were captured during this test.</value>
        public IDictionary<string, ChannelReading> Channels { get; set; }

        /// <summary>
        /// Gets the target.
        /// </summary>
        /// <value>The target.</value>
        public Target Target
        {
            get
            {
                return this.m_target;
            }
        }

        /// <summary>
        /// Clones this instance.
        /// </summary>
        /// <returns>The cloned object.</returns>
        public object Clone()
        {
            IDictionary<string, ChannelReading> tempValues = null;
            // The target is shared with the original and not cloned.
            Target tempTarget = this.Target;

            if (this.Channels != null)
            {
                tempValues = new Dictionary<string, ChannelReading>();
                foreach (var channel in this.Channels)
                {
                    ChannelReading tempChannelReading = null;
                    if (channel.Value != null)
                    {
                        tempChannelReading = channel.Value.Clone() as ChannelReading;
                    }

                    tempValues.Add(channel.Key, tempChannelReading);
                }
            }

            // The constructor resets the actual position to nominal, so ActualTargetPosition is
            // copied into the clone afterwards. A null Channels also makes the constructor's guard run
            // on the copy.
            var tempClone = new TestMeasurement(tempValues, tempTarget);
            tempClone.m_actualTargetPosition = this.m_actualTargetPosition;

            return tempClone;
        }

        /// <summary>
        /// Gets the deviation at a particular Channel.
        /// </summary>
        /// <param name="key">Channel key.</param>
        /// <returns>Channel reading.</returns>
        public Measurement GetDeviation(string key)
        {
            // A missing channel gives Measurement.Null instead of throwing; a null reading under a
            // present key still throws.
            if (this.Channels == null || !this.Channels.ContainsKey(key))
            {
                return Measurement.Null;
            }

            return this.Channels[key].Value.ValueOf;
        }
    }
}
