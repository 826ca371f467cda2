/*
 * Contract of a ZRZ test component that mirrors the ISO 10360 one. It has the same lifecycle,
 * abort, compensated-point input and host request events, but uses ZRZ configuration, result and
 * status types.
 */
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;
using System;

namespace Vallerix.Cmm.Server.ISO10360Test
{
    public interface IZRZTest
    {
        void i_Start();
        void i_Stop();

        RETURN_CODE i_Abort();
        ZRZ_RETURN_CODE i_ExecuteZRZ(tZRZConfig config, tTool tool, tCmcPosition currpos);
        void i_CompensatedPoints(int tag, CALIB_RETURN_CODE ret, tProbePoint[] points);

        event Action<CMM_ABORT_STATUS> o_Aborted;
        event Action<ZRZ_RETURN_CODE, tZRZResult> o_ExecutedZRZTest;
        event Action<ZRZ_STATUS> o_ZRZTestStatus;
        event Func<string, int> o_RequestUserInput;
        event d_SetTool o_SetTool;
        event Func<int, tCmcPosition, RETURN_CODE> o_GoTo;
        event Func<int, tCmcPosition, RETURN_CODE> o_PtMeas;
        event Func<bool, RETURN_CODE> o_SetMovesBufferLocked;
        event Func<bool, bool, RETURN_CODE> o_EnableUser;
    }

    /// <summary>
    /// Delegate type of o_SetTool in both test interfaces; the handler answers with a calibration
    /// return code for the given tool.
    /// </summary>
    public delegate CALIB_RETURN_CODE d_SetTool(tTool item);
}
