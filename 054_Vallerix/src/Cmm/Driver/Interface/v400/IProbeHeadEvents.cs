using System;
using System.Runtime.InteropServices;

namespace Vallerix.Cmm.Driver.Interface.v400
{
    /// <summary>
    /// Outgoing event interface; dispatch-only so script clients can receive status strings.
    /// </summary>
    [Guid("4AAC1DFB-B945-4BF1-AE93-CB3B7DDA3DFB")]
    [ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IProbeHeadEvents
    {
        void StatusEvent(String status);
    }
}
