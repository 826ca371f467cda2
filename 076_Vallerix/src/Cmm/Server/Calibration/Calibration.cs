/*
 * Runs probe calibration, qualification and validation, and compensates or merges measured points.
 * It reaches the machine, the probe and a merge library only through events that the host wires
 * up. The public i_ methods check a progress flag, queue work and return at once: calibrations run
 * on a pool task, while a worker thread started by Start drains the merge, compensation and laser
 * calibration queues every 100 ms. The flag m_CalibInProgress routes incoming points: while it is
 * nonzero they go to the calibration queues read by the running calibration, otherwise to the
 * queues the worker turns into o_Merged and o_CompensatedPoints reports. For the NORMAL probe type
 * the worker itself computes the result once enough merge batches arrive, while other probe types
 * get their result from the calibration task; either way PublishResult raises o_Calibrated,
 * o_Qualified or o_Validated.
 */
using System;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.Diagnostics;
using Vallerix.Cmm.Server.Devices.Interface;
using System.Globalization;
using Vallerix.Cmm.Driver.Interface.v400;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Vallerix.LaserScanner.Client;
using Vallerix.Math.Geometry;
using Vallerix.Diagnostics;

namespace Vallerix.Cmm.Server.Calibration
{
    public class Calibration : ICalibration
    {
        /// <summary>
        /// Held around each clear, set-data and compute sequence, so that a merge on the worker
        /// thread and a calibration step cannot interleave their data in the library.
        /// </summary>
        object calimero_lock = new object(); // This lock is used to prohibit simultaneous calls into cmlibdll!!
        /// <summary>
        /// Guards enqueue and dequeue of the point queues, which i_Merge and i_CompensatePoints
        /// fill on caller threads and which the worker thread and the calibration task drain.
        /// </summary>
        object queue_lock = new object();
        /// <summary>
        /// Pause in milliseconds between worker passes and between polls in the laser data wait; at
        /// 100 ms, a queue that yields one item per pass drains at about ten items per second.
        /// </summary>
        public const int MERGE_LOOP_INTERVAL = 100;

        /// <summary>
        /// Set in CmmSetTool from the tool's compensation matrix, or set to null when that matrix
        /// is zero. Null makes Compensate pass points through unchanged and makes TransformPoints
        /// and TransformDeflection fail. PerformValidation passes it by reference to the validator,
        /// which may replace it.
        /// </summary>
        private IScanCompensator m_ScanCompensator;

        // Control of calibration process:
        Queue<MergeData> calibQ = new Queue<MergeData>();

        // control of merge process:
        Queue<MergeData> mergeQ = new Queue<MergeData>();
        /// <summary>
        /// Tags whose merge has succeeded at least once; the worker uses it to decide whether a
        /// later failed merge for the same tag is reported as ABORTED. Merge adds each tag only
        /// once.
        /// </summary>
        Queue<int> MergeTagResultQ = new Queue<int>();

        // control of compensation process:
        Queue<TactileData> tCalibQ = new Queue<TactileData>();
        /// <summary>
        /// Tactile batches that arrive while no calibration runs; the worker compensates them and
        /// reports them through o_CompensatedPoints. tCalibQ instead collects batches for a running
        /// calibration and is handed to the strategy by reference.
        /// </summary>
        Queue<TactileData> tCompensateQ = new Queue<TactileData>();

        // control of configuration and tool of calibration
        Queue<Tuple<tCalibrationConfig, tTool>> configQ = new Queue<Tuple<tCalibrationConfig, tTool>>();

        /// <summary>
        /// Created anew by CmmCalibrate and CmmValidate and cancelled by i_Abort. Its cancelled
        /// state stays until the next of those calls replaces it, and the worker checks it when
        /// reporting results.
        /// </summary>
        CancellationTokenSource cts;

        // Calibration server thread:
        Thread t;
        /// <summary>
        /// Loop flag for the worker; t_Stop sets it and Start clears it before creating the new
        /// thread.
        /// </summary>
        bool t_stop = false;

        /// <summary>
        /// Raised only by i_Abort, after the queues are cleared and the progress flag is reset.
        /// </summary>
        public event Action<CMM_ABORT_STATUS> o_Aborted;
        /// <summary>
        /// Raised through PublishResult with CALIB_DONE on success or with the failing code
        /// otherwise; whether o_Calibrated or o_Qualified fires depends on whether the config
        /// defines the sphere center.
        /// </summary>
        public event Action<CALIB_RETURN_CODE, tCalibrationResult> o_Calibrated;
        public event Action<CALIB_RETURN_CODE, tCalibrationResult> o_Qualified;
        public event Action<CALIB_RETURN_CODE, tCalibrationResult> o_Validated;
        /// <summary>
        /// Raised by the worker for each dequeued batch with its tag: null points on failure or
        /// cancellation, otherwise CALIB_DONE for the batch marked complete and CALIB_IN_PROGRESS
        /// for earlier ones.
        /// </summary>
        public event Action<int, CALIB_RETURN_CODE, tProbePoint[]> o_CompensatedPoints;
        public event Action<int, CALIB_RETURN_CODE, tProbePoint[]> o_Merged;
        /// <summary>
        /// Raised with BUSY when a calibration or validation task starts, and with FINISHED or
        /// ABORTED when a result is published or a merge fails.
        /// </summary>
        public event Action<CMM_CALIB_STATUS> o_CalibStatus;
        /// <summary>
        /// The Func events are callbacks into the machine and probe: the code invokes them and acts
        /// on the returned code. With several handlers on one event, only the last handler's return
        /// value is seen.
        /// </summary>
        public event Func<int, tCmcPosition, RETURN_CODE> o_GoTo;
        public event Func<int, tCmcPosition, tCmcPosition, tCmcPosition, RETURN_CODE> o_GoToOnCircle;
        public event Func<int, tCmcPosition, RETURN_CODE> o_PtMeas;
        public event Func<bool, bool, RETURN_CODE> o_EnableUser;
        public event Func<string, string, RETURN_CODE> o_SetProp;
        public event d_GetProp o_GetProp;
        public event Func<int, RETURN_CODE> o_SetMode;

        /// <summary>
        /// Probe deflection and matrix callbacks; the scanning calibration paths pass them on to
        /// the strategy objects, and CmmSetTool also uses o_Probe_SetCalibrationMatrix to write the
        /// machine matrix.
        /// </summary>
        public event d_Probe_GetDesiredDeflection o_Probe_GetDesiredDeflection;
        public event d_Probe_GetActualDeflection o_Probe_GetActualDeflection;
        public event d_Probe_GetMaximumDeflection o_Probe_GetMaximumDeflection;
        public event Func<double, RETURN_CODE> o_Probe_SetDesiredDeflection;
        public event Func<tDeflection, RETURN_CODE> o_Probe_SetMaximumDeflection;
        public event Func<double, RETURN_CODE> o_Probe_SetMinimumDeflectionForMeas;
        public event d_Probe_GetCalibrationMatrix o_Probe_GetCalibrationMatrix;
        public event Func<tMatrix, RETURN_CODE> o_Probe_SetCalibrationMatrix;
        public event Func<bool, RETURN_CODE> o_Probe_SetZeroDeflectionProbePointsEnabled;
        public event Func<bool, RETURN_CODE> o_SetMovesBufferLocked;
        public event d_Probe_Home o_HomeProbe;
        public event Func<double, RETURN_CODE> o_SetScanRetractDistance;
        public event Func<int, tScanCurve, RETURN_CODE> o_ScanOnCurve;
        public event Func<int, tCmcPosition, RETURN_CODE> o_ScanOnPoint;

        /// <summary>
        /// Calls into the merge library used for NORMAL probes. Most of them are invoked while
        /// holding calimero_lock, and a nonzero or negative integer result is treated as a library
        /// error code for CalimeroErrorToCalibServerError.
        /// </summary>
        public event Action o_CalMerge_ClearData;
        public event d_CalMerge_SetData o_CalMerge_SetData;
        public event d_CalMerge_SetMatrix o_CalMerge_SetMatrix;
        public event d_CalMerge_GetMatrix o_CalMerge_GetMatrix;
        public event Action o_CalMerge_CopyCalMatrixToPreAlignMatrix;
        public event d_CalMerge_DoIndexCalibration o_CalMerge_DoIndexCalibration;
        public event d_CalMerge_DoIndexMerge o_CalMerge_DoIndexMerge;
        public event d_CalMerge_ErrToString o_CalMerge_ErrToString;

        /// <summary>
        /// Passed unchanged to QualifyScanProbe; nothing else here calls them.
        /// </summary>
        public event d_Q1_Init o_Q1_Init;
        public event d_Q1_CalculateMatrix o_Q1_CalculateMatrix;
        public event d_Q1_GetMatrix o_Q1_GetMatrix;

        /// <summary>
        /// o_Meltazo_Optimize goes to QualifyScanProbe; the other three are passed by reference to
        /// the compensator that CmmSetTool creates for tactile probe types.
        /// </summary>
        public event d_Meltazo_Optimize o_Meltazo_Optimize;
        public event d_Meltazo_InitTransformPoint o_Meltazo_InitTransformPoint;
        public event d_Meltazo_TransformPoint o_Meltazo_TransformPoint;
        public event d_Meltazo_SetNullOffset o_Meltazo_SetNullOffset;

        /// <summary>
        /// Assembly name and version are read once at type load and sent with every trace entry;
        /// baseId is the event id of each entry.
        /// </summary>
        public static string source = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;
        public static string version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
        public static int baseId = 100000;

