/*
 * Prism pub-sub event carrying only EventArgs, distinguished from other events by its type.
 */
using Microsoft.Practices.Prism.PubSubEvents;
using System;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    public class PartProgramGeneratorOnFocusEvent : PubSubEvent<EventArgs>
    {
    }
}
