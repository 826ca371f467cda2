/*
 * Declares a handler that takes key presses, unsolicited errors, point-measurement results and
 * go-to results as Responses. It publishes Responses on o_EnqE, and it consults subscribers for
 * the session state.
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
    public interface IEventsManager
    {
        // commands
        void i_Start();
        void i_Stop();
        // observers
        event Action< string > o_Error;
        // properties
        event Func< bool > IsInSession;

        // commands
        void i_OnPtMeasReport( Command cmd, Action<Response> rd );
        
        // observers
        event Action<Response> o_EnqE;
        
        // events
        void i_KeyPressed( Response r );
        /// <summary>
        /// Matches the Response signature of IErrorsManager.o_UnsolicitedError.
        /// </summary>
        void i_UnsolicitedError( Response r );
        void i_PtMeas( Response r );    
        void i_GoTo( Response r ); 
    }
}
