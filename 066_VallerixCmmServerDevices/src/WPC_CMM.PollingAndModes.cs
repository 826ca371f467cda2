/*
 * Drives a coordinate measuring machine controller from a background polling loop and a set of
 * command wrappers. m_tmrPolling_TimerExpired reads the extended status on every cycle. It runs
 * the handler for the current activity (scanning, homing, CNC moves or joystick probing) and
 * raises events when the mode, home status, error or position changes. The mode, tool and
 * probe-head methods share the same flags with the loop: m_AutoEnabled, m_JoystickEnabled,
 * m_ScanInProgress, m_HomeInProcess and m_PHRotInProgress. The loop therefore reacts to a mode
 * switch on its next cycle. The send and query wrappers refuse to talk to the controller while the
 * last recorded error is a line-down condition.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;
using System.Threading;
using Vallerix.Cmm.Driver;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Diagnostics;

namespace Vallerix.Cmm.Server.Devices
{
    /// <summary>
    /// Represents the WPC driver of the Vallerix CMM.
    /// This class interfaces the hardware and provides all functionality.
    /// </summary>
    public partial class WPC_CMM : IWPC_CMM
    {
        /// <summary>
        /// Rotates the probe head to the A/B angles of m_ActiveTool and reports the result through
        /// onAlignStatus. On success it also calls onAlignment with the head's actual A/B and the
        /// tool's C angle. Each exit path sets m_IsToolAligned before reporting, so listeners
        /// always see the final status. The head's own error code is passed on when i_GetError
        /// succeeds; otherwise PH_ERROR_UNKNOWN is sent.
        /// </summary>
        private void PerformPHRotation()
        {
            if (m_PH == null)
            {
                trace(true, "WPC_CMM.PerformPHRotation", "PH not initialized!");
                m_IsToolAligned = CMM_ALIGN_STATUS.CMM_ALIGN_INVALID;
                onAlignStatus(m_IsToolAligned, PH_ERROR.PH_ERROR_UNKNOWN);
                return;
            }

            PH_ERROR err = PH_ERROR.PH_ERROR_UNKNOWN;
            PH_POSITION position = new PH_POSITION { A = m_ActiveTool.ProbeHead.A, B = m_ActiveTool.ProbeHead.B };

            RETURN_CODE ret = m_PH.i_Rotate(ref position);
            if (ret != RETURN_CODE.RET_OK)
            {
                trace(true, "WPC_CMM.CmmSetTool", "Error rotating PH (" + ret + ")");
                m_PHRotInProgress = false;
                m_IsToolAligned = CMM_ALIGN_STATUS.CMM_ALIGN_INVALID;

                err = PH_ERROR.PH_ERROR_UNKNOWN;
                // err is reset before each query, so a failed i_GetError can never pass a stale
                // code from an earlier call.
                if (m_PH.i_GetError(ref err) == RETURN_CODE.RET_OK)
                    onAlignStatus(m_IsToolAligned, err);
                else
                    onAlignStatus(m_IsToolAligned, PH_ERROR.PH_ERROR_UNKNOWN);
                return;
            }

            // Waits for m_PHRotInProgress to go false. This method does not raise the flag; it only
            // waits on it. The check runs every 100 ms and gives up after 10000 ms, which is about
            // 100 checks.
            Stopwatch sw = new Stopwatch();
            sw.Start();
            while (m_PHRotInProgress == true)
            {
                System.Threading.Thread.Sleep(100);
                if (sw.ElapsedMilliseconds > 10000)
                {
                    trace(true, "WPC_CMM.CmmSetTool", "Error rotating PH (Timeout)");
                    m_IsToolAligned = CMM_ALIGN_STATUS.CMM_ALIGN_INVALID;

                    err = PH_ERROR.PH_ERROR_UNKNOWN;
                    if (m_PH.i_GetError(ref err) == RETURN_CODE.RET_OK)
                        onAlignStatus(m_IsToolAligned, err);
                    else
                        onAlignStatus(m_IsToolAligned, PH_ERROR.PH_ERROR_UNKNOWN);
                    return;
                }
            }

            // The actual position is read back rather than reusing the requested angles, so the
            // reported alignment reflects where the head stopped. If the read fails, no alignment
            // event is raised, but the status is still reported as valid below.
            position = new PH_POSITION();
            if (m_PH.i_GetActualPosition(ref position) == RETURN_CODE.RET_OK)
                onAlignment(new tAlignment { A = position.A, B = position.B, C = m_ActiveTool.ProbeHead.C });

            m_IsToolAligned = CMM_ALIGN_STATUS.CMM_ALIGN_VALID;
            err = PH_ERROR.PH_ERROR_UNKNOWN;
            if (m_PH.i_GetError(ref err) == RETURN_CODE.RET_OK)
                onAlignStatus(m_IsToolAligned, err);
            else
                onAlignStatus(m_IsToolAligned, PH_ERROR.PH_ERROR_UNKNOWN);
            return;
        }


        /// <summary>
        /// Makes tool the active tool and, when align is set and a probe head is attached, rotates
        /// the head and blocks until the rotation flag clears. Returns RET_OK without rotating when
        /// align is false or no head is configured. Note that m_ActiveTool is assigned before the
        /// m_Tools check, so even a RET_ERROR return leaves the new tool active.
        /// </summary>
        private RETURN_CODE CmmSetToolConfig(TOOL_CONFIG tool, bool align)
        {
            if (m_CmmInit == false)
            {
                trace(true, "WPC_CMM.CmmSetTool", "CMM not initialized!");
                return RETURN_CODE.RET_ERROR;
            }

            m_ActiveTool = tool;
            if (m_Tools == null)
            {
                trace(true, "WPC_CMM.CmmSetTool", "tools not initialized!");
                return RETURN_CODE.RET_ERROR;
            }

            // evaluates if optical tool changer is defined
            m_OpticalEnabled = m_Tools.IsOpticalTool(tool.Tool);

            if (align && m_cmmConf.IsPHAttached)
            {
                if (m_PH == null)
                {
                    trace(true, "WPC_CMM.CmmSetTool", "PH not initialized!");
                    return RETURN_CODE.RET_ERROR;
                }

                PH_POSITION position = new PH_POSITION { A = tool.ProbeHead.A, B = tool.ProbeHead.B };

                // The flag is raised before i_Rotate so that the wait loop below has something to
                // wait on. On a failed rotate it is lowered again so later code does not see a
                // rotation in progress.
                m_PHRotInProgress = true;
                RETURN_CODE ret = m_PH.i_Rotate(ref position);
                if (ret != RETURN_CODE.RET_OK)
                {
                    trace(true, "WPC_CMM.CmmSetTool", "Error rotating PH (" + ret + ")");
                    m_PHRotInProgress = false;
                    return RETURN_CODE.RET_TASK_FAILED;
                }

                Stopwatch sw = new Stopwatch();
                sw.Start();
                // Polls every 100 ms and returns RET_TIMEOUT once more than 10000 ms have passed.
                // On that path m_PHRotInProgress is left as it is.
                while (m_PHRotInProgress == true)
                {
                    System.Threading.Thread.Sleep(100);
                    if (sw.ElapsedMilliseconds > 10000)
                    {
                        trace(true, "WPC_CMM.CmmSetTool", "Error rotating PH (Timeout)");
                        return RETURN_CODE.RET_TIMEOUT;
                    }
                }
            }
            return RETURN_CODE.RET_OK;
        }

        /// <summary>
        /// Debounces the moving state used for CNC move handling. Moves still queued in the
        /// controller buffer count as moving. A change to moving is accepted at once. A change to
        /// stopped is accepted only once the accumulated delay exceeds INIT_LASER_TIMEOUT, or right
        /// away when probe points are available. For example, with interval 50 and a timeout of
        /// 200, delay grows 50, 100, 150, 200, 250 over five stopped polls, and the sixth poll
        /// accepts the stop.
        /// </summary>
        private bool ResolveIsMoving(tCmcStatus status, tCmcXtdStatus statusxtd, int interval)
        {
            if (statusxtd.MovesBufferCount > 0)
                status.IsMoving = true;

            if (last_isMoving != status.IsMoving)
            {
                if (status.IsMoving == true)
                {
                    last_isMoving = status.IsMoving;
                    delay_isMoving = 0;
                }
                else
                {
                    if ((delay_isMoving > INIT_LASER_TIMEOUT) || (status.HaveProbePoints == true))
                    {
                        last_isMoving = status.IsMoving;
                        delay_isMoving = 0;
                    }
                    else
                    {
                        delay_isMoving += interval;
                    }
                }
            }
            else
                delay_isMoving = 0;

            return last_isMoving;
        }

        /// <summary>
        /// Main polling loop. It runs until m_StopFlag is set and sleeps INTERVAL_POLLING_TIMER
        /// times m_TimeFactor milliseconds per cycle. The event delegates are checked once, before
        /// the loop. If any is missing, the loop never starts.
        /// </summary>
        private void m_tmrPolling_TimerExpired()
        {
            int interval = INTERVAL_POLLING_TIMER * m_TimeFactor;
            tCmcStatus status = new tCmcStatus();
            tCmcXtdStatus statusxtd = new tCmcXtdStatus();
            int mod = ACT_POS_RATE;

            if ((cmcStartSession == null) || (onPositionChanged == null) || (onCalibStatus == null) || (onCmmError == null) || (onCmmModeChanged == null) ||
                (cmcGetXtdStatus == null) || (onHomeStatus == null))
            {
                trace(true, "WPC_CMM Polling Timer", " problem in event setup!");
                return;
            }
            while (m_StopFlag == false)
            {
                if (cmcGetXtdStatus == null)
                {
                    Thread.Sleep(interval);
                    continue;
                }

                // When the status read fails, the CMM error becomes line-down and is traced only
                // once per transition. Status and error fields from the last good read stay in
                // place.
                if (!wpcInterface.wpcGetXtdStatus(ref status, ref statusxtd, cmcGetXtdStatus))
                {
                    m_currCMMERR = CMM_ERROR.CMM_ERROR_LINE_DOWN;
                    if (m_currCMMERR != m_prevCMMERR)
                    {
                        m_prevCMMERR = m_currCMMERR;
                        trace(true, "WPC_CMM tmrPolling", "COMMUNICATION LINE DOWN!");
                    }
                    interval = 750 * m_TimeFactor;
                }
                else
                {
                    interval = INTERVAL_POLLING_TIMER * m_TimeFactor;
                    wpcStatusWord = status;
                    wpcXtdStatusWord = statusxtd;
                    m_currWPCERR = (WPC_ERROR)statusxtd.ErrorNumber;
                }

                // Only one activity handler runs per cycle, in this priority: scanning first, then
                // homing, then automatic moves, then joystick. Optical data handling runs in
                // addition to any of them.
                if (m_ScanInProgress == true)
                {
                    scanManagement();
                }
                else if (m_HomeInProcess == true)
                {
                    checkIfHomeCompletedOrAborted(status);
                }
                else if (m_AutoEnabled == true)
                {
                    cncMoveManagement(ResolveIsMoving(status, statusxtd, interval), statusxtd.MoveId);
                }
                else if (m_JoystickEnabled == true)
                {
                    joystickModeAction(status);
                }
                if (m_OpticalEnabled == true)
                {
                    OpticalDataManagement(getCurrObjTag(statusxtd.MoveId));
                }

                // onCmmModeChanged carries the raw controller mode number, not the server mode
                // derived below.
                m_currWPCMode = status.ModeNumber;
                if (m_currWPCMode != m_prevWPCMode)
                {
                    m_prevWPCMode = m_currWPCMode;
                    onCmmModeChanged(m_currWPCMode);
                }

                m_currCMMMode = wpcGetCmmMode(m_currWPCMode);
                if ((m_currCMMMode != m_prevCMMMode))
                {
                    m_prevCMMMode = m_currCMMMode;
                }

                // Home status becomes valid when the controller reports homed. It drops to invalid
                // only when it was valid, so an unknown status set after an aborted homing stays
                // unknown until the machine is homed again.
                if ((status.IsHomed == true) && (m_currSTS != CMM_HOME_STATUS.CMM_HOME_VALID))
                {
                    m_currSTS = CMM_HOME_STATUS.CMM_HOME_VALID;
                }
                else if ((status.IsHomed == false) && (m_currSTS == CMM_HOME_STATUS.CMM_HOME_VALID))
                {
                    m_currSTS = CMM_HOME_STATUS.CMM_HOME_INVALID;
                }

                if (m_prevSTS != m_currSTS)
                {
                    m_prevSTS = m_currSTS;
                    onHomeStatus(m_currSTS);
                }

                if (m_prevCalibSTS != m_currCalibSTS)
                {
                    m_prevCalibSTS = m_currCalibSTS;
                }

                if (m_currWPCERR != m_prevWPCERR)
                {
                    m_prevWPCERR = m_currWPCERR;
                }

                // The CMM error is recomputed from the latest controller error on every cycle. The
                // event fires only when the mapped value differs from the previous one.
                m_currCMMERR = wpcGetCmmError();
                if (m_currCMMERR != m_prevCMMERR)
                {
                    m_prevCMMERR = m_currCMMERR;
                    onCmmError(m_currCMMERR);
                }

                // Position is sampled once every ACT_POS_RATE + 1 cycles. With ACT_POS_RATE 4, mod
                // counts 4, 3, 2, 1, 0, samples on the fifth cycle and resets. X, Y, Z and R are
                // copied, and the event fires only when they differ from the last reported
                // position.
                if (mod == 0)
                {
                    m_currPOS.X = status.X;
                    m_currPOS.Y = status.Y;
                    m_currPOS.Z = status.Z;
                    m_currPOS.R = status.R;

                    if (m_currPOS.Equals(m_prevPOS) == false)
                    {
                        m_prevPOS = m_currPOS;
                        onPositionChanged(m_currPOS);
                    }

                    mod = ACT_POS_RATE;
                }
                else
                    mod--;

                interval = INTERVAL_POLLING_TIMER * m_TimeFactor;
                Thread.Sleep(interval);
            }
        }

        /// <summary>
        /// Joystick mode action.
        /// </summary>
        /// <param name="status">Status.</param>
        private void joystickModeAction(Vallerix.Cmm.Driver.Interface.v400.tCmcStatus status)
        {
            if (status.HaveProbePoints == true)
                wpcJoystickProbedPoint();
        }

        /// <summary>
        /// Ends a homing run. Any controller error aborts it: the machine goes to manual mode with
        /// a user stop and the home status becomes unknown. A homed machine also goes to manual, in
        /// optical joystick mode when the active tool is optical and user stop otherwise. While
        /// neither holds, homing stays in progress.
        /// </summary>
        private void checkIfHomeCompletedOrAborted(tCmcStatus status)
        {
            if (m_currWPCERR != WPC_ERROR.EB_NO_ERROR)
            {
                wpcSetCmmMode(SERVER_CMM_MODE.CMM_MODE_MANUAL, CMM_MODES.CM_010_USER_STOP);
                m_currSTS = CMM_HOME_STATUS.CMM_HOME_UNKNOWN;
                m_HomeInProcess = false;
            }
            else if (status.IsHomed == true)
            {
                wpcSetCmmMode(SERVER_CMM_MODE.CMM_MODE_MANUAL, (m_OpticalEnabled == true) ? CMM_MODES.CM_042_JOYSTICK_OPTICAL : CMM_MODES.CM_010_USER_STOP);
                m_currSTS = CMM_HOME_STATUS.CMM_HOME_VALID;
                m_HomeInProcess = false;
            }
        }

        /// <summary>
        /// Maps a controller mode number to the server's coarser mode. CNC and homing count as
        /// automatic, user stop and optical joystick as manual, and plain joystick as joystick. Any
        /// mode not listed becomes CMM_MODE_OTHER.
        /// </summary>
        private SERVER_CMM_MODE wpcGetCmmMode(CMM_MODES mode)
        {
            switch (mode)
            {
                case CMM_MODES.CM_002_CNC:
                case CMM_MODES.CM_003_HOME:
                    return SERVER_CMM_MODE.CMM_MODE_AUTO;

                case CMM_MODES.CM_010_USER_STOP:
                case CMM_MODES.CM_042_JOYSTICK_OPTICAL:
                    return SERVER_CMM_MODE.CMM_MODE_MANUAL;

                case CMM_MODES.CM_001_JOYSTICK:
                    return SERVER_CMM_MODE.CMM_MODE_JOYSTICK;

                case CMM_MODES.CM_XXX_UNKNOWN:
                    return SERVER_CMM_MODE.CMM_MODE_UNKNOWN;

                default:
                    return SERVER_CMM_MODE.CMM_MODE_OTHER;
            }
        }

        /// <summary>
        /// Switches the controller to wpcMode and sets the matching server flags. It then waits in
        /// checkDesiredCmmMode until the controller reports that mode. Both status and probe
        /// delegates must be set, because checkDesiredCmmMode calls cmcGetStatus without its own
        /// check.
        /// </summary>
        public RETURN_CODE wpcSetCmmMode(SERVER_CMM_MODE Mode, CMM_MODES wpcMode)
        {
            tCmcStatus status = new tCmcStatus();
            if ((cmcGetStatus == null) || (cmcProbeSetEnabled == null))
            {
                trace(true, "WPC_CMM wpcSetCmmMode", "problem in event setup!");
                return RETURN_CODE.RET_PARAMETER_INVALID;
            }

            switch (Mode)
            {
                case SERVER_CMM_MODE.CMM_MODE_AUTO:
                    #region case CMM_MODE_AUTO:
                    // Already automatic: returns at once without contacting the controller or
                    // verifying the mode.
                    if (m_AutoEnabled == true)
                    {
                        m_currCMMMode = Mode;
                        return RETURN_CODE.RET_OK;
                    }

                    if (!wpcInterface.wpcGetStatus(ref status, cmcGetStatus))
                        return RETURN_CODE.RET_VALUE_NOT_AVAIL;

                    // Automatic mode is refused while the axes are moving. Manual mode, by
                    // contrast, waits for motion to end.
                    if (status.IsMoving == true)
                    {
                        trace(true, "WPC_CMM wpcSetCmmMode", "CMM is moving!");
                        return RETURN_CODE.RET_BUSY;
                    }

                    if (this.CmmSetMode(wpcMode) != RETURN_CODE.RET_OK)
                    {
                        trace(true, "WPC_CMM wpcSetCmmMode", "WPC timeout in M_AUTO!");
                        m_currWPCMode = CMM_MODES.CM_XXX_UNKNOWN;
                        // On failure the state is marked unknown so the polling loop reports a
                        // mode change once the controller answers again.
                        m_currCMMMode = SERVER_CMM_MODE.CMM_MODE_OTHER;
                        return RETURN_CODE.RET_VALUE_NOT_AVAIL;
                    }

                    m_AutoEnabled = true;
                    m_JoystickEnabled = false;
                    m_ScanInProgress = false;
                    m_ScanningStep = SCANNING_STEP.SCAN_NULL;
                    #endregion case CMM_MODE_AUTO:
                    break;

                case SERVER_CMM_MODE.CMM_MODE_UNKNOWN:
                case SERVER_CMM_MODE.CMM_MODE_PASSIVE:
                    break;

                case SERVER_CMM_MODE.CMM_MODE_MANUAL:
                    #region case CMM_MODE_MANUAL:
                    // changing from passive to joystick threw some errors
                    while (wpcInterface.wpcGetStatus(ref status, cmcGetStatus) && status.IsMoving == true)
                    {
                        Thread.Sleep(PASSIVE_MODE_TIME_FACTOR);
                    }

                    if (this.CmmSetMode(wpcMode) != RETURN_CODE.RET_OK)
                    {
                        trace(true, "WPC_CMM wpcSetCmmMode", "WPC timeout in M_JOYSTICK!");
                        m_currWPCMode = CMM_MODES.CM_XXX_UNKNOWN;
                        return RETURN_CODE.RET_VALUE_NOT_AVAIL;
                    }

                    // The touch probe is enabled only for non-optical tools.
                    if (m_Tools.IsOpticalTool(m_ActiveTool.Tool) == false)
                    {
                        cmcProbeSetEnabled(true);
                        trace(true, "WPC_CMM wpcSetCmmMode", "Probe enabled!");
                    }
                    m_AutoEnabled = false;
                    m_JoystickEnabled = true;
                    m_ScanInProgress = false;
                    m_ScanningStep = SCANNING_STEP.SCAN_NULL;
                    #endregion case CMM_MODE_MANUAL:
                    break;

                // Teach mode sends no mode command. It only resets the local flags and clears the
                // recorded error, then verifies that the controller already reports wpcMode.
                case SERVER_CMM_MODE.CMM_MODE_TEACH:
                    m_ActiveProbe = getActiveProbe();
                    if (m_Tools.IsOpticalTool(m_ActiveTool.Tool) == false)
                    {
                        cmcProbeSetEnabled(true);
                        trace(true, "WPC_CMM wpcSetCmmMode", "Probe enabled!");
                    }
                    m_JoystickEnabled = true;
                    m_AutoEnabled = false;
                    m_ScanInProgress = false;
                    m_ScanningStep = SCANNING_STEP.SCAN_NULL;
                    m_HomeInProcess = false;
                    m_CalibInProgress = false;
                    m_currCMMERR = CMM_ERROR.EB_NO_ERROR;
                    break;

                default:
                    return RETURN_CODE.RET_ERROR;
            }

            // UNKNOWN and PASSIVE fall through to here unchanged, so they only succeed if the
            // controller is already in wpcMode.
            if (checkDesiredCmmMode(Mode, wpcMode) == true)
            {
                m_currCMMMode = Mode;
                return RETURN_CODE.RET_OK;
            }
            else
            {
                trace(true, "WPC_CMM wpcSetCmmMode", "ERROR IN SET-MODE");
                return RETURN_CODE.RET_VALUE_NOT_AVAIL;
            }
        }

        /// <summary>
        /// Polls the controller status every PASSIVE_MODE_TIME_FACTOR milliseconds until its mode
        /// equals wpcMode or CHANGE_M949_TIMEOUT elapses. There is always at least one read and one
        /// sleep, even on immediate success. Whatever the outcome, the current server and
        /// controller modes are updated from the last status read.
        /// </summary>
        private bool checkDesiredCmmMode(SERVER_CMM_MODE Mode, CMM_MODES wpcMode)
        {
            CMM_MODES mod = CMM_MODES.CM_XXX_UNKNOWN;

            mod = wpcMode;
            Stopwatch sw = new Stopwatch();
            bool suc = false;
            sw.Start();
            tCmcStatus status = new tCmcStatus();
            while ((sw.ElapsedMilliseconds < CHANGE_M949_TIMEOUT) && (!suc))
            {
                cmcGetStatus(ref status);
                if (status.ModeNumber == mod)
                {
                    suc = true;
                }
                System.Threading.Thread.Sleep(PASSIVE_MODE_TIME_FACTOR);
            }
            m_currCMMMode = wpcGetCmmMode(status.ModeNumber);
            m_currWPCMode = status.ModeNumber;

            if (!suc)
            {
                trace(true, "WPC_CMM checkDesiredMode", "desired=" + Mode + " current=" + m_currWPCMode + " timer=" + sw.ElapsedMilliseconds + "ms");
            }

            return suc;
        }

        /// <summary>
        /// Converts the current controller error into the server's CMM error. Codes not listed are
        /// traced and become CMM_ERROR_GENERIC.
        /// </summary>
        public CMM_ERROR wpcGetCmmError()
        {
            // Once select-probe has been reported, it stays reported as long as the probe remains
            // deflected, whatever the controller error now is.
            if ((m_prevCMMERR == CMM_ERROR.CMM_ERROR_SELECT_PROBE) && (wpcStatusWord.IsProbeDeflected == true))
                return CMM_ERROR.CMM_ERROR_SELECT_PROBE;

            switch (m_currWPCERR)
            {
                case WPC_ERROR.EB_NO_ERROR:
                    return CMM_ERROR.EB_NO_ERROR;

                case WPC_ERROR.EB_STOP_REQUEST:
                    return CMM_ERROR.CMM_ERROR_NONE;

                case WPC_ERROR.EB_EXTENSOMETER_BREAK:
                    return CMM_ERROR.CMM_ERROR_XTM;

                case WPC_ERROR.EB_WPC_PF_ERROR:
                    return CMM_ERROR.CMM_ERROR_POWER_LINE;

                case WPC_ERROR.EB_TUBE_BREAK:
                case WPC_ERROR.EB_TUBE_SHORTED:
                case WPC_ERROR.EB_TUBE_CYCLING:
                    return CMM_ERROR.CMM_ERROR_TUBE;

                case WPC_ERROR.EB_LETHAL:
                case WPC_ERROR.EB_CONFIG_ERROR:
                case WPC_ERROR.EB_RESET_REQUIRED:
                    return CMM_ERROR.CMM_ERROR_CONTROLLER_PROBLEM;

                case WPC_ERROR.EB_LASER_MOVE_WITHOUT_POINT_CANCELLED:
                case WPC_ERROR.EB_LASER_TIMEOUT_CANCELLED:
                    return CMM_ERROR.CMM_ERROR_SCAN_UNLOCK;

                // A trip outside a probe-head rotation means a probe selection problem. During a
                // rotation it is ignored in automatic mode and reported as generic otherwise.
                case WPC_ERROR.EB_TRIP:
                    if (m_PHRotInProgress == false)
                        return CMM_ERROR.CMM_ERROR_SELECT_PROBE;
                    if (m_AutoEnabled == false)
                        return CMM_ERROR.CMM_ERROR_GENERIC;
                    return CMM_ERROR.CMM_ERROR_NONE;

                case WPC_ERROR.EB_AXIS_LIMIT:
                    return CMM_ERROR.CMM_ERROR_AXIS_LIMIT;

                case WPC_ERROR.EB_HARD_STOP:
                    return CMM_ERROR.CMM_ERROR_EMERGENCY_STOP;

                case WPC_ERROR.EB_PLATFORM_UNAVAILABLE:
                    return CMM_ERROR.CMM_ERROR_TEMPERATURE_IN_CONTROLLER;

                case WPC_ERROR.EB_TRIP_UNAVAIL:
                    return CMM_ERROR.CMM_ERROR_INSIDE_TEMP_TOO_HIGH;

                case WPC_ERROR.EB_STANDBY:
                    return CMM_ERROR.CMM_ERROR_SYSTEM_IN_STANDBY;

                case WPC_ERROR.EB_MCC_COMMS:
                    return CMM_ERROR.CMM_ERROR_HOME_LOST;

                case WPC_ERROR.EB_PH3_TORQUE:
                    return CMM_ERROR.CMM_ERROR_PH_TORQUE;

                case WPC_ERROR.EW_ONE_OR_MORE_PROBES_NOT_READY:
                    return CMM_ERROR.CMM_ERROR_FALL_PROTECT;

                case WPC_ERROR.EB_PROBE_LOCKED:
                    return CMM_ERROR.CMM_ERROR_PROBE_LOCKED;

                case WPC_ERROR.EB_CHANGE_OF_AIR_ERROR:
                    return CMM_ERROR.CMM_ERROR_AIR_PRESSURE;

                case WPC_ERROR.EB_FABRICATION_TEMP_UNAVAILABLE:
                    return CMM_ERROR.CMM_ERROR_FABRICATION_TEMP;

                case WPC_ERROR.EB_SAFE_CUSTOMER_INTERFACE:
                    return CMM_ERROR.CMM_ERROR_SAFE_CUSTOMER_INTERFACE;

                default:
                    trace(true, "WPC_CMM.wpcGetError", "EB_GENERIC_ERROR.  WPC_ERROR=" + m_currWPCERR);
                    return CMM_ERROR.CMM_ERROR_GENERIC;
            }
        }

        /// <summary>
        /// Always returns probe index 0.
        /// </summary>
        private int getActiveProbe()
        {
            return 0;
        }

        /// <summary>
        /// Fills only X, Y and Z of pnt from a fresh status read. Other fields of pnt are left as
        /// they were, and nothing is changed when false is returned.
        /// </summary>
        public bool wpcGetCurrentPoint(ref tCmcPosition pnt)
        {
            if (cmcGetStatus == null)
            {
                trace(true, "WPC_CMM.wpcGetCurrentPoint", "problem in event setup!");
                return false;
            }

            tCmcStatus status = new tCmcStatus();
            if (!wpcInterface.wpcGetStatus(ref status, cmcGetStatus))
            {
                trace(true, "WPC_CMM.wpcGetCurrentPoint", "problem getting controller status!");
                return false;
            }

            pnt.X = status.X;
            pnt.Y = status.Y;
            pnt.Z = status.Z;

            return true;
        }

        /// <summary>
        /// Sends a raw command string to the controller. The reply is received into a local and
        /// dropped, so the result only tells whether the exchange succeeded.
        /// </summary>
        public bool wpcSendCmd(string cmd)
        {
            string tv = null;
            if (m_currCMMERR == CMM_ERROR.CMM_ERROR_LINE_DOWN)
            {
                trace(true, "WPC_CMM.wpcSendCmd", "communication problem!");
                return false;
            }
            if (cmcControllerSend == null)
            {
                trace(true, "WPC_CMM.wpcSendCmd", "problem in event setup!");
                return false;
            }

            if (!wpcInterface.wpcSend(cmd, ref tv, cmcControllerSend))
            {
                trace(true, "WPC_CMM.wpcSendCmd", "problem communicating!");
                return false;
            }

            return true;
        }

        /// <summary>
        /// Passes mps and count through by reference, so the interface call may update them. Like
        /// the wrappers below, it returns false without tracing while the line is down, then checks
        /// its delegate.
        /// </summary>
        public bool CmmSendMoves(ref tMovePoint[] mps, ref int count)
        {
            if (m_currCMMERR == CMM_ERROR.CMM_ERROR_LINE_DOWN)
                return false;

            if (cmcSetMoves == null)
            {
                trace(true, "WPC_CMM.CmmSendMoves", "problem in event setup!");
                return false;
            }

            if (!wpcInterface.wpcSetMoves(ref mps, ref count, cmcSetMoves))
            {
                trace(true, "WPC_CMM.CmmSendMoves", "problem communicating!");
                return false;
            }

            return true;
        }

        /// <summary>
        /// Locks or unlocks the controller's move buffer. It returns false while the line is down,
        /// when the delegate is missing, or when the call fails.
        /// </summary>
        public bool CmmSetMovesBufferLocked(bool value)
        {
            if (m_currCMMERR == CMM_ERROR.CMM_ERROR_LINE_DOWN)
                return false;

            if (cmcSetMovesBufferLocked == null)
            {
                trace(true, "WPC_CMM.CmmSetMovesBufferLocked", "problem in event setup!");
                return false;
            }

            if (!wpcInterface.wpcSetMovesBufferLocked(value, cmcSetMovesBufferLocked))
            {
                trace(true, "WPC_CMM.CmmSendMovesBufferLocked", "problem communicating!");
                return false;
            }

            return true;
        }

        /// <summary>
        /// Sets or clears the end-of-sequence marker on the controller. It fails in the same order
        /// of checks as the other wrappers.
        /// </summary>
        public bool CmmSetEndOfSequence(bool value)
        {
            if (m_currCMMERR == CMM_ERROR.CMM_ERROR_LINE_DOWN)
                return false;

            if (cmcSetEndOfSequence == null)
            {
                trace(true, "WPC_CMM.CmmSetEndOfSequence", "problem in event setup!");
                return false;
            }

            if (!wpcInterface.wpcSetEndOfSequence(value, cmcSetEndOfSequence))
            {
                trace(true, "WPC_CMM.CmmSetEndOfSequence", "problem communicating!");
                return false;
            }

            return true;
        }

        /// <summary>
        /// Reads probe points into pps and count by reference. On false, their contents depend on
        /// how far the interface call got.
        /// </summary>
        public bool CmmGetProbePoints(ref tProbePoint[] pps, ref int count)
        {
            if (m_currCMMERR == CMM_ERROR.CMM_ERROR_LINE_DOWN)
                return false;

            if (cmcGetProbePoints == null)
            {
                trace(true, "WPC_CMM.CmmGetProbePoints", "problem in event setup!");
                return false;
            }

            if (!wpcInterface.wpcGetProbePoints(ref pps, ref count, cmcGetProbePoints))
            {
                trace(true, "WPC_CMM.CmmGetProbePoints", "problem communicating!");
                return false;
            }

            return true;
        }
    }

}
