using System;

namespace Vallerix.Cmm.Server
{
    /// <summary>
    /// Registration of the server as a COM local server is the COM host's part (regasm); there is
    /// no COM here, so these do nothing.
    /// </summary>
    internal static class COMHelper
    {
        public static void RegasmRegisterLocalServer(Type t) { }

        public static void RegasmUnregisterLocalServer(Type t) { }
    }
}
