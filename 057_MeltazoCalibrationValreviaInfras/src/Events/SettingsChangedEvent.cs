/*
 * Defines a Prism pub-sub event whose payload pairs a settings key with a SettingsModel and an
 * integer count. All three payload properties are settable, with no checks.
 */
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Events
{
    public class SettingsModelPayload
    {
        public string SettingsKey { get; set; }
        public SettingsModel Model { get; set; }
        public int count { get; set; }
    }

    public class SettingsChangedEvent : PubSubEvent<SettingsModelPayload>
    {
    }
}
