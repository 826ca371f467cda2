/*
 * Contract of a server that runs either an ISO 10360 test or a ZRZ test under one start/stop/abort
 * lifecycle. It raises host requests for moves, probing, buffer locking and user input as o_
 * events.
 */
using Vallerix.Cmm.Server.Devices.Interface;
using System;

namespace Vallerix.Cmm.Server.ISO10360Test
{
    public interface IMeasurementServer
    {
        void i_Start();
        void i_Stop();

        RETURN_CODE i_Abort();
        ISO10360_RETURN_CODE i_ExecuteISO10360Test(tISO10360Config config, tTool tool, tCmcPosition currpos);
        ZRZ_RETURN_CODE i_ExecuteZRZTest(tZRZConfig config, tTool tool, tCmcPosition currpos);

        //### Events ###
        event Action<CMM_ABORT_STATUS> o_Aborted;
        /// <summary>
        /// Each test has its own result and status events, so a subscriber must hook both pairs to
        /// follow both tests.
        /// </summary>
        event Action<ISO10360_RETURN_CODE, tISO10360Result> o_ExecutedISO10360Test;
        event Action<ISO10360_STATUS> o_ISO10360TestStatus;
        event Action<ZRZ_RETURN_CODE, tZRZResult> o_ExecutedZRZTest;
        event Action<ZRZ_STATUS> o_ZRZTestStatus;
        event Func<string, int> o_RequestUserInput;
        event Func<int, tCmcPosition, RETURN_CODE> o_GoTo;
        event Func<int, tCmcPosition, RETURN_CODE> o_PtMeas;
        event Func<bool, RETURN_CODE> o_SetMovesBufferLocked;
        event Func<bool, bool, RETURN_CODE> o_EnableUser;
    }
}
