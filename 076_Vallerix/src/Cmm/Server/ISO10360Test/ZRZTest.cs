/*
 * Runs a block-gauge test on a coordinate measuring machine in a background task and reports the
 * outcome through events. i_ExecuteZRZ refuses a second concurrent run, checks that the needed
 * callbacks are attached, and starts a task that runs ExecuteZRZ. That method validates the
 * config, has the operator locate the gauge by manual probing when no coordinate system is known,
 * computes a touch path, asks for confirmation, drives the path through Executor and hands the
 * outcome to PublishResult. Probed points arrive from outside through i_CompensatedPoints into
 * compensatedDataQ, which is passed by reference into the Executor calls; every access to that
 * queue in this class locks on the queue itself. i_Abort empties that queue, cancels the run's
 * token and clears the busy flag.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using System.Collections.Generic;
using System.Diagnostics;
using System.Reflection;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Server.Calibration;
using Vallerix.Collections;
using Vallerix.Math.Geometry;
using Vallerix.Cmm.Server.Process;

namespace Vallerix.Cmm.Server.ISO10360Test
{
    public class ZRZTest : IZRZTest
    {
        /// <summary>
        /// Read once, when the class is first used, from the name of the assembly that contains
        /// this code.
        /// </summary>
        public static string source = Assembly.GetExecutingAssembly().GetName().Name;
        public static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        public static int baseId = 100000;

        /// <summary>
        /// Busy flag: 0 when idle, 1 once i_ExecuteZRZ has accepted a run. PublishResult and
        /// i_Abort set it back to 0.
        /// </summary>
        private int m_ZRZTestInProgress = 0;

        /// <summary>
        /// A new source is created for each accepted run. Its token goes to the worker task, and
        /// i_Abort cancels it.
        /// </summary>
        private CancellationTokenSource cts;
        private Thread t;
        private bool t_stop = false;
        private Stopwatch tmrTestDataWaitTimeout;

        /// <summary>
        /// Each accepted run's config and tool are queued here. The queue is emptied only by
        /// i_Abort.
        /// </summary>
        private Queue<Tuple<tZRZConfig, tTool>> configQ = new Queue<Tuple<tZRZConfig, tTool>>();
        /// <summary>
        /// Hand-off between i_CompensatedPoints, which adds batches, and the worker, which receives
        /// the queue by reference. i_Abort and LocateObject clear it under a lock on this same
        /// object.
        /// </summary>
        private Queue<TactileData> compensatedDataQ = new Queue<TactileData>();

        // events
        public event Action<CMM_ABORT_STATUS> o_Aborted;
        public event d_SetTool o_SetTool;

        public event Action<ZRZ_RETURN_CODE, tZRZResult> o_ExecutedZRZTest;
        public event Action<ZRZ_STATUS> o_ZRZTestStatus;
        /// <summary>
        /// Operator prompt. The code treats a return of 0 as "no" and any other value as "yes".
        /// </summary>
        public event Func<string, int> o_RequestUserInput;
        public event Func<int, tCmcPosition, RETURN_CODE> o_GoTo;
        public event Func<int, tCmcPosition, RETURN_CODE> o_PtMeas;
        public event Func<bool, RETURN_CODE> o_SetMovesBufferLocked;
        public event Func<bool, bool, RETURN_CODE> o_EnableUser;

        #region actions/methods

        /// <summary>
        /// Per-measurement record holding step, repetition, direction, nominal and measured length,
        /// and the point. In this class it appears only in the EvaluateMeasurements parameter list.
        /// </summary>
        struct tZRZMeasurementPoint
        {
            public int StepID;
            public int RepetitionID;
            public int MeasurementDirection;
            public double TargetLength;
            public double MeasuredLength;
            public tVector MeasuredPoint;
        }

        // Events Handling
        public void i_Start()
        {
        }
        public void i_Stop()
        {
        }

        // Methods Handling
        public RETURN_CODE i_Abort()
        {
            // Cleared under the same lock that i_CompensatedPoints uses. A batch arriving during
            // an abort is therefore enqueued either before the clear, and dropped, or after it.
            lock (compensatedDataQ) compensatedDataQ.Clear();
            // cts is null until the first run. Cancel only signals the token and does not wait for
            // the worker task to finish.
            if (cts != null) cts.Cancel();
            if (configQ.Count > 0) configQ.Clear();
            // Resetting the flag here lets i_ExecuteZRZ accept a new run at once, even while a
            // cancelled worker may still be running.
            m_ZRZTestInProgress = 0;
            o_Aborted(CMM_ABORT_STATUS.ABORTED);
            return RETURN_CODE.NO_ERROR;
        }

        public ZRZ_RETURN_CODE i_ExecuteZRZ(tZRZConfig config, tTool tool, tCmcPosition currpos)
        {
            // A request made while the flag is 1 is rejected without touching the current run.
            if (m_ZRZTestInProgress > 0) return ZRZ_RETURN_CODE.ZRZ_TEST_ALREADY_IN_PROGRESS;
            m_ZRZTestInProgress = 1;

            configQ.Enqueue(new Tuple<tZRZConfig, tTool>(config, tool));
            // Every callback the worker calls directly must be attached before a task starts.
            // o_ExecutedZRZTest is checked later, in PublishResult.
            if (o_ZRZTestStatus == null || o_GoTo == null || o_PtMeas == null || o_SetMovesBufferLocked == null || o_EnableUser == null)
            {
                trace(true, "CalibrationServer.CmmCalibrate", "problem in event setup!");
                return ZRZ_RETURN_CODE.ZRZ_TEST_EVENT_SETUP_ERROR;
            }
            // Each run gets a fresh source, so a token already cancelled by an earlier abort
            // cannot stop this run.
            cts = new CancellationTokenSource();
            try
            {
                o_ZRZTestStatus(ZRZ_STATUS.EXECUTING);
                // The task body catches every exception and reports it as ZRZ_TEST_INTERNAL_ERROR
                // through PublishResult, which also clears the busy flag. The outer catch blocks
                // only see failures while the task is being created or started.
                Task tZRZTest = new Task(() =>
                {
                    try
                    {
                        // The current event delegates are passed as arguments, so ExecuteZRZ calls
                        // the handlers that are attached when the task body begins.
                        ExecuteZRZ(config, tool, currpos, o_GoTo, o_PtMeas, o_SetMovesBufferLocked, o_EnableUser, ref compensatedDataQ, cts.Token);
                    }
                    catch (Exception)
                    {
                        PublishResult(ZRZ_RETURN_CODE.ZRZ_TEST_INTERNAL_ERROR, new tZRZResult(), config.BlockGauge);
                    }
                });
                tZRZTest.Start();
            }
            catch (OperationCanceledException)
            {
                o_ZRZTestStatus(ZRZ_STATUS.IDLE);
            }
            catch (Exception)
            {
                o_ZRZTestStatus(ZRZ_STATUS.IDLE);
            }
            // NO_ERROR here only means the start was attempted; a failed start also returns it,
            // after the status is set back to IDLE. The test outcome arrives later through
            // o_ExecutedZRZTest.
            return ZRZ_RETURN_CODE.NO_ERROR;
        }
        /// <summary>
        /// Entry point for probed points delivered from outside. The tag and the point array are
        /// stored as given, one TactileData per call.
        /// </summary>
        public void i_CompensatedPoints(int tag, CALIB_RETURN_CODE ret, Vallerix.Cmm.Driver.Interface.v400.tProbePoint[] points)
        {
            TactileData td = new TactileData();
            td.tag = tag;
            td.cmmPoints = points;
            // Only COMPLETED marks the batch as complete. Any other code still enqueues the
            // points, with measComplete set to false.
            td.measComplete = (ret == CALIB_RETURN_CODE.COMPLETED) ? true : false;
            lock (compensatedDataQ)
                compensatedDataQ.Enqueue(td);
        }

        private void trace(bool p1, string p2, string p3)
        {
            MeasurementServer.trace(p1, p2, p3);
        }
        #endregion

        #region ZRZTest            
        /// <summary>
        /// Runs on the worker task. Each failing step publishes its code with an empty result and
        /// returns, so later steps never run. Once the path has been driven, results are always
        /// calculated and published.
        /// </summary>
        private void ExecuteZRZ(tZRZConfig config, tTool tool, tCmcPosition currpos, Func<int, tCmcPosition, RETURN_CODE> o_GoTo, Func<int, tCmcPosition, RETURN_CODE> o_PtMeas,
            Func<bool, RETURN_CODE> o_SetMovesBufferLocked, Func<bool, bool, RETURN_CODE> o_EnableUser, ref Queue<TactileData> dataQ, CancellationToken ct)
        {
            ZRZ_RETURN_CODE ret;
            // Check ZRZ test ranges
            ret = CheckZRZConfig(config);

            if (ret != ZRZ_RETURN_CODE.NO_ERROR)
            {
                PublishResult(ret, new tZRZResult(), config.BlockGauge);
                return;
            }

            // create block gauge and validate
            BlockGauge BlockGauge = new BlockGauge(config.BlockGauge);
            // A null coordinate system means the gauge position is unknown, so the operator
            // locates it by hand. A config that already yields a coordinate system skips manual
            // probing.
            if (BlockGauge.CoordinateSystem == null)
            {
                ret = LocateObject(BlockGauge, tool.TipRadius, ref dataQ, ct);
                if(ret != ZRZ_RETURN_CODE.NO_ERROR)
                {
                    PublishResult(ret, new tZRZResult(), config.BlockGauge);
                    return;
                }

                // Copies the located origin and the X and Y axes into config.BlockGauge. That is
                // the structure PublishResult attaches to the result, so the reported gauge
                // carries the position found here. The Z axis is not copied.
                config.BlockGauge.LocationOrigin.I = BlockGauge.CoordinateSystem.Origin.X;
                config.BlockGauge.LocationOrigin.J = BlockGauge.CoordinateSystem.Origin.Y;
                config.BlockGauge.LocationOrigin.K = BlockGauge.CoordinateSystem.Origin.Z;
                config.BlockGauge.LocationX.I = BlockGauge.CoordinateSystem.Xaxis.X;
                config.BlockGauge.LocationX.J = BlockGauge.CoordinateSystem.Xaxis.Y;
                config.BlockGauge.LocationX.K = BlockGauge.CoordinateSystem.Xaxis.Z;
                config.BlockGauge.LocationY.I = BlockGauge.CoordinateSystem.Yaxis.X;
                config.BlockGauge.LocationY.J = BlockGauge.CoordinateSystem.Yaxis.Y;
                config.BlockGauge.LocationY.K = BlockGauge.CoordinateSystem.Yaxis.Z;
            }

            // Calc ZRZ test path and validate
            TTheoreticalPointArray touchPath = new TTheoreticalPointArray();

            // CalcTouchPath fills touchPath from config and tool. Any code other than NO_ERROR
            // ends the run before the operator is prompted.
            ret = BlockGauge.CalcTouchPath(config, tool, ref touchPath);

            if (ret != ZRZ_RETURN_CODE.NO_ERROR)
            {
                PublishResult(ret, new tZRZResult(), config.BlockGauge);
                return;
            }

            // The prompt comes only after the config, the locating step and the path have all
            // succeeded. A reply of 0 ends the run as USER_CANCELLED.
            int yes = o_RequestUserInput("Start automatic ZRZ measurement?");

            if (yes == 0)
            {
                PublishResult(ZRZ_RETURN_CODE.USER_CANCELLED, new tZRZResult(), config.BlockGauge);
                return;
            }

            // Execute the ZRZ test path and validate
            TMeasuredPointList basket = new TMeasuredPointList();
            TMeasuredPointList safepoints = new TMeasuredPointList();
            safepoints.Clear();
            double probestep = 4;

            Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE r;
            // The shared queue and basket are passed by reference, so points measured along the
            // path end up in basket.
            r = Executor.ExecuteTouchPath(touchPath, probestep, o_GoTo, o_PtMeas, o_EnableUser, o_SetMovesBufferLocked, ref dataQ, ref basket, ct);

            tZRZResult result;
            // Maps machine codes to test codes. Only NO_ERROR keeps the run successful. Every
            // listed machine fault, including TIMEOUT and CMM_DOOR_OPEN, is reported as
            // USER_CANCELLED, and any unlisted code becomes ZRZ_TEST_INTERNAL_ERROR.
            switch (r)
            {
                case Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.NO_ERROR: ret = ZRZ_RETURN_CODE.NO_ERROR; break;
                case Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.CMM_DOOR_OPEN:
                case Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.COMMUNICATION_ERROR:
                case Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.FUNCTION_NOT_ALLOWED:
                case Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INVALID_CALL:
                case Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INVALID_PARAMETER:
                case Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.INVALID_POSITION:
                case Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.MOTOR_NOT_ON:
                case Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.MOVEMENT_ERROR:
                case Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.NO_MEASURED_POINTS:
                case Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.NOT_INITIALIZED:
                case Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.OPERATION_NOT_ALLOWED:
                case Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.OUT_OF_DATA:
                case Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.PARAMETER_OUT_OF_RANGE:
                case Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.TIMEOUT:
                case Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE.USER_CANCELLED:
                    ret = ZRZ_RETURN_CODE.USER_CANCELLED; break;
                default: ret = ZRZ_RETURN_CODE.ZRZ_TEST_INTERNAL_ERROR; break;
            }
            // Results are calculated from whatever points the basket holds, even after a failed
            // path. PublishResult then decides from ret alone whether the result is reported as
            // valid.
            safepoints.AddRange(basket);
            result = new tZRZResult();
            CalculateZRZTestResults(safepoints, config, BlockGauge, tool, ref result);

            PublishResult(ret, result, config.BlockGauge);
        }

        private void EvaluateMeasurements(tZRZConfig config, BlockGauge BlockGauge, List<tZRZMeasurementPoint> measurements,
            ref double[] coord, ref double[] measAve, ref double[] measMax, ref double[] measMin)
        {
        }

        private void CalculateZRZTestResults(TMeasuredPointList dataPoints, tZRZConfig config, BlockGauge BlockGauge, tTool tool, ref tZRZResult result)
        {
        }
        #endregion
        #region helper functions

        /// <summary>
        /// Collects count manual points one at a time through Executor.MeasurePointManually. The
        /// first failure returns NO_POINT_PROBED at once and keeps any earlier points in the
        /// basket. loc and dir are reused on each pass, and every point is added with 0 as the last
        /// argument.
        /// </summary>
        public ZRZ_RETURN_CODE WaitForManualPoints(int count, ref Queue<TactileData> dataQ, ref TMeasuredPointList basket, CancellationToken ct)
        {
            TLocation loc = TLocation.Empty();
            TDirection dir = TDirection.Empty();
            RETURN_CODE r;
            for (int i = 0; i < count; i++)
            {
                r = Executor.MeasurePointManually(ref loc, ref dir, ref dataQ, ct);
                if (r != RETURN_CODE.NO_ERROR) return ZRZ_RETURN_CODE.NO_POINT_PROBED;
                basket.Add(loc, dir, 0);
            }
            return ZRZ_RETURN_CODE.NO_ERROR;
        }

        public ZRZ_RETURN_CODE LocatePoint(string usermessage, ref Point3d point, ref Queue<TactileData> dataQ, CancellationToken ct, StreamWriterFormat log)
        {
            // LocateLine and LocatePlane start the same way: enable user control, show the prompt,
            // and stop on a failed enable or a reply of 0.
            RETURN_CODE r = o_EnableUser(true, false);
            if (r != RETURN_CODE.NO_ERROR) return ZRZ_RETURN_CODE.NOT_READY_TO_PROBE;
            int yes = o_RequestUserInput(usermessage);
            if (yes == 0) return ZRZ_RETURN_CODE.USER_CANCELLED;

            TMeasuredPointList basket = new TMeasuredPointList();
            // The return code is ignored; the count check below catches a short basket. If the
            // only probe fails, the basket is empty and the caller gets INVALID_POINTS_VOLUNTEERED
            // rather than NO_POINT_PROBED.
            WaitForManualPoints(1, ref dataQ, ref basket, ct);
            if (basket.Count != 1) return ZRZ_RETURN_CODE.INVALID_POINTS_VOLUNTEERED;
            
            // log is optional. Passing null skips every log line in these helpers.
            if (log != null) log.WriteLine("Locate Point PT1\t{0}\t{1}\t{2}", basket[0].Location.x, basket[0].Location.y, basket[0].Location.z);

            point = Conversion.ToPoint3d(basket[0]);
            
            if (log != null) log.WriteLine("Locate Point PT(point)\t{0}\t{1}\t{2}", point.X, point.Y, point.Z);

            return ZRZ_RETURN_CODE.NO_ERROR;
        }

        public ZRZ_RETURN_CODE LocateLine(string usermessage, ref Line3d line, ref Queue<TactileData> dataQ, CancellationToken ct, StreamWriterFormat log)
        {
            RETURN_CODE r = o_EnableUser(true, false);
            if (r != RETURN_CODE.NO_ERROR) return ZRZ_RETURN_CODE.NOT_READY_TO_PROBE;
            int yes = o_RequestUserInput(usermessage);
            if (yes == 0) return ZRZ_RETURN_CODE.USER_CANCELLED;

            TMeasuredPointList basket = new TMeasuredPointList();
            // If either probe fails, the basket holds fewer than 2 points and
            // INVALID_POINTS_VOLUNTEERED is returned.
            WaitForManualPoints(2, ref dataQ, ref basket, ct);
            if (basket.Count != 2) return ZRZ_RETURN_CODE.INVALID_POINTS_VOLUNTEERED;

            if (log != null) log.WriteLine("Locate Line PT1\t{0}\t{1}\t{2}", basket[0].Location.x, basket[0].Location.y, basket[0].Location.z);
            if (log != null) log.WriteLine("Locate Line PT2\t{0}\t{1}\t{2}", basket[1].Location.x, basket[1].Location.y, basket[1].Location.z);

            // second point to first point
            line = new Line3d(Conversion.ToPoint3d(basket[1]), Conversion.ToPoint3d(basket[0]));

            if (log != null) log.WriteLine("Locate Line LN(point/direction)\t{0}\t{1}\t{2}\t{3}\t{4}\t{5}", line.Point.X, line.Point.Y, line.Point.Z, line.Direction.X, line.Direction.Y, line.Direction.Z);

            return ZRZ_RETURN_CODE.NO_ERROR;
        }

        public ZRZ_RETURN_CODE LocatePlane(string usermessage, ref Plane3d plane, ref Queue<TactileData> dataQ, CancellationToken ct, StreamWriterFormat log)
        {
            RETURN_CODE r = o_EnableUser(true, false);
            if (r != RETURN_CODE.NO_ERROR) return ZRZ_RETURN_CODE.NOT_READY_TO_PROBE;
            int yes = o_RequestUserInput(usermessage);
            if (yes == 0) return ZRZ_RETURN_CODE.USER_CANCELLED;

            TMeasuredPointList basket = new TMeasuredPointList();
            // If, for example, the third probe fails, the basket holds 2 points and the method
            // returns INVALID_POINTS_VOLUNTEERED.
            WaitForManualPoints(3, ref dataQ, ref basket, ct);
            if (basket.Count != 3) return ZRZ_RETURN_CODE.INVALID_POINTS_VOLUNTEERED;
                        
            if (log != null) log.WriteLine("Locate Plane PT1\t{0}\t{1}\t{2}", basket[0].Location.x, basket[0].Location.y, basket[0].Location.z);
            if (log != null) log.WriteLine("Locate Plane PT2\t{0}\t{1}\t{2}", basket[1].Location.x, basket[1].Location.y, basket[1].Location.z);
            if (log != null) log.WriteLine("Locate Plane PT3\t{0}\t{1}\t{2}", basket[2].Location.x, basket[2].Location.y, basket[2].Location.z);

            // The plane is built from the three points in the order they were probed.
            plane = new Plane3d(Conversion.ToPoint3d(basket[0]), Conversion.ToPoint3d(basket[1]), Conversion.ToPoint3d(basket[2]));

            if (log != null) log.WriteLine("Locate Plane PL(point/vector)\t{0}\t{1}\t{2}\t{3}\t{4}\t{5}", plane.Point.X, plane.Point.Y, plane.Point.Z, plane.Normal.Direction.X, plane.Normal.Direction.Y, plane.Normal.Direction.Z);

            return ZRZ_RETURN_CODE.NO_ERROR;
        }

        /// <summary>
        /// Three manual steps (plane, side line, single point) become the gauge's coordinate
        /// system. The first code other than NO_ERROR is returned unchanged, and CoordinateSystem
        /// then stays null.
        /// </summary>
        public ZRZ_RETURN_CODE LocateObject(BlockGauge BlockGauge, double tipRadius, ref Queue<TactileData> dataQ, CancellationToken ct)
        {
            ZRZ_RETURN_CODE ret;
            // log stays null, so none of the WriteLine calls in this method or in the Locate
            // helpers it calls write anything. Assigning a writer here turns them all on.
            StreamWriterFormat log = null;
            Plane3d origPlane = new Plane3d();
            // The queue is cleared before each step, so points left from an earlier step or an
            // earlier run are not taken as answers to this prompt.
            lock (dataQ) dataQ.Clear();
            ret = LocatePlane("Please take 3 points at the measuring plane of the block gauge", ref origPlane, ref dataQ, ct, log);
            if (ret != ZRZ_RETURN_CODE.NO_ERROR) return ret;

            Line3d sideLine = new Line3d();
            lock (dataQ) dataQ.Clear();
            ret = LocateLine("Please take 2 points along the side\n(first point close to the end of the block gauge,\nsecond point close to the top)", 
                ref sideLine, ref dataQ, ct, log);
            if (ret != ZRZ_RETURN_CODE.NO_ERROR) return ret;

            Point3d measuringLinePoint = new Point3d(null);
            lock (dataQ) dataQ.Clear();
            ret = LocatePoint("Please take 1 point at the measuring plane to define the measuring line", 
                ref measuringLinePoint, ref dataQ, ct, log);
            if (ret != ZRZ_RETURN_CODE.NO_ERROR) return ret;

            // Combines the plane, the side line and the measuring-line point into one coordinate
            // system, passing an empty string as the last argument.
            BlockGauge.CoordinateSystem = new Coord3d(origPlane, sideLine, measuringLinePoint, "");
            if(log != null) log.WriteLine("Locate BlockGauge CS(origin/vector x/vector y/vector z)\t{0}\t{1}\t{2}\t{3}\t{4}\t{5}\t{6}\t{7}\t{8}\t{9}\t{10}\t{11}", 
                BlockGauge.CoordinateSystem.Origin.X, BlockGauge.CoordinateSystem.Origin.Y, BlockGauge.CoordinateSystem.Origin.Z, 
                BlockGauge.CoordinateSystem.Xaxis.Direction.X, BlockGauge.CoordinateSystem.Xaxis.Direction.Y, BlockGauge.CoordinateSystem.Xaxis.Direction.Z, 
                BlockGauge.CoordinateSystem.Yaxis.Direction.X, BlockGauge.CoordinateSystem.Yaxis.Direction.Y, BlockGauge.CoordinateSystem.Yaxis.Direction.Z, 
                BlockGauge.CoordinateSystem.Zaxis.Direction.X, BlockGauge.CoordinateSystem.Zaxis.Direction.Y, BlockGauge.CoordinateSystem.Zaxis.Direction.Z);

            // Moves the origin by tipRadius along each of the three normalized axes in turn. With
            // tipRadius 1.5, the origin moves 1.5 along X, 1.5 along Y and 1.5 along Z, which is
            // 1.5·√3 ≈ 2.6 in total when the axes are perpendicular.
            BlockGauge.CoordinateSystem.Origin = BlockGauge.CoordinateSystem.Origin.Translate(BlockGauge.CoordinateSystem.Xaxis.Normalized * tipRadius);
            BlockGauge.CoordinateSystem.Origin = BlockGauge.CoordinateSystem.Origin.Translate(BlockGauge.CoordinateSystem.Yaxis.Normalized * tipRadius);
            BlockGauge.CoordinateSystem.Origin = BlockGauge.CoordinateSystem.Origin.Translate(BlockGauge.CoordinateSystem.Zaxis.Normalized * tipRadius);

            if (log != null) log.WriteLine("Locate BlockGauge CS+tip(origin/vector x/vector y/vector z)\t{0}\t{1}\t{2}\t{3}\t{4}\t{5}\t{6}\t{7}\t{8}\t{9}\t{10}\t{11}",
                BlockGauge.CoordinateSystem.Origin.X, BlockGauge.CoordinateSystem.Origin.Y, BlockGauge.CoordinateSystem.Origin.Z,
                BlockGauge.CoordinateSystem.Xaxis.Direction.X, BlockGauge.CoordinateSystem.Xaxis.Direction.Y, BlockGauge.CoordinateSystem.Xaxis.Direction.Z,
                BlockGauge.CoordinateSystem.Yaxis.Direction.X, BlockGauge.CoordinateSystem.Yaxis.Direction.Y, BlockGauge.CoordinateSystem.Yaxis.Direction.Z,
                BlockGauge.CoordinateSystem.Zaxis.Direction.X, BlockGauge.CoordinateSystem.Zaxis.Direction.Y, BlockGauge.CoordinateSystem.Zaxis.Direction.Z);
            if (log != null) log.WriteLine("Locate BlockGauge (block: length/width)\t{0}\t{1}", BlockGauge.Length, BlockGauge.Width);
            if (log != null) log.WriteLine("Locate BlockGauge (safe distance)\t{0}", BlockGauge.SafeDistance);
            if (log != null) log.WriteLine("Locate BlockGauge (safe direction: point/vector)\t{0}\t{1}\t{2}\t{3}\t{4}\t{5}", BlockGauge.SafeMoveDirection.X, 
                BlockGauge.SafeMoveDirection.Y, BlockGauge.SafeMoveDirection.Z, BlockGauge.SafeMoveDirection.Direction.X, 
                BlockGauge.SafeMoveDirection.Direction.Y, BlockGauge.SafeMoveDirection.Direction.Z);

            return ZRZ_RETURN_CODE.NO_ERROR;
        }

        /// <summary>
        /// Only RepetitionCount is checked: zero is rejected and any other value passes.
        /// </summary>
        private ZRZ_RETURN_CODE CheckZRZConfig(tZRZConfig config)
        {
            if (config.RepetitionCount == 0) return ZRZ_RETURN_CODE.REPETITION_COUNT_IS_ZERO;
            return ZRZ_RETURN_CODE.NO_ERROR;
        }

        /// <summary>
        /// Single exit for every run outcome: early failures, internal errors and completed paths.
        /// </summary>
        private void PublishResult(ZRZ_RETURN_CODE ret, tZRZResult result, tBlockGauge BlockGauge)
        {
            // The flag is cleared before the event check, so a new run can start even when the
            // handlers are missing.
            m_ZRZTestInProgress = 0;
            if (o_ExecutedZRZTest == null || o_ZRZTestStatus == null || o_EnableUser == null)
            {
                trace(true, "MeasurementServer.PublishResult", "problem in event setup!");
                return;
            }
            // The gauge data, including any position copied in by ExecuteZRZ, is attached to the
            // result before either branch publishes it.
            result.BlockGauge = BlockGauge;

            // On failure the status goes back to IDLE, then the original code is reported with the
            // result.
            if (ret != ZRZ_RETURN_CODE.NO_ERROR)
            {
                o_ZRZTestStatus(ZRZ_STATUS.IDLE);
                o_ExecutedZRZTest(ret, result);
                return;
            }
            // Success is reported as DATAVALID status and the EXECUTED code rather than NO_ERROR.
            // User control is then enabled with the same arguments the Locate helpers use.
            o_ZRZTestStatus(ZRZ_STATUS.DATAVALID);
            o_ExecutedZRZTest(ZRZ_RETURN_CODE.EXECUTED, result);
            RETURN_CODE r = o_EnableUser(true, false);
        }
        #endregion
    }
}
