namespace Meltazo.Calibration.Jalvifen.Models.XL
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using Devices.XL;
    using Infrastructure;
    using Microsoft.Practices.Prism.PubSubEvents;

    /// <summary>
    /// Factory for creating triggers
    /// </summary>
    public class XL80TriggerFactory : IXL80TriggerFactory
    {
        private readonly IEventAggregator m_eventAggregator;

        /// <summary>
        /// Initialises a new instance of the <see cref="XL80TriggerFactory"/> class.
        /// </summary>
        /// <param name="eventAggregator">The event aggregator.</param>
        public XL80TriggerFactory(IEventAggregator eventAggregator)
        {
            Guard.ArgumentNotNull(eventAggregator, nameof(eventAggregator));

            m_eventAggregator = eventAggregator;
        }

        /// <summary>
        /// Creates an instance of the selected trigger.
        /// </summary>
        /// <param name="settings">The trigger settings.</param>
        /// <param name="sampleRate">The sample rate.</param>
        /// <param name="target">The target value.</param>
        /// <param name="progress">The progress reporter.</param>
        /// <returns>the selected trigger with initialised values</returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public ITrigger Create(TriggerSettings settings, double sampleRate, double target, IProgress<double> progress)
        {
            Guard.ArgumentNotNull(settings, nameof(settings));
            Guard.ArgumentNotNull(progress, nameof(progress));

            // Only these four mode strings are recognised, matched case-sensitively; any other
            // value, including an empty string, throws NotSupportedException carrying the mode
            // text.
            switch (settings.TriggerMode)
            {
                case "TimeBased":
                    // The time based trigger ignores the target; only the period and sample rate
                    // decide when it fires.
                    return new TimeBasedTrigger(settings.TriggerPeriod, sampleRate, progress);
                case "Manual":
                    // Each manual trigger subscribes to the shared event aggregator, so a request
                    // published anywhere reaches it.
                    return new ManualTrigger(m_eventAggregator);
                case "TPin":
                    return new TPinTrigger();
                case "PositionBased":
                    // Position based triggering is handled by the dwell-and-stability Trigger,
                    // which uses the target.
                    return new Trigger(target, sampleRate, settings, progress);
                default:
                    throw new NotSupportedException(settings.TriggerMode);
            }
        }
    }
}
