/*
 * Declares the error handler. It takes error text through i_Error and status Responses through
 * i_Status. It answers the abort and error-query commands through their reply callbacks. It
 * publishes unsolicited errors as Responses, and it asks its subscribers for session, user and
 * homing state.
 */
using System;
using Vallerix.Diagnostics;

using Vallerix.Cmm.Server.Interface;

namespace Vallerix.Cmm.Server.Ipp
{
    public interface IErrorsManager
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
        event Func< bool > IsInSession;
        /// <summary>
        /// Unlike the other state queries, this one returns int rather than bool.
        /// </summary>
        event Func< int > IsUserEnabled;
        event Func< bool > IsHomed;

        // commands
        void i_Error( string err );
        /// <summary>
        /// i_Abort takes a command-and-callback pair, and o_Abort below has that same shape, so the
        /// abort can be forwarded onward.
        /// </summary>
        void i_Abort( Command cmd, Action<Response> rd );
        void i_GetErrorInfo( Command cmd, Action<Response> rd );
        void i_GetErrStatus( Command cmd, Action<Response> rd );
        void i_ClearAllErrors( Command cmd, Action<Response> rd );
        void i_GetXtdErrStatus( Command cmd, Action<Response> rd );

        // observers
        event Action<Command, Action<Response>> o_Abort;

        // events
        void i_Status( Response r );
        /// <summary>
        /// Has the same Response signature that IEventsManager.i_UnsolicitedError accepts.
        /// </summary>
        event Action<Response> o_UnsolicitedError;

        // helper
        bool ro_IsClearAllErrorsNeeded();
   }
}
