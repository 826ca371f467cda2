/*
 * Prism pub-sub event that delivers LoadTestEventArgs to subscribers and adds nothing to
 * PubSubEvent.
 */
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Events
{
    public class LoadTestCompositeEvent : PubSubEvent<LoadTestEventArgs>
    {
    }
}
