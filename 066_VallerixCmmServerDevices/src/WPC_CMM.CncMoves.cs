/*
 * Finishes CNC and jogbox moves and measurements on the measuring machine, queues new moves and
 * probes, and switches the optical line-scan probe on and off. CNC_Move, CNC_CircularMove and
 * CNC_Probe check the mode, the error state and the tag. Each then stores a QueuedCMD in
 * m_CMDqueue under its client tag and calls execQueuedCMD. The wpcCnc handlers report finished
 * commands through onRoutedPoint, onProbedPoint or the calibration handlers. For an optical tool,
 * OpticalDataManagement collects CMM points into m_LaserData.cmmData and laser samples into
 * m_LaserData.laserData and merges them in batches; wpcCncProbedPoint then sends what remains as
 * the final merge.
 */
using System;
using System.Xml.Serialization;
using System.Collections.Generic;
using Vallerix.Cmm.Driver.Devices;
using Vallerix.Diagnostics;
using Microsoft.VisualBasic;

namespace Vallerix.Cmm.Server.Devices
{
    public partial class WPC_CMM : IWPC_CMM
    {
        /// <summary>
        /// Handles a point taken with the jogbox. It reads the probed points, keeps the last one in
        /// m_LastProbedPoint and passes the whole set to calibPointsHandler under tag -1. The
        /// client gets a direct onProbedPoint callback only on CALIB_ERROR, as MEAS_ERROR with tag
        /// 0.
        /// </summary>
        public void wpcJoystickProbedPoint()
        {
            // Both handlers are called further down, so if either is unset the call ends after a
            // trace.
            if (onProbedPoint == null || calibPointsHandler == null)
            {
                trace(true, "WPC_CMM.wpcJoystickProbedPoint", "problem in event setup!");
                return;
            }

            trace(true, "WPC_CMM.wpcJoystickProbedPoint", "MEASURE BY JOGBOX");

            Driver.Interface.v400.tProbePoint[] pointsArray = new Driver.Interface.v400.tProbePoint[0];

            // Points are requested as required (true); a failed read returns without any callback.
            if (!wpcGetProbedPoints(ref pointsArray, true))
            {
                trace(true, "WPC_CMM.wpcJoystickProbedPoint", "problem reading probe point");
                return;
            }

            // With an empty array, m_LastProbedPoint keeps its earlier value, and the trace below
            // prints that older point.
            if (pointsArray.Length > 0)
            {
                m_LastProbedPoint = pointsArray[pointsArray.Length - 1];
            }

            trace(true, "WPC_CMM.wpcJoystickProbedPoint", "CallBack ProbedPoint POINT: " + m_LastProbedPoint.X + " " + m_LastProbedPoint.Y + " " + m_LastProbedPoint.Z + " " + m_LastProbedPoint.I + " " + m_LastProbedPoint.J + " " + m_LastProbedPoint.K);

            // Calling 'wpcCompensatePoints' so that all required status flags etc. are generated correctly:
            Interface.CALIB_RETURN_CODE nret1 = calibPointsHandler(-1, pointsArray, true);

            // Tag 0 marks the error as not belonging to any queued CNC command.
            if (nret1 == Interface.CALIB_RETURN_CODE.CALIB_ERROR)
            {
                trace(true, "WPC_CMM.wpcJoystickProbedPoint", "CallBack CompensatePoints failed! Data points could not be put into the processing queue.");
                onProbedPoint(0, Interface.MEAS_STATUS.MEAS_ERROR, pointsArray);
            }
        }

        /// <summary>
        /// Records the current machine position when the jogbox record button is used. It keeps the
        /// position in m_LastRoutedPoint and reports it through onRoutedPoint with tag 0 and
        /// EOM_OK. A failed position read returns without a callback.
        /// </summary>
        public void wpcJogboxRoutedPoint()
        {
            if (onRoutedPoint == null)
            {
                trace(true, "WPC_CMM.wpcJogboxRoutedPoint", "problem in event setup!");
                return;
            }

            Interface.tCmcPosition wpcRoutedPoints;
            wpcRoutedPoints = new Interface.tCmcPosition();

            if (!wpcGetCurrentPoint(ref wpcRoutedPoints))
            {
                trace(true, "WPC_CMM.wpcJogboxRoutedPoint", "problem reading position");
                return;
            }

            m_LastRoutedPoint = wpcRoutedPoints;

            trace(true, "WPC_CMM.wpcJogboxRoutedPoint", "RECORD BY REC PUSHBUTTON X=" + m_LastRoutedPoint.X + " Y=" + m_LastRoutedPoint.Y + " Z=" + m_LastRoutedPoint.Z);
            trace(true, "WPC_CMM.wpcJogboxRoutedPoint", "CallBack ProbedPoint TAG=" + 0 + " EOM_STATUS:" + Interface.EOM_STATUS.EOM_OK + " POINT: " + this.m_LastProbedPoint.X + ' ' + this.m_LastProbedPoint.Y + ' ' + this.m_LastProbedPoint.Z + ' ' + this.m_LastProbedPoint.I + ' ' + this.m_LastProbedPoint.J + ' ' + this.m_LastProbedPoint.K);

            onRoutedPoint(0, Interface.EOM_STATUS.EOM_OK, m_LastRoutedPoint);
        }

