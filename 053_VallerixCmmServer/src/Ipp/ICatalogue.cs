/*
 * Declares a component with a load/unload and start/stop lifecycle that takes commands, reports
 * error text and unload completion through events, and gets session state back from whoever
 * subscribes to its Func<bool> events.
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
    public interface ICatalogue  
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
        event Func< bool > IsInSession;
        event Func< bool > IsClearAllErrorsNeeded;

        /// <summary>
        /// The reply goes to the rd callback rather than a return value, because the method itself
        /// returns void.
        /// </summary>
        void i_Command(Command cmd, Action<Response> rd);
    }
}