        #region Reset Server Thread
        //Reset Server
        public void Start()
        {
            // Any running worker is stopped first, so repeated Start calls leave a single worker
            // thread; t_stop is then cleared, because t_Stop left it set.
            t_Stop();
            t_stop = false;

            // Created as a foreground thread, the default, so it keeps the process alive until
            // Stop ends it.
            t = new Thread(() => this.t_Start());
            t.Name = "Vallerix.Cmm.Server.Calibration.CalibrationServer";
            t.Start();
        }
        /// <summary>
        /// Selects which of the three result events PublishResult raises.
        /// </summary>
        private enum TaskType {Calibration, Qualification, Validation};
        private void t_Start()
        {
            // Without these two handlers the worker cannot report anything, so it traces and
            // returns, ending the thread before the loop starts.
            if (o_Merged == null || o_CompensatedPoints == null)
            {
                trace(true, "t_Start", "problem in event setup!");
                return;
            }

            // Each pass handles at most one compensation batch and one merge batch, then checks
            // the laser calibration queue and sleeps, so a backlog of 20 merge batches takes about
            // two seconds to drain.
            while (!t_stop)
            {
                try
                {
                    if (tCompensateQ.Count > 0)
                    {
                        tProbePoint[] cmmPoints = new tProbePoint[0];
                        TactileData td;
                        lock (queue_lock)
                            td = tCompensateQ.Dequeue();
                        // When the compensator exists but is not available, Compensate returns
                        // GENERAL_ERROR without assigning cmmPoints, and the batch is reported
                        // below with null points.
                        CALIB_RETURN_CODE ret = Compensate(td, ref cmmPoints);

                        // An OK result is still reported with null points when cancellation has
                        // been requested. After i_Abort this holds for every batch until a new
                        // calibration or validation creates a new source.
                        if (ret != CALIB_RETURN_CODE.OK || (cts != null && cts.IsCancellationRequested))
                            o_CompensatedPoints(td.tag, ret, null);
                        else if (td.measComplete)
                            o_CompensatedPoints(td.tag, CALIB_RETURN_CODE.CALIB_DONE, cmmPoints);
                        else
                            o_CompensatedPoints(td.tag, CALIB_RETURN_CODE.CALIB_IN_PROGRESS, cmmPoints);
                    }

                    // Same pattern for laser merges: the batch is taken out under queue_lock and
                    // merged outside it, since Merge takes calimero_lock itself.
                    if (mergeQ.Count > 0)
                    {
                        tProbePoint[] cmmPoints = new tProbePoint[0];
                        MergeData md;
                        lock (queue_lock)
                            md = mergeQ.Dequeue();
                        CALIB_RETURN_CODE ret = Merge(md, ref cmmPoints);

                        // A failed merge is reported as ABORTED only when this tag has no earlier
                        // successful result in MergeTagResultQ. After a success for
                        // the tag, a later failure is sent through the normal branch below. A
                        // cancellation aborts in every case.
                        if ((ret != CALIB_RETURN_CODE.OK && !MergeTagResultQ.Contains(md.tag)) || (cts != null && cts.IsCancellationRequested))
                        {
                            // The ABORTED status is sent before the per-tag result, so a listener
                            // sees the status change first.
                            o_CalibStatus(CMM_CALIB_STATUS.ABORTED);
                            o_Merged(md.tag, ret, null);
                        }
                        else if (md.measComplete)
                            o_Merged(md.tag, CALIB_RETURN_CODE.CALIB_DONE, cmmPoints);
                        else
                            o_Merged(md.tag, CALIB_RETURN_CODE.CALIB_IN_PROGRESS, cmmPoints);
                    }

                    // The laser calibration data are complete when exactly 5 × (1 + m_NumRepeats)
                    // batches are queued; with m_NumRepeats = 2 that is 15 batches.
                    if (calibQ.Count == 5 * (1 + TLaserCalibrationOnSphere.m_NumRepeats))
                    {
                        // Value 2 marks the data as complete and ends the polling wait in
                        // PerformCalibration; CalcCalib sets the flag back to 0 on success and on
                        // library or pre-alignment errors.
                        m_CalibInProgress = 2;
                        bool qualify = false;
                        // The config queued by i_Calibrate or i_Qualify decides the report: a
                        // defined sphere center means qualification. With an empty config queue
                        // the result is reported as a calibration.
                        if (configQ.Count > 0 && configQ.Peek().Item1.Sphere.IsSphereCenterDefined)
                            qualify = true;

                        tCalibrationResult calib_result = new tCalibrationResult();
                        CALIB_RETURN_CODE ret = CalcCalib(ref calib_result);

                        PublishResult(ret, qualify ? TaskType.Qualification : TaskType.Calibration, calib_result);
                    }

                    // The pause runs after every pass, including passes that found work, which
                    // limits each queue to one item per 100 ms.
                    Thread.Sleep(MERGE_LOOP_INTERVAL);

                }
                catch (Exception e)
                {
                    // An exception ends only the pass that raised it: it is traced, and after the
                    // usual pause the loop goes on with the data queued after it.
                    trace(true, "t_Start", e.ToString());
                    Thread.Sleep(MERGE_LOOP_INTERVAL);
                }
            }
        }
        public void Stop()
        {
            t_Stop();
        }
        private void t_Stop()
        {
            // With no thread started this does nothing. Otherwise the worker gets one second to
            // finish its current pass and notice t_stop before Thread.Abort is called.
            if (t != null)
            {
                t_stop = true;
                if (!t.Join(1000))
                {
                    t.Abort();
                }
            }
        }
        /// <summary>
        /// Interface entry points that forward to Start and Stop.
        /// </summary>
        public void i_Start()
        {
            Start();
        }
        public void i_Stop()
        {
            Stop();
        }
        #endregion Reset Server Thread

        //#############################################################################################################
        //####.............................................Interface Functions.........................................
        //#############################################################################################################

        private int m_CalibInProgress;

#region interface functions

        /// <summary>
        /// m_CalibInProgress is 0 when idle, 1 while a calibration, qualification or validation
        /// runs, and 2 once the worker has all laser batches. Any nonzero value rejects a new
        /// request with CALIB_IN_PROGRESS and routes incoming points to the calibration queues.
        /// </summary>
        public CALIB_RETURN_CODE i_Calibrate(tCalibrationConfig config, tTool tool, tCmcPosition currpos)
        {
            if (m_CalibInProgress > 0)
                return CALIB_RETURN_CODE.CALIB_IN_PROGRESS;

            // Set before the tool is written, so points arriving from here on already go to the
            // calibration queues.
            m_CalibInProgress = 1;

            // If the tool setup fails, the config queue is cleared and the flag is reset, which
            // leaves the same state as before the call.
            configQ.Enqueue(new Tuple<tCalibrationConfig, tTool>(config, tool));
            CALIB_RETURN_CODE ret = CmmSetTool(tool);
            if (ret != CALIB_RETURN_CODE.OK)
            {
                configQ.Clear();
                m_CalibInProgress = 0;
                return ret;
            }

            // Starts the calibration task and returns at once; the outcome arrives later through
            // o_Calibrated or o_Qualified.
            CmmCalibrate(config, tool, currpos);

            return CALIB_RETURN_CODE.OK;
        }

        /// <summary>
        /// Same steps as i_Calibrate. Whether the run counts as a qualification is decided later,
        /// only by config.Sphere.IsSphereCenterDefined, and not by which of the two methods was
        /// called.
        /// </summary>
        public CALIB_RETURN_CODE i_Qualify(tCalibrationConfig config, tTool tool, tCmcPosition currpos)
        {
            if (m_CalibInProgress > 0)
                return CALIB_RETURN_CODE.CALIB_IN_PROGRESS;

            m_CalibInProgress = 1;
            configQ.Enqueue(new Tuple<tCalibrationConfig, tTool>(config, tool));
            CALIB_RETURN_CODE ret = CmmSetTool(tool);
            if (ret !=  CALIB_RETURN_CODE.OK)
            {
                configQ.Clear();
                m_CalibInProgress = 0;
                return ret;
            }
            CmmCalibrate(config, tool, currpos);

            return CALIB_RETURN_CODE.OK;
        }

        /// <summary>
        /// The config queue holds calibration configs, so only CalibID and Sphere are copied into a
        /// fresh tCalibrationConfig; its other fields keep their defaults.
        /// </summary>
        public CALIB_RETURN_CODE i_Validate(tValidationConfig config, tTool tool, tCmcPosition currpos)
        {
            if (m_CalibInProgress > 0)
                return CALIB_RETURN_CODE.CALIB_IN_PROGRESS;

            m_CalibInProgress = 1;

            tCalibrationConfig calibConfig = new tCalibrationConfig();
            calibConfig.CalibID = config.CalibID;
            calibConfig.Sphere = config.Sphere;
            configQ.Enqueue(new Tuple<tCalibrationConfig, tTool>(calibConfig, tool));
            CALIB_RETURN_CODE ret = CmmSetTool(tool);
            if (ret != CALIB_RETURN_CODE.OK)
            {
                configQ.Clear();
                m_CalibInProgress = 0;
                return ret;
            }

            CmmValidate(config, tool, currpos);

            return CALIB_RETURN_CODE.OK;
        }

        /// <summary>
        /// Clears the calibration and point queues, cancels the token, drops queued configs, stops
        /// the laser wait timer and resets the progress flag before raising o_Aborted.
        /// MergeTagResultQ is left as it is.
        /// </summary>
        public RETURN_CODE i_Abort()
        {
            // Clear and dequeue:
            if (calibQ.Count > 0)
                calibQ.Clear();
            if (tCalibQ.Count > 0)
                tCalibQ.Clear();

            // The running calibration or validation sees this through the token it received; the
            // laser wait loop then returns without publishing a result.
            if (cts != null)
                cts.Cancel();

            if(mergeQ.Count > 0)
                mergeQ.Clear();

            if (tCompensateQ.Count > 0)
                tCompensateQ.Clear();

            if (configQ.Count > 0)
                configQ.Clear();


            // The timer exists only after a laser calibration has begun waiting for data.
            if (tmrCalibrationDataWaitTimeout != null && tmrCalibrationDataWaitTimeout.IsRunning)
            {
                tmrCalibrationDataWaitTimeout.Stop();
            }
                

            m_CalibInProgress = 0;

            o_Aborted(CMM_ABORT_STATUS.ABORTED);

            return RETURN_CODE.OK;
        }

