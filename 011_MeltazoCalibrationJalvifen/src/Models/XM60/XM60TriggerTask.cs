/*
 * Carries the IXM60Trigger that decides when this single-reading result completes;
 * XM60TriggerDetector reads Trigger for each incoming reading.
 */
using System.Threading.Tasks;
using Meltazo.Calibration.Devices.XM;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    public class XM60TriggerTask : TaskCompletionSource<XM60Reading>
    {
        private IXM60Trigger m_trigger;

        public XM60TriggerTask(IXM60Trigger trigger)
        {
            Guard.ArgumentNotNull(trigger, "trigger");

            m_trigger = trigger;
        }

        public IXM60Trigger Trigger
        {
            get { return m_trigger; }
        }
    }
}
