/*
 * Runs CMM scans as a step machine polled through scanManagement. ScanOnCurve and ScanOnPoint
 * check the machine state, clear the collected probe data, queue their first moves and an
 * end-of-sequence marker, and then set m_ScanningStep. Each later poll reads wpcStatusWord for an
 * error or an end of sequence and moves on through the approach, scan and retract steps. Every
 * path ends by handing the collected points to calibPointsHandler. Moves reach the controller
 * through CmmSendMoves retry loops. On a known path the points are streamed in batches, and
 * m_PointsSentToCNC, m_knownPointsN and m_EndOfScanningPath track how far the streaming has gone.
 */
#region

using System.Collections.Generic;
using System.Diagnostics;
using System.Reflection;
using System.Threading;
using Microsoft.VisualBasic;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Diagnostics;

#endregion


namespace Vallerix.Cmm.Server.Devices
{
    public partial class WPC_CMM : IWPC_CMM
    {
        #region CNC_ProbeCalib

        /// <summary>
        /// Moves the step machine on by at most one step per call, so it must be called again and
        /// again while a scan runs. Most steps check the controller error bit through dealWithError
        /// first; the retract step calls CleanSensedPoints before that check. An error sets the
        /// step to SCAN_NULL and reports it. SCAN_NULL has no case here, so an idle poll does
        /// nothing.
        /// </summary>
        public void scanManagement()
        {
            switch (m_ScanningStep)
            {
                case SCANNING_STEP.SCAN_MOVE_TO_APPROACH_POINT:

                    if (!dealWithError("ERROR MOVING TO APPROACH POINT"))
                        return;

                    if (wpcStatusWord.IsEndOfSequence)
                    {
                        trace(true, "scanManagement", "APPROACH POSITION OK");

                        // The end-of-sequence flag is cleared before the next sequence is queued,
                        // so the next step reacts only to that sequence finishing and not to this
                        // one.
                        CmmSetEndOfSequence(false);

                        // Scanning mode cnc-buffer
                        switch (m_scanData.scanType)
                        {
                            case SCAN_MODE.SCAN_ON_PLANE_SHORTPATH:
                                // On failure performScanInPlane has already set SCAN_NULL and sent
                                // the end event, so the step is left unchanged here.
                                if (!performScanInPlane(SCAN_MODE.SCAN_ON_PLANE_SHORTPATH))
                                    break;
                                m_ScanningStep = SCANNING_STEP.SCAN_UNKNOWN_PROFILE;
                                break;

                            case SCAN_MODE.SCAN_ON_PLANE_LONGTPATH:
                                if (!performScanInPlane(SCAN_MODE.SCAN_ON_PLANE_LONGTPATH))
                                    break;
                                m_ScanningStep = SCANNING_STEP.SCAN_UNKNOWN_PROFILE;
                                break;

                            // SCAN_ON_CURVE, and any other type not named above, streams the path
                            // computed in ScanOnCurve.
                            default:
                                if (!prepareScanBuffer())
                                    break;
                                m_ScanningStep = SCANNING_STEP.SCAN_KNOWN_PATH;
                                break;
                        }
                    }
                    break;

                case SCANNING_STEP.SCAN_KNOWN_PATH:

                    if (!dealWithError("ERROR WHILE SCANNING"))
                        return;

                    // Sensed points are gathered on every poll while scanning; the call with -1
                    // after the end of the sequence takes whatever is left.
                    PickSensedPoints(100);

                    if (wpcStatusWord.IsEndOfSequence)
                    {
                        trace(true, "scanManagement", "END OF SCANNING ON KNOWN PATH - OK");

                        CmmSetEndOfSequence(false);
                        PickSensedPoints(-1);  // flush remaining data
                        // The retract point was computed and stored by ScanOnCurve; it is queued
                        // here as a positioning move followed by its own end marker.
                        execScanRetract(m_wpcTAG);

                        m_ScanningStep = SCANNING_STEP.SCAN_MOVE_TO_RETRACT_POINT;
                    }
                    else
                    {
                        // While the sequence is still running, the controller is topped up with
                        // path points it has not yet accepted. Once wpcFillCNCbuffer has sent the
                        // end marker, this flag stops any further refills.
                        if (!m_EndOfScanningPath)
                        {
                            wpcFillCNCbuffer(m_wpcTAG, WPC_MOVE_TYPE.WPC_MEASURE);
                        }
                    }
                    break;

                case SCANNING_STEP.SCAN_UNKNOWN_PROFILE:

                    if (!dealWithError("ERROR WHILE SCANNING"))
                        return;

                    PickSensedPoints(100);

                    if (wpcStatusWord.IsEndOfSequence)
                    {
                        trace(true, "scanManagement", "END OF SCANNING ON UNKNOWN PROFILES - OK");

                        CmmSetEndOfSequence(false);
                        PickSensedPoints(-1);  // flush remaining data
                        // Unknown-profile scans go back to CNC mode before the retract is queued;
                        // the retract step sets CNC mode again when it finishes.
                        CmmSetMode(CMM_MODES.CM_002_CNC);
                        execScanRetract(m_wpcTAG);

                        m_ScanningStep = SCANNING_STEP.SCAN_MOVE_TO_RETRACT_POINT;
                    }
                    break;

                // Probe calibration has no retract move: it finishes here, turns m_AutoEnabled
                // back on and reports success directly.
                case SCANNING_STEP.SCAN_PROBECALIB:

                    if (!dealWithError("ERROR WHILE SCANNING"))
                        return;

                    PickSensedPoints(100);
                    if (wpcStatusWord.IsEndOfSequence)
                    {
                        trace(true, "scanManagement", "END OF SCANNING PROBECALIB - OK");

                        CmmSetEndOfSequence(false);
                        PickSensedPoints(-1);  // flush remaining data

                        m_ScanningStep = SCANNING_STEP.SCAN_NULL;
                        m_ScanInProgress = false;
                        m_AutoEnabled = true;

                        sendEndScanEvent(m_wpcTAG, SCAN_ERROR.SCAN_ERROR_NONE);
                    }
                    break;

                case SCANNING_STEP.SCAN_MOVE_TO_RETRACT_POINT:

                    // Runs on every poll of the retract step, ahead of the error check.
                    CleanSensedPoints();

                    if (!dealWithError("ERROR WHILE RETRACTING"))
                        return;

                    if (wpcStatusWord.IsEndOfSequence)
                    {
                        trace(true, "scanManagement", "END OF RETRACTION OK");

                        CmmSetEndOfSequence(false);

                        m_ScanningStep = SCANNING_STEP.SCAN_NULL;
                        m_ScanInProgress = false;

                        CmmSetMode(CMM_MODES.CM_002_CNC);
                        sendEndScanEvent(m_wpcTAG, SCAN_ERROR.SCAN_ERROR_NONE);
                    }
                    break;
            }
        }