        /// <summary>
        /// Writes the tool without the in-progress check, so it can also be called while a
        /// calibration runs.
        /// </summary>
        public CALIB_RETURN_CODE i_SetTool(tTool tool)
        {
            return CmmSetTool(tool);
        }

        /// <summary>
        /// Only the NORMAL probe type has a matrix read path; it reads the merge library's current
        /// matrix.
        /// </summary>
        public CALIB_RETURN_CODE i_GetMatrix(CMM_PROBE_TYPE type, ref double[,] matrix)
        {
            return CmmGetMatrix(type, ref matrix);
        }

        /// <summary>
        /// The argument order differs: i_Merge takes probe points before line scan points, while
        /// CmmMerge takes them the other way round.
        /// </summary>
        public CALIB_RETURN_CODE i_Merge(int tag, tProbePoint[] pp, tLineScanPoint[] lsp, bool measComplete)
        {
            return CmmMerge(tag, lsp, pp, measComplete);
        }
        public CALIB_RETURN_CODE i_CompensatePoints(int tag, tProbePoint[] pp, bool measComplete)
        {
            return CmmCompensatePoints(tag, pp, measComplete);
        }

        /// <summary>
        /// Works synchronously, unlike i_Merge and i_CompensatePoints, which only queue their data.
        /// </summary>
        public CALIB_RETURN_CODE i_TransformPoints(tProbePoint[] uncompensatedPoints, ref tProbePoint[] compensatedPoints)
        {
            return CmmTransformPoints(uncompensatedPoints, ref compensatedPoints);
        }
        public CALIB_RETURN_CODE i_TransformDeflection(tDeflection deflection, ref tCmcPosition correction)
        {
            return CmmTransformDeflection(deflection, ref correction);
        }

        /// <summary>
        /// Requires o_CalMerge_ErrToString to be assigned even for the fixed server messages, since
        /// the null check comes first. Library codes are mapped back to the library's own error
        /// values, and the library text is returned when the library reports 0; otherwise
        /// ret_string is returned as the call left it.
        /// </summary>
        public string i_ErrToString(CALIB_RETURN_CODE error)
        {
            int calimero_ret;
            string ret_string = "Unknown error";
            if (o_CalMerge_ErrToString == null)
            {
                trace(true, "CalibrationServer.i_ErrToString", "problem in event setup!");
                return ret_string;
            }
            switch (error)
            {
                case CALIB_RETURN_CODE.GENERAL_ABORT:
                    return "Calibration was aborted";
                case CALIB_RETURN_CODE.CALIB_DONE:
                    return "Calibration completed";
                case CALIB_RETURN_CODE.GENERAL_ERROR:
                    return "Generic calibration error";
                case CALIB_RETURN_CODE.CALIB_IN_PROGRESS:
                    return "Calibration is in progress";
                case CALIB_RETURN_CODE.CALIB_MOVE_ERROR:
                    return "Error while performing calibration moves";
                case CALIB_RETURN_CODE.EVENT_SETUP_PROBLEM:
                    return "Error in event setup of calibration server";
                case CALIB_RETURN_CODE.BAD_TOOL_DATA_PROBLEM:
                    return "Tool matrix not properly defined!";
                case CALIB_RETURN_CODE.BAD_PROBE_TYPE_PROBLEM:
                    return "Probe type not supported by calibration server";
                case CALIB_RETURN_CODE.INSUFFICIENT_DATA:
                    return "Insufficient data for calibration";

                case CALIB_RETURN_CODE.ERR_CALIMERO_NODATA:
                    calimero_ret = o_CalMerge_ErrToString((int)Calibration_error.CALIB_ERROR_NODATA, ref ret_string);
                    if (calimero_ret == 0) return ret_string;
                    break;
                case CALIB_RETURN_CODE.ERR_CALIMERO_ONPLANE:
                    calimero_ret = o_CalMerge_ErrToString((int)Calibration_error.CALIB_ERROR_ONPLANE, ref ret_string);
                    if (calimero_ret == 0) return ret_string;
                    break;
                case CALIB_RETURN_CODE.ERR_CALIMERO_ONLINE:
                    calimero_ret = o_CalMerge_ErrToString((int)Calibration_error.CALIB_ERROR_ONLINE, ref ret_string);
                    if (calimero_ret == 0) return ret_string;
                    break;
                case CALIB_RETURN_CODE.ERR_CALIMERO_PARAMCMMFRAME:
                    calimero_ret = o_CalMerge_ErrToString((int)Calibration_error.CALIB_ERROR_PARAMCMMFRAME, ref ret_string);
                    if (calimero_ret == 0) return ret_string;
                    break;
                case CALIB_RETURN_CODE.ERR_CALIMERO_PARAMLINEPOINT:
                    calimero_ret = o_CalMerge_ErrToString((int)Calibration_error.CALIB_ERROR_PARAMLINEPOINT, ref ret_string);
                    if (calimero_ret == 0) return ret_string;
                    break;
                default:
                    return ret_string;
            }

            return ret_string;
        }

        /// <summary>
        /// On failure, status ABORTED is raised, SigmaValue is forced to -1 and the failing code is
        /// passed on. On success, status FINISHED is raised and CALIB_DONE replaces OK. All four
        /// handlers must be set, or nothing is reported at all.
        /// </summary>
        private void PublishResult(CALIB_RETURN_CODE ret, TaskType task, tCalibrationResult calib_result)
        {
            if (o_Calibrated == null || o_Qualified == null || o_Validated == null || o_CalibStatus == null)
            {
                trace(true, "CalibrationServer.PublishResult", "problem in event setup!");
                return;
            }

            if (ret != CALIB_RETURN_CODE.OK)
            {
                o_CalibStatus(CMM_CALIB_STATUS.ABORTED);

                // A sigma of -1 is the same failure marker that PerformCalibration puts into
                // results that are not OK.
                calib_result.SigmaValue = -1.0;
                switch (task)
                {
                    case TaskType.Calibration:
                        o_Calibrated(ret, calib_result);
                        break;
                    case TaskType.Qualification:
                        o_Qualified(ret, calib_result);
                        break;
                    case TaskType.Validation:
                        o_Validated(ret, calib_result);
                        break;
                    default:
                        break;
                }
            }
            else
            {
                o_CalibStatus(CMM_CALIB_STATUS.FINISHED);

                switch (task)
                {
                    case TaskType.Calibration:
                        o_Calibrated(CALIB_RETURN_CODE.CALIB_DONE, calib_result);
                        break;
                    case TaskType.Qualification:
                        o_Qualified(CALIB_RETURN_CODE.CALIB_DONE, calib_result);
                        break;
                    case TaskType.Validation:
                        o_Validated(CALIB_RETURN_CODE.CALIB_DONE, calib_result);
                        break;
                    default:
                        break;
                }
            }
        }
        #endregion interface functions

