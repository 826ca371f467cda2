/*
 * Declares a handler that takes daemon-stop and move-report commands with reply callbacks. It also
 * takes actual-position Responses through i_ActualPositionEvt, publishes move reports on
 * o_OnMoveReport, and queries session and error-clearing state from its subscribers.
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
    public interface IDaemonManger
    {
        // commands
        void i_Start();
        void i_Stop();
        // observers
        event Action< string > o_Error;
        // properties
        event Func< bool > IsInSession;
        event Func< bool > IsClearAllErrorsNeeded;

        // commands
        void i_StopAllDaemons( Command cmd, Action<Response> rd );
        /// <summary>
        /// Takes the same command-and-callback pair as the stop-all variant above.
        /// </summary>
        void i_StopDaemon( Command cmd, Action<Response> rd );
        void i_OnMoveReport( Command cmd, Action<Response> rd );
        // observers
        event Action<Response> o_OnMoveReport;

        // events
        void i_ActualPositionEvt( Response r );
    }
}
