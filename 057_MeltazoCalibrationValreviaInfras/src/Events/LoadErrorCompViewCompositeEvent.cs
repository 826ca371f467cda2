/*
 * Prism pub-sub event carrying LoadInCompareViewEventArgs, the same payload type as
 * LoadInCompareViewCompositeEvent, yet a separate event.
 */
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Events
{
    public class LoadErrorCompViewCompositeEvent : PubSubEvent<LoadInCompareViewEventArgs>
    {
    }
}