        #region 'Implementation' of Interface Functions
        /// <summary>
        /// Loads the tool into whichever component the probe type uses: the merge library for
        /// NORMAL, the scan compensator and controller for tactile types, and nothing for
        /// TIP_VIRTUAL. Every supported type then writes the tool offset as properties; unsupported
        /// types return BAD_PROBE_TYPE_PROBLEM before that.
        /// </summary>
        private CALIB_RETURN_CODE CmmSetTool(tTool tool)
        {
            CMM_PROBE_TYPE type = tool.ModuleType;

            switch (type)
            {
                case CMM_PROBE_TYPE.NORMAL:
                    lock (calimero_lock)
                    {
                        if (o_CalMerge_ClearData == null)
                        {
                            trace(true, "CalibrationServer.CmmSetTool", "problem in event setup (o_ClearData)!");
                            return CALIB_RETURN_CODE.EVENT_SETUP_PROBLEM;
                        }
                        // Earlier merge data are dropped before the new matrix is set.
                        o_CalMerge_ClearData();
                    }

                    // A zero compensation matrix is rejected for NORMAL probes, while the tactile
                    // types below accept it and simply go without a compensator.
                    if (!tool.CompensationMatrix.IsNonZero)
                    {
                        trace(true, "CalibrationServer.CmmSetTool", "error in tool matrix definition (IsNonZero flag)!");
                        return CALIB_RETURN_CODE.BAD_TOOL_DATA_PROBLEM;
                    }

                    // The tool stores a 4×3 matrix and the library takes 3×4, so row i becomes
                    // column i. For example, tool entry [3,1] lands at stem_matrix[1,3], in the
                    // column that CalcCalib reads as a position.
                    double[,] stem_matrix = new double[3, 4];

                    for (int i = 0; i < 4; i++)
                    {
                        for (int j = 0; j < 3; j++)
                        {
                            stem_matrix[j, i] = tool.CompensationMatrix[i, j];
                        }
                    }

                    int ret;

                    lock (calimero_lock)
                    {
                        if (o_CalMerge_SetMatrix == null)
                        {
                            trace(true, "CalibrationServer.CmmSetTool", "problem in event setup (o_SetMatrix)!");
                            return CALIB_RETURN_CODE.EVENT_SETUP_PROBLEM;
                        }
                        ret = o_CalMerge_SetMatrix(stem_matrix);
                    }
                    // A nonzero library result is mapped to a server code; values that are not
                    // listed become GENERAL_ERROR.
                    if (ret != 0)
                    {
                        trace(true, "CalibrationServer.CmmSetTool", "problem setting matrix!");
                        return CalimeroErrorToCalibServerError(ret);
                    }
                    break;

                case CMM_PROBE_TYPE.TIP_E3:
                case CMM_PROBE_TYPE.TIP_ES4:
                case CMM_PROBE_TYPE.TIP_CS3:
                case CMM_PROBE_TYPE.TIP_CS4:
                case CMM_PROBE_TYPE.TIP_CP3:
                case CMM_PROBE_TYPE.TIP_CP6:
                    // A zero compensation matrix removes the compensator, so later compensation
                    // passes points through unchanged.
                    if (!tool.CompensationMatrix.IsNonZero)
                    {
                        m_ScanCompensator = null;
                    }
                    else
                    {
                        // An existing compensator is reused and only gets new parameters; a new
                        // one receives the Meltazo events by reference.
                        if (m_ScanCompensator == null)
                        {
                            m_ScanCompensator = new TMeltazoScanCompensator(ref o_Meltazo_InitTransformPoint, ref o_Meltazo_TransformPoint, ref o_Meltazo_SetNullOffset);
                        }
                            
                        if (tool.CompensationMatrix.IsNonZero)
                            ((TMeltazoScanCompensator)m_ScanCompensator).SetCompensationParameters(tool.HomeOffset, tool.CompensationMatrix);
                    }

                    // The machine matrix is checked after the compensator is updated, so a
                    // rejected tool still leaves the new compensator in place.
                    if (!tool.MachineMatrix.IsNonZero)
                    {
                        trace(true, "CalibrationServer.CmmSetTool", "error in tool matrix definition (IsNonZero flag)!");
                        return CALIB_RETURN_CODE.BAD_TOOL_DATA_PROBLEM;
                    }

                    if (o_Probe_SetCalibrationMatrix == null)
                    {
                        trace(true, "CalibrationServer.CmmSetTool", "problem in event setup (o_Probe_SetCalibrationMatrix)!");
                        return CALIB_RETURN_CODE.EVENT_SETUP_PROBLEM;
                    }

                    // The machine matrix is converted and written to the probe controller; any
                    // non-OK return becomes GENERAL_ERROR.
                    RETURN_CODE ret_set_mat = o_Probe_SetCalibrationMatrix(TScanningCalibrationOnSphere.ConvertToTMatrix(tool.MachineMatrix));
                    if (ret_set_mat != RETURN_CODE.OK)
                    {
                        trace(true, "CalibrationServer.CmmSetTool", "Error setting matrix (o_Probe_SetCalibrationMatrix)!");
                        return CALIB_RETURN_CODE.GENERAL_ERROR;
                    }

                    trace(true, "CalibrationServer.CmmSetTool", "Calibration matrix written to controller");
                    break;

                // Same steps as the tactile types above, except that a generic compensator is
                // built.
                case CMM_PROBE_TYPE.TIP_LP1_V:
                    if (!tool.CompensationMatrix.IsNonZero) {
                        m_ScanCompensator = null;
                    }
                    else {
                        if (m_ScanCompensator == null) {
                            // TIP_LP1_V uses the generic compensator. The other tactile types use
                            // the Meltazo one.
                            m_ScanCompensator = new TGenericScanCompensator();
                        }
                            
                        if (tool.CompensationMatrix.IsNonZero)
                            ((TGenericScanCompensator)m_ScanCompensator).SetCompensationParameters(tool.HomeOffset, tool.CompensationMatrix);
                    }

                    if (!tool.MachineMatrix.IsNonZero)
                    {
                        trace(true, "CalibrationServer.CmmSetTool", "error in tool matrix definition (IsNonZero flag)!");
                        return CALIB_RETURN_CODE.BAD_TOOL_DATA_PROBLEM;
                    }

                    if (o_Probe_SetCalibrationMatrix == null)
                    {
                        trace(true, "CalibrationServer.CmmSetTool", "problem in event setup (o_Probe_SetCalibrationMatrix)!");
                        return CALIB_RETURN_CODE.EVENT_SETUP_PROBLEM;
                    }

                    RETURN_CODE ret_set_mat2 = o_Probe_SetCalibrationMatrix(TScanningCalibrationOnSphere.ConvertToTMatrix(tool.MachineMatrix));
                    if (ret_set_mat2 != RETURN_CODE.OK) {
                        trace(true, "CalibrationServer.CmmSetTool", "Error setting matrix (o_Probe_SetCalibrationMatrix)!");
                        return CALIB_RETURN_CODE.GENERAL_ERROR;
                    }

                    trace(true, "CalibrationServer.CmmSetTool", "Calibration matrix written to controller");

                    break;

                // Nothing to load; only the offset properties below are written.
                case CMM_PROBE_TYPE.TIP_VIRTUAL:
                    break;
                default:
                    return CALIB_RETURN_CODE.BAD_PROBE_TYPE_PROBLEM;
            }

            // Each offset component is written with six decimals in invariant culture, so 12.5
            // becomes 12.500000 whatever the machine's locale.
            o_SetProp("CAA.ToolOffset.X", String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:f6}", tool.Offset.I));
            o_SetProp("CAA.ToolOffset.Y", String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:f6}", tool.Offset.J));
            o_SetProp("CAA.ToolOffset.Z", String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:f6}", tool.Offset.K));

            return CALIB_RETURN_CODE.OK;
        }

        private CALIB_RETURN_CODE CmmGetMatrix(CMM_PROBE_TYPE type, ref double[,] matrix)
        {
            switch (type)
            {
                case CMM_PROBE_TYPE.NORMAL:

                    lock (calimero_lock)
                    {
                        if(o_CalMerge_GetMatrix == null)
                        {
                            trace(true, "CalibrationServer.CmmGetMatrix", "problem in event setup (o_GetMatrix)!");
                            return CALIB_RETURN_CODE.EVENT_SETUP_PROBLEM;
                        }
                        o_CalMerge_GetMatrix(ref matrix);
                    }
                    break;

                default:
                    throw new NotImplementedException();
            }

            return CALIB_RETURN_CODE.OK;
        }

        private CALIB_RETURN_CODE CmmTransformDeflection(tDeflection deflection, ref tCmcPosition correction)
        {
            return this.TransformDeflection(deflection, ref correction);

        }

        private CALIB_RETURN_CODE CmmTransformPoints(tProbePoint[] uncompensatedPoints, ref tProbePoint[] compensatedPoints)
        {
            return this.TransformPoints(uncompensatedPoints, ref compensatedPoints);
        }
        /// <summary>
        /// Queues the batch and returns OK at once. Routing depends on the progress flag at enqueue
        /// time, so batches that arrive during a calibration go to the strategy and never reach
        /// o_CompensatedPoints.
        /// </summary>
        private CALIB_RETURN_CODE CmmCompensatePoints(int tag, tProbePoint[] pp, bool measComplete)
        {
            TactileData td = new TactileData();
            td.tag = tag;
            td.cmmPoints = pp;
            td.measComplete = measComplete;

            trace(true, "Calibration.CmmCompensatePoints", "TAG=" + tag + " point.count=" + pp.Length + " measComplete=" + measComplete + " CalibInProgress=" + m_CalibInProgress);

            lock (queue_lock)
            {
                if (m_CalibInProgress > 0)
                    tCalibQ.Enqueue(td);
                else
                    tCompensateQ.Enqueue(td);
            }

            return CALIB_RETURN_CODE.OK;
        }

        /// <summary>
        /// Same routing for laser batches: calibQ during a calibration, where the worker counts the
        /// batches, and mergeQ otherwise.
        /// </summary>
        private CALIB_RETURN_CODE CmmMerge(int tag, tLineScanPoint[] rLaserPoints, tProbePoint[] rCmmPoints, bool measComplete)
        {
            MergeData md = new MergeData();
            md.tag = tag;
            md.laserPoints = rLaserPoints;
            md.cmmPoints = rCmmPoints;
            md.measComplete = measComplete;

            lock (queue_lock)
            {
                if (m_CalibInProgress > 0)
                    calibQ.Enqueue(md);
                else
                    mergeQ.Enqueue(md);
            }
            return CALIB_RETURN_CODE.OK;
        }

        /// <summary>
        /// A missing compensator is not an error: the points are returned as given, as the same
        /// array, with OK. A compensator that is not available fails without assigning cmmPoints.
        /// </summary>
        private CALIB_RETURN_CODE Compensate(TactileData td, ref tProbePoint[] cmmPoints)
        {
            if (m_ScanCompensator == null)
            {
                trace(true, "Calibration.Compensate", "ScanCompensator not initialized!");
                cmmPoints = td.cmmPoints;
                return CALIB_RETURN_CODE.OK;

            }

            if (m_ScanCompensator.IsAvailable() == false)
            {
                trace(true, "Calibration.Compensate", "ScanCompensator not active!");
                return CALIB_RETURN_CODE.GENERAL_ERROR;
            }

            // Each point is passed by reference into CompensatePoint, which may alter the queued
            // point, and the returned point fills the matching slot.
            cmmPoints = new tProbePoint[td.cmmPoints.Length];

            for (int i = 0; i < td.cmmPoints.Length; i++)
            {

                cmmPoints[i] = m_ScanCompensator.CompensatePoint(ref td.cmmPoints[i]);
            }

            return CALIB_RETURN_CODE.OK;
        }

