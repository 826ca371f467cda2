/*
 * Drives a coordinate measuring machine through delegates supplied by the caller. Each motion or
 * measurement request is sent with a tag from NextTag, and measurement results come back through a
 * shared Queue<TactileData> that the waiting methods poll and match against that tag.
 * ExecuteTouchPath walks a planned TTheoreticalPointArray, calling Move, AddClearance and
 * MeasurePoint for each point kind while locking and unlocking the moves buffer around each touch,
 * and collects the measured points into a basket. ScanOnPoint and ScanOnCurve send one scan
 * request and then drain queue items until one is flagged measComplete. Failures are logged
 * through trace and reported as RETURN_CODE values.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Server.Calibration;
using Vallerix.Collections;
using Vallerix.Math.Geometry;
using System.Threading;

namespace Vallerix.Cmm.Server.Process
{
    public class Executor
    {
        /// <summary>
        /// Assembly name and version of the running code, passed to every trace event as its source
        /// and version.
        /// </summary>
        public static string source = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;
        public static string version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
        /// <summary>
        /// Event id used for all trace events.
        /// </summary>
        public static int baseId = 100000;

        /// <summary>
        /// Shared by all callers; NextTag increments it before use, so the first tag handed out is
        /// 2.
        /// </summary>
        static int _tag = 1;
        /// <summary>
        /// Returns tags in the range 1 to 999: the counter is incremented, reduced modulo 1000, and
        /// 0 is replaced by 1. Example: counter 999 becomes 1000, and 1000 % 1000 is 0, so 1 is
        /// returned; the next call gives 1001 % 1000 = 1 again. Tag -1, which manual points use,
        /// can never come from here.
        /// </summary>
        public static int NextTag()
        {
            _tag++;
            int rv = _tag % 1000;
            if (rv == 0)
                rv = 1;

            return rv;
        }
        
        /// <summary>
        /// Sends one go-to request with the target's x, y and z and with R, X2 and Y2 set to zero,
        /// and returns the delegate's code unchanged. A null delegate gives RET_NOT_OPEN and
        /// nothing is sent.
        /// </summary>
        public static RETURN_CODE Move(TLocation targetPoint, Func<int, tCmcPosition, RETURN_CODE> o_GoTo)
        {
            if (o_GoTo == null)
            {
                Executor.trace(true, "Executor.Move", "problem in event setup!");
                return RETURN_CODE.RET_NOT_OPEN;
            }
            RETURN_CODE ret = o_GoTo(NextTag(), new tCmcPosition { X = targetPoint.x, Y = targetPoint.y, Z = targetPoint.z, R = 0, X2 = 0, Y2 = 0 });
            if (ret != RETURN_CODE.RET_SUCCESS)
            {
                Executor.trace(true, "Executor.Move", "o_GoTo failed!");
            }
            return ret;
        }

        /// <summary>
        /// Same pattern as Move, but the delegate gets three positions: the target, the sphere
        /// center and the plane normal, with the normal packed into a position struct's X, Y and Z.
        /// </summary>
        public static RETURN_CODE MoveOnCircle(TLocation targetPoint, TLocation sphereCenter, TLocation circularPlaneNormal, Func<int, tCmcPosition, tCmcPosition, tCmcPosition, RETURN_CODE> o_GoToOnCircle)
        {
            if (o_GoToOnCircle == null)
            {
                Executor.trace(true, "Executor.MoveOnCircle", "problem in event setup!");
                return RETURN_CODE.RET_NOT_OPEN;
            }
            RETURN_CODE ret = o_GoToOnCircle(
                NextTag(),
                 new tCmcPosition { X = targetPoint.x, Y = targetPoint.y, Z = targetPoint.z, R = 0, X2 = 0, Y2 = 0 },
                 new tCmcPosition { X = sphereCenter.x, Y = sphereCenter.y, Z = sphereCenter.z, R = 0, X2 = 0, Y2 = 0 },
                 new tCmcPosition { X = circularPlaneNormal.x, Y = circularPlaneNormal.y, Z = circularPlaneNormal.z, R = 0, X2 = 0, Y2 = 0 }
                 );
            if (ret != RETURN_CODE.RET_SUCCESS)
            {
               Executor.trace(true, "Executor.MoveOnCircle", "o_GoToOnCircle failed!");
            }
            return ret;
        }

        /// <summary>
        /// Goes not to targetPoint itself but to the point shifted by -dist along targetDir. That
        /// shifted point is only sent to the delegate and is not returned to the caller.
        /// </summary>
        public static RETURN_CODE AddClearance(TLocation targetPoint, TDirection targetDir, double dist, Func<int, tCmcPosition, RETURN_CODE> o_GoTo)
        {
            if (o_GoTo == null)
            {
                Executor.trace(true, "Executor.AddClearance", "problem in event setup!");
                return RETURN_CODE.RET_NOT_OPEN;
            }
            targetPoint = targetPoint.Move(targetDir, -dist);
            RETURN_CODE ret = o_GoTo(NextTag(), new tCmcPosition { X = targetPoint.x, Y = targetPoint.y, Z = targetPoint.z, R = 0, X2 = 0, Y2 = 0 });
            if (ret != RETURN_CODE.RET_SUCCESS)
            {
                Executor.trace(true, "Executor.AddClearance", "o_GoTo failed!");
            }
            return ret;
        }

        /// <summary>
        /// Sends a point-measure request and then waits for the matching result on dataQ. It polls
        /// every 5 ms for up to 20000 ms and returns RET_CALL_FAILED if cancellation is requested
        /// while waiting. On success it fills measPoint and measDir from the first point of the
        /// dequeued item. Only the head of the queue is examined, so results must arrive in the
        /// order the requests were sent.
        /// </summary>
        public static RETURN_CODE MeasurePoint(TLocation targetPoint, ref TLocation measPoint, ref TDirection measDir, Func<int, tCmcPosition, RETURN_CODE> o_PtMeas, ref Queue<TactileData> dataQ, CancellationToken ct)
        {
            if (o_PtMeas == null)
            {
                Executor.trace(true, "Executor.MeasurePoint", "problem in event setup!");
                return RETURN_CODE.RET_NOT_OPEN;
            }
            int myTag = Executor.NextTag();
            RETURN_CODE ret = o_PtMeas(myTag, new tCmcPosition { X = targetPoint.x, Y = targetPoint.y, Z = targetPoint.z, R = 0, X2 = 0, Y2 = 0 });
            if (ret != RETURN_CODE.RET_SUCCESS)
            {
                Executor.trace(true, "Executor.MeasurePoint", "o_PtMeas failed!");
                return ret;
            }
            // The stopwatch limits the wait; the loop ends as soon as any item is queued, whatever
            // tag it carries.
            Stopwatch s = new Stopwatch();
            s.Start();
            do
            {
                Thread.Sleep(5);
                if (ct.IsCancellationRequested)
                {
                    Executor.trace(true, "Executor.MeasurePoint", "o_PtMeas (TAG=" + myTag.ToString() + ") received cancellation request!");
                    return RETURN_CODE.RET_CALL_FAILED;
                }
            } while ((dataQ.Count < 1) && (s.ElapsedMilliseconds < 20000));

            TactileData td;
            // The delivery thread enqueues and an abort clears the same queue, so it is read under
            // its lock.
            lock (dataQ)
            {
                // The queue is empty here only after the 20 s limit ran out, or if it was cleared
                // between the poll and taking the lock.
                if (dataQ.Count < 1)
                {
                    Executor.trace(true, "Executor.MeasurePoint", "o_PtMeas (TAG=" + myTag.ToString() + ") did not return data!");
                    return RETURN_CODE.RET_NO_MEAS;
                }
                int meastag = dataQ.Peek().tag;
                // An item at the head with another tag is left in the queue, not dropped, so it
                // stays at the head after RET_MEAS_OUT_OF_ORDER is returned.
                if (meastag != myTag)
                {
                    Executor.trace(true, "Executor.MeasurePoint", "no valid tag in data queue!");
                    return RETURN_CODE.RET_MEAS_OUT_OF_ORDER;
                }
                td = dataQ.Dequeue();
            }
            // An item can carry zero points; any points after the first are ignored.
            if (td.cmmPoints.Length < 1)
            {
                Executor.trace(true, "Executor.MeasurePoint", "no data in data queue item!");
                return RETURN_CODE.RET_NO_MEAS;
            }
            measPoint = new TLocation();
            measPoint.x = td.cmmPoints[0].X;
            measPoint.y = td.cmmPoints[0].Y;
            measPoint.z = td.cmmPoints[0].Z;
            measDir = new TDirection();
            measDir.i = td.cmmPoints[0].I;
            measDir.j = td.cmmPoints[0].J;
            measDir.k = td.cmmPoints[0].K;

            return RETURN_CODE.RET_SUCCESS;
        }

        /// <summary>
        /// Waits for a point taken by hand. No request is sent and there is no time limit, only
        /// cancellation, which returns RET_NO_MEAS here rather than the RET_CALL_FAILED that
        /// MeasurePoint uses. The queued item must carry tag -1.
        /// </summary>
        public static RETURN_CODE MeasurePointManually(ref TLocation measPoint, ref TDirection measDir, ref Queue<TactileData> dataQ, CancellationToken ct)
        {
            // The count is polled without the lock; the lock is taken only once an item has been
            // seen.
            while (dataQ.Count < 1)
            {
                Thread.Sleep(5);
                if (ct.IsCancellationRequested)
                {
                    Executor.trace(true, "Executor.MeasurePointManually", "received cancellation request!");
                    return RETURN_CODE.RET_NO_MEAS;
                }
            }
            TactileData td;
            lock (dataQ)
            {
                int meastag = dataQ.Peek().tag;
                if (meastag != -1) // manual point can only have -1 as tag
                {
                   Executor.trace(true, "Executor.MeasurePointManually", "no valid tag in data queue!");
                   return RETURN_CODE.RET_MEAS_OUT_OF_ORDER;
                }
                td = dataQ.Dequeue();
            }
            if (td.cmmPoints.Length < 1)
            {
                Executor.trace(true, "Executor.MeasurePointManually", "no data in data queue item!");
                return RETURN_CODE.RET_NO_MEAS;
            }
            measPoint = new TLocation();
            measPoint.x = td.cmmPoints[0].X;
            measPoint.y = td.cmmPoints[0].Y;
            measPoint.z = td.cmmPoints[0].Z;
            measDir = new TDirection();
            measDir.i = td.cmmPoints[0].I;
            measDir.j = td.cmmPoints[0].J;
            measDir.k = td.cmmPoints[0].K;

            return RETURN_CODE.RET_SUCCESS;
        }


        /// <summary>
        /// Runs a planned path point by point, stops at the first code that is not success, and
        /// returns that code. User input is disabled and the moves buffer locked before the loop;
        /// the buffer is unlocked during each touch and locked again after it. basket is replaced
        /// with a new list first, so after a failure it holds only the points measured before it.
        /// o_GoTo and o_PtMeas are null-checked only inside Move, AddClearance and MeasurePoint,
        /// and only when a point of a kind that uses them is reached.
        /// </summary>
        public static RETURN_CODE ExecuteTouchPath(
            TTheoreticalPointArray path,
            double ApproachDistance,
            Func<int, tCmcPosition, RETURN_CODE> o_GoTo,
            Func<int, tCmcPosition, RETURN_CODE> o_PtMeas,
            Func<bool, bool, RETURN_CODE> o_EnableUser,
            Func<bool, RETURN_CODE> o_SetMovesBufferLocked,
            ref Queue<TactileData> dataQ,
            ref TMeasuredPointList basket,
            CancellationToken ct)
        {
            basket = new TMeasuredPointList();
            if ((o_EnableUser == null) || (o_SetMovesBufferLocked == null))
            {
                Executor.trace(true, "Executor.ExecuteTouchPath", "problem in event setup!");
                return RETURN_CODE.RET_NOT_OPEN;
            }
            o_EnableUser(false, true);
            o_SetMovesBufferLocked(true);
            // Set only after the whole path succeeds; the finally block uses it to tell an early
            // return or an exception apart from normal completion.
            bool completed = false;
            try
            {
            for (int i = 0; i < path.Count; i++)
            {
                switch (path[i].kind)
                {
                    // Plain positioning moves are sent while the buffer is still locked.
                    case TPointKind.pkPos:
                        RETURN_CODE ret = Vallerix.Cmm.Server.Process.Executor.Move(path[i].Location, o_GoTo);
                        if (ret != RETURN_CODE.RET_SUCCESS)
                            return ret;
                        break;
                    // Unsupported kinds throw, and the finally block still unlocks the buffer and
                    // enables the user again.
                    case TPointKind.pkPos5:
                        throw new NotSupportedException();
                    // A touch measures straight at Location with no clearance move first; the
                    // third argument passed to basket.Add is always 0 here.
                    case TPointKind.pkTouch:
                        o_SetMovesBufferLocked(false);
                        TLocation measPoint = TLocation.Empty();
                        TDirection measDir = TDirection.Empty();
                        ret = Vallerix.Cmm.Server.Process.Executor.MeasurePoint(path[i].Location, ref measPoint, ref measDir, o_PtMeas, ref dataQ, ct);
                        if (ret != RETURN_CODE.RET_SUCCESS)
                            return ret;
                        basket.Add(measPoint, measDir, 0);
                        o_SetMovesBufferLocked(true);
                        break;
                    // A pre-touch first moves to the clearance point ApproachDistance back from
                    // Location along Direction, then measures at Location; both steps run with the
                    // buffer unlocked.
                    case TPointKind.pkPreTouch:
                        o_SetMovesBufferLocked(false);
                        ret = Vallerix.Cmm.Server.Process.Executor.AddClearance(path[i].Location, path[i].Direction, ApproachDistance, o_GoTo);
                        if (ret != RETURN_CODE.RET_SUCCESS)
                            return ret;
                        measPoint = TLocation.Empty();
                        measDir = TDirection.Empty();
                        ret = Vallerix.Cmm.Server.Process.Executor.MeasurePoint(path[i].Location, ref measPoint, ref measDir, o_PtMeas, ref dataQ, ct);
                        if (ret != RETURN_CODE.RET_SUCCESS)
                            return ret;
                        basket.Add(measPoint, measDir, 0);
                        o_SetMovesBufferLocked(true);
                        break;
                    case TPointKind.pkScanPoint:
                        throw new NotSupportedException();
                    default:
                        throw new NotSupportedException();
                }
            }
            // On success only the buffer is unlocked; o_EnableUser is not called again on this
            // path.
            o_SetMovesBufferLocked(false);
            completed = true;
            return RETURN_CODE.RET_SUCCESS;
            }
            finally
            {
                // Runs after early returns and exceptions alike and restores the buffer and user
                // state.
                if (!completed)
                {
                    o_SetMovesBufferLocked(false);
                    o_EnableUser(true, true);
                }
            }
        }

        /// <summary>
        /// Clears result, sends one scan request, then drains dataQ item by item and appends every
        /// point with its timestamp until an item has measComplete set. Items are dequeued without
        /// checking their tag, and the wait spins with no sleep, timeout or cancellation.
        /// </summary>
        public static RETURN_CODE ScanOnPoint(TLocation targetPoint, Func<int, tCmcPosition, RETURN_CODE> o_ScanOnPoint, 
            ref Queue<TactileData> dataQ, ref TPickedPointArray result)
        {
            result.Clear();
            RETURN_CODE ret = o_ScanOnPoint(NextTag(), new tCmcPosition { X = targetPoint.x, Y = targetPoint.y, Z = targetPoint.z, R = 0, X2 = 0, Y2 = 0 });
            if (ret != RETURN_CODE.RET_SUCCESS)
            {
                Executor.trace(true, "Executor.ScanOnPoint", "RET=" + ret.ToString());
                return ret;
            }
            bool finito = false;
            while (!finito)
            {
                while (dataQ.Count < 1)
                { }
                TactileData td = dataQ.Dequeue();
                for (int i = 0; i < td.cmmPoints.Length; i++)
                {
                    TPickedPoint p = new TPickedPoint();
                    p.Location.x = td.cmmPoints[i].X;
                    p.Location.y = td.cmmPoints[i].Y;
                    p.Location.z = td.cmmPoints[i].Z;
                    p.Direction.i = td.cmmPoints[i].I;
                    p.Direction.j = td.cmmPoints[i].J;
                    p.Direction.k = td.cmmPoints[i].K;
                    p.TimeStamp = td.cmmPoints[i].TimeStamp;
                    result.Add(p);
                }
                finito = td.measComplete;
            }
            return ret;
        }

        /// <summary>
        /// Turns the planned path into one tScanCurve request. Each point becomes a scan point at
        /// its location, with the point's direction negated as its normal and an empty primary tool
        /// direction. Closed becomes curveClosed 1 or 0, and the tool-direction strategy is mapped
        /// to the matching SCAN_CURVE_TOOLDIR value. Results are then collected the same way as in
        /// ScanOnPoint.
        /// </summary>
        public static RETURN_CODE ScanOnCurve(TTheoreticalPointArray path, TScanOnCurveStrategy strategy, 
            Func<int, tScanCurve, RETURN_CODE> o_ScanOnCurve, ref Queue<TactileData> dataQ, ref TPickedPointArray result)
        {
            result.Clear();
            TTheoreticalPoint p = new TTheoreticalPoint();
            tScanCurvePoint sp = new tScanCurvePoint();
            tScanCurve sc = tScanCurve.Empty();
            for (int i = 0; i < path.Count; i++)
            {
                p = path[i];
                sp.tag = 1; // no tag
                sp.point = SpaceUtils.LocationTocmmPOINT(p.Location);
                sp.normal = SpaceUtils.DirectionTocmmPOINT(-p.Direction);
                sp.primaryToolDir = SpaceUtils.DirectionTocmmPOINT(TDirection.Empty());
                sc.pointPath.Add(sp);
            }
            sc.curveClosed = Convert.ToInt16(strategy.Closed);
            // Any other UsedToolDirection value keeps the toolDirection that tScanCurve.Empty set.
            switch (strategy.UsedToolDirection)
            {
                case TToolDirection.tdUnused:
                    sc.toolDirection = SCAN_CURVE_TOOLDIR.SCAN_CURVE_TOOLDIR_NONE;
                    break;
                case TToolDirection.tdOnlyPrimary:
                    sc.toolDirection = SCAN_CURVE_TOOLDIR.SCAN_CURVE_TOOLDIR_PRIMARY;
                    break;
                case TToolDirection.tdBoth:
                    sc.toolDirection = SCAN_CURVE_TOOLDIR.SCAN_CURVE_TOOLDIR_BOTH;
                    break;
            }
            RETURN_CODE ret = o_ScanOnCurve(NextTag(), sc);
            if (ret != RETURN_CODE.RET_SUCCESS)
            {
                Executor.trace(true, "CalibrationOnSphere.ScanOnCurve", "RET=" + ret.ToString());
                return ret;
            }
            bool finito = false;
            while (!finito)
            {
                while (dataQ.Count < 1)
                { }
                TactileData td = dataQ.Dequeue();
                for (int i = 0; i < td.cmmPoints.Length; i++)
                {
                    TPickedPoint pp = new TPickedPoint();
                    pp.Location.x = td.cmmPoints[i].X;
                    pp.Location.y = td.cmmPoints[i].Y;
                    pp.Location.z = td.cmmPoints[i].Z;
                    pp.Direction.i = td.cmmPoints[i].I;
                    pp.Direction.j = td.cmmPoints[i].J;
                    pp.Direction.k = td.cmmPoints[i].K;
                    pp.TimeStamp = td.cmmPoints[i].TimeStamp;
                    result.Add(pp);
                }
                finito = td.measComplete;
            }
            return ret;
        }

        /// <summary>
        /// Logs at Verbose level with event id baseId, prefixed with "Vallerix.PathPlanning" and the
        /// method name.
        /// </summary>
        public static void trace(bool time, string method, string problem)
        {
            string problemMethod = "Vallerix.PathPlanning " + method + ": " + problem;
            Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, problemMethod);
        }
    }
}
