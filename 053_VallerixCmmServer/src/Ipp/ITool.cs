/*
 * Defines the contract for a tool component between incoming commands and a probe. Its lifecycle
 * runs through i_Load with a context string, i_Start, i_Stop and i_Unload, and problems and
 * unloading are reported on o_Error and o_Unloaded. Commands arrive on i_ methods as a Command
 * plus a Response callback. The o_ probe events carry that same pair, so a subscriber can answer
 * the original caller directly.
 */
using Vallerix.Cmm.Server.Interface;
using System;

namespace Vallerix.Cmm.Server.Ipp
{
    public interface ITool
    {
        // ***** Service *****
        void i_Load(string context);
        void i_Unload();
        event Action<string, string> o_Unloaded;
        void i_Start();
        void i_Stop();
        event Action<string> o_Error;

        // ***** Get Props *****
        double ro_OffsetX();
        double ro_OffsetY();
        double ro_OffsetZ();
        double ro_ER();
        double ro_DirI();
        double ro_DirJ();
        double ro_DirK();

        // ***** IPP v4.0 *****
        event Func<bool> IsInSession;
        /// <summary>
        /// IsInSession, IsClearAllErrorsNeeded and IsAlignable are Func&lt;bool&gt; events: the
        /// tool asks and a subscriber answers. With several subscribers only the last return value
        /// is seen, and invoking one with none attached throws.
        /// </summary>
        event Func<bool> IsClearAllErrorsNeeded; 
        event Func<bool> IsAlignable;

        // ***** Commands *****
        void i_Get(Command cmd, Action<Response> rd);
        void i_GoTo(Command cmd, Action<Response> rd);
        void i_PtMeas(Command cmd, Action<Response> rd);
        void i_DataAcquire(Command cmd, Action<Response> rd);
        void i_GetRawDataFile(Command cmd, Action<Response> rd);
        void i_DelRawDataFile(Command cmd, Action<Response> rd);
        void i_DeleteAcquisition(Command cmd, Action<Response> rd);
        void i_DeleteAllAcquisitions(Command cmd, Action<Response> rd);
        void i_Calibrate(Command cmd, Action<Response> rd);
        void i_Qualify(Command cmd, Action<Response> rd);
        void i_IsAlignable(Command cmd, Action<Response> rd);
        void i_SetTool(Command cmd, Action<Response> rd);
        void i_Prop(Command cmd, Action<Response> rd);

        // ***** Events *****
        void i_GoToEvt(Response r);
        /// <summary>
        /// Event inputs take a bare Response with no callback, matching the o_GoToEvt and
        /// o_PtMeasEvt outputs.
        /// </summary>
        void i_PtMeasEvt(Response r);
        void i_Response(Response r);

        // ***** Probe Commands *****
        event Action<Command, Action<Response>> o_Get;
        event Action<Command, Action<Response>> o_GoTo;
        event Action<Command, Action<Response>> o_PtMeas;
        event Action<Command, Action<Response>> o_SetTool;
        event Action<Command, Action<Response>> o_AlignTool;
        event Action<Command, Action<Response>> o_Calibrate;
        event Action<Command, Action<Response>> o_Qualify;
        event Action<Command, Action<Response>> o_CsyTransform;
        event Action<Command, Action<Response>> o_Prop;

        // ***** Probe Events *****
        event Action<Response> o_GoToEvt;
        event Action<Response> o_PtMeasEvt;
    }
}