        /// <summary>
        /// Unlike Compensate, a missing compensator is an error here. Only position and direction
        /// are copied into a fresh point before compensation, so the caller's array is left
        /// untouched and other fields start at their defaults.
        /// </summary>
        private CALIB_RETURN_CODE TransformPoints(tProbePoint[] uncompensatedPoints, ref tProbePoint[] compensatedPoints)
        {
            if (m_ScanCompensator == null)
            {
                trace(true, "Calibration.TransformDeflection", "ScanCompensator not initialized!");
                return CALIB_RETURN_CODE.GENERAL_ERROR;
            }
            if (m_ScanCompensator.IsAvailable() == false)
            {
                trace(true, "Calibration.TransformDeflection", "ScanCompensator not active!");
                return CALIB_RETURN_CODE.GENERAL_ERROR;
            }
            
            List<tProbePoint> transformedpoints = new List<tProbePoint>();
            for (int i = 0; i < uncompensatedPoints.Length; i++)
            {
                tProbePoint uncompensatedPoint = new tProbePoint()
                {
                    X = uncompensatedPoints[i].X,
                    Y = uncompensatedPoints[i].Y,
                    Z = uncompensatedPoints[i].Z,
                    I = uncompensatedPoints[i].I,
                    J = uncompensatedPoints[i].J,
                    K = uncompensatedPoints[i].K,
                };
                var comp = m_ScanCompensator.CompensatePoint(ref uncompensatedPoint);
                transformedpoints.Add(comp);
            }
            compensatedPoints = transformedpoints.ToArray();

            return CALIB_RETURN_CODE.OK;
        }

        /// <summary>
        /// Returns the compensator's offset for the given deflection; correction is assigned only
        /// on success.
        /// </summary>
        private CALIB_RETURN_CODE TransformDeflection(tDeflection deflection, ref tCmcPosition correction)
        {
            if (m_ScanCompensator == null)
            {
                trace(true, "Calibration.TransformDeflection", "ScanCompensator not initialized!");
                return CALIB_RETURN_CODE.GENERAL_ERROR;
            }

            if (m_ScanCompensator.IsAvailable() == false)
            {
                trace(true, "Calibration.TransformDeflection", "ScanCompensator not active!");
                return CALIB_RETURN_CODE.GENERAL_ERROR;
            }

            correction = m_ScanCompensator.GetOffset(deflection);

            return CALIB_RETURN_CODE.OK;
        }
        /// <summary>
        /// Converts one batch into the library's frame and line-point types, runs the indexed merge
        /// under the lock and copies the merged coordinates out. Empty point or laser arrays fail
        /// with GENERAL_ERROR before the library is touched.
        /// </summary>
        private CALIB_RETURN_CODE Merge(MergeData md, ref tProbePoint[] cmmPoints)
        {
            // Merge the points
            if (o_Merged == null)
            {
                trace(true, "Calibration.Merge", "problem in event setup!");
                return CALIB_RETURN_CODE.EVENT_SETUP_PROBLEM;
            }

            if (md.cmmPoints.Length < 1 || md.laserPoints.Length < 1)
            {
                return CALIB_RETURN_CODE.GENERAL_ERROR;
            }
            CMMFrameWRP[] rCMMFrame = new CMMFrameWRP[md.cmmPoints.Length];

            for (int i = 0; i < md.cmmPoints.Length; i++)
            {
                rCMMFrame[i] = new CMMFrameWRP();
                // Frames are numbered from 1, so the third CMM point gets Component0 = 3.
                rCMMFrame[i].Component0 = i + 1;
                rCMMFrame[i].Component1 = md.cmmPoints[i].X;
                rCMMFrame[i].Component2 = md.cmmPoints[i].Y;
                rCMMFrame[i].Component3 = md.cmmPoints[i].Z;
            }

            // Laser points are copied field by field into new objects before the library sees
            // them.
            tLineScanPoint[] rLaserPoints = new tLineScanPoint[md.laserPoints.Length];

            for (int i = 0; i < md.laserPoints.Length; i++)
            {
                rLaserPoints[i] = new tLineScanPoint();
                rLaserPoints[i].TS = md.laserPoints[i].TS;
                rLaserPoints[i].X = md.laserPoints[i].X;
                rLaserPoints[i].Y = md.laserPoints[i].Y;
                rLaserPoints[i].line = md.laserPoints[i].line;
                rLaserPoints[i].InfoData = md.laserPoints[i].InfoData;
                rLaserPoints[i].InvalidationInfo = md.laserPoints[i].InvalidationInfo;
            }

            // The result buffer holds the library's maximum, lines times points per line;
            // maxPointCount goes in by reference, and its value after the call sizes the output
            // array.
            int maxPointCount = CalMerge.MaxNumLines * CalMerge.MaxNumPoints;

            Cmm3dPointWRP[] rCmmPoints = new Cmm3dPointWRP[maxPointCount];

            int num_points;
            int ret;

            lock (calimero_lock)
            {
                if (o_CalMerge_ClearData == null || o_CalMerge_SetData == null || o_CalMerge_DoIndexMerge == null)
                {
                    trace(true, "CalibrationServer.Merge", "problem in event setup!");
                    return CALIB_RETURN_CODE.EVENT_SETUP_PROBLEM;
                }
                // Clear, set and merge run as one locked sequence, so no other library call can
                // come between them.
                o_CalMerge_ClearData();
                ret = o_CalMerge_SetData(rLaserPoints, rCMMFrame);
                if (ret != 0)
                {
                    return CalimeroErrorToCalibServerError(ret);
                }
                // A negative count is a library error code.
                num_points = o_CalMerge_DoIndexMerge(ref rCmmPoints, ref maxPointCount);
                if (num_points < 0)
                {
                    return CalimeroErrorToCalibServerError(num_points);
                }
            }

            // Only X, Y and Z are filled and TimeStamp is zeroed; the other fields of each point
            // keep their defaults.
            cmmPoints = new tProbePoint[maxPointCount];

            for (int i = 0; i < maxPointCount; i++)
            {
                cmmPoints[i].TimeStamp = 0;
                cmmPoints[i].X = rCmmPoints[i].x;
                cmmPoints[i].Y = rCmmPoints[i].y;
                cmmPoints[i].Z = rCmmPoints[i].z;
            }

            // Recording the tag here lets the worker report later failures for this tag through
            // the normal branch instead of as ABORTED.
            if (!MergeTagResultQ.Contains(md.tag))
                MergeTagResultQ.Enqueue(md.tag);

            return CALIB_RETURN_CODE.OK;
        }
        /// <summary>
        /// Each call replaces cts with a new source. The catch blocks cover only raising BUSY and
        /// starting the task; an exception inside PerformCalibration stays on the task and does not
        /// reach them.
        /// </summary>
        private void CmmCalibrate(tCalibrationConfig config, tTool tool, tCmcPosition currpos)
        {
            if (o_CalibStatus == null)
            {
                trace(true, "CalibrationServer.CmmCalibrate", "problem in event setup!");
                return;
            }

            cts = new CancellationTokenSource();

            try
            {
                o_CalibStatus(CMM_CALIB_STATUS.BUSY);

                // The lambda reads cts.Token from the field when the task runs.
                Action action = () => PerformCalibration(config, tool, currpos, cts.Token);

                new Task(action).Start();
            }
            catch (OperationCanceledException)
            {
                o_CalibStatus(CMM_CALIB_STATUS.ABORTED);
            }
            catch (Exception)
            {
                o_CalibStatus(CMM_CALIB_STATUS.ABORTED);
            }
        }

