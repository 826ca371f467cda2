/*
 * Prism pub-sub event that carries TestBrowserConfigurationEventArgs to subscribers and declares
 * no members of its own.
 */
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;


namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Events
{
    public class OnDemandTestBrowserEvent : PubSubEvent<TestBrowserConfigurationEventArgs>
    {
    }
}
