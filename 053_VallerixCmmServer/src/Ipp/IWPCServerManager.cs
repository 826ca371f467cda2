/*
 * Defines the contract for a manager between session clients and a Wpc controller layer. Client
 * requests enter on i_ methods with a Command and a Response callback, and work goes to the
 * controller through o_Wpc events whose subscribers return an immediate result. Later controller
 * outcomes come back on the i_Wpc methods, and what the client should see leaves on the o_
 * Response events. The ro_ reads report user-enabled, homed and tool state.
 */
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Server.Interface;
using System;

namespace Vallerix.Cmm.Server.Ipp
{
    public interface IWPCServerManager
    {
        // ***** Service *****
        void i_Load(string context);
        void i_Unload();
        event Action<string, string> o_Unloaded;
        void i_Start(); 
        void i_Stop(); 
        event Action<string> o_Error;

        // ***** Client Requests *****
        void i_StartSession(Command cmd, Action<Response> rd);
        void i_EndSession(Command cmd, Action<Response> rd);
        void i_Abort(Command cmd, Action<Response> rd);
        void i_Home(Command cmd, Action<Response> rd);
        void i_GoTo(Command cmd, Action<Response> rd);
        void i_PtMeas(Command cmd, Action<Response> rd);
        void i_EnableUser(Command cmd, Action<Response> rd);
        void i_DisableUser(Command cmd, Action<Response> rd);
        void i_SetTool(Command cmd, Action<Response> rd);
        void i_Calibrate(Command cmd, Action<Response> rd);
        void i_Qualify(Command cmd, Action<Response> rd);
        void i_AlignTool(Command cmd, Action<Response> rd);
        void i_Prop(Command cmd, Action<Response> rd);
        void i_ControllerSend(Command cmd, Action<Response> rd);
        
        // ***** Reads *****
        int ro_IsUserEnabled();
        bool ro_IsHomed();
        ToolTypes ro_Tool();

        // ***** Outbound Events (to Client) *****
        event Action<Response> o_ActualPosition;
        event Action<Response> o_Status;
        event Action<Response> o_KeyPressed;
        event Action<Response> o_GoTo;
        event Action<Response> o_PtMeas;

        // ***** Wpc Outbound Commands *****
        event Action o_WpcStart;
        event Action o_WpcStop;
        /// <summary>
        /// Only session start returns bool; the other controller calls return RETURN_CODE or use a
        /// custom delegate type. Each is an event, so with several subscribers just the last one's
        /// value reaches the manager.
        /// </summary>
        event Func<bool> o_WpcStartSession;
        event Func<RETURN_CODE> o_WpcEndSession;
        event Func<RETURN_CODE> o_WpcHome;
        event Func<CMM_MODES, RETURN_CODE> o_WpcSetMode;
        event Func<RETURN_CODE> o_WpcAbort;
        /// <summary>
        /// GoTo and PtMeas send an int tag with the target position, and i_WpcGoTo and i_WpcPtMeas
        /// receive an int tag back, so a completion can be matched to the request that started it.
        /// </summary>
        event Func<int, tCmcPosition, RETURN_CODE> o_WpcGoTo;
        event Func<int, tCmcPosition, RETURN_CODE> o_WpcPtMeas;
        event Func<string, string, RETURN_CODE> o_WpcSetProp;
        event FuncRefStr o_WpcGetProp;
        event FuncRefProp o_WpcEnumProp;
        event FuncRefProp o_WpcEnumAllProp;
        event Func<tTool, RETURN_CODE> o_WpcSetTool;
        /// <summary>
        /// Calibrate and Qualify take the same tCalibrationConfig, and their completions arrive as
        /// the same CALIB_RETURN_CODE and tCalibrationResult pair on i_WpcCalibrated and
        /// i_WpcQualified.
        /// </summary>
        event Func<tCalibrationConfig, RETURN_CODE> o_WpcCalibrate;
        event Func<tCalibrationConfig, RETURN_CODE> o_WpcQualify;
        event Func<tAlignment, RETURN_CODE> o_WpcAlignTool;
        event FuncRefStr o_WpcControllerSend;

        // ***** Wpc Inbound Events *****
        void i_WpcModeChanged(CMM_MODES mode);
        void i_WpcActualPosition(tCmcPosition position);
        void i_WpcError(CMM_ERROR error);
        void i_WpcKeyPressed(string key);
        void i_WpcHomeStatus(CMM_HOME_STATUS status);
        void i_WpcGoTo(int tag, EOM_STATUS status, tCmcPosition point);
        /// <summary>
        /// Measurement results arrive as a tProbePoint array, so one tag may carry several points.
        /// </summary>
        void i_WpcPtMeas(int tag, MEAS_STATUS status, tProbePoint[] points); 
        void i_WpcCalibrated(CALIB_RETURN_CODE status, tCalibrationResult result);
        void i_WpcQualified(CALIB_RETURN_CODE status, tCalibrationResult result);
        void i_WpcUnexpectedError(string err);
        void i_WpcToolAligned(CMM_ALIGN_STATUS status);
        void i_WpcAborted(CMM_ABORT_STATUS status);
    }
}