        /// <summary>
        /// Runs on a pool task: it sets up a strategy object for the probe type and drives the
        /// measurement through the host's callbacks. NORMAL probes only collect data here and wait
        /// for the worker to compute and publish the result; all other types compute, publish and
        /// reset the progress flag in this method.
        /// </summary>
        private void PerformCalibration(tCalibrationConfig config, tTool config_tool, tCmcPosition currpos, CancellationToken ct)
        {
            // Every handler that any strategy may need is checked up front, even those the chosen
            // probe type does not use.
            if ((o_GoTo == null) || (o_PtMeas == null) || (o_CalibStatus == null) || (o_Calibrated == null) || (o_Qualified == null) ||
                (o_CalMerge_ClearData == null) || (o_CalMerge_CopyCalMatrixToPreAlignMatrix == null) || (o_EnableUser == null) ||
                (o_Probe_GetDesiredDeflection == null) || (o_Probe_GetActualDeflection == null) ||
                (o_Probe_SetDesiredDeflection == null) || (o_Probe_SetMinimumDeflectionForMeas == null) || (o_SetScanRetractDistance == null) || (o_Probe_SetCalibrationMatrix == null) || (o_Probe_SetZeroDeflectionProbePointsEnabled == null) || (o_HomeProbe == null) ||
                (o_SetMovesBufferLocked == null) || (o_SetProp == null) || (o_GetProp == null))
            {
                trace(true, "CalibrationServer.PerformCalibration", "problem in event setup!");
                // Failures before measuring are reported as a qualification when the sphere center
                // is defined, otherwise as a calibration; the same choice is made throughout the
                // method.
                PublishResult(CALIB_RETURN_CODE.EVENT_SETUP_PROBLEM, config.Sphere.IsSphereCenterDefined ? TaskType.Qualification : TaskType.Calibration, new tCalibrationResult
                {
                    CalibID = config.CalibID
                });
                return;
            }

            ICalibrationOnSphere cal = null;
            // Sphere, stem direction, bounding, strategy section and avoidance zone are copied
            // from the config into the strategy's own type.
            TCalibreSphere calibToolData = default(TCalibreSphere);
            int calibrationTimeout = 60 * 1000;
            {
                Vallerix.Math.Geometry.TCalibrationTool calTool = Vallerix.Math.Geometry.TCalibrationTool.ConvertFrom(config_tool);

                calibToolData.IsSphereCenterDefined = config.Sphere.IsSphereCenterDefined;
                calibToolData.Sphere.Center.x = config.Sphere.Center.I;
                calibToolData.Sphere.Center.y = config.Sphere.Center.J;
                calibToolData.Sphere.Center.z = config.Sphere.Center.K;
                calibToolData.Sphere.Diameter = config.Sphere.Diameter;
                calibToolData.SteamDirection = new TDirection(config.Sphere.StemDirection.I, config.Sphere.StemDirection.J, config.Sphere.StemDirection.K);
                calibToolData.Bounding = config.Sphere.Bounding;
                calibToolData.Strategy.Section = config.Sphere.Strategy;
                calibToolData.AvoidanceZone = config.Sphere.AvoidanceZone;

                #region act on type
                {
                    CALIB_RETURN_CODE ret;

                    switch (config_tool.ModuleType)
                    {
                        case CMM_PROBE_TYPE.NORMAL:
                            // Before the laser strategy starts moving, the merge library is
                            // cleared and its calibration matrix is copied to the pre-alignment
                            // matrix, both under the lock.
                            lock (calimero_lock)
                            {
                                o_CalMerge_ClearData();
                                o_CalMerge_CopyCalMatrixToPreAlignMatrix();
                            }
                            cal = new TLaserCalibrationOnSphere();
                            // The laser strategy's own timeout replaces the default and bounds the
                            // data wait further down.
                            calibrationTimeout = TLaserCalibrationOnSphere.WaitTimeout;
                            break;

                        case CMM_PROBE_TYPE.TIP_VIRTUAL:
                            cal = new TTriggerCalibrationOnSphere();
                            break;

                        case CMM_PROBE_TYPE.TIP_E3:
                        case CMM_PROBE_TYPE.TIP_ES4:
                        case CMM_PROBE_TYPE.TIP_CS3:
                        case CMM_PROBE_TYPE.TIP_CS4:
                            cal = new TSP25CalibrationOnSphere(config_tool.MachineMatrix);
                            break;

                        case CMM_PROBE_TYPE.TIP_CP3:
                            cal = new TSP600CalibrationOnSphere(config_tool.MachineMatrix);
                            break;

                        case CMM_PROBE_TYPE.TIP_CP6:
                            cal = new TSP80CalibrationOnSphere(config_tool.MachineMatrix);
                            break;

                        case CMM_PROBE_TYPE.TIP_LP1_V:
                            cal = new TLSPX1CalibrationOnSphere(config_tool.MachineMatrix);
                            break;

                        default:
                            PublishResult(CALIB_RETURN_CODE.BAD_PROBE_TYPE_PROBLEM, config.Sphere.IsSphereCenterDefined ? TaskType.Qualification : TaskType.Calibration, new tCalibrationResult
                            {
                                CalibID = config.CalibID
                            });
                            return; // do not determine the type of the probe
                    }
                    cal.Calibre = calibToolData;

                    CalibrationResult result = new CalibrationResult();

                    // The laser strategy only moves and measures; its scan data come back through
                    // i_Merge into calibQ, where the worker counts them.
                    if (config_tool.ModuleType == CMM_PROBE_TYPE.NORMAL)
                    {
                        ret = ((TLaserCalibrationOnSphere)cal).Calibrate(
                                                                        ref result,
                                                                        calTool,
                                                                        currpos,
                                                                        o_GoTo,
                                                                        o_PtMeas,
                                                                        o_SetMovesBufferLocked,
                                                                        o_EnableUser,
                                                                        ct);
                        // A cancelled run is not reported here; it falls through to the
                        // cancellation check below, which publishes GENERAL_ABORT. Other failures
                        // reset the flag and clear calibQ and configQ.
                        if (ret != CALIB_RETURN_CODE.OK && !ct.IsCancellationRequested)
                        {
                            PublishResult(ret, config.Sphere.IsSphereCenterDefined ? TaskType.Qualification : TaskType.Calibration, new tCalibrationResult
                            {
                                CalibID = config.CalibID
                            });
                            m_CalibInProgress = 0;
                            lock (queue_lock)
                                calibQ.Clear();
                            configQ.Clear();
                            return;
                        }
                    }
                    else
                    {
                        // Points from an earlier run are dropped, so the strategy reads only
                        // points from this run; i_CompensatePoints fills tCalibQ while the flag is
                        // nonzero.
                        tCalibQ.Clear();

                        // The virtual probe uses a point-measuring strategy, with qualification or
                        // calibration chosen by the sphere center flag.
                        if (config_tool.ModuleType == CMM_PROBE_TYPE.TIP_VIRTUAL)
                        {
                            if (config.Sphere.IsSphereCenterDefined)
                                ret = cal.Qualify(ref result,
                                                                        calTool,
                                                                        currpos,
                                                                        o_GoTo,
                                                                        o_PtMeas,
                                                                        o_SetMovesBufferLocked,
                                                                        o_EnableUser,
                                                                        ref tCalibQ,
                                                                        ct);

                            else
                                ret = cal.Calibrate(
                                                                        ref result,
                                                                        calTool,
                                                                        currpos,
                                                                        o_GoTo,
                                                                        o_PtMeas,
                                                                        o_SetMovesBufferLocked,
                                                                        o_EnableUser,
                                                                        ref tCalibQ,
                                                                        ct);
                            
                        }

                        else
                        {

                            // The other tactile types are handled as scanning probes.
                            // Qualification passes false as the last argument and calibration
                            // passes config.OffsetOnly.
                            if (config.Sphere.IsSphereCenterDefined)
                                ret = ((TScanningCalibrationOnSphere)cal).QualifyScanProbe(ref result,
                                                                                            calTool,
                                                                                            currpos,
                                                                                            o_GetProp,
                                                                                            o_SetProp,
                                                                                            o_GoTo,
                                                                                            o_GoToOnCircle,
                                                                                            o_PtMeas,
                                                                                            o_SetMovesBufferLocked,
                                                                                            o_ScanOnCurve,
                                                                                            o_ScanOnPoint,
                                                                                            o_EnableUser,
                                                                                            o_Probe_GetDesiredDeflection,
                                                                                            o_Probe_GetActualDeflection,
                                                                                            o_Probe_SetDesiredDeflection,
                                                                                            o_Probe_SetMinimumDeflectionForMeas,
                                                                                            o_SetScanRetractDistance,
                                                                                            o_Probe_SetCalibrationMatrix,
                                                                                            o_Probe_SetZeroDeflectionProbePointsEnabled,
                                                                                            o_HomeProbe,
                                                                                            o_Q1_Init,
                                                                                            o_Q1_CalculateMatrix,
                                                                                            o_Q1_GetMatrix,
                                                                                            o_Meltazo_Optimize,
                                                                                            ref tCalibQ,
                                                                                            ct,
                                                                                            false);
                            else
                                ret = ((TScanningCalibrationOnSphere)cal).CalibrateScanProbe(
                                                                                        ref result,
                                                                                        calTool,
                                                                                        currpos,
                                                                                        o_GetProp,
                                                                                        o_SetProp,
                                                                                        o_GoTo,
                                                                                        o_PtMeas,
                                                                                        o_SetMovesBufferLocked,
                                                                                        o_EnableUser,
                                                                                        o_Probe_GetDesiredDeflection,
                                                                                        o_Probe_GetActualDeflection,
                                                                                        o_Probe_SetDesiredDeflection,
                                                                                        o_Probe_SetMinimumDeflectionForMeas,
                                                                                        o_Probe_SetCalibrationMatrix,
                                                                                        o_Probe_SetZeroDeflectionProbePointsEnabled,
                                                                                        o_HomeProbe,
                                                                                        ref tCalibQ,
                                                                                        ct,
                                                                                        config.OffsetOnly);
                        }

                        // SigmaValue starts at -1 and is overwritten only when the strategy
                        // returned OK; on failure the other fields stay at their defaults.
                        tCalibrationResult calib_result = new tCalibrationResult();
                        calib_result.CalibID = config.CalibID;
                        calib_result.SigmaValue = -1;
                        if (ret == CALIB_RETURN_CODE.OK)
                        {
                            calib_result.FormError = result.Calibre.FormError;
                            calib_result.SigmaValue = result.Calibre.SigmaValue;
                            calib_result.ToolOffset.I = result.Tool.Offset.x;
                            calib_result.ToolOffset.J = result.Tool.Offset.y;
                            calib_result.ToolOffset.K = result.Tool.Offset.z;
                            calib_result.SphereCenter.I = result.Calibre.Position.x;
                            calib_result.SphereCenter.J = result.Calibre.Position.y;
                            calib_result.SphereCenter.K = result.Calibre.Position.z;
                            calib_result.TipRadius = result.Tool.TipRadius;

                            // The virtual probe has no scanning data, so both coefficient sets are
                            // set empty and HomeDeflection keeps its default.
                            if (config_tool.ModuleType == CMM_PROBE_TYPE.TIP_VIRTUAL) {
                                calib_result.MachineCoefficients = Vallerix.Cmm.Server.Devices.Interface.tPolynomialCoefficients.Empty();
                                calib_result.PolynomialCoefficients = Vallerix.Cmm.Server.Devices.Interface.tPolynomialCoefficients.Empty();
                            }
                            else {
                                calib_result.MachineCoefficients = result.Tool.Scanning.MachineCoefficients;
                                calib_result.PolynomialCoefficients = result.Tool.Scanning.PolynomialCoefficients; // not used, but let's store the coefficients from the calibration point of view
                                calib_result.HomeDeflection.I = result.Tool.Scanning.HomeDeflection.x;
                                calib_result.HomeDeflection.J = result.Tool.Scanning.HomeDeflection.y;
                                calib_result.HomeDeflection.K = result.Tool.Scanning.HomeDeflection.z;
                            }
                        }

                        trace(true, "CalibrationServer.PerformCalibration", "PublishResult (ret=" + ret + ")");
                        PublishResult(ret, config.Sphere.IsSphereCenterDefined ? TaskType.Qualification : TaskType.Calibration, calib_result);
                        // The config is dequeued and the flag reset only after publishing, so a
                        // new request made from inside a result handler still sees
                        // CALIB_IN_PROGRESS.
                        if (configQ.Count > 0)
                            configQ.Dequeue();
                        m_CalibInProgress = 0;
                        return;
                    }


                    // Reached only on the NORMAL path. Cancellation comes only from i_Abort, which
                    // has already reset the queues and the flag, so only the abort result is
                    // published.
                    if (ct.IsCancellationRequested)
                    {
                        PublishResult(CALIB_RETURN_CODE.GENERAL_ABORT, config.Sphere.IsSphereCenterDefined ? TaskType.Qualification : TaskType.Calibration, new tCalibrationResult
                        {
                            CalibID = config.CalibID
                        });
                        return;
                    }

                    if (config_tool.ModuleType == CMM_PROBE_TYPE.NORMAL)
                    {
                        // Waits for the worker to see all batches and set the flag to 2. A
                        // cancelled token ends the wait without publishing, since i_Abort has
                        // already reported through o_Aborted.
                        tmrCalibrationDataWaitTimeout = new Stopwatch();
                        tmrCalibrationDataWaitTimeout.Start();
                        while (m_CalibInProgress != 2)
                        {
                            Thread.Sleep(MERGE_LOOP_INTERVAL);
                            if (ct.IsCancellationRequested)
                                return;
                            // On timeout the partial batches and the config are dropped and the
                            // state is reset.
                            if (tmrCalibrationDataWaitTimeout.ElapsedMilliseconds > calibrationTimeout)
                            {
                                trace(true, "CalibrationServer.PerformCalibration", "Error collecting calibration data (Timeout), CalibrationQueue Count=" + calibQ.Count);
                                PublishResult(CALIB_RETURN_CODE.CALIB_TIMEOUT, config.Sphere.IsSphereCenterDefined ? TaskType.Qualification : TaskType.Calibration, new tCalibrationResult
                                {
                                    CalibID = config.CalibID
                                });
                                m_CalibInProgress = 0;
                                lock (queue_lock)
                                    calibQ.Clear();
                                configQ.Clear();
                                return;
                            }
                        }
                    }
                }
                #endregion act on type
            }
        }

