using System;
using Meltazo.IO.ChannelFilters;
using Meltazo.IO.ChannelDecorators;
using Meltazo.Calibration.Instrumentation;

namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    /// This class detects and notifies software
    /// of the detection of a 0->1 level transition in the value.
    /// In short when the XF-10 is connected to the XL-80 it makes the XL-80's
    /// position value go from 0-1 at a set position.
    /// </summary>
    public class XLTpinDecorator : ChannelDecorator
    {
        /// <summary>
        /// Construct a new <see cref="XLTpinDecorator"/>.
        /// </summary>
        /// <param name="instrument">The instrument to use to acquire TPin trigger data.</param>
        /// <param name="holdOff">The hold off interval, in seconds, between multiple events.</param>
        /// <param name="inputFrequency">The input frequency of the filter chain, in Hz.</param>
        /// <param name="callback">The callback to invoke on a trigger event.</param>
        /// <param name="filter">The downstream filter to process the position through after trigger detection.</param>
        public XLTpinDecorator(XLInstrument instrument, double holdOff, double inputFrequency, TpinCallback callback, ChannelFilter filter)
            : base(filter)
        {

            // The instrument is not checked here; a null instrument is passed as it is to
            // XLTpinTrigger.
            if (null == callback)
            {
                throw new ArgumentNullException("callback");
            }

            m_trigger = new XLTpinTrigger(instrument);
            m_callback = callback;

            // calculate the hold off in terms of samples rather than time for faster detection
            m_holdOff = (int)(holdOff * inputFrequency + 0.5);
        }

        /// <inheritdoc/>
        public override double Process(double value)
        {
            // always pass the value thru to the downstream filter
            value = base.Process(value);

            // filter for the holdoff multiple-trigger detection interval
            if (m_holdOffRemaining > 0)
            {
                // During the hold-off the trigger is not tested or re-armed, so one physical edge
                // cannot fire twice.
                m_holdOffRemaining--;
                return value;
            }

            if (m_enabled && !double.IsNaN(value))
            {
                // detect the trigger automatically
                if (m_trigger.IsTriggerDetected(value))
                {
                    // reset our chain and signal we detected something
                    m_callback(m_trigger.XLTriggerRecord);
                    // The hold-off is counted in samples; for example, 0.1 s at 50 Hz gives 0.1 *
                    // 50 + 0.5 = 5.5, which is truncated to 5. A zero hold-off allows the very
                    // next sample to trigger.
                    m_holdOffRemaining = m_holdOff;
                    // The trigger is re-armed straight after firing, so it is ready to detect
                    // again once the hold-off has run out.
                    m_trigger.Arm();
                }
            }
            else
            {
                // disabled.. keep the trigger armed
                m_trigger.Arm();
            }
            // The value returned is the one from the downstream filter, whether or not a trigger
            // fired.
            return value;
        }

        /// <inheritdoc/>
        /// <remarks>
        /// This version of the ResetFilter re-arms the trigger
        /// so subsequent transitions (which can occur multiple times per axis) can be detected.
        /// </remarks>
        public override void ResetFilter()
        {
            base.ResetFilter();
            // Re-arming here lets a new pass along the axis detect the transition again.
            m_trigger.Arm();
        }

        /// <summary>
        /// Gets/Sets whether this decorator is enabled. If the decorator is disabled, it will not detect triggers,
        /// however the internal trigger will remain armed and so is ready to use when the decorator is enabled.
        /// </summary>
        public bool Enabled
        {
            get
            {
                return (m_enabled);
            }
            set
            {
                m_enabled = value;
            }
        }

        private int m_holdOffRemaining;
        private int m_holdOff;
        /// <summary>
        /// The decorator starts disabled; until Enabled is set, every sample only keeps the trigger
        /// armed.
        /// </summary>
        private bool m_enabled = false;
        private TpinCallback m_callback;
        XLTpinTrigger m_trigger;
    }
}
