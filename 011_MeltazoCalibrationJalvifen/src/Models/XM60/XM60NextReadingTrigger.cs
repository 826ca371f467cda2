/*
 * Fires on the first reading it sees and stores that reading, null included, as the triggered
 * value. Later calls return true without replacing it.
 */
namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    public class XM60NextReadingTrigger : IXM60Trigger
    {
        private bool m_isTriggered;
        public XM60Reading TriggeredValue
        {
            get;
            private set;
        }
        public bool IsTriggerDetected(XM60Reading value)
        {
            if (m_isTriggered)
            {
                return true;
            }

            m_isTriggered = true;
            TriggeredValue = value;
            return true;
        }

        public bool IsTargetMissed(XM60Reading value)
        {
            return false;
        }
    }
}