        /// <summary>
        /// Same start-up as CmmCalibrate, with PerformValidation as the task body.
        /// </summary>
        private void CmmValidate(tValidationConfig config, tTool tool, tCmcPosition currpos)
        {
            if (o_CalibStatus == null)
            {
                trace(true, "CalibrationServer.CmmCalibrate", "problem in event setup!");
                return;
            }
            cts = new CancellationTokenSource();

            try
            {
                o_CalibStatus(CMM_CALIB_STATUS.BUSY);

                Action action = () => PerformValidation(config, tool, currpos, cts.Token);

                new Task(action).Start();
            }
            catch (OperationCanceledException)
            {
                o_CalibStatus(CMM_CALIB_STATUS.ABORTED);
            }
            catch (Exception)
            {
                o_CalibStatus(CMM_CALIB_STATUS.ABORTED);
            }
        }

        /// <summary>
        /// Measures the sphere with the current tool and compensator through Validator and
        /// publishes the fitted sphere as the result.
        /// </summary>
        private void PerformValidation(tValidationConfig config, tTool config_tool, tCmcPosition currpos, CancellationToken ct)
        {
            TCalibreSphere calibToolData = default(TCalibreSphere);
            if ((o_GoTo == null) || (o_PtMeas == null) || (o_CalibStatus == null) || (o_EnableUser == null) || (o_Probe_GetDesiredDeflection == null) || (o_Probe_GetActualDeflection == null) || (o_SetScanRetractDistance == null) || (o_Probe_SetCalibrationMatrix == null) || (o_Probe_SetZeroDeflectionProbePointsEnabled == null) || (o_SetMovesBufferLocked == null) || (o_SetProp == null))
            {
                trace(true, "CalibrationServer.PerformValidation", "problem in event setup!");
                this.PublishResult(CALIB_RETURN_CODE.EVENT_SETUP_PROBLEM, TaskType.Validation, new tCalibrationResult
                {
                    CalibID = config.CalibID
                });
                return;
            }

            switch (config_tool.ModuleType)
            {
                case CMM_PROBE_TYPE.NORMAL:
                    trace(true, "Calibration.CmmValidate", "Not implemented!");
                    this.PublishResult(CALIB_RETURN_CODE.GENERAL_ERROR, TaskType.Validation, new tCalibrationResult
                    {
                        CalibID = config.CalibID
                    });
                    if (configQ.Count > 0)
                        configQ.Dequeue();
                    m_CalibInProgress = 0;
                    break;
                case CMM_PROBE_TYPE.TIP_VIRTUAL:
                case CMM_PROBE_TYPE.TIP_E3:
                case CMM_PROBE_TYPE.TIP_ES4:
                case CMM_PROBE_TYPE.TIP_CS3:
                case CMM_PROBE_TYPE.TIP_CS4:
                case CMM_PROBE_TYPE.TIP_CP3:
                case CMM_PROBE_TYPE.TIP_CP6:
                case CMM_PROBE_TYPE.TIP_LP1_V:
                    Vallerix.Math.Geometry.TCalibrationTool calTool = Vallerix.Math.Geometry.TCalibrationTool.ConvertFrom(config_tool);

                    calibToolData.IsSphereCenterDefined = config.Sphere.IsSphereCenterDefined;
                    calibToolData.Sphere.Center.x = config.Sphere.Center.I;
                    calibToolData.Sphere.Center.y = config.Sphere.Center.J;
                    calibToolData.Sphere.Center.z = config.Sphere.Center.K;
                    calibToolData.Sphere.Diameter = config.Sphere.Diameter;
                    calibToolData.SteamDirection = new TDirection(config.Sphere.StemDirection.I, config.Sphere.StemDirection.J, config.Sphere.StemDirection.K);
                    calibToolData.Bounding = config.Sphere.Bounding;
                    calibToolData.Strategy.Section = config.Sphere.Strategy;
                    calibToolData.AvoidanceZone = config.Sphere.AvoidanceZone;

                    Validator validator = new Validator();
                    TGeometricSphereResult geomResult = new TGeometricSphereResult();
                    CALIB_RETURN_CODE ret;
                    double tipRadiusInUse = 4.0; // From Calibration the totale length (tip radius + quarz) is stored in the matrix, so the tip radius should not be necessary. Note: This is the only place where this tip radius is defined!!
                    // Old tactile points are dropped before measuring; the validator reads the new
                    // ones from tCalibQ.
                    this.tCalibQ.Clear();
                    // The validator gets the config's validation type and the current compensator
                    // by reference, and fills geomResult.
                    ret = validator.Execute(config.Type, 
                        calTool, 
                        calibToolData, 
                        currpos, 
                        tipRadiusInUse, 
                        o_GoTo, 
                        o_GoToOnCircle,
                        o_PtMeas, 
                        o_ScanOnPoint, 
                        o_EnableUser, 
                        ref tCalibQ, 
                        ref m_ScanCompensator,
                        ref geomResult, 
                        ct);

                    // The fitted sphere values are copied whatever ret is; PublishResult then sets
                    // SigmaValue to -1 if ret is not OK.
                    tCalibrationResult calib_result = new tCalibrationResult();
                    calib_result.CalibID = config.CalibID;
                    calib_result.FormError = geomResult.FormError;
                    calib_result.SigmaValue = geomResult.SigmaValue;
                    calib_result.SphereCenter.I = geomResult.GeometricResult.Center.x;
                    calib_result.SphereCenter.J = geomResult.GeometricResult.Center.y;
                    calib_result.SphereCenter.K = geomResult.GeometricResult.Center.z;

                    trace(true, "CalibrationServer.PerformCalibration", "PublishResult (ret=" + ret + ")");
                    this.PublishResult(ret, TaskType.Validation, calib_result);
                    if (configQ.Count > 0)
                        configQ.Dequeue();
                    m_CalibInProgress = 0;
                    return;
                default:
                    this.PublishResult(CALIB_RETURN_CODE.BAD_PROBE_TYPE_PROBLEM, TaskType.Validation, new tCalibrationResult
                    {
                        CalibID = config.CalibID
                    });
                    return; // do not determine the type of the probe
            }
        }
        /// <summary>
        /// Runs on the worker thread once all laser batches are queued. It feeds each batch to the
        /// merge library, then runs the indexed calibration with the tool's compensation matrix as
        /// pre-alignment and the nominal sphere. The resulting matrix becomes the offsets, the
        /// sphere center and the coefficients.
        /// </summary>
        private CALIB_RETURN_CODE CalcCalib(ref tCalibrationResult calib_result)
        {
            if (o_Calibrated == null || o_CalibStatus == null || o_CalMerge_SetData == null || o_CalMerge_ErrToString == null || o_CalMerge_DoIndexCalibration == null || o_CalMerge_GetMatrix == null)
            {
                trace(true, "CalibrationServer.CalcCalib", "problem in event setup!");
                return CALIB_RETURN_CODE.EVENT_SETUP_PROBLEM;
            }

            if (calibQ.Count < 5) // 5 regression points are mandatory:
            {
                return CALIB_RETURN_CODE.INSUFFICIENT_DATA;
            }

            int retval = 0;

            double[,] calib_matrix = new double[3, 4];
            double[] sphere_pos = new double[3];
            double[] tool_pos = new double[3];

            double err = 0;
            int calibID = 0;

            // Batches are handed to SetData one after another, with no ClearData between them;
            // PerformCalibration cleared the library before measuring.
            while (calibQ.Count > 0)
            {
                MergeData md;
                lock (queue_lock)
                    md = calibQ.Dequeue();

                #region merge calibration data
                // Same conversion of frames and line points as in Merge.
                CMMFrameWRP[] rCMMFrame = new CMMFrameWRP[md.cmmPoints.Length];
                for (int i = 0; i < md.cmmPoints.Length; i++)
                {
                    rCMMFrame[i] = new CMMFrameWRP();
                    rCMMFrame[i].Component0 = i + 1;
                    rCMMFrame[i].Component1 = md.cmmPoints[i].X;
                    rCMMFrame[i].Component2 = md.cmmPoints[i].Y;
                    rCMMFrame[i].Component3 = md.cmmPoints[i].Z;
                }


                tLineScanPoint[] rLaserPoints = new tLineScanPoint[md.laserPoints.Length];
                for (int i = 0; i < md.laserPoints.Length; i++)
                {
                    rLaserPoints[i] = new tLineScanPoint();
                    rLaserPoints[i].TS = md.laserPoints[i].TS;
                    rLaserPoints[i].X = md.laserPoints[i].X;
                    rLaserPoints[i].Y = md.laserPoints[i].Y;
                    rLaserPoints[i].line = md.laserPoints[i].line;
                    rLaserPoints[i].InfoData = md.laserPoints[i].InfoData;
                    rLaserPoints[i].InvalidationInfo = md.laserPoints[i].InvalidationInfo;
                }

                int maxPointCount = CalMerge.MaxNumLines * CalMerge.MaxNumPoints;

                lock (calimero_lock)
                {
                    retval = o_CalMerge_SetData(rLaserPoints, rCMMFrame);

                    // Only negative results count as errors here. On an error the config is
                    // dropped and the flag is reset.
                    if (retval < 0)
                    {
                        string ret_string = "";
                        o_CalMerge_ErrToString(retval, ref ret_string);
                        trace(true, "CalibrationServer.CalcCalib", "CalMerge: (" + retval + ") " + ret_string + "!");
                        if (configQ.Count > 0)
                            configQ.Dequeue();
                        m_CalibInProgress = 0;
                        return CalimeroErrorToCalibServerError(retval);
                    }
                }
            }
            #endregion merge calibration data

            // With no queued config the library matrix is never computed or read: calibID, the
            // matrix and err stay zero, which gives SigmaValue 0 and zero positions.
            if (configQ.Count > 0)
            {
                // Perform Calibration
                Tuple<tCalibrationConfig, tTool> config = configQ.Dequeue();

                calibID = config.Item1.CalibID;

                double[] nominal_sphere_center = new double[3];
                nominal_sphere_center[0] = config.Item1.Sphere.Center.I;
                nominal_sphere_center[1] = config.Item1.Sphere.Center.J;
                nominal_sphere_center[2] = config.Item1.Sphere.Center.K;

                lock (calimero_lock)
                {
                    #region Pre-alignment
                    double[,] kompensierteM = new double[3, 4];
                    double det = 0;
                    // The compensation matrix is transposed from 4×3 to 3×4, as in CmmSetTool.
                    if (config.Item2.CompensationMatrix.IsNonZero) // Mnom = Mpre * Mkomp 
                    {
                        for (int i = 0; i < 4; i++)
                        {
                            for (int j = 0; j < 3; j++)
                            {
                                kompensierteM[j, i] = config.Item2.CompensationMatrix[i, j];
                            }
                        }
                        // Without a defined sphere center, only the rotation part is used as
                        // pre-alignment, because the translation column is zeroed.
                        if (!config.Item1.Sphere.IsSphereCenterDefined)
                        { // Set Offsets to 0 (only pre-alignment)
                            kompensierteM[0, 3] = 0;
                            kompensierteM[1, 3] = 0;
                            kompensierteM[2, 3] = 0;
                        }

                        det = Vallerix.Math.Geometry.SpaceUtils.Determinant(kompensierteM);
                    }
                    // A zero compensation matrix leaves det at 0, so it fails here just like a
                    // singular one. For example, a determinant of 0.00005 is rejected and 0.001 is
                    // accepted.
                    if (System.Math.Abs(det) < 0.0001)
                    {
                        trace(true, "CalibrationServer.CalcCalib", "No prealignment matrix defined!");
                        m_CalibInProgress = 0;
                        return CALIB_RETURN_CODE.GENERAL_ERROR;
                    }
                    #endregion Pre-alignment

                    // A diameter of 25 gives a radius of 12.5.
                    double radius = 0.5*config.Item1.Sphere.Diameter;
                    retval = o_CalMerge_DoIndexCalibration(kompensierteM, nominal_sphere_center, radius, CalMerge.NUM_ITERATIONS, ref err);
                    if (retval < 0)
                    {
                        string ret_string = "";
                        o_CalMerge_ErrToString(retval, ref ret_string);
                        trace(true, "CalibrationServer.CalcCalib", "CalMerge: (" + retval + ") " + ret_string + "!");
                        m_CalibInProgress = 0;
                        return CalimeroErrorToCalibServerError(retval);
                    }
                }

                lock (calimero_lock)
                {
                    o_CalMerge_GetMatrix(ref calib_matrix);
                }

                // Calibration case: the tool offset is kept, and the other position is the offset
                // minus the fitted translation t, lowered by the radius in Z. For t = (1, 2, 3),
                // offset (10, 20, 30) and diameter 20 this gives (9, 18, 17).
                if (!config.Item1.Sphere.IsSphereCenterDefined)
                {
                    tool_pos[0] = -calib_matrix[0, 3] + config.Item2.Offset.I;
                    tool_pos[1] = -calib_matrix[1, 3] + config.Item2.Offset.J;
                    tool_pos[2] = -calib_matrix[2, 3] + config.Item2.Offset.K - (0.5 * config.Item1.Sphere.Diameter);

                    sphere_pos[0] = config.Item2.Offset.I;
                    sphere_pos[1] = config.Item2.Offset.J;
                    sphere_pos[2] = config.Item2.Offset.K;
                }
                else
                {
                    // Qualification case: the fitted translation plus the radius in Z gives the
                    // new offset; for example, t = (1, 2, 3) and diameter 20 give (1, 2, 13). The
                    // nominal sphere center is reported unchanged.
                    sphere_pos[0] = calib_matrix[0, 3];
                    sphere_pos[1] = calib_matrix[1, 3];
                    sphere_pos[2] = calib_matrix[2, 3] + (0.5 * config.Item1.Sphere.Diameter);

                    tool_pos[0] = config.Item1.Sphere.Center.I;
                    tool_pos[1] = config.Item1.Sphere.Center.J;
                    tool_pos[2] = config.Item1.Sphere.Center.K;
                }
            }

            calib_result.CalibID = calibID;
            // For err = 0.000004, sqrt gives 0.002 and SigmaValue is 2.
            calib_result.SigmaValue = Vallerix.Math.Geometry.SpaceUtils.sqrt(err) * 1000; // Convert to "µm" unit (fill the tCalibrationResult.SigmaValue in µm)!
            // ToolOffset takes sphere_pos and SphereCenter takes tool_pos, as computed in the two
            // cases above.
            calib_result.ToolOffset.I = sphere_pos[0];
            calib_result.ToolOffset.J = sphere_pos[1];
            calib_result.ToolOffset.K = sphere_pos[2];

            calib_result.SphereCenter.I = tool_pos[0];
            calib_result.SphereCenter.J = tool_pos[1];
            calib_result.SphereCenter.K = tool_pos[2];

            calib_result.MachineCoefficients = tPolynomialCoefficients.Empty();
            calib_result.PolynomialCoefficients = tPolynomialCoefficients.Empty();

            // Both coefficient sets receive the same 3×4 matrix, transposed back to the tool's 4×3
            // layout.
            for (int i = 0; i < 4; i++)
            {
                for (int j = 0; j < 3; j++)
                {
                    calib_result.MachineCoefficients[i, j] = calib_matrix[j, i];
                    calib_result.PolynomialCoefficients[i, j] = calib_matrix[j, i];
                }
            }

            this.m_CalibInProgress = 0;
            return CALIB_RETURN_CODE.OK;
        }

