/*
 * Declares a property handler with a load/unload and start/stop lifecycle. It takes property
 * commands together with reply callbacks through i_Prop, and it reports errors as text.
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
    public interface IPropertiesManager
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
        void i_Prop( Command cmd, Action<Response> rd );

        // observers
        event Action<Command, Action<Response>> o_ToolProp;
        /// <summary>
        /// i_Prop takes a single command, while these four events of the same shape offer one
        /// outlet each for tool, found-tool, configuration and catalogue properties.
        /// </summary>
        event Action<Command, Action<Response>> o_FoundToolProp;
        event Action<Command, Action<Response>> o_ConfigurationProp;
        event Action<Command, Action<Response>> o_CatalogueProp;
    }
}
