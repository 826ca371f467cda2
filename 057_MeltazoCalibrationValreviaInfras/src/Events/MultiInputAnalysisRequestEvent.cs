/*
 * Defines a Prism pub-sub event and its payload, which names a source object, an analysis module
 * Guid and an analysis name. All three payload properties are settable and unchecked.
 */
using System;
using Microsoft.Practices.Prism.PubSubEvents;
namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Events
{
    public class MultiInputAnalysisRequestEventArgs
    {
        public object Source { get; set; }
        public Guid AnalysisModuleId { get; set; }
        public String AnalysisName { get; set; }
    }

    public class MultiInputAnalysisRequestEvent : PubSubEvent<MultiInputAnalysisRequestEventArgs>
    {
    }
}