        #endregion


        /// <summary>
        /// Negative distances are refused and leave the stored value unchanged; zero is accepted.
        /// For example, -1 returns RETURN_CODE_ILLEGAL_VALUE and 2.5 is stored.
        /// </summary>
        public RETURN_CODE setScanRetract(double scanRetract)
        {
            if (scanRetract < 0)
                return RETURN_CODE.RETURN_CODE_ILLEGAL_VALUE;
            m_ScanRetract = scanRetract;
            trace(false, "setScanRetract", "Retract:" + m_ScanRetract);
            return RETURN_CODE.RETURN_CODE_NOERROR;
        }

        /// <summary>
        /// Resets the step, the tag and the collected data before any check, so even a refused call
        /// throws away the results of an earlier scan. Unlike ScanOnCurve, it does not require auto
        /// mode and switches into scan mode itself. It queues one calibration measuring point and
        /// an end marker, after which scanManagement takes over in SCAN_PROBECALIB.
        /// </summary>
        public RETURN_CODE ScanOnPoint(int tag, tCmcPosition measPNT)
        {
            trace(true, "CNC ProbeCalib", "TAG=" + tag + " X=" + measPNT.X + " Y=" + measPNT.Y + " Z=" + measPNT.Z);


            m_ScanInProgress = false;
            m_ScanningStep = SCANNING_STEP.SCAN_NULL;

            m_wpcTAG = tag;

            // fill scanData CMM is ready to sense and store the end-points
            m_scanData.scanType = SCAN_MODE.SCAN_PROBECALIB;

            m_scanData.scanPoints = 0;
            // The list is created once and then reused, cleared at the start of each scan.
            if (m_scanData.scanData == null)
                m_scanData.scanData = new List<tProbePoint>();
            m_scanData.scanData.Clear();

            if (wpcStatusWord.ModeNumber != CMM_MODES.CM_016_SCAN)
            {
                trace(true, "WPC_SCAN.CNC_ProbeCalib", "NOT IN SCAN MODE!");
                // Scan mode is set before the error, motion and tag checks, so a call that is then
                // refused can still leave the CMM in scan mode.
                if (!setScanMode())
                    return RETURN_CODE.RETURN_CODE_WRONG_CMM_MODE;
            }

            if (m_currCMMERR != CMM_ERROR.CMM_NO_ERROR)
            {
                trace(true, "WPC_SCAN.CNC_ProbeCalib", "CMM IN ERROR:" + m_currCMMERR);
                return RETURN_CODE.RETURN_CODE_WPC_MOTION_ERROR;
            }

            // Any command still waiting in m_CMDqueue counts as motion, even while the axes are at
            // rest.
            if (wpcStatusWord.IsMoving || m_CMDqueue.Count != 0)
            {
                trace(true, "WPC_SCAN.CNC_ProbeCalib", "CMM IS MOVING");
                return RETURN_CODE.RETURN_CODE_WPC_MOTION_ERROR;
            }

            if (tag < 1)
            {
                trace(true, "WPC_SCAN.CNC_ProbeCalib", "ILLEGAL TAG");
                return RETURN_CODE.RETURN_CODE_ILLEGAL_TAG;
            }
            sendPointToCNC(tag, measPNT, WPC_MOVE_TYPE.WPC_MEASURE_CALIB);
            sendEndOfSequence(tag);

            m_ScanningStep = SCANNING_STEP.SCAN_PROBECALIB;
            m_ScanInProgress = true;

            return RETURN_CODE.RETURN_CODE_NOERROR;
        }