        /// <summary>
        /// Runs when a queued probe command has ended. Only MEAS_OK leads to any work; other
        /// statuses, such as the MEAS_ABORT sent by CNC_Abort, stop after the setup checks. For a
        /// tactile tool the points are read and sent to calibPointsHandler. For an optical tool the
        /// collected CMM and laser data go to scanCalibPointsHandler as the final merge for this
        /// tag.
        /// </summary>
        public void wpcCncProbedPoint(QueuedCMD objCMD, Interface.MEAS_STATUS measSTS)
        {
            trace(true, "WPC_CMM.wpcCncProbedPoint", "End-of-Measure in CNC");

            if (onProbedPoint == null || calibPointsHandler == null)
            {
                trace(true, "WPC_CMM.wpcCncProbedPoint", "problem in event setup (PtMeas,CompensatePoints)!");
                return;
            }

            // scanCalibPointsHandler is required even for tactile tools, because this check runs
            // before the tool type is tested.
            if (scanCalibPointsHandler == null)
            {
                trace(true, "WPC_CMM.wpcCncProbedPoint", "problem in event setup (o_Merge)!");
                return;
            }

            Driver.Interface.v400.tProbePoint[] pointsArray = new Driver.Interface.v400.tProbePoint[0];
            if (measSTS == Interface.MEAS_STATUS.MEAS_OK)
            {
                // OpticalDataManagement appends new CMM points to m_LaserData.cmmData and laser
                // samples to m_LaserData.laserData, and it may already merge and remove part of
                // the laser data.
                if (m_Tools.IsOpticalTool(m_ActiveTool.Tool))
                {
                    OpticalDataManagement(objCMD.tag);

                    if (m_LaserData.laserData.Count > 0 && m_LaserData.cmmData.Count > 0)
                    {
                        // pointsArray is still empty here, so the result is a copy of cmmData. If
                        // either list is empty, pointsArray stays empty and the merge below gets
                        // no CMM points.
                        List<Driver.Interface.v400.tProbePoint> lstTemp = new List<Driver.Interface.v400.tProbePoint>();
                        lstTemp.AddRange(m_LaserData.cmmData.ToArray());
                        lstTemp.AddRange(pointsArray);
                        pointsArray = lstTemp.ToArray();
                        lstTemp.Clear();
                    }
                }
                else
                {
                    // For a tactile tool, a failed read is reported at once as MEAS_ERROR under
                    // this command's tag, and the method returns.
                    if (!wpcGetProbedPoints(ref pointsArray, true))
                    {
                        trace(true, "WPC_CMM.wpcCncProbedPoint", "problem communicating!");
                        onProbedPoint(objCMD.tag, Interface.MEAS_STATUS.MEAS_ERROR, pointsArray);
                        return;
                    }
                }

                if (pointsArray.Length > 0)
                {
                    m_LastProbedPoint = pointsArray[pointsArray.Length - 1];
                }
                else
                {
                    trace(true, "WPC_CMM.wpcCncProbedPoint", "warning! could not get probed points.");
                }

                // m_CMDqueue is a Visual Basic Collection, whose first item is at index 1. The
                // Count check short-circuits, so an empty queue is never indexed. The optical
                // probe is switched off unless the command at the head of the queue is a probe.
                if (m_Tools.IsOpticalTool(m_ActiveTool.Tool))
                {
                    if (m_CMDqueue.Count <= 0 || ((QueuedCMD)m_CMDqueue[1]).cmdType != QueuedCMD.CMD_TYPE.CMD_PROBE)
                    {
                        SetOpticalProbeEnabled(false);
                    }
                }

                if (m_Tools.IsOpticalTool(m_ActiveTool.Tool))
                {
                    trace(true, "WPC_CMM.wpcCncProbedPoint", "CallBack Merge TAG=" + objCMD.tag + " CMM Points:" + pointsArray.Length + " LASER Points: " + m_LaserData.laserData.Count);

                    // The final argument true marks this as the closing merge for the tag, unlike
                    // the false used by the partial merges in OpticalDataManagement.
                    Interface.CALIB_RETURN_CODE nret2 = scanCalibPointsHandler(objCMD.tag, pointsArray, m_LaserData.laserData.ToArray(), true);

                    if (nret2 == Interface.CALIB_RETURN_CODE.CALIB_ERROR)
                    {
                        trace(true, "WPC_CMM.wpcCncProbedPoint", "CallBack Merge TAG=" + objCMD.tag + " failed! Data points could not be put into the processing queue.");
                        // During calibration the error is only traced, and the client gets no
                        // MEAS_ERROR.
                        if (!m_CalibInProgress)
                        {
                            onProbedPoint(objCMD.tag, Interface.MEAS_STATUS.MEAS_ERROR, pointsArray);
                        }
                    }
                    // Laser data are always cleared after the final merge. CMM points are kept
                    // while the head of the queue is a probe, so they build up across consecutive
                    // probe commands.
                    m_LaserData.laserData.Clear();
                    if (m_CMDqueue.Count <= 0 || ((QueuedCMD)m_CMDqueue[1]).cmdType != QueuedCMD.CMD_TYPE.CMD_PROBE)
                    {
                        m_LaserData.cmmData.Clear();
                    }
                }
                else
                {
                    trace(true, "WPC_CMM.wpcCncProbedPoint", "CallBack ProbedPoint TAG=" + objCMD.tag + " STATUS:" + measSTS + " POINT: " + this.m_LastProbedPoint.X + ' ' + this.m_LastProbedPoint.Y + ' ' + this.m_LastProbedPoint.Z + ' ' + this.m_LastProbedPoint.I + ' ' + this.m_LastProbedPoint.J + ' ' + this.m_LastProbedPoint.K);

                    // On success nothing is sent to onProbedPoint here; only CALIB_ERROR produces
                    // a direct callback.
                    Interface.CALIB_RETURN_CODE nret = calibPointsHandler(objCMD.tag, pointsArray, true);

                    if (nret == Interface.CALIB_RETURN_CODE.CALIB_ERROR)
                    {
                        trace(true, "WPC_CMM.wpcCncProbedPoint", "CallBack CompensatePoints TAG=" + objCMD.tag + " failed! Data points could not be put into the processing queue.");
                        if (!m_CalibInProgress)
                        {
                            onProbedPoint(objCMD.tag, Interface.MEAS_STATUS.MEAS_ERROR, pointsArray);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Reports the end of a queued move or circular move through onRoutedPoint, with the
        /// command's tag and the given status. The position passed is all zeros, not the reached
        /// position. Nothing is reported while m_CalibInProgress is set.
        /// </summary>
        public void wpcCncRoutedPoint(QueuedCMD objCMD, Interface.EOM_STATUS moveSTS)
        {
            trace(true, "WPC_CMM.wpcCncRoutedPoint", "End-of-Move IN CNC");

            if (m_CalibInProgress)
            {
                return;
            }

            if (onRoutedPoint == null)
            {
                trace(true, "WPC_CMM.wpcCncRoutedPoint", "problem in event setup!");
                return;
            }
            trace(true, "WPC_CMM.wpcCncRoutedPoint", "CallBack RoutedPoint TAG=" + objCMD.tag);
            onRoutedPoint(objCMD.tag, moveSTS, new Interface.tCmcPosition() { X = 0, Y = 0, Z = 0, R = 0, X2=0, Y2=0 });

        }

        public bool wpcGetProbedPoint(ref Driver.Interface.v400.tProbePoint point)
        {
            return GetProbedPoint(ref point);
        }

        /// <summary>
        /// Forwards to GetProbedPoints and passes pointsRequired through; OpticalDataManagement is
        /// the caller here that passes false.
        /// </summary>
        public bool wpcGetProbedPoints(ref Driver.Interface.v400.tProbePoint[] points, bool pointsRequired = true)
        {
            return GetProbedPoints(ref points, pointsRequired);
        }

        /// <summary>
        /// Sets m_TimeFactor. Passive mode uses PASSIVE_MODE_TIME_FACTOR. Otherwise an RS232
        /// connection uses RS232_ADDITIONAL_TIME_FACTOR and any other connection uses 1.
        /// </summary>
        public void SetPassiveMode(bool value)
        {
            if (value)
            {
                m_TimeFactor = PASSIVE_MODE_TIME_FACTOR;
            }
            else
            {
                m_TimeFactor = m_cmmConf.connection == WPC_CONNECTION.CONN_RS232 ? RS232_ADDITIONAL_TIME_FACTOR : 1;
            }
        }

        /// <summary>
        /// Writes "method: message" as a Verbose trace event under source, version and baseId.
        /// </summary>
        public void trace(bool time, string method, string message)
        {
            string msg = method + ": " + message;
            Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, baseId, msg);
        }

        /// <summary>
        /// Empties the command queue and resets nElemInWPCqueue to 0; CNC_Terminate does the same.
        /// </summary>
        public void CNC_Init()
        {
            this.m_CMDqueue.Clear();
            this.nElemInWPCqueue = 0;
        }

        public void CNC_Terminate()
        {
            this.m_CMDqueue.Clear();
            this.nElemInWPCqueue = 0;
        }

        /// <summary>
        /// Puts the machine into joystick mode, ends any scan in progress and reports the head of
        /// the queue as failed, then empties the queues. It always returns RET_OK.
        /// </summary>
        public Interface.RETURN_CODE CNC_Abort()
        {
            trace(true, "WPC_CMM.CNC.CNC_Abort", "Sending Abort!");

            CmmSetMode(Driver.Interface.v400.CMM_MODES.CM_001_JOYSTICK);

            // The scan step is reset to SCAN_NULL only when a scan is flagged as running.
            if (m_ScanInProgress)
            {
                m_ScanInProgress = false;
                m_ScanningStep = SCANNING_STEP.SCAN_NULL;
            }

            // Only the command at index 1, the head of the one-based collection, gets a callback;
            // other queued commands are dropped without one. A move or circular move is reported
            // with EOM_ERROR and a probe with MEAS_ABORT. Other command types get no callback.
            if (m_CMDqueue.Count > 0)
            {
                QueuedCMD objCMD = ((QueuedCMD)m_CMDqueue[1]);

                switch (objCMD.cmdType)
                {
                    case QueuedCMD.CMD_TYPE.CMD_MOVE:
                    case QueuedCMD.CMD_TYPE.CMD_CIRCULAR_MOVE:
                        wpcCncRoutedPoint(objCMD, Interface.EOM_STATUS.EOM_ERROR);
                        break;
                    case QueuedCMD.CMD_TYPE.CMD_PROBE:
                        wpcCncProbedPoint(objCMD, Interface.MEAS_STATUS.MEAS_ABORT);
                        break;
                }
            }

            nElemInDMEqueue = 0;
            m_CMDqueue.Clear();
            m_synchroMotionless.Clear();

            return Interface.RETURN_CODE.RET_OK;
        }

        /// <summary>
        /// Queues a linear move to targetPos and starts queue execution. Only X, Y and Z are taken
        /// from targetPos; R, X2 and Y2 of the queued target are zero.
        /// </summary>
        public Interface.RETURN_CODE CNC_Move(int tag, ref Interface.tCmcPosition targetPos, int EOM = -1, int SYNC = -1)
        {
            trace(true, "WPC_CMM.CNC.CNC_Move", "TAG=" + tag + " X=" + targetPos.X + " Y=" + targetPos.Y + " Z=" + targetPos.Z);

            if (m_currCMMMode != Interface.SERVER_CMM_MODE.CMM_MODE_AUTO)
            {
                trace(true, "WPC_CMM.CNC.CNC_Move", "NOT IN AUTO MODE");
                return Interface.RETURN_CODE.RETURN_CODE_WRONG_CMM_MODE;
            }

            if (m_currCMMERR != Interface.CMM_ERROR.CMM_ERROR_OK)
            {
                trace(true, "WPC_CMM.CNC.CNC_Move", "CMM IN ERROR: " + m_currCMMERR);
                return Interface.RETURN_CODE.CMM_ERROR;
            }

            // Because tags below 1 are refused, queued tags never collide with the 0 and -1 used
            // by the jogbox handlers.
            if (tag < 1)
            {
                trace(true, "WPC_CMM.CNC.CNC_Move", "ILLEGAL TAG");
                return Interface.RETURN_CODE.RETURN_INVALID_REQUEST;
            }

            QueuedCMD objCMD = new QueuedCMD();
            objCMD.cmdType = QueuedCMD.CMD_TYPE.CMD_MOVE;
            objCMD.tag = tag;
            // compWpcTag supplies a separate driver-side tag that cycles from 1 to 4095,
            // independent of the client tag.
            objCMD.wpcTag = compWpcTag();

            var tempTargetPoint = new Interface.tCmcPosition() { X = 0, Y = 0, Z = 0, R = 0, X2 = 0, Y2 = 0 };
            tempTargetPoint.X = targetPos.X;
            tempTargetPoint.Y = targetPos.Y;
            tempTargetPoint.Z = targetPos.Z;
            objCMD.targetPNT = tempTargetPoint;

            trace(true, "WPC_CMM.CNC.CNC_Move", "DRIVER TAG:" + objCMD.tag + " WPC TAG:" + objCMD.wpcTag);
            trace(true, "WPC_CMM.CNC.CNC_Move", "DRIVER TARGET: " + targetPos.X + " " + targetPos.Y + " " + targetPos.Z + " WPC TARGET:" + objCMD.targetPNT.X + " " + objCMD.targetPNT.Y + " " + objCMD.targetPNT.Z);

            objCMD.Status = QueuedCMD.CMD_STATUS.CMD_PENDING;
            // The client tag, as a string, is the collection key, so adding a tag that is already
            // queued makes Add throw.
            string strItem = tag.ToString();
            try
            {
                m_CMDqueue.Add(objCMD, strItem, null, null);
            }
            catch (System.Exception e)
            {
                // A duplicate tag returns NO_ERROR without queuing or executing anything, and the
                // earlier command with that tag stays queued.
                trace(true, "WPC_CMM.CNC.CNC_CircularMove", "TAG=" + tag + " already in queue!");
                return Interface.RETURN_CODE.NO_ERROR;
            }

            execQueuedCMD();

            return Interface.RETURN_CODE.RET_OK;
        }

        /// <summary>
        /// Queues a circular move. targetPos is the end point, sphereCenter goes into auxilaryPNT1
        /// and circularPlaneNormalVector into auxilaryPNT2. Unlike CNC_Move, the positions are
        /// assigned whole rather than rebuilt from X, Y and Z.
        /// </summary>
        public Interface.RETURN_CODE CNC_CircularMove(int tag,
                                                     ref Interface.tCmcPosition targetPos,
                                                     ref Interface.tCmcPosition sphereCenter,
                                                     ref Interface.tCmcPosition circularPlaneNormalVector,
                                                     int EOM = -1,
                                                     int SYNC = -1)
        {
            trace(true, "WPC_CMM.CNC.CNC_CircularMove", "TAG=" + tag + "X=" + targetPos.X + "Y=" + targetPos.Y + "Z=" + targetPos.Z);

            if (m_currCMMMode != Interface.SERVER_CMM_MODE.CMM_MODE_AUTO)
            {
                trace(true, "WPC_CMM.CNC.CNC_CircularMove", "NOT IN AUTO MODE");
                return Interface.RETURN_CODE.RETURN_CODE_WRONG_CMM_MODE;
            }

            if (m_currCMMERR != Interface.CMM_ERROR.CMM_ERROR_OK)
            {
                trace(true, "WPC_CMM.CNC.CNC_CircularMove", "CMM IN ERROR: " + m_currCMMERR);
                return Interface.RETURN_CODE.CMM_ERROR;
            }

            if (tag < 1)
            {
                trace(true, "WPC_CMM.CNC.CNC_CircularMove", "ILLEGAL TAG");
                return Interface.RETURN_CODE.RETURN_INVALID_REQUEST;
            }

            // Creating queued command:
            QueuedCMD objCMD = new QueuedCMD();
            objCMD.cmdType = QueuedCMD.CMD_TYPE.CMD_CIRCULAR_MOVE;
            objCMD.tag = tag;
            objCMD.wpcTag = this.compWpcTag();

            objCMD.targetPNT = targetPos;
            objCMD.auxilaryPNT1 = sphereCenter;
            objCMD.auxilaryPNT2 = circularPlaneNormalVector;

            trace(true, "WPC_CMM.CNC.CNC_CircularMove", "DRIVER TAG:" + objCMD.tag + " WPC TAG:" + objCMD.wpcTag);
            trace(true, "WPC_CMM.CNC.CNC_CircularMove", "DRIVER TARGET: " + targetPos.X + " " + targetPos.Y + " " + targetPos.Z
                                                                       + " WPC TARGET:" + objCMD.targetPNT.X + " " + objCMD.targetPNT.Y + " " + objCMD.targetPNT.Z
                                                                       + " WPC SPHERE CENTER:" + objCMD.auxilaryPNT1.X + " " + objCMD.auxilaryPNT1.Y + " " + objCMD.auxilaryPNT1.Z
                                                                       + " WPC PLANE NORMAL:" + objCMD.auxilaryPNT2.X + " " + objCMD.auxilaryPNT2.Y + " " + objCMD.auxilaryPNT2.Z);

            objCMD.Status = QueuedCMD.CMD_STATUS.CMD_PENDING;

            string key = tag.ToString();

            try
            {
                m_CMDqueue.Add(objCMD, key, null, null);
            }
            catch (System.Exception e)
            {
                trace(true, "WPC_CMM.CNC.CNC_CircularMove", "TAG=" + tag + " already in queue!");
                return Interface.RETURN_CODE.NO_ERROR;
            }

            execQueuedCMD();

            return Interface.RETURN_CODE.RET_OK;
        }

        /// <summary>
        /// Queues a probe toward measPNT. It uses the same checks, X/Y/Z-only target and
        /// duplicate-tag handling as CNC_Move, with type CMD_PROBE.
        /// </summary>
        public Interface.RETURN_CODE CNC_Probe(int tag, ref Interface.tCmcPosition measPNT, int EOM = -1, int SYNC = -1)
        {
            trace(true, "WPC_CMM.CNC.CNC_Probe", "TAG=" + tag + " X=" + measPNT.X + " Y=" + measPNT.Y + " Z=" + measPNT.Z);

            if (m_currCMMMode != Interface.SERVER_CMM_MODE.CMM_MODE_AUTO)
            {
                trace(true, "WPC_CMM.CNC.CNC_Probe", "NOT IN AUTO MODE");
                return Interface.RETURN_CODE.RETURN_CODE_WRONG_CMM_MODE;
            }

            if (this.m_currCMMERR != Interface.CMM_ERROR.CMM_ERROR_OK)
            {
                trace(true, "WPC_CMM.CNC.CNC_Probe", "CMM IN ERROR:" + this.m_currCMMERR);
                return Interface.RETURN_CODE.CMM_ERROR;
            }

            if (tag < 1)
            {
                trace(true, "WPC_CMM.CNC.CNC_Probe", "ILLEGAL TAG");
                return Interface.RETURN_CODE.RETURN_INVALID_REQUEST;
            }

            QueuedCMD objCMD = new QueuedCMD();
            objCMD.cmdType = QueuedCMD.CMD_TYPE.CMD_PROBE;
            objCMD.tag = tag;
            objCMD.wpcTag = compWpcTag();

            var tempTargetPoint = new Interface.tCmcPosition() { X = 0, Y = 0, Z = 0, R = 0, X2 = 0, Y2 = 0 };
            tempTargetPoint.X = measPNT.X;
            tempTargetPoint.Y = measPNT.Y;
            tempTargetPoint.Z = measPNT.Z;
            objCMD.targetPNT = tempTargetPoint;

            trace(true, "WPC_CMM.CNC.CNC_Probe", "DRIVER TAG:" + objCMD.tag + " WPC TAG:" + objCMD.wpcTag);
            trace(true, "WPC_CMM.CNC.CNC_Probe", "DRIVER TARGET:" + tempTargetPoint.X + " " + tempTargetPoint.Y + " " + tempTargetPoint.Z + "  WPC TARGET:" + objCMD.targetPNT.X + " " + objCMD.targetPNT.Y + " " + objCMD.targetPNT.Z);

            objCMD.Status = QueuedCMD.CMD_STATUS.CMD_PENDING;
            string strItem = tag.ToString();
            try
            {
                this.m_CMDqueue.Add(objCMD, strItem, null, null);
            }
            catch (System.Exception e)
            {
                trace(true, "WPC_CMM.CNC.CNC_Probe", "TAG=" + tag + " already in queue!");

                return Interface.RETURN_CODE.NO_ERROR;
            }

            execQueuedCMD();

            return Interface.RETURN_CODE.RET_OK;
        }

        /// <summary>
        /// Advances the shared wpcTag and returns it, wrapping within 1 to 4095. For example, 4094
        /// becomes 4095, and 4095 or any higher value becomes 1.
        /// </summary>
        private int compWpcTag()
        {
            if (wpcTag >= 4095)
            {
                wpcTag = 1;
            }
            else
            {
                wpcTag++;
            }
            return wpcTag;
        }

        /// <summary>
        /// Collects data for one optical probe command. It appends newly read CMM points to
        /// m_LaserData.cmmData and line-scan samples to m_LaserData.laserData. Once enough laser
        /// data has built up, it sends the older laser samples and all CMM points to
        /// scanCalibPointsHandler as a partial merge. wpcCncProbedPoint calls it before the final
        /// merge.
        /// </summary>
        public void OpticalDataManagement(int tag)
        {
            Driver.Interface.v400.tResponse nret;
            string msg;

            if (cmcOpticalGetProbePoints == null || scanCalibPointsHandler == null)
            {
                msg = "WPC_CMM opticalDataManagement: problem in event setup!";
                Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, baseId, msg);
                return;
            }

            // Only read data for plausible tags:
            if (tag < 1)
            {
                return;
            }

            // Getting CMM points:
            Driver.Interface.v400.tProbePoint[] cmmPoints = new Driver.Interface.v400.tProbePoint[INIT_LASER_TIMEOUT];
            // pointsRequired is false for this read. Each returned point is appended, and
            // m_LaserData.cmmPoints tracks the list's count.
            if (wpcGetProbedPoints(ref cmmPoints, false))
            {
                for (int i = 0; i < cmmPoints.Length; i++)
                {
                    m_LaserData.cmmData.Add(cmmPoints[i]);
                    m_LaserData.cmmPoints = m_LaserData.cmmData.Count;
                }
            }

            // A buffer of 1024 * 1024 line-scan points is allocated on every call.
            int bufferSize = 1024 * 1024;
            var buffer = new Driver.Interface.v400.tLineScanPoint[bufferSize];

            int pointsReceivedInBuf = 0;
            int dataPointsAcquired = 0;
            int dataPointsLost = 0;

            nret = cmcOpticalGetProbePoints(ref buffer, 512, ref pointsReceivedInBuf, 2048, ref dataPointsAcquired, ref dataPointsLost);

            // On a negative driver code the error is traced and nothing is added or merged.
            if (nret.Code < 0)
            {
                string strMsg = "WPC_CMM opticalDataManagement o_OpticalGetProbePoints error: " + nret.Code + ", " + nret.ErrorResponse.Text;
                Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, baseId, strMsg);
                return;
            }

            if (buffer == null)
            {
                return;
            }

            // Samples are appended only when pointsReceivedInBuf is positive, and the number
            // copied is dataPointsAcquired.
            if (pointsReceivedInBuf > 0)
            {
                for (int i = 0; i < dataPointsAcquired; i++)
                {
                    m_LaserData.laserData.Add(buffer[i]);
                }

                m_LaserData.laserPoints = m_LaserData.laserData.Count;
            }
            
            // Calling Merge function to read data points and check for completeness:
            if (m_LaserData.laserPoints > (1.1 * LASER_DATA.JUNK_SIZE) && !m_CalibInProgress)
            {
                // The merge runs only when laserPoints exceeds 1.1 times LASER_DATA.JUNK_SIZE and
                // no calibration is in progress. Smaller amounts wait for a later call or for the
                // final merge in wpcCncProbedPoint.
                string strMsg = "WPC_CMM.OpticalManagement: CallBack Merge TAG=" + tag + " CMM Points:" + m_LaserData.cmmPoints + " LASER Points: " + m_LaserData.laserData.Count;
                Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, baseId, strMsg);

                // The mark is the CMM point count minus 7; with 20 CMM points it is 13.
                int delayPointCount = 7;
                int cmmPointsDelayMark = m_LaserData.cmmData.Count - delayPointCount;
                
                int mergeIndex = -1;

                // The loop keeps the last index whose TS is below the mark, not the first. For
                // example, with TS values 10, 11, 12, 13, 14 and a mark of 13, mergeIndex ends at
                // 2.
                for (int i = 0; i < m_LaserData.laserData.Count; i++)
                {
                    if (m_LaserData.laserData[i].TS < cmmPointsDelayMark)
                    {
                        mergeIndex = i;
                    }
                }
                // GetRange(0, mergeIndex) excludes mergeIndex itself, so in the example only
                // entries 0 and 1 are merged and removed, and entry 2 stays. A mergeIndex of 0
                // sends nothing, and so does no match (-1).
                if (mergeIndex > 0)
                {
                    // The false flag marks a partial merge. All CMM points are sent each time,
                    // while only the merged laser samples are removed below.
                    Interface.CALIB_RETURN_CODE nret2 = scanCalibPointsHandler(tag, m_LaserData.cmmData.ToArray(), m_LaserData.laserData.GetRange(0, mergeIndex).ToArray(), false);

                    if (nret2 == Interface.CALIB_RETURN_CODE.CALIB_ERROR)
                    {
                        strMsg = "WPC_CMM.wpcCncProbedPoint: CallBack Merge TAG=" + tag + " failed! Data points could not be put into the processing queue.";
                        Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, baseId, strMsg);
                    }

                    // Laser samples are removed even when the merge returns CALIB_ERROR.
                    m_LaserData.laserData.RemoveRange(0, mergeIndex);
                    m_LaserData.laserPoints = m_LaserData.laserData.Count;
                }
            }
            // A full garbage collection is requested before returning, once the large buffer is no
            // longer in use.
            GC.Collect();
        }