        /// <summary>
        /// Maps the five known library error values and 0; any other value, such as a negative code
        /// that is not listed, becomes GENERAL_ERROR.
        /// </summary>
        public CALIB_RETURN_CODE CalimeroErrorToCalibServerError(int calimero_retval)
        {
            switch (calimero_retval)
            {
                case (int)Calibration_error.CALIB_ERROR_NODATA:
                    return CALIB_RETURN_CODE.ERR_CALIMERO_NODATA;
                case (int)Calibration_error.CALIB_ERROR_ONPLANE:
                    return CALIB_RETURN_CODE.ERR_CALIMERO_ONPLANE;
                case (int)Calibration_error.CALIB_ERROR_ONLINE:
                    return CALIB_RETURN_CODE.ERR_CALIMERO_ONLINE;
                case (int)Calibration_error.CALIB_ERROR_PARAMCMMFRAME:
                    return CALIB_RETURN_CODE.ERR_CALIMERO_PARAMCMMFRAME;
                case (int)Calibration_error.CALIB_ERROR_PARAMLINEPOINT:
                    return CALIB_RETURN_CODE.ERR_CALIMERO_PARAMLINEPOINT;
                case 0:
                    return CALIB_RETURN_CODE.OK;
                default:
                    return CALIB_RETURN_CODE.GENERAL_ERROR;
            }
        }
        #endregion 'Implementation' of Interface Functions

        /// <summary>
        /// Builds one verbose entry, with the namespace and method as prefix and baseId as the
        /// event id.
        /// </summary>
        public static void trace(bool time, String method, String problem)
        {
            String entry = "Vallerix.Cmm.Server.Calibration." + method + ": " + problem;
            Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, Calibration.baseId, entry);
        }
        /// <summary>
        /// Created when a laser calibration starts waiting for data and stopped by i_Abort; null
        /// until the first such wait.
        /// </summary>
        private Stopwatch tmrCalibrationDataWaitTimeout = null;

    }
}