        /// <summary>
        /// Returns only true or false, so the specific reason returned by checkIfLegalState is
        /// reported only through the trace. A negative approachDist, which is the default, means no
        /// approach move is sent. The call starts motion before it returns, then leaves the rest to
        /// scanManagement.
        /// </summary>
        public bool ScanOnCurve(int tag, tScanCurve scanParam, double approachDist = -1, double scanRetract = 4)
        {
            trace(true, "scanOnCurve",
                "TAG=" + tag + " PATH.COUNT=" + scanParam.pointPath.Count + " approachDist=" + approachDist +
                " scanRetract=" + scanRetract);

            m_ScanInProgress = false;
            m_ScanningStep = SCANNING_STEP.SCAN_NULL;

            m_wpcTAG = tag;

            // fill scanData CMM is ready to sense and store the end-points
            m_scanData.scanType = SCAN_MODE.SCAN_ON_CURVE;

            m_scanData.scanPoints = 0;
            if (m_scanData.scanData == null)
                m_scanData.scanData = new List<tProbePoint>();
            m_scanData.scanData.Clear();

            if (checkIfLegalState(tag) != RETURN_CODE.RETURN_CODE_NOERROR)
                return false;

            // create curve path to scan
            m_ScanCurvePath.Clear();
            // The empty entry at index 0 lets entry i of the path hold input point i-1; for
            // example, 3 input points give a list of 4 entries, with the real points at 1 to 3.
            m_ScanCurvePath.Add(new SCAN_CURVE_POINTS());  // 0-index :-)
            for (int i = 1; i <= scanParam.pointPath.Count; i++)
            {
                m_ScanCurvePath.Add(new SCAN_CURVE_POINTS
                {
                    point = scanParam.pointPath[i - 1].point,
                    normal = scanParam.pointPath[i - 1].normal
                });
            }

            // create list of xyz-points from curve path
            m_ScanningPath.setProbeDeflection(m_ScanProbeDefl);
            m_scanPath.Clear();
            // m_scanPath is rebuilt from the curve points using the probe deflection set just
            // above.
            m_ScanningPath.curvePath(ref m_ScanCurvePath, ref m_scanPath);

            tCmcPosition p = m_ScanningPath.getStartPoint();
            trace(true, "scanOnCurve", "StartPoint: " + p.X + " " + p.Y + " " + p.Z);

            p = m_ScanningPath.getDeflectedStartPoint();
            trace(true, "scanOnCurve", "DeflectedStartPoint: " + p.X + " " + p.Y + " " + p.Z);

            p = m_ScanningPath.getEndPoint();
            trace(true, "scanOnCurve", "EndPoint: " + p.X + " " + p.Y + " " + p.Z);

            p = m_ScanningPath.getDeflectedEndPoint();
            trace(true, "scanOnCurve", "DeflectedEndPoint: " + p.X + " " + p.Y + " " + p.Z);

            // This count sets how many path points wpcFillCNCbuffer streams later.
            m_knownPointsN = m_scanPath.Count;

            trace(true, "scanOnCurve", "KNOWN POINTS: " + m_knownPointsN);

            // calculate and send first approach-point 
            if (approachDist >= 0)
            {
                m_ScanApproach = approachDist;
                tCmcPosition approachPNT = m_ScanningPath.compCurveApproach(m_ScanApproach);
                trace(true, "scanOnCurve", "APPROACH: " + approachPNT.X + " " + approachPNT.Y + " " + approachPNT.Z);
                sendPointToCNC(tag, approachPNT, WPC_MOVE_TYPE.WPC_POSITION);
            }
            else
            {
                trace(true, "scanOnCurve", "approachDist<=0, NO APPROACH POINT");
            }

            // send end-off sequence  ->> Motion will commence
            sendEndOfSequence(tag);

            // Start Moving
            CmmSetMovesBufferLocked(false);

            // calculate and store Retract-point.
            m_ScanRetract = scanRetract;
            // The retract distance includes the probe deflection: a retract of 4 with a deflection
            // of 0.3 asks for 4.3. The point is only stored here and is sent later by
            // execScanRetract.
            m_retractPNT = m_ScanningPath.compCurveRetract(m_ScanRetract + m_ScanProbeDefl);
            trace(true, "scanOnCurve", "RETRACT: " + m_retractPNT.X + " " + m_retractPNT.Y + " " + m_retractPNT.Z);

            // From here on, scanManagement waits for the approach sequence to end before it starts
            // the scan itself.
            m_ScanningStep = SCANNING_STEP.SCAN_MOVE_TO_APPROACH_POINT;
            m_ScanInProgress = true;

            return true;
        }

