/*
 * Holds a display name paired with a CAAData.CMMAxis value.
 */
using System;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard {
    public class CMMGeometryEntry {
        public String Name { get; set; }
        public CAAData.CMMAxis Value { get; set; }
    }
}
