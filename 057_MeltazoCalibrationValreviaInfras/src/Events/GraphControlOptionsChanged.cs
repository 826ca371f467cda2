/*
 * Prism pub-sub event that publishes an untyped object payload and declares no members.
 */
using Microsoft.Practices.Prism.PubSubEvents;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Events
{
    public class GraphControlOptionsChanged : PubSubEvent<object>
    {
    }
}