        /// <summary>
        /// Starts or stops optical data acquisition. Starting clears the buffer, starts
        /// acquisition, then polls the status until acquisition is reported as started. It gives up
        /// after INIT_LASER_TIMEOUT milliseconds, measured by the stopwatch. Any driver error or
        /// the timeout returns false.
        /// </summary>
        private bool EnableOpticalMeasurement(bool value)
        {
            Driver.Interface.v400.tResponse nret;
            if (cmcOpticalClearBuffer == null || cmcOpticalStartDataAcquisition == null || cmcOpticalStopDataAcquisition == null || cmcOpticalGetStatus == null)
            {
                string strMsg = "WPC_CMM EnableOpticalMeasurement: problem in event setup!";
                Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, baseId, strMsg);
                return false;
            }

            if (value)
            {
                nret = cmcOpticalClearBuffer();
                nret = cmcOpticalStartDataAcquisition();

                if (nret.Code < 0)
                {
                    string strMsg = "WPC_CMM EnableOpticalMeasurement o_OpticalStartDataAcquisition error: " + nret.Code + ", " + nret.ErrorResponse.Text;
                    Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, baseId, strMsg);
                    return false;
                }

                bool dataAcquisitionStarted = false;
                var status = new Driver.Interface.v400.tLineScanStatus();

