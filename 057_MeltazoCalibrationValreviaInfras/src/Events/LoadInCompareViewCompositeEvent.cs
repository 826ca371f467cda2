/*
 * Prism pub-sub event carrying LoadInCompareViewEventArgs, whose subscribers do not receive
 * LoadErrorCompViewCompositeEvent despite the shared payload type.
 */
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Events
{
    public class LoadInCompareViewCompositeEvent : PubSubEvent<LoadInCompareViewEventArgs>
    {
    }
}