        /// <summary>
        /// Runs the checks in a fixed order (auto mode, controller error, motion or queued
        /// commands, then tag) and returns the code of the first one that fails.
        /// </summary>
        private RETURN_CODE checkIfLegalState(int tag)
        {
            if (m_currCMMMode != SERVER_CMM_MODE.CMM_AUTO_MODE)
            {
                trace(true, "checkIfLegalState", "NOT IN AUTO MODE");
                return RETURN_CODE.RETURN_CODE_WRONG_CMM_MODE;
            }

            if (m_currCMMERR != CMM_ERROR.CMM_NO_ERROR)
            {
                trace(true, "checkIfLegalState", "CMM IN ERROR: " + m_currCMMERR);
                return RETURN_CODE.RETURN_CODE_WPC_MOTION_ERROR;
            }

            if (wpcStatusWord.IsMoving || m_CMDqueue.Count != 0)
            {
                trace(true, "checkIfLegalState", "CMM IS MOVING");
                return RETURN_CODE.RETURN_CODE_WPC_MOTION_ERROR;
            }

            if (tag < 1)
            {
                trace(true, "checkIfLegalState", "ILLEGAL TAG");
                return RETURN_CODE.RETURN_CODE_ILLEGAL_TAG;
            }
            return RETURN_CODE.RETURN_CODE_NOERROR;
        }

