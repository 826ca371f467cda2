/*
 * Prism pub-sub event whose payload is a MeasurementMode value, passed to each subscriber.
 */
using Meltazo.Calibration.Jalvifen.Models;
using Microsoft.Practices.Prism.PubSubEvents;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    public class MeasurementModeChangedEvent : PubSubEvent<MeasurementMode>
    {
    }
}
