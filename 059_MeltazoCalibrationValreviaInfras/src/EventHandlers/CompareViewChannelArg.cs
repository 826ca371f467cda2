/*
 * Bundles a channel name with the test's Guid, name and long id.
 */
using System;

namespace Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers
{
    public struct CompareViewChannelArg
    {
        public string name;
        public Guid testId;
        public string testName;
        public long testLongId;
    }
}