        /// <summary>
        /// Sends path indices from m_PointsSentToCNC+1 up to m_knownPointsN-1, so index 0 is never
        /// sent. For example, with 10 known points and none sent yet, indices 1 to 9 go out. If the
        /// controller takes 4 of them, the next call starts at index 5 with 5 points still to send.
        /// </summary>
        public bool wpcFillCNCbuffer(int wpcTag, WPC_MOVE_TYPE moveType)
        {
            int first;
            int i, k;
            int n = 0;

            tMovePoint[] movePntsArray = null;

            // If we haven't sent the full block of points yet, start the process to send points
            first = m_PointsSentToCNC + 1;
            n = m_knownPointsN - first;

            trace(true, "WPC_SCAN.wpcFillCncBuffer", "TAG=" + wpcTag + " count=" + n);

            // When nothing is left to send, n is zero or negative and no array is built; only the
            // end-marker check below still runs.
            if (n > 0)
            {
                movePntsArray = new tMovePoint[n];
                for (i = first; i <= first + n - 1; i++)
                {
                    k = i - first;
                    movePntsArray[k] = new tMovePoint();
                    movePntsArray[k].Val01 = m_scanPath[i].X;
                    movePntsArray[k].Val02 = m_scanPath[i].Y;
                    movePntsArray[k].Val03 = m_scanPath[i].Z;
                    movePntsArray[k].MoveID = wpcTag;
                    movePntsArray[k].Type = (int) moveType;
                    movePntsArray[k].Val11 = m_cmmConf.moveParam.actScanSpeed;
                }
                // n is reset and then used as the count of accepted moves reported back through
                // the reference. The loop retries after 1 ms while that count is 0, and stops once
                // it is positive or CmmSendMoves returns false.
                n = 0;
                while (CmmSendMoves(ref movePntsArray, ref n))
                {
                    // keep sending until you've sent them all 
                    if (n == 0)
                        Thread.Sleep(1);
                    if (n > 0)
                        break;
                }
                // Only the accepted count is added, so any points not accepted are sent again on
                // the next call, starting from the new first index.
                m_PointsSentToCNC = m_PointsSentToCNC + n;
                // Once 15 or more path points have been accepted in total, the buffer is unlocked.
                if (m_PointsSentToCNC >= 15)
                {
                    CmmSetMovesBufferLocked(false);
                    trace(true, "WPC_SCAN.wpcFillCncBuffer", "Buffer Unlocked");
                }
            }

            // Once every path point from index 1 onward has been accepted, the end-of-sequence
            // marker goes out.
            if (m_PointsSentToCNC + 1 >= m_knownPointsN && !m_EndOfScanningPath)
            {
                // The flag makes sure the marker goes out only once per path. With 10 known points
                // it is sent as soon as 9 have been accepted.
                sendEndOfSequence(wpcTag);
                m_EndOfScanningPath = true;
            }

            return true;
        }

        /// <summary>
        /// Measuring and calibration moves use the measuring speed, and every other type uses the
        /// move speed. The result is true only if the controller accepted at least one move.
        /// </summary>
        public bool sendPointToCNC(int wpcTag, tCmcPosition targetPNT, WPC_MOVE_TYPE moveType)
        {
            int n = 0;
            tMovePoint[] movePntsArray = new tMovePoint[1];
            movePntsArray[0] = new tMovePoint();

            movePntsArray[0].Val01 = targetPNT.X;
            movePntsArray[0].Val02 = targetPNT.Y;
            movePntsArray[0].Val03 = targetPNT.Z;
            movePntsArray[0].MoveID = wpcTag;
            movePntsArray[0].Type = (int) moveType;

            if (moveType == WPC_MOVE_TYPE.WPC_MEASURE || moveType == WPC_MOVE_TYPE.WPC_MEASURE_CALIB)
            {
                movePntsArray[0].Val11 = m_cmmConf.moveParam.actMeasSpeed;
            }
            else
            {
                movePntsArray[0].Val11 = m_cmmConf.moveParam.actMovSpeed;
            }

            n = 0;
            while (CmmSendMoves(ref movePntsArray, ref n))
            {
                // keep sending until you've sent them all 
                if (n == 0)
                    Thread.Sleep(1);
                if (n > 0)
                    break;
            }
            return n > 0;
        }

        /// <summary>
        /// The marker carries only the tag and the motion-end type; its coordinates and speed keep
        /// their default values.
        /// </summary>
        public bool sendEndOfSequence(int wpcTag)
        {
            int n = 0;
            tMovePoint[] move = new tMovePoint[1];
            move[0] = new tMovePoint();

            move[0].MoveID = wpcTag;
            move[0].Type = (int) WPC_MOVE_TYPE.WPC_MOTION_END;

            n = 0;
            while (CmmSendMoves(ref move, ref n))
            {
                // keep sending until you've sent them all 
                if (n == 0)
                    Thread.Sleep(1);
                if (n > 0)
                    break;
            }
            return n > 0;
        }

