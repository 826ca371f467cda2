/*
 * Declares the server core that links transactions with the machine controller. Transactions come
 * in through i_Execute and go on through o_Execute. Calls to the controller go out as o_Wpc
 * events, and their results, mostly a RETURN_CODE, come back from the subscriber. Controller
 * callbacks come in through the i_Wpc methods. Positions leave as three doubles on
 * o_ActualPosition, and other Responses leave on o_EnqE.
 */
using System;
using Vallerix.Cmm.Server.Interface;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Ipp
{
    public interface IServer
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

        // infrastructure
        event Action< Response > o_EnqE;    
        event Action<double, double, double> o_ActualPosition;

        // commands
        void i_Execute(Transaction cmd);
        event Action< Transaction > o_Execute;

        // controller
        event Action o_WpcStart;
        event Action o_WpcStop;

        /// <summary>
        /// This call returns bool, while the other controller calls below return RETURN_CODE.
        /// </summary>
        event Func<bool> o_WpcStartSession;
        event Func<RETURN_CODE> o_WpcEndSession;
        event Func<RETURN_CODE> o_WpcHome;
        event Func<Vallerix.Cmm.Driver.Interface.v400.CMM_MODES, RETURN_CODE> o_WpcSetMode;
        event Func<RETURN_CODE> o_WpcAbort;
        event Func<int, tCmcPosition, RETURN_CODE> o_WpcGoTo;
        event Func<int, tCmcPosition, RETURN_CODE> o_WpcPtMeas;
        event Func<string, string, RETURN_CODE> o_WpcSetProp;

        /// <summary>
        /// These events return their data through the ref string or ref property array of
        /// FuncRefStr or FuncRefProp, and their status as the RETURN_CODE.
        /// </summary>
        event FuncRefStr o_WpcGetProp;
        event FuncRefProp o_WpcEnumProp;
        event FuncRefProp o_WpcEnumAllProp;
        event Func<tTool, RETURN_CODE> o_WpcSetTool;
        event Func<tCalibrationConfig, RETURN_CODE> o_WpcCalibrate;
        event Func<tCalibrationConfig, RETURN_CODE> o_WpcQualify;
        event Func<tAlignment, RETURN_CODE> o_WpcAlignTool;
        event FuncRefStr o_WpcControllerSend;

        /// <summary>
        /// Callbacks from the controller. Each carries a driver status enum. The go-to and
        /// point-measurement callbacks also carry an int tag, the same type as the first argument
        /// of o_WpcGoTo and o_WpcPtMeas, along with the resulting point or points.
        /// </summary>
        void i_WpcModeChanged(Vallerix.Cmm.Driver.Interface.v400.CMM_MODES mode);
        void i_WpcActualPosition(tCmcPosition position);      
        void i_WpcError(CMM_ERROR error);
        void i_WpcKeyPressed(string key);
        void i_WpcHomeStatus(CMM_HOME_STATUS status);    
        void i_WpcGoTo(int tag, EOM_STATUS status, tCmcPosition point);
        void i_WpcPtMeas(int tag, MEAS_STATUS status, Vallerix.Cmm.Driver.Interface.v400.tProbePoint[] points);
        void i_WpcCalibrated(CALIB_RETURN_CODE status, tCalibrationResult result);
        void i_WpcQualified(CALIB_RETURN_CODE status, tCalibrationResult result);
        void i_WpcUnexpectedError(string err);
        /// <summary>
        /// Takes only a status here, whereas IServerIpp's version also takes a PH_ERROR.
        /// </summary>
        void i_WpcToolAligned(CMM_ALIGN_STATUS status);
        void i_WpcAborted(CMM_ABORT_STATUS status);
    }
}
