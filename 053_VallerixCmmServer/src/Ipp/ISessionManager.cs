/*
 * Declares the session handler. It takes start, end, machine-class and version commands with reply
 * callbacks. ro_IsInSession answers with a bool, which is the shape of the IsInSession Func events
 * the other managers declare. Its o_ events let session commands be handed on to daemon, event and
 * error handlers.
 */
using System;
using System.Xml.Serialization;
using Vallerix.Cmm.Server.Interface;
using Vallerix.Cmm.Server.Devices.Interface;  
using Vallerix.Cmm;
using Vallerix.Diagnostics;
using Vallerix.Cmm.Driver.Interface.v400;

namespace Vallerix.Cmm.Server.Ipp
{
    public interface ISessionManager
    {
        void i_Load(string context);
        void i_Unload();
        // observers
        event Action<string, string> o_Unloaded;   

        // commands
        void i_Start();
        void i_Stop();
        // observers
        event Action< string > o_Error;

        // properties
        bool ro_IsInSession();
        
        // commands
        void i_StartSession( Command cmd, Action<Response> rd );
        void i_EndSession( Command cmd, Action<Response> rd );
        void i_GetMachineClass( Command cmd, Action<Response> rd );
        void i_GetDMEVersion( Command cmd, Action<Response> rd );

        // observers
        event Action<Command, Action<Response>> o_StopAllDaemons;
        /// <summary>
        /// o_StopAllDaemons and o_ClearAllErrors share their shape with
        /// IDaemonManger.i_StopAllDaemons and IErrorsManager.i_ClearAllErrors, so a session command
        /// can be routed on to those managers.
        /// </summary>
        event Action<Command, Action<Response>> o_OnPtMeasReport;
        event Action<Command, Action<Response>> o_OnScanReport;
        event Action<Command, Action<Response>> o_ClearAllErrors;
        event Action<Command, Action<Response>> o_StartSession;
        event Action<Command, Action<Response>> o_EndSession;
    }
}