        /// <summary>
        /// The dwell time DEFAULT_DWELL_TIME goes in Val01. Whether the move was accepted is not
        /// returned to the caller.
        /// </summary>
        public void sendDwellMove(int wpcTag)
        {
            int dwellTime;
            int n = 0;
            tMovePoint[] move = new tMovePoint[1];
            move[0] = new tMovePoint();

            dwellTime = DEFAULT_DWELL_TIME;

            move[0].Val01 = dwellTime;
            move[0].MoveID = wpcTag;
            move[0].Type = (int) WPC_MOVE_TYPE.WPC_PAUSE;
            move[0].Val11 = m_cmmConf.moveParam.actMovSpeed;

            n = 0;
            while (CmmSendMoves(ref move, ref n))
            {
                // keep sending until you've sent them all 
                if (n == 0)
                    Thread.Sleep(1);
                if (n > 0)
                    break;
            }
        }


        // notify the CNC App when scanning on path has finished
        public void sendEndScanEvent(int wpcTag, SCAN_ERROR scanERR)
        {
            // Without a registered handler the scan ends with only a trace, and the collected
            // points are not delivered anywhere.
            if (calibPointsHandler == null)
            {
                trace(true, "sendEndScanEvent", "Problem in event setup!");
                return;
            }

            // The stored m_wpcTAG and a copy of every collected probe point are passed on. Of the
            // handler's possible results, only a queue failure is acted on, by tracing it.
            CALIB_RETURN_CODE cbReturnVal =
                calibPointsHandler(m_wpcTAG, m_scanData.scanData.ToArray(), true);

            // process result as needed
            if (cbReturnVal == CALIB_RETURN_CODE.TAG_QUEUE_FAILURE)
            {
                trace(true, "WPC_CMM.wpcCncProbedPoint",
                    "CallBack CompensatePoints TAG=" + m_wpcTAG +
                    " failed! Data points could not be put into the processing queue.");
            }
        }

        /// <summary>
        /// Switches to scan mode, then locks the move buffer while the deflected start point, a
        /// dwell and the first batch of path points are queued, and unlocks it afterwards. If the
        /// mode change fails, the scan is reset and reported as a transition error instead.
        /// </summary>
        private bool prepareScanBuffer()
        {
            if (!setScanMode())
            {
                trace(true, "prepareScanBuffer", "ERROR SETTING SCAN-MODE");
                m_ScanInProgress = false;
                m_ScanningStep = SCANNING_STEP.SCAN_NULL;
                sendEndScanEvent(m_wpcTAG, SCAN_ERROR.SCAN_ERROR_TRANSITION);
                return false;
            }

            CmmSetMovesBufferLocked(true);

            //send start-point to CNC app
            tCmcPosition startPNT = m_ScanningPath.getDeflectedStartPoint();
            sendPointToCNC(m_wpcTAG, startPNT, WPC_MOVE_TYPE.WPC_POSITION);

            trace(true, "prepareScanBuffer", "START-POINT " + startPNT.X + " " + startPNT.Y + " " + startPNT.Z);
            sendDwellMove(m_wpcTAG);

            // The counters are reset before the first fill, so streaming starts again at path
            // index 1 and the end marker can be sent again.
            m_PointsSentToCNC = 0;
            m_EndOfScanningPath = false;
            wpcFillCNCbuffer(m_wpcTAG, WPC_MOVE_TYPE.WPC_MEASURE);

            CmmSetMovesBufferLocked(false);

            return true;
        }

