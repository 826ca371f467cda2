/*
 * Defines a tool-changer contract with the same lifecycle and session queries as ITool. It has one
 * generic i_Command entry taking a Command and a Response callback, and the o_SetTool, o_AlignTool
 * and o_GetTool events pass that pair onward.
 */
using Vallerix.Cmm.Server.Interface;
using System;

namespace Vallerix.Cmm.Server.Ipp
{
    public interface IToolChanger
    {
        // ***** Service *****
        void i_Load(string context);
        void i_Unload();
        event Action<string, string> o_Unloaded;
        void i_Start();
        void i_Stop();
        event Action<string> o_Error;

        // ***** IPP v4.0 *****
        event Func<bool> IsInSession;
        event Func<bool> IsClearAllErrorsNeeded;

        // ***** Commands *****
        void i_Command(Command cmd, Action<Response> rd);

        // ***** Probe Commands *****
        event Action<Command, Action<Response>> o_SetTool;
        event Action<Command, Action<Response>> o_AlignTool;
        event Action<Command, Action<Response>> o_GetTool;
    }
}
