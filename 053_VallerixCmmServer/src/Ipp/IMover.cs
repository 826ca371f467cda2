/*
 * Declares the motion handler for go-to, point measurement, user enable/disable, homing,
 * calibration and qualification commands. Each i_ command takes the command and its reply
 * callback. Matching o_ events of the same shape let that pair be handed onward. Completion
 * results arrive as Responses through i_GoToEvt and i_PtMeasEvt, and o_GoToEvt and o_PtMeasEvt
 * publish Responses of the same type. Other Responses enter through i_Response. Session,
 * error-clearing, user and homing state are pulled from subscribers through Func events.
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
    public interface IMover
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
        event Func< bool > IsClearAllErrorsNeeded;
        /// <summary>
        /// Returns int here, as in IErrorsManager, while the other three state queries return bool.
        /// </summary>
        event Func< int > IsUserEnabled;
        event Func< bool > IsHomed;

        // commands
        void i_GoTo( Command cmd, Action<Response> rd );
        void i_PtMeas( Command cmd, Action<Response> rd );
        void i_EnableUser( Command cmd, Action<Response> rd );
        void i_DisableUser( Command cmd, Action<Response> rd );
        void i_IsUserEnabled( Command cmd, Action<Response> rd );
        void i_Home( Command cmd, Action<Response> rd );
        void i_IsHomed( Command cmd, Action<Response> rd );
        void i_Calibrate( Command cmd, Action<Response> rd );
        void i_Qualify( Command cmd, Action<Response> rd );
    
        // observers
        event Action<Command, Action<Response>> o_GoTo;
        event Action<Command, Action<Response>> o_PtMeas;
        event Action<Command, Action<Response>> o_EnableUser;
        event Action<Command, Action<Response>> o_DisableUser;
        event Action<Command, Action<Response>> o_Get;
        /// <summary>
        /// o_Get and o_CsyTransform have no i_ counterpart in this interface. Their signatures
        /// match ICoordSystemManager.i_Get and i_CsyTransform.
        /// </summary>
        event Action<Command, Action<Response>> o_CsyTransform;
        event Action<Command, Action<Response>> o_Home;
        event Action<Command, Action<Response>> o_Calibrate;
        event Action<Command, Action<Response>> o_Qualify;

        // events
        void i_GoToEvt( Response r );
        event Action<Response> o_GoToEvt;
        void i_PtMeasEvt( Response r );
        event Action<Response> o_PtMeasEvt;

        // helpers for responses
        void i_Response( Response r ); 
    }
}
