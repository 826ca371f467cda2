/*
 * Contract of an ISO 10360 test component. Callers drive it through the i_ methods. The component
 * reports results and status, and it asks its host for tool changes, moves, probing, move-buffer
 * locking and user input through o_ events.
 */
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;
using System;

namespace Vallerix.Cmm.Server.ISO10360Test
{
    public interface IISO10360Test
    {
        void i_Start();
        void i_Stop();

        RETURN_CODE i_Abort();
        ISO10360_RETURN_CODE i_ExecuteISO10360(tISO10360Config config, tTool tool, tCmcPosition currpos);
        void i_CompensatedPoints(int tag, CALIB_RETURN_CODE ret, tProbePoint[] points);      

        //### Events ###

        event Action<CMM_ABORT_STATUS> o_Aborted;
        event Action<ISO10360_RETURN_CODE, tISO10360Result> o_ExecutedISO10360Test;
        event Action<ISO10360_STATUS> o_IsoTestStatus;
        event Func<string, int> o_RequestUserInput;
        event d_SetTool o_SetTool;
        /// <summary>
        /// These Func events return a value, and with several subscribers only the last handler's
        /// result comes back.
        /// </summary>
        event Func<int, tCmcPosition, RETURN_CODE> o_GoTo;
        event Func<int, tCmcPosition, RETURN_CODE> o_PtMeas;
        event Func<bool, RETURN_CODE> o_SetMovesBufferLocked;
        event Func<bool, bool, RETURN_CODE> o_EnableUser;
    }
}
