/*
 * Declares a coordinate-system handler that takes session, query and transform commands together
 * with reply callbacks, and publishes actual positions as Responses. It pulls seven double values
 * from whoever subscribes to its getter events.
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
    public interface ICoordSystemManager
    {
        // commands
        void i_Start();
        void i_Stop();
        void i_StartSession( Command cmd, Action<Response> rd );
        void i_EndSession( Command cmd, Action<Response> rd );
        void i_Get( Command cmd, Action<Response> rd );
        void i_CsyTransform( Command cmd, Action<Response> rd );

        // observers
        event Action<Response> o_ActualPosition;
        event Action< string > o_Error;

        // properties
        event Func< double > getOffsetX;
        /// <summary>
        /// Each getter, like getOffsetX above, is a Func event. Its value comes from the
        /// subscriber, and with several subscribers only the last handler's return value reaches
        /// the caller.
        /// </summary>
        event Func< double > getOffsetY;
        event Func< double > getOffsetZ;
        event Func< double > getER;
        event Func< double > getI;
        event Func< double > getJ;
        event Func< double > getK;

        // events
        void i_ActualPositionEvt( Response r );
    }
}
