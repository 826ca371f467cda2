/*
 * Declares delegate types for data editor events; all four share the (object sender, EventArgs e)
 * signature, so one handler can serve any of them.
 */
using System;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    // === data editor events ===
    public delegate void DataEditorChangedEventHandler(object sender, EventArgs e);
    public delegate void DataEditorClearedEventHandler(object sender, EventArgs e);
    public delegate void DataEditorClearDesiredEventHandler(object sender, EventArgs e);
    public delegate void DataEditorStoreDesiredEventHandler(object sender, EventArgs e);
}
