/*
 * Prism pub-sub event with an untyped object payload, which subscribers must cast.
 */
using Microsoft.Practices.Prism.PubSubEvents;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Events
{
    public class ChangeGraphControlOptions : PubSubEvent<object>
    {
    }
}