        /// <summary>
        /// Goes through joystick mode first, then sends the scan-type command, then polls the
        /// status until the mode reads CM_016_SCAN. A scan type not named in the switch sends no
        /// command, but the wait still runs.
        /// </summary>
        public bool setScanMode()
        {
            if (CmmSetMode(CMM_MODES.CM_001_JOYSTICK) != RETURN_CODE.RETURN_CODE_NOERROR)
            {
                trace(true, "setScanMode", "WPC_MODE_JOYSTICK FAILED");
                return false;
            }
            trace(true, "setScanMode", "WPC_MODE_JOYSTICK OK");


            switch (m_scanData.scanType)
            {
                case SCAN_MODE.SCAN_ON_PLANE_STARTUP:
                case SCAN_MODE.SCAN_PROBECALIB:
                case SCAN_MODE.SCAN_ON_CURVE:
                    // Known-path, calibration and plane-startup types select the known-path
                    // buffer; the two plane-path types select the unknown-profile buffer.
                    if (!wpcSendCmd("M949=16" + WPCInterface.SCAN_KNOWN_PATH_CNCBUFFER))
                    {
                        trace(true, "WPC_SCAN.setScanMode", "setting scanType FAILED");
                        return false;
                    }
                    break;

                case SCAN_MODE.SCAN_ON_PLANE_SHORTPATH:
                case SCAN_MODE.SCAN_ON_PLANE_LONGTPATH:
                    if (!wpcSendCmd("M949=16" + WPCInterface.SCAN_UNKNOWN_PROFILE_CNCBUFFER))
                    {
                        trace(true, "WPC_SCAN.setScanMode", "setting scanType FAILED");
                        return false;
                    }
                    break;
            }

            // Wait until CMM mode has really changed (or a timeout) before storing the CNC command
            var wpcStatus = new tCmcStatus();
            // Starting from -1, a value that is never CM_016_SCAN, forces at least one real status
            // read.
            wpcStatus.ModeNumber = (CMM_MODES) (-1);
            var sw = new Stopwatch();
            sw.Start();
            while (wpcStatus.ModeNumber != CMM_MODES.CM_016_SCAN)
            {
                cmcGetStatus(ref wpcStatus);
                Thread.Sleep(PASSIVE_MODE_TIME_FACTOR);
                // The timeout is checked only after a read and a sleep, so the call fails once
                // more than CHANGE_M949_TIMEOUT ms have passed without the scan mode being seen.
                if (sw.ElapsedMilliseconds > CHANGE_M949_TIMEOUT)
                {
                    trace(true, "WPC_SCAN.setScanMode", "timeout changing mode!");
                    return false;
                }
            }

            return true;
        }

        private void execScanRetract(int wpcTag)
        {
            // Queues the stored retract point, its end marker, and then the unlock of the buffer
            // so that the retract move can run.
            sendPointToCNC(wpcTag, m_retractPNT, WPC_MOVE_TYPE.WPC_POSITION);
            sendEndOfSequence(wpcTag);
            CmmSetMovesBufferLocked(false);
        }

