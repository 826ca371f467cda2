/*
 * Connects the CMM server API to the WPC machine interface and to the calibration services that
 * call back into it. Incoming API calls are forwarded to the Cmm*, CNC_* and wpc* helpers.
 * Callbacks from calibration, tests and merging are turned into the client events. These paths
 * share several pieces of state: the 1-based command Collection m_CMDqueue, the counter
 * nElemInDMEqueue, the m_CalibInProgress flag, and two queues. The abort queue collects component
 * abort statuses for a background waiter. The merge queue remembers partial merge results until
 * the completed one arrives. Aborting is split in two: i_Abort triggers the aborts and returns,
 * while the final verdict comes later through onAbortStatus.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.VisualBasic;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Devices
{
    public partial class WPC_CMM : IWPC_CMM
    {
        #region WPC CallBacks

        /// <summary>
        /// Maps a WPC error to an end-of-move status. Both tolerance codes give
        /// EOM_TOLERANCE_ERROR, object codes give EOM_BAD_OBJECT and probe codes give
        /// EOM_BAD_PROBE. Collision, machine, NC and any unlisted code all come out as EOM_TIMEOUT,
        /// the same as a real TIMEOUT, so the returned status alone cannot tell them apart.
        /// </summary>
        private EOM_STATUS getEOM_STATUS(WPC_ERROR wpcErr)
        {
            switch (wpcErr)
            {
                case WPC_ERROR.NO_ERROR:
                    return EOM_STATUS.EOM_OK;

                case WPC_ERROR.OUT_OF_TOL:
                case WPC_ERROR.OUT_OF_TOL2:
                    return EOM_STATUS.EOM_TOLERANCE_ERROR;

                case WPC_ERROR.TIMEOUT:
                    return EOM_STATUS.EOM_TIMEOUT;

                case WPC_ERROR.BAD_OBJECT:
                case WPC_ERROR.OBJECT_UNREF:
                case WPC_ERROR.CALIB_ARROW:
                    return EOM_STATUS.EOM_BAD_OBJECT;

                case WPC_ERROR.BAD_PROBEGEOM:
                case WPC_ERROR.BAD_CALIB:
                    return EOM_STATUS.EOM_BAD_PROBE;

                case WPC_ERROR.COLLISION:
                    return EOM_STATUS.EOM_TIMEOUT;

                case WPC_ERROR.ERROR_MACHINE:
                    return EOM_STATUS.EOM_TIMEOUT;

                case WPC_ERROR.NC_ERROR:
                    return EOM_STATUS.EOM_TIMEOUT;

                case WPC_ERROR.NC_NOT_INIT:
                    return EOM_STATUS.EOM_TIMEOUT;

                default:
                    return EOM_STATUS.EOM_TIMEOUT;
            }
        }

        /// <summary>
        /// Maps a WPC error to a measurement status. Unlike getEOM_STATUS, only OUT_OF_TOL gives a
        /// tolerance error here; OUT_OF_TOL2 is not listed and falls to the default MEAS_ERROR, as
        /// do TIMEOUT and every machine or NC code.
        /// </summary>
        private MEAS_STATUS getMEAS_STATUS(WPC_ERROR wpcErr)
        {
            switch (wpcErr)
            {
                case WPC_ERROR.NO_ERROR:
                    return MEAS_STATUS.MEAS_OK;

                case WPC_ERROR.OUT_OF_TOL:
                    return MEAS_STATUS.MEAS_TOLERANCE_ERROR;

                case WPC_ERROR.BAD_OBJECT:
                case WPC_ERROR.OBJECT_UNREF:
                case WPC_ERROR.CALIB_ARROW:
                    return MEAS_STATUS.MEAS_ERROR_OBJECT;

                case WPC_ERROR.BAD_PROBEGEOM:
                case WPC_ERROR.BAD_CALIB:
                    return MEAS_STATUS.MEAS_ERROR_PROBE;

                case WPC_ERROR.COLLISION:
                    return MEAS_STATUS.MEAS_ERROR;

                case WPC_ERROR.ERROR_MACHINE:
                    return MEAS_STATUS.MEAS_ERROR;

                case WPC_ERROR.TIMEOUT:
                    return MEAS_STATUS.MEAS_ERROR;

                case WPC_ERROR.NC_ERROR:
                    return MEAS_STATUS.MEAS_ERROR;

                case WPC_ERROR.NC_NOT_INIT:
                case WPC_ERROR.BAD_MATERIAL:
                    return MEAS_STATUS.MEAS_ERROR;

                default:
                    return MEAS_STATUS.MEAS_ERROR;
            }
        }

        /// <summary>
        /// Recovers from a bad measurement in a fixed order: switch to Idle with a user stop, drop
        /// the DME element count and every queued command, clear the auto flag, then switch back to
        /// Auto in CNC mode.
        /// </summary>
        public void autoRecoverBadMeasure()
        {
            int i = 0;

            wpcSetCmmMode(SERVER_CMM_MODE.Idle, Vallerix.Cmm.Driver.Interface.v400.CMM_MODES.CM_010_USER_STOP);

            nElemInDMEqueue = 0;

            if (m_CMDqueue.Count != 0)
            {
                // The VisualBasic Collection is 1-based, so counting down from Count to 1 removes
                // every item; going backward keeps the lower indices valid while items are
                // removed. With Count = 3 it removes index 3, then 2, then 1.
                for (i = m_CMDqueue.Count; i >= 1; i += -1)
                {
                    m_CMDqueue.Remove(i);
                }
            }

            m_AutoEnabled = false;

            wpcSetCmmMode(SERVER_CMM_MODE.Auto, CMM_MODES.CM_002_CNC);
        }

        /// <summary>
        /// Sends only the four motion kinds to the controller, each through sendMove with its
        /// matching WPC move type and a trace line carrying the tag. Speed, acceleration and
        /// motionless-synchro entries fall through without sending anything, and since there is no
        /// default case any other command type is ignored too.
        /// </summary>
        private void sendMoveCMDtoWPC(QueuedCMD objCMD)
        {
            switch (objCMD.cmdType)
            {
                case QueuedCMD.CMD_TYPE.CMD_MOVE:
                    trace(true, "WPC_CMM.WPCMoves.sendMoveCMDtoWPC", "CMD_MOVE: TAG=" + objCMD.tag);
                    sendMove(objCMD, WPC_MOVE_TYPE.WPC_POSITION);
                    break;

                case QueuedCMD.CMD_TYPE.CMD_CIRCULAR_MOVE:
                    trace(true, "WPC_CMM.WPCMoves.sendMoveCMDtoWPC", "CMD_CIRCULAR_MOVE: TAG=" + objCMD.tag);
                    sendMove(objCMD, WPC_MOVE_TYPE.WPC_CIRCULAR_POSITION);
                    break;

                case QueuedCMD.CMD_TYPE.CMD_PROBE:
                    trace(true, "WPC_CMM.WPCMoves.sendMoveCMDtoWPC", "CMD_PROBE " + objCMD.tag);
                    sendMove(objCMD, WPC_MOVE_TYPE.WPC_MEASURE);
                    break;

                case QueuedCMD.CMD_TYPE.CMD_PROBE_CALIB:
                    trace(true, "WPC_CMM.WPCMoves.sendMoveCMDtoWPC", "CMD_PROBE_CALIB" + objCMD.tag);
                    sendMove(objCMD, WPC_MOVE_TYPE.WPC_MEASURE_CALIB);
                    break;

                case QueuedCMD.CMD_TYPE.CMD_SET_MOVE_SPEED:
                case QueuedCMD.CMD_TYPE.CMD_SET_MOVE_ACC:
                case QueuedCMD.CMD_TYPE.CMD_SET_MEAS_SPEED:
                case QueuedCMD.CMD_TYPE.CMD_SET_MEAS_ACC:
                case QueuedCMD.CMD_TYPE.CMD_SYNCHRO_MOTIONLESS:
                    break;
            }
        }

        #endregion WPC CallBacks

        private WPC_PH PH
        {
            get
            {
                return m_PH;
            }
        }

        private WPC_TOOLS TOOLS
        {
            get
            {
                return m_Tools;
            }
        }

        /// <summary>
        /// Filled and drained elsewhere in the class; nothing in this part touches it.
        /// </summary>
        private Queue<tProbePoint> buffer = new Queue<tProbePoint>();

        /// <summary>
        /// Multiplies the polling interval used while i_GoToOnCircle waits; at 1 the wait is
        /// INTERVAL_POLLING_TIMER per loop.
        /// </summary>
        private int m_TimeFactor = 1;
        public CMM_CONF m_cmmConf = CMM_CONF.Empty();
        /// <summary>
        /// Holds the abort statuses reported through i_Aborted, which PerformWaitAbort counts and
        /// drains; i_Abort clears it after CNC_Abort succeeds.
        /// </summary>
        private Queue<CMM_ABORT_STATUS> abortQ = new Queue<CMM_ABORT_STATUS>();
        /// <summary>
        /// Both Collections are VisualBasic Collections and so 1-based, which the removal loop in
        /// autoRecoverBadMeasure relies on.
        /// </summary>
        public Collection m_synchroMotionless = new Collection();
        public Collection m_CMDqueue = new Collection();
        private tCmcStatus wpcStatusWord = new tCmcStatus();
        private tCmcXtdStatus wpcXtdStatusWord = new tCmcXtdStatus();
        /// <summary>
        /// Each entry is a tag and its point count from a partial (suspended) merge result, kept in
        /// arrival order until i_Merged sees the completed result for that tag.
        /// </summary>
        private Queue<Tuple<int, int>> mergedTagsQ = new Queue<Tuple<int, int>>();
        private LASER_DATA m_LaserData = LASER_DATA.Empty();
        private ScanningPath m_ScanningPath = new ScanningPath();
        public List<SCAN_CURVE_POINTS> m_ScanCurvePath = new List<SCAN_CURVE_POINTS>();
        public List<tCmcPosition> m_scanPath = new List<tCmcPosition>();
        public double m_ScanRetract = 5d;
        public double m_ScanApproach = 5d;

        /// <summary>
        /// Only creates the WPC interface object; opening the machine happens later in CmmInit
        /// through i_StartSession.
        /// </summary>
        public WPC_CMM()
        {
            wpcInterface = new WPCInterface();
        }

        #region ISERVERAPI

        public void i_Start()
        {
            if (onStart != null)
            {
                onStart();
            }
        }

        /// <summary>
        /// Closes the CMM before raising onStop; the RETURN_CODE from CmmClose is discarded here.
        /// </summary>
        public void i_Stop()
        {
            CmmClose();

            if (onStop != null)
            {
                onStop();
            }
        }

        /// <summary>
        /// A session is started by CmmInit and ended by CmmClose, the same close that i_Stop uses.
        /// </summary>
        public bool i_StartSession()
        {
            return CmmInit();
        }

        public RETURN_CODE i_EndSession()
        {
            return CmmClose();
        }

        public RETURN_CODE i_Home()
        {
            return CmmHome();
        }

        /// <summary>
        /// Derives the server-side mode from the driver mode with wpcGetCmmMode, then passes both
        /// to wpcSetCmmMode.
        /// </summary>
        public RETURN_CODE i_SetMode(CMM_MODES modeID)
        {
            return wpcSetCmmMode(wpcGetCmmMode(modeID), modeID);
        }

        /// <summary>
        /// Auto mode is disabled first, and CNC_Abort must succeed before anything else is aborted;
        /// if it fails, ERROR is reported at once and home, calibration and head rotation are left
        /// running. The aborted counter holds how many components must report back through
        /// i_Aborted. The home abort is not counted, so its outcome is not awaited. For example,
        /// with both a calibration and a head rotation in progress, aborted is 2 and the background
        /// wait needs two statuses. With neither, SUCCEEDED is reported immediately.
        /// </summary>
        public RETURN_CODE i_Abort()
        {
            int aborted = 0;
            RETURN_CODE res = RETURN_CODE.SUCCESS;

            m_AutoEnabled = false;

            // Abort general commands
            res = CNC_Abort();
            if (res != RETURN_CODE.SUCCESS)
            {
                onAbortStatus(CMM_ABORT_STATUS.ERROR);
                return res;
            }
            // Cleared only after CNC_Abort succeeds, so statuses queued before this point do not
            // count toward the wait that follows.
            abortQ.Clear();

            if (m_HomeInProcess)
            {
                CmmAbortHome();
            }
            if (m_CalibInProgress)
            {
                CmmAbortCalib();
                aborted++;
            }
            if (m_PHRotInProgress && m_PH != null)
            {
                m_PH.i_Abort();
                aborted++;
            }

            if (aborted > 0)
            {
                WaitForAbortSucceeded(aborted);
            }
            else
            {
                onAbortStatus(CMM_ABORT_STATUS.SUCCEEDED);
            }

            return res;
        }

        /// <summary>
        /// Each reported abort status is only queued here; PerformWaitAbort decides the overall
        /// result once enough statuses have arrived.
        /// </summary>
        public void i_Aborted(CMM_ABORT_STATUS status)
        {
            abortQ.Enqueue(status);
        }

        /// <summary>
        /// Runs the wait on a thread-pool task, so i_Abort returns before the components have
        /// confirmed; the outcome arrives later through onAbortStatus.
        /// </summary>
        private void WaitForAbortSucceeded(int count)
        {
            Task.Factory.StartNew(() =>
            {
                PerformWaitAbort(count);
            });
        }

        /// <summary>
        /// Polls every 100 ms until at least count statuses are queued. If more than 5000 ms pass
        /// first, it reports FAILED and leaves the queue as it is. When exactly count statuses are
        /// queued, it drains them and reports SUCCEEDED only if every one succeeded; for example,
        /// SUCCEEDED plus FAILED gives FAILED. If more than count have arrived by the time the loop
        /// ends, neither branch runs and nothing is reported.
        /// </summary>
        private void PerformWaitAbort(int count)
        {
            if (onAbortStatus == null)
            {
                trace(true, "WPC_CMM.PerformWaitAbort", "Error in event setup");
                return;
            }

            Stopwatch sw = new Stopwatch();
            sw.Start();
            while (abortQ.Count < count)
            {
                Thread.Sleep(100);
                if (sw.ElapsedMilliseconds > 5000)
                {       // 5s of timeout
                    trace(true, "WPC_CMM.PerformWaitAbort", "Error (Timeout)");
                    onAbortStatus(CMM_ABORT_STATUS.FAILED);
                    return;
                }
            }

            if (abortQ.Count == count)
            {
                bool error = false;
                while (abortQ.Count > 0)
                {
                    var s = abortQ.Dequeue();
                    if (s != CMM_ABORT_STATUS.SUCCEEDED)
                    {
                        error = true;
                    }
                }

                if (!error)
                {
                    onAbortStatus(CMM_ABORT_STATUS.SUCCEEDED);
                }
                else
                {
                    onAbortStatus(CMM_ABORT_STATUS.FAILED);
                }
            }
        }

        /// <summary>
        /// Passes -1 for both trailing arguments, as the probe call below also does.
        /// </summary>
        public RETURN_CODE i_GoTo(int tag, tCmcPosition pt)
        {
            return CNC_Move(tag, ref pt, -1, -1);
        }

        /// <summary>
        /// Blocks the calling thread until the status word says the machine is not moving and the
        /// command queue is empty, polling every INTERVAL_POLLING_TIMER * m_TimeFactor; there is no
        /// time limit. Only then is the circular move issued.
        /// </summary>
        public RETURN_CODE i_GoToOnCircle(int tag, tCmcPosition targetPosition, tCmcPosition circularCenter, tCmcPosition circularPlaneNormalVector)
        {
            while (wpcStatusWord.IsMoving || m_CMDqueue.Count > 0)
            {
                Thread.Sleep(INTERVAL_POLLING_TIMER * m_TimeFactor);
            }

            return CNC_CircularMove(tag, ref targetPosition, ref circularCenter, ref circularPlaneNormalVector, -1, -1);
        }

        public RETURN_CODE i_PtMeas(int tag, tCmcPosition pt)
        {
            return CNC_Probe(tag, ref pt, -1, -1);
        }

        public RETURN_CODE i_EnableUser(bool value, bool force)
        {
            return CmmEnableUser(value, force);
        }

        public RETURN_CODE i_SetProp(string name, string value)
        {
            return CmmSetProp(name, value);
        }

        public RETURN_CODE i_GetProp(string name, ref string value)
        {
            return CmmGetProp(name, ref value);
        }

        public RETURN_CODE i_EnumProp(string name, ref tProperty[] props)
        {
            return CmmEnumProp(name, ref props);
        }

        public RETURN_CODE i_EnumAllProp(string name, ref tProperty[] props)
        {
            return CmmEnumAllProp(name, ref props);
        }

        public RETURN_CODE i_SetTool(tTool tool)
        {
            return CmmSetTool(tool);
        }

        public RETURN_CODE i_AlignTool(tAlignment alignment)
        {
            return CmmAlignTool(alignment);
        }

        /// <summary>
        /// Calibration and qualification share CmmCalibrate and differ only in the boolean flag:
        /// false here, true in i_Qualify.
        /// </summary>
        public RETURN_CODE i_Calibrate(tCalibrationConfig config)
        {
            return CmmCalibrate(config, false);
        }

        public RETURN_CODE i_Qualify(tCalibrationConfig config)
        {
            return CmmCalibrate(config, true);
        }

        public RETURN_CODE i_Validate(tValidationConfig config)
        {
            return CmmValidate(config);
        }

        public RETURN_CODE i_ExecuteISO10360Test(tISO10360Config config)
        {
            return CmmExecuteISO10360Test(config);
        }

        public RETURN_CODE i_ExecuteZRZTest(tZRZConfig config)
        {
            return CmmExecuteZRZTest(config);
        }

        public RETURN_CODE i_TransformPoints(tProbePoint[] uncompensatedPoints, ref tProbePoint[] compensatedPoints)
        {
            return CmmTransformPoints(uncompensatedPoints, ref compensatedPoints);
        }

        public RETURN_CODE i_TransformDeflection(tDeflection deflection, ref tCmcPosition correction)
        {
            return CmmTransformDeflection(deflection, ref correction);
        }

        /// <summary>
        /// If no transformVector handler is subscribed, it returns CALIBRATION_ERROR. If the
        /// handler returns any code other than SUCCESS, that code is traced and SERVER_ERROR is
        /// returned. The matrix, default-matrix and deflection methods below follow the same
        /// two-step pattern.
        /// </summary>
        public RETURN_CODE i_TransformVector(tVector inDirection, tProbeMount mount, tAlignment alignment, ref tVector outDirection)
        {
            if (transformVector == null)
            {
                trace(true, "WPC_CMM.i_TransformVector", "problem in event setup!");
                return RETURN_CODE.CALIBRATION_ERROR;
            }

            CALIB_RETURN_CODE x = transformVector(inDirection, mount, alignment, ref outDirection);

            if (x != CALIB_RETURN_CODE.SUCCESS)
            {
                trace(true, "WPC_CMM.i_TransformVector", "Error=" + x);
                return RETURN_CODE.SERVER_ERROR;
            }

            return RETURN_CODE.SUCCESS;
        }

        public RETURN_CODE i_TransformMatrix(CMM_PROBE_TYPE type, tPolynomialCoefficients inMatrix, tProbeMount mount, tAlignment alignment, ref tPolynomialCoefficients outMatrix)
        {
            if (transformMatrix == null)
            {
                trace(true, "WPC_CMM.i_TransformMatrix", "problem in event setup!");
                return RETURN_CODE.CALIBRATION_ERROR;
            }

            CALIB_RETURN_CODE x = transformMatrix(type, inMatrix, mount, alignment, ref outMatrix);

            if (x != CALIB_RETURN_CODE.SUCCESS)
            {
                trace(true, "WPC_CMM.i_TransformMatrix", "Error=" + x);
                return RETURN_CODE.SERVER_ERROR;
            }

            // Only after a successful transform, and only once the CMM is initialised, the mount's
            // primary and secondary directions are copied onto the active tool.
            if (m_CmmInit)
            {
                m_ActiveTool.ProbeMount.PrimaryDirection = mount.PrimaryDirection;
                m_ActiveTool.ProbeMount.SecondaryDirection = mount.SecondaryDirection;
            }


            return RETURN_CODE.SUCCESS;
        }

        public RETURN_CODE i_GetDefaultMatrix(CMM_PROBE_TYPE moduleType, ref tPolynomialCoefficients defaultMatrix)
        {
            if (getDefaultMatrix == null)
            {
                trace(true, "WPC_CMM.i_GetDefaultMatrix", "problem in event setup!");
                return RETURN_CODE.CALIBRATION_ERROR;
            }

            CALIB_RETURN_CODE x = getDefaultMatrix(moduleType, ref defaultMatrix);

            if (x != CALIB_RETURN_CODE.SUCCESS)
            {
                trace(true, "WPC_CMM.i_GetDefaultMatrix", "Error=" + x);
                return RETURN_CODE.SERVER_ERROR;
            }

            return RETURN_CODE.SUCCESS;
        }

        /// <summary>
        /// The handler check comes first, so when no handler is subscribed the command queue and
        /// DME count stay untouched. Otherwise both are reset before the result is forwarded. The
        /// qualify, validate, ISO 10360 and ZRZ result callbacks work the same way.
        /// </summary>
        public void i_Calibrated(CALIB_RETURN_CODE status, tCalibrationResult result)
        {
            if (onCalibrated == null)
            {
                trace(true, "WPC_CMM.i_Calibrated", "problem in event setup!");
                return;
            }

            m_CMDqueue.Clear();
            nElemInDMEqueue = 0;

            onCalibrated(status, result);
        }

        public void i_Qualified(CALIB_RETURN_CODE status, tCalibrationResult result)
        {
            if (onQualified == null)
            {
                trace(true, "WPC_CMM.i_Qualified", "problem in event setup!");
                return;
            }

            m_CMDqueue.Clear();
            nElemInDMEqueue = 0;

            onQualified(status, result);
        }

        public void i_Validated(CALIB_RETURN_CODE status, tCalibrationResult result)
        {
            if (onValidated == null)
            {
                trace(true, "WPC_CMM.i_Validated", "problem in event setup!");
                return;
            }

            m_CMDqueue.Clear();
            nElemInDMEqueue = 0;

            onValidated(status, result);
        }

        public void i_ExecutedISO10360Test(ISO10360_RETURN_CODE status, tISO10360Result result)
        {
            if (onIso10360Result == null)
            {
                trace(true, "WPC_CMM.i_ExecutedISO10360Test", "problem in event setup!");
                return;
            }

            m_CMDqueue.Clear();
            nElemInDMEqueue = 0;

            onIso10360Result(status, result);
        }

        /// <summary>
        /// CALIBRATING sets m_CalibInProgress and every other status clears it, which decides
        /// whether i_Abort aborts a calibration. The flag is updated even when no status handler is
        /// subscribed.
        /// </summary>
        public void i_ISO10360TestStatus(ISO10360_STATUS status)
        {
            switch (status)
            {
                case ISO10360_STATUS.CALIBRATING:
                    m_CalibInProgress = true;
                    break;
                default:
                    m_CalibInProgress = false;
                    break;
            }

            if (onIso10360Status == null)
            {
                trace(true, "WPC_CMM.o_ISO10360TestStatus", "problem in event setup!");
                return;
            }

            onIso10360Status(status);
        }

        public void i_ExecutedZRZTest(ZRZ_RETURN_CODE status, tZRZResult result)
        {
            if (onZrzResult == null)
            {
                trace(true, "WPC_CMM.i_ExecutedZRZTest", "problem in event setup!");
                return;
            }

            m_CMDqueue.Clear();
            nElemInDMEqueue = 0;

            onZrzResult(status, result);
        }

        public void i_ZRZTestStatus(ZRZ_STATUS status)
        {
            switch (status)
            {
                case ZRZ_STATUS.CALIBRATING:
                    m_CalibInProgress = true;
                    break;
                default:
                    m_CalibInProgress = false;
                    break;
            }

            if (onZrzStatus == null)
            {
                trace(true, "WPC_CMM.o_ZRZTestStatus", "problem in event setup!");
                return;
            }

            onZrzStatus(status);
        }

        public int i_RequestUserInput(string msg)
        {
            if (cmcRequestUserInput == null)
            {
                trace(true, "WPC_CMM.i_RequestUserInput", "problem in event setup!");
                return -1;
            }

            return cmcRequestUserInput(msg);
        }

        /// <summary>
        /// A suspended status means more points for this tag will follow. The partial batch is
        /// passed on at once as MEAS_PARTIAL_OK, and its tag and size are queued. Any other status
        /// is treated as completion: count starts from this batch's size and adds every queued
        /// entry at the front with the same tag, stopping at the first different tag. Only the
        /// final batch is sent. For example, partials of 3 and 2 points for tag 7 followed by a
        /// final empty batch give count 5 and MEAS_OK. A final empty batch with no partials gives
        /// MEAS_TOLERANCE_ERROR.
        /// </summary>
        public void i_Merged(int tag, CALIB_RETURN_CODE status, tProbePoint[] pts)
        {
            if (onProbedPoint == null)
            {
                trace(true, "WPC_CMM.i_Merged", "problem in event setup (PtMeas)!");
                return;
            }

            trace(true, "WPC_CMM.i_Merged", "CallBack ProbedPoint TAG=" + tag + " STATUS:" + MEAS_STATUS.MEAS_OK + " POINTS: " + ((pts == null) ? 0 : pts.Length));

            if (status == CALIB_RETURN_CODE.SUPENDED)
            {
                onProbedPoint(tag, MEAS_STATUS.MEAS_PARTIAL_OK, pts);
                // In case of multiple merged points, save the order of partial tags sent back in the callback
                // (until all the points are done),
                // in order to report a complete result to the client.
                // The stack is checked in next else branch.
                mergedTagsQ.Enqueue(new Tuple<int, int>(tag, pts.Length));
            }
            else
            {
                // COMPLETED         
                int count = (pts != null) ? pts.Length : 0;
                while (mergedTagsQ.Count > 0)
                {
                    if (mergedTagsQ.Peek().Item1 != tag)
                    {
                        break;
                    }
                    else
                    {
                        count += mergedTagsQ.Dequeue().Item2;
                    }
                }

                if (count > 0)
                {
                    onProbedPoint(tag, MEAS_STATUS.MEAS_OK, pts);
                }
                else
                {
                    onProbedPoint(tag, MEAS_STATUS.MEAS_TOLERANCE_ERROR, pts);
                }
            }
        }

        /// <summary>
        /// The status argument does not affect the result: tag -1 is reported as
        /// MEAS_PARTIAL_OK_AND_PLANE and any other tag as MEAS_OK.
        /// </summary>
        public void i_CompensatedPoints(int tag, CALIB_RETURN_CODE status, tProbePoint[] pts)
        {
            if (onProbedPoint == null)
            {
                trace(true, "WPC_CMM.i_CompensatedPoints", "problem in event setup (PtMeas)!");
                return;
            }

            trace(true, "WPC_CMM.i_CompensatedPoints", "CallBack ProbedPoint TAG=" + tag + " STATUS:" + MEAS_STATUS.MEAS_OK + " POINTS: " + ((pts == null) ? 0 : pts.Length));
            if (tag == -1)
            {
                onProbedPoint(tag, MEAS_STATUS.MEAS_PARTIAL_OK_AND_PLANE, pts);
            }
            else
            {
                onProbedPoint(tag, MEAS_STATUS.MEAS_OK, pts);
            }
        }

        /// <summary>
        /// Only CALIBRATION_STATUS_BUSY marks a calibration as running, and every other status
        /// clears the flag. The latest status is also stored in m_currCalibSTS.
        /// </summary>
        public void i_CalibStatus(CMM_CALIB_STATUS status)
        {
            switch (status)
            {
                case CMM_CALIB_STATUS.CALIBRATION_STATUS_BUSY:
                    m_CalibInProgress = true;
                    break;
                default:
                    m_CalibInProgress = false;
                    break;
            }

            m_currCalibSTS = status;
        }

        public RETURN_CODE i_GetDesiredDeflection(ref double deflection)
        {
            if (cmcProbeGetDesiredDeflection == null)
            {
                trace(true, "WPC_CMM.i_GetDesiredDeflection", "problem in event setup!");
                return RETURN_CODE.CALIBRATION_ERROR;
            }

            tResponse rep = cmcProbeGetDesiredDeflection(ref deflection);
            if (rep.Code != RETURN_CODES.RC_OK)
            {
                trace(true, "WPC_CMM.i_GetDesiredDeflection", "cmcProbeGetDesiredDeflection Error=" + rep.Code + "!");
                return RETURN_CODE.SERVER_ERROR;
            }

            return RETURN_CODE.SUCCESS;
        }

        /// <summary>
        /// m_ScanProbeDefl is updated only after the driver accepts the value, so a rejected
        /// deflection leaves the cached one unchanged.
        /// </summary>
        public RETURN_CODE i_SetDesiredDeflection(double deflection)
        {
            if (cmcProbeSetDesiredDeflection == null)
            {
                trace(true, "WPC_CMM.i_SetDesiredDeflection", "problem in event setup!");
                return RETURN_CODE.CALIBRATION_ERROR;
            }

            tResponse rep = cmcProbeSetDesiredDeflection(deflection);
            if (rep.Code != RETURN_CODES.RC_OK)
            {
                trace(true, "WPC_CMM.i_SetDesiredDeflection", "cmcProbeSetDesiredDeflection Error=" + rep.Code + "!");
                return RETURN_CODE.SERVER_ERROR;
            }
            m_ScanProbeDefl = deflection;
            return RETURN_CODE.SUCCESS;
        }

        public RETURN_CODE i_GetMaximumDeflection(ref tDeflection deflection)
        {
            if (cmcProbeGetMaximumDeflection == null)
            {
                trace(true, "WPC_CMM.i_GetMaximumDeflection", "problem in event setup!");
                return RETURN_CODE.CALIBRATION_ERROR;
            }

            tResponse rep = cmcProbeGetMaximumDeflection(ref deflection);
            if (rep.Code != RETURN_CODES.RC_OK)
            {
                trace(true, "WPC_CMM.i_GetMaximumDeflection", "o_Probe_GetMaximumDeflection Error=" + rep.Code + "!");
                return RETURN_CODE.SERVER_ERROR;
            }

            return RETURN_CODE.SUCCESS;
        }

        #endregion ISERVERAPI
    }
}
