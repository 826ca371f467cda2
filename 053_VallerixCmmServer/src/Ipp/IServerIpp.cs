/*
 * Declares the outward face of the server. It repeats the load/start lifecycle, test-command,
 * status, message and position members of IServerFrontEnd. It adds raw bytes that come in through
 * i_Rx and go out on o_Tx. It also carries the controller surface that IServer declares, with the
 * differences noted below. Lifecycle runs both ways: o_Load, o_Unload, o_Start and o_Stop go
 * outward, while i_Started, i_Stopped and i_Unloaded take reports back in.
 */
using System;
using Vallerix.Cmm.Server.Interface;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Ipp
{
    public interface IServerIpp
    {
        void i_Load(string context);
        void i_Unload();
        // observers
        event Action o_Loaded;
        event Action<string, string> o_Unloaded;   

        // commands
        void i_Start();
        void i_Stop();
        // observers
        event Action o_Started;
        event Action o_Stopped;
   
        // commands for testing
        void i_CommandText(string cmd);
        void i_CommandXml(string scmd);

        // events
        void i_Status(string sts);
        void i_Error(string err);
        void i_Message(string msg);
        void i_ActualPosition(double x, double y, double z);

        // observers
        event Action<string> o_Error;  
        event Action<string> o_Status; 
        event Action<string> o_Message; 
        event Action<double, double, double> o_ActualPosition;

        // responses
        event Action<string> o_ResponseText; 
        event Action<string> o_ResponseXml; 

        // manager events
        event Action<string> o_Load;
        event Action o_Unload;
        /// <summary>
        /// This overload sits beside the parameterless i_Unload and has the same signature as
        /// i_Unloaded below.
        /// </summary>
        void i_Unload(string name, string context);
        event Action o_Start;
        event Action o_Stop;
        void i_Started();
        void i_Stopped();
        void i_Unloaded(string name, string context);

        // ipp commands
        void i_Rx(byte[] data);
        /// <summary>
        /// i_DeqTx takes no data, while o_Tx carries the outgoing byte array and i_Rx takes
        /// incoming bytes.
        /// </summary>
        void i_DeqTx();
        event Action< byte[] > o_Tx;

        // controller
        event Action o_WpcStart;
        event Action o_WpcStop;

        /// <summary>
        /// These are the same controller calls as in IServer. Each Func or ref-delegate event gets
        /// its result from the subscriber, and if several handlers subscribe, only the last one's
        /// return value reaches the caller.
        /// </summary>
        event Func<bool> o_WpcStartSession;
        event Func<RETURN_CODE> o_WpcEndSession;
        event Func<RETURN_CODE> o_WpcHome;
        event Func<Vallerix.Cmm.Driver.Interface.v400.CMM_MODES, RETURN_CODE> o_WpcSetMode;
        event Func<RETURN_CODE> o_WpcAbort;
        event Func<int, tCmcPosition, RETURN_CODE> o_WpcGoTo;
        event Func<int, tCmcPosition, RETURN_CODE> o_WpcPtMeas;
        event Func<string, string, RETURN_CODE> o_WpcSetProp;

        event FuncRefStr o_WpcGetProp;
        event FuncRefProp o_WpcEnumProp;
        event FuncRefProp o_WpcEnumAllProp;
        event Func<tTool, RETURN_CODE> o_WpcSetTool;
        event Func<tCalibrationConfig, RETURN_CODE> o_WpcCalibrate;
        event Func<tCalibrationConfig, RETURN_CODE> o_WpcQualify;
        event Func<tAlignment, RETURN_CODE> o_WpcAlignTool;
        event FuncRefStr o_WpcControllerSend;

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
        /// Differs from IServer's version by also taking a PH_ERROR alongside the alignment status.
        /// </summary>
        void i_WpcToolAligned(CMM_ALIGN_STATUS status, PH_ERROR error);
        void i_WpcAborted(CMM_ABORT_STATUS status);
        /// <summary>
        /// These two test-status callbacks have no counterpart in IServer.
        /// </summary>
        void i_WpcISO10360TestStatus(ISO10360_STATUS status);
        void i_WpcZRZTestStatus(ZRZ_STATUS status);
    }
}
