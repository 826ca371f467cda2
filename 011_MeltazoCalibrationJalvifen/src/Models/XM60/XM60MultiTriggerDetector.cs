/*
 * Lets several trigger waits run at once over one stream of readings. Each TriggerAsync call
 * creates its own detector and registers it while it awaits. Process and NotifyXM60Detached
 * forward to every detector registered at that moment. The detector is removed when its wait ends,
 * whether it succeeds, fails or is cancelled.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Multi")]
    public class XM60MultiTriggerDetector : IXM60TriggerDetector
    {
        private List<IXM60TriggerDetector> m_triggerDetectors;

        public XM60MultiTriggerDetector()
        {
            m_triggerDetectors = new List<IXM60TriggerDetector>();
        }

        public void Process(XM60Reading reading)
        {
            // Works over a snapshot, so a detector added or removed during forwarding does not
            // break the enumeration.
            IXM60TriggerDetector[] detectors = m_triggerDetectors.ToArray();
            foreach (var xm60TriggerDetector in detectors)
            {
                xm60TriggerDetector.Process(reading);
            }
        }

        public async Task<XM60Reading> TriggerAsync(IXM60Trigger trigger, CancellationToken token)
        {
            // A separate detector per call keeps concurrent waits with different triggers from
            // sharing state.
            IXM60TriggerDetector detector = new XM60TriggerDetector();
            m_triggerDetectors.Add(detector);
            try
            {
                return await detector.TriggerAsync(trigger, token).ConfigureAwaitWithDefault();
            }
            finally
            {
                // If removal fails, this exception replaces the wait's result or exception,
                // because it is thrown from the finally block.
                if (m_triggerDetectors.Remove(detector) == false)
                {
                    throw new InvalidOperationException();
                }
            }
        }

        public void NotifyXM60Detached()
        {
            IXM60TriggerDetector[] detectors = m_triggerDetectors.ToArray();
            foreach (var xm60TriggerDetector in detectors)
            {
                xm60TriggerDetector.NotifyXM60Detached();
            }
        }
    }
}
