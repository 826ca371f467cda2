using Meltazo.Calibration.Acquisition;

namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    /// A trigger based on signal strengeth.
    /// </summary>
    public class XLSignalStrengthTrigger : LevelTrigger
    {        
        /// <summary>
        /// Creates an instance of <see cref="XLSignalStrengthTrigger"/>.
        /// </summary>
        /// <param name="instrument">The XL-80 instrument providing <see cref="XLInstrument.SignalStrength"/>
        /// data.</param>
        public XLSignalStrengthTrigger(XLInstrument instrument)
        {
            m_instrument = instrument;
            // Fires when signal strength rises above the level.
            TriggerLevelKind = TriggerLevelKind.HigherThan;
        }

        /// <summary>
        /// This method arms the trigger so that it is ready to detect changes in the data
        /// stream provided that have been imported with <see cref="LevelTrigger.Import"/>.
        /// </summary>        
        /// <remarks>
        /// The act of arming the trigger resets the detected state so that a new
        /// trigger event may occur.
        /// <para>
        /// We need to detect when the signal strength changes through the trigger level. This
        /// can only happen if the initial signal strength is below the trigger level so the
        /// trigger must indicate a change has occurred regardless of the signal strength when
        /// armed. We must therefore ignore beam latches for this trigger alone so that the
        /// signal strength is still read.
        /// </para>
        /// </remarks>
        public override void Arm()
        {
            // Must be set before base.Arm so signal strength is read from the moment the trigger
            // is armed.
            m_instrument.IgnoreLatchedBeamLoss = true;
            base.Arm();
        }

        /// <summary>
        /// <see cref="Arm"/>
        /// </summary>
        public override void Disarm()
        {
            // Restores latched beam loss handling; leaving it set would affect later acquisitions.
            m_instrument.IgnoreLatchedBeamLoss = false;
            base.Disarm();
        }

        /// <summary>
        /// Determines if a trigger event has occurred.
        /// </summary>
        /// <param name="value">A value that may cause a data acquisition trigger.</param>            
        /// <returns>A value of <code>true</code> if the given <paramref name="value"/> would
        /// cause a data acquisition trigger; otherwise <code>false</code>. The return value will always
        /// be false of the trigger has not been armed.</returns>
        public override bool IsTriggerDetected(double value)
        {
            // The value argument is never used; the instrument's current signal strength is
            // compared instead.
            return base.IsTriggerDetected(m_instrument.SignalStrength);
        }
        
        private XLInstrument m_instrument;
    }
}