                System.Diagnostics.Stopwatch watch = new System.Diagnostics.Stopwatch();
                watch.Start();
                while (!dataAcquisitionStarted)
                {
                    // The timeout is checked before each status read, so at least one read always
                    // happens. Each pass sleeps PASSIVE_MODE_TIME_FACTOR milliseconds after its
                    // read.
                    if (watch.ElapsedMilliseconds > INIT_LASER_TIMEOUT)
                    {
                        Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, baseId, "WPC_CMM EnableOpticalMeasurement: Error! Data acquisition did not start!");
                        return false;
                    }
                    nret = cmcOpticalGetStatus(ref status);
                    if (nret.Code < 0)
                    {
                        Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, baseId, "WPC_CMM EnableOpticalMeasurement: Error! Cannot retrieve status!");
                        return false;
                    }
                    dataAcquisitionStarted = status.IsDataAcquisitionStarted;
                    System.Threading.Thread.Sleep(PASSIVE_MODE_TIME_FACTOR);
                }
            }
            else
            {
                // Stopping makes one driver call; a negative code returns false.
                nret = cmcOpticalStopDataAcquisition();

                if (nret.Code < 0)
                {
                    string strMsg = "WPC_CMM EnableOpticalMeasurement o_OpticalStopDataAcquisition error: " + nret.Code + ", " + nret.ErrorResponse.Text;
                    Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, baseId, strMsg);
                    return false;
                }
            }
            
            return true;
        }

        /// <summary>
        /// Returns the cached flag set by SetOpticalProbeEnabled; the device is not queried.
        /// </summary>
        public bool IsOpticalProbeEnabled()
        {
            return m_IsOpticalProbeEnabled;
        }

        /// <summary>
        /// Enabling starts acquisition, checks that it is running, then turns the triggers on.
        /// Disabling turns the triggers off first and stops acquisition afterwards.
        /// m_IsOpticalProbeEnabled changes only after every step succeeds, so a failure keeps the
        /// previous value.
        /// </summary>
        public bool SetOpticalProbeEnabled(bool value)
        {
            Driver.Interface.v400.tResponse nret;
            if (cmcOpticalGetStatus == null || cmcOpticalSetTriggersEnabled == null)
            {
                string strMsg = "WPC_CMM EnableOpticalMeasurement: problem in event setup!";
                Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, baseId, strMsg);
                return false;
            }

            if (value)
            {
                if(!EnableOpticalMeasurement(value))
                {
                    // already handled!
                    return false;
                }
                var status = new Driver.Interface.v400.tLineScanStatus();
                nret = cmcOpticalGetStatus(ref status);
                if (nret.Code < 0)
                {
                    Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, baseId, "WPC_CMM SetOpticalProbeEnabled: Error! Cannot retrieve status!");
                    return false;
                }
                // The status is read again after EnableOpticalMeasurement, and the triggers are
                // not enabled unless acquisition is reported as running.
                if (!status.IsDataAcquisitionStarted)
                {
                    Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, baseId, "WPC_CMM SetOpticalProbeEnabled: Error! Data acquisition is not active!");
                    return false;
                }
            }

            nret = cmcOpticalSetTriggersEnabled(value);

            if (nret.Code < 0)
            {
                string strMsg = "WPC_CMM EnableOpticalMeasurement o_OpticalSetTriggerEnabled error: " + nret.Code + ", " + nret.ErrorResponse.Text;
                Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, baseId, strMsg);
                return false;
            }
            
            // Acquisition is stopped only after the triggers have been disabled; a failure here
            // returns false and leaves the stored flag unchanged.
            if (!value && !EnableOpticalMeasurement(value))
            {
                return false;
            }

            // store changed value after successfully operation completion
            m_IsOpticalProbeEnabled = value;
            
            return true;
        }
    }
}
