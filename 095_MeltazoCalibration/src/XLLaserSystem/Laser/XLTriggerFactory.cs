using System;
using Meltazo.Calibration.Acquisition;

namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    /// The trigger factory for XL-80 and 30 lasers.
    /// </summary>
    public class XLTriggerFactory : TriggerFactory
    {
        /// <summary>
        /// Construct a trigger factory using the supplied instrument.
        /// </summary>
        /// <param name="instrument">The instrument to use when creating triggers.</param>
        public XLTriggerFactory(XLInstrument instrument)
        {
            if (null == instrument)
            {
                throw new ArgumentNullException("instrument");
            }

            m_instrument = instrument;
        }

        /// <inheritdoc/>
        public override Trigger CreateTrigger()
        {
            // The plain trigger does not depend on the instrument.
            return new Trigger();
        }

        /// <inheritdoc/>
        public override Trigger CreateSignalStrengthTrigger()
        {
            return new XLSignalStrengthTrigger(m_instrument);
        }

        /// <inheritdoc/>
        public override Trigger CreateTPinTrigger()
        {
            return new XLTpinTrigger(m_instrument);
        }

        /// <inheritdoc/>
        public override Trigger CreateTPinInterpolatedTrigger()
        {
            // The second argument selects the interpolated form of the T-pin trigger.
            return new XLTpinTrigger(m_instrument, true);
        }

        private XLInstrument m_instrument;
    }
}
