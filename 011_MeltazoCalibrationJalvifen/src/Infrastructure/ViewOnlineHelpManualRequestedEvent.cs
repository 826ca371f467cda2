/*
 * Prism pub-sub event with an EventArgs payload; subscribers react to the type alone.
 */
using Microsoft.Practices.Prism.PubSubEvents;
using System;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    public class ViewOnlineHelpManualRequestedEvent : PubSubEvent<EventArgs>
    {
    }
}