        /// <summary>
        /// Returns true when the controller reports no error. On an error it stops the scan, traces
        /// the extended error number, sends a transition-error end event and returns false, which
        /// makes scanManagement leave its current step at once.
        /// </summary>
        private bool dealWithError(string traceERR)
        {
            if (wpcStatusWord.HaveError)
            {
                m_ScanInProgress = false;
                m_ScanningStep = SCANNING_STEP.SCAN_NULL;

                trace(true, "WPC_SCAN.dealWithError", traceERR + "ERROR: " + wpcXtdStatusWord.ErrorNumber);

                sendEndScanEvent(m_wpcTAG, SCAN_ERROR.SCAN_ERROR_TRANSITION);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Sends two combined records: a plane start record, holding the first start point with a
        /// factor of 1.0 and the second start point, and a plane end record whose contents depend
        /// on the mode. An end marker follows. Once scan mode is set the result is true, whatever
        /// CmmSendMoves did.
        /// </summary>
        private bool performScanInPlane(SCAN_MODE mode)
        {
            double spx, spy, spz, spf, sp2x, sp2y, sp2z;
            double epx, epy, epz, epf, planeDirX, planeDirY, planeDirZ, planeBreaks;

            double eax, eay, eaz;
            // A single array element is reused for both records, so fields set for the start
            // record stay in place unless they are overwritten for the end record.
            tMovePoint[] movePntsArray = new tMovePoint[1];
            movePntsArray[0] = new tMovePoint();

            bool res = setScanMode();
            if (!res)
            {
                trace(true, "performScanInPlane", "ERROR SETTING SCAN-MODE");
                m_ScanInProgress = false;
                m_ScanningStep = SCANNING_STEP.SCAN_NULL;
                sendEndScanEvent(m_wpcTAG, SCAN_ERROR.SCAN_ERROR_TRANSITION);
                return false;
            }

            // Move Buffer
            tCmcPosition sp1 = m_ScanningPath.getSP_I();
            spx = sp1.X;
            spy = sp1.Y;
            spz = sp1.Z;
            spf = 1.0;

            tCmcPosition sp2 = m_ScanningPath.getSP_II();
            sp2x = sp2.X;
            sp2y = sp2.Y;
            sp2z = sp2.Z;
          
            movePntsArray[0].Val01 = spx;
            movePntsArray[0].Val02 = spy;
            movePntsArray[0].Val03 = spz;
            movePntsArray[0].Val04 = spf;
            movePntsArray[0].Val05 = sp2x;
            movePntsArray[0].Val06 = sp2y;
            movePntsArray[0].Val07 = sp2z;

            movePntsArray[0].Val11 = m_cmmConf.moveParam.actScanSpeed;  // speed
            movePntsArray[0].MoveID = m_wpcTAG;
            movePntsArray[0].Type = (int)WPC_MOVE_TYPE.WPC_SCAN_PLANE_START_POINT;

            int n = 0;

            while (CmmSendMoves(ref movePntsArray, ref n))
            {
                if (n == 0)
                    Thread.Sleep(1);
                if (n > 0)
                    break;
            }

          
            tCmcPosition ep1 = m_ScanningPath.getEndPoint();
            epx = ep1.X;
            epy = ep1.Y;
            epz = ep1.Z;
            epf = m_ScanningPath.getScanBlendFactor();

            tCmcPosition ep2 = m_ScanningPath.getEulerAngle();
            eax = ep2.X;
            eay = ep2.Y;
            eaz = ep2.Z;

            movePntsArray[0].MoveID = m_wpcTAG;
            movePntsArray[0].Type = (int)WPC_MOVE_TYPE.WPC_SCAN_PLANE_END_POINT;
            movePntsArray[0].Val11 = m_cmmConf.moveParam.actScanSpeed; 

            // In short-path mode Val08 to Val10 and Par01 keep their default values, because the
            // start record never set them either.
            if (mode == SCAN_MODE.SCAN_ON_PLANE_SHORTPATH)
            {
                movePntsArray[0].Val01 = epx;
                movePntsArray[0].Val02 = epy;
                movePntsArray[0].Val03 = epz;
                movePntsArray[0].Val04 = epf;

                movePntsArray[0].Val05 = eax;
                movePntsArray[0].Val06 = eay;
                movePntsArray[0].Val07 = eaz;
            }

            if (mode == SCAN_MODE.SCAN_ON_PLANE_LONGTPATH)
            {
                tCmcPosition tpl = m_ScanningPath.getEndPlaneDirection();
                planeDirX = tpl.X;
                planeDirY = tpl.Y;
                planeDirZ = tpl.Z;

                planeBreaks = m_ScanningPath.getEndPlaneBreaks();

                movePntsArray[0].Val01 = epx;
                movePntsArray[0].Val02 = epy;
                movePntsArray[0].Val03 = epz;
                movePntsArray[0].Val04 = epf;

                movePntsArray[0].Val05 = eax;
                movePntsArray[0].Val06 = eay;
                movePntsArray[0].Val07 = eaz;

                movePntsArray[0].Val08 = planeDirX;
                movePntsArray[0].Val09 = planeDirY;
                movePntsArray[0].Val10 = planeDirZ;

                // The cast drops any fraction, so 3.7 plane breaks are sent as 3.
                movePntsArray[0].Par01 = (int)planeBreaks;
            }

            n = 0;
            while (CmmSendMoves(ref movePntsArray, ref n))
            {
                // keep sending until you've sent them all :-)
                if (n == 0)
                    Thread.Sleep(1);
                if (n > 0)
                    break;
            }

            sendEndOfSequence(m_wpcTAG);

            return true;
        }

        #region static attributes

        /// <summary>
        /// The assembly name and version are read once, when the type is first initialised.
        /// </summary>
        public static string source = Assembly.GetExecutingAssembly().GetName().Name;
        public static int baseId = 100000;
        public static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        private static int wpcTag = 1;

        #endregion
    }
}
