/*
 * Manages the coordinate measuring machine's session lifecycle and starts homing and calibration,
 * on top of wpcInterface and a set of delegate fields that the host wires up through events.
 * CmmInit must succeed before anything else: every other method returns CMC_NOT_INITIALIZED while
 * m_CmmInit is false. CmmInit checks the handlers, reads the config, initializes the devices,
 * seeds the previous and current status fields, optionally starts a probe head and then starts a
 * named polling thread. CmmClose undoes this in reverse. The home and calibrate methods check
 * their preconditions, send the request and then mark the job pending by setting an in-progress
 * flag, which the abort methods clear.
 */
using System;
using System.Linq;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Diagnostics;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Server.Calibration;
using System.Threading;

namespace Vallerix.Cmm.Server.Devices
{
	public partial class WPC_CMM : IWPC_CMM
	{
        #region Events

        /// <summary>
        /// Each accessor adds and removes subscribers on a private delegate field rather than on a
        /// compiler-generated backing store, so this class can null-check and invoke those fields
        /// directly.
        /// </summary>
        public event d_GetDefaultMatrix o_GetDefaultMatrix { add { getDefaultMatrix += value; } remove { getDefaultMatrix -= value; } }
        /// <summary>
        /// These are Func delegates, so if several handlers subscribe, invoking the field returns
        /// only the last handler's result code.
        /// </summary>
        public event Func<tISO10360Config, tTool, tCmcPosition, ISO10360_RETURN_CODE> o_ExecuteISO10360Test { add { iso10360Handler += value; } remove { iso10360Handler -= value; } }
		public event Func<tZRZConfig, tTool, tCmcPosition, ZRZ_RETURN_CODE> o_ExecuteZRZTest { add { zrzHandler += value; } remove { zrzHandler -= value; } }

        public event Action o_Start { add { onStart += value; } remove { onStart -= value; } }
        public event Action o_Stop { add { onStop += value; } remove { onStop -= value; } }

		/// <summary>
		/// Returns true only once the polling thread has started. Every early false return leaves
		/// m_CmmInit as it was, and a failed wpcInit leaves it false, so CmmInit can be called
		/// again.
		/// </summary>
		private bool CmmInit()
		{
            #region Check setup
            // this is the first event handle that needs to be registered in the order of
            // initialization as mandated by the Controller - check!

            if ((cmcStartSession == null)||
                (cmcEndSession == null)||
                (cmcSetProp == null)||
                (cmcGetProp == null)||
                (cmcGetStatus == null)||
                (onHomeStatus == null)||
                (onCalibStatus == null)||
                (onAlignment == null)
                )
            {
                // All eight delegates are needed later in this method or are passed into wpcInit,
                // so any missing one aborts initialization before any device is touched.
                trace(true, "WPC_CMM.CmmInit", "problem in event setup!");
                return false;
            }
            #endregion 

            // A second call while the session is open is refused without changing state; CmmClose
            // clears m_CmmInit so the session can be opened again.
            if (m_CmmInit)
			{
				trace(true, "WPC_CMM.CmmInit", "already initialized!");
				return false;
			}

            // Fills m_cmmConf and m_ActiveTool by ref. The connection type, IsPHAttached and the
            // tool's probe head C angle used below all come from here.
            if (!wpcInterface.wpcConfig(ref m_cmmConf, ref m_ActiveTool))
            {
				trace(true, "WPC_CMM.CmmInit", "error reading configuration!");
				return false;
			}

            // The session and property delegates are passed in so that wpcInit can drive the
            // controller through them.
            m_CmmInit = wpcInterface.wpcInit(ref m_cmmConf, cmcStartSession, cmcEndSession, cmcSetProp, cmcGetProp);

            if (!m_CmmInit)
            {
				trace(true, "WPC_CMM.CmmInit", "error during initialization of connected devices!");
				return false;
			}

            // A serial connection gets RS232_ADDITIONAL_TIME_FACTOR; every other connection type
            // uses a factor of 1.
            if (m_cmmConf.connection == WPC_CONNECTION.CONN_RS232)
            {
                m_TimeFactor = RS232_ADDITIONAL_TIME_FACTOR;
            }
            else
            {
                m_TimeFactor = 1;
            }

            // Seeds the previous-state fields (mode, error, home status, an all-zero position,
            // calibration status) so later comparisons start from known values.
            m_prevWPCMode = CMM_MODES.CM_XXX_UNKNOWN;
            m_prevWPCERR = WPC_ERROR.WPC_ERROR_NULL;

            m_prevSTS = CMM_HOME_STATUS.CMM_HOME_STS_PASSIVE;

            m_prevPOS = new tCmcPosition
            {
                X = 0,
                Y = 0,
                Z = 0,
                R = 0,
                X2 = 0,
                Y2 = 0
            };

            m_prevCalibSTS = CMM_CALIB_STATUS.CMM_CALIB_STS_PASSIVE;

			tCmcStatus currentStatus;
			currentStatus = new tCmcStatus();

			// If the status read fails, m_currSTS keeps whatever value it already had, and
			// currentStatus stays freshly constructed for the mode check further down.
			if (wpcInterface.wpcGetStatus(ref currentStatus, cmcGetStatus))
			{
                if (currentStatus.IsHomed)
				{
                    m_prevSTS = CMM_HOME_STATUS.CMM_HOME_STS_PASSIVE;
                    m_currSTS = CMM_HOME_STATUS.CMM_HOME_STS_HOMED;
                }
                else
				{
                    m_prevSTS = CMM_HOME_STATUS.CMM_HOME_STS_PASSIVE;
                    m_currSTS = CMM_HOME_STATUS.CMM_HOME_STS_PASSIVE;
                }
            }

            // Raised whether or not the status read succeeded, so the host always receives an
            // initial home status.
            onHomeStatus(m_currSTS);

			CNC_Init();

			PH_POSITION posPH;
            PH_ERROR errPH;
            // The handlers are attached before i_Start so that no probe-head event raised while
            // starting is missed.
            if (m_cmmConf.IsPHAttached)
			{
				m_PH = new WPC_PH();
                m_PH.o_Aborted += new Action<CMM_ABORT_STATUS>(m_PH_o_Aborted);
                m_PH.o_PHEndRotation += new Action<PH_ERROR>(m_PH_o_PHEndRotation);
                m_PH.o_PHStatus += new Action<PH_STATUS>(m_PH_o_PHStatus);
                m_PH.o_PH_Send += new d_Cmc_ProbeHead_Send(m_PH_o_Send);

                m_PH.i_Start();
                if (m_PH.i_StartSession() == RETURN_CODE.SUCCESS)
				{
                    posPH = new PH_POSITION();
                    if (m_PH.i_GetActualPosition(ref posPH) == RETURN_CODE.SUCCESS)
                    {
						trace(true, "WPC_CMM.CmmInit", "Read PH alignment A=" + posPH.A + ", B=" + posPH.B);

                        // A and B come from the head's actual position; C comes from the
                        // configured active tool.
                        onAlignment(
						    new tAlignment
							{
                                A = posPH.A,
								B = posPH.B,
								C = m_ActiveTool.ProbeHead.C
							}
						    );

                        m_IsToolAligned = CMM_ALIGN_STATUS.CMM_ALIGN_STS_SUCCESS;
                        onAlignStatus(m_IsToolAligned, PH_ERROR.PH_ERROR_SUCCESS);
					}
					else
                    {
						trace(true, "WPC_CMM.CmmInit", "Failed to read PH alignment, send appropriate error!");
                        // Preset so that a read failure is reported if i_GetError does not
                        // overwrite it. Whether the reported alignment status is success or failed
                        // depends only on whether i_GetError itself succeeds.
                        errPH = PH_ERROR.PH_ERROR_READ_POSITION_FAILED;
						
                        if (m_PH.i_GetError(ref errPH) == RETURN_CODE.SUCCESS)
						{
                            m_IsToolAligned = CMM_ALIGN_STATUS.CMM_ALIGN_STS_SUCCESS;
                            onAlignStatus(m_IsToolAligned, errPH);
                        }
						else
						{
                            m_IsToolAligned = CMM_ALIGN_STATUS.CMM_ALIGN_STS_FAILED;
                            onAlignStatus(m_IsToolAligned, errPH);
                        }
                    }
                }
				else
				{
					// A failed session start is only traced; initialization goes on with m_PH
					// already created and started.
					trace(true, "WPC_CMM.CmmInit", "Failed to start PH session!");
				}
            }
			else
			{
				m_PH = null;
			}

			m_Tools = new WPC_TOOLS();

			m_ActiveProbe = getActiveProbe();

            // Whatever alignment status the probe-head branch set is reset to failed here, before
            // CmmSetToolConfig runs with false.
            m_IsToolAligned = CMM_ALIGN_STATUS.CMM_ALIGN_STS_FAILED;
            CmmSetToolConfig(m_ActiveTool, false);

            m_currWPCMode = CMM_MODES.CM_XXX_UNKNOWN;
			
			m_HomeInProcess = false;
            m_CalibInProgress = false;
            m_PHRotInProgress = false;
			// Auto mode is derived from the mode number in currentStatus, which is still freshly
			// constructed if the status read above failed.
			m_AutoEnabled = (wpcGetCmmMode(currentStatus.ModeNumber) == SERVER_CMM_MODE.MODE_AUTO);
            m_StopFlag = false;

            // Started last, once every field above has been assigned.
            m_tmrPolling = new System.Threading.Thread(new System.Threading.ThreadStart(m_tmrPolling_TimerExpired));
            m_tmrPolling.Name = "Vallerix.Cmm.Server.CMM.StatusPoll";
            m_tmrPolling.Start();

            return true;
		}

        private void m_PH_o_Aborted(CMM_ABORT_STATUS obj)
        {
            // Abort statuses from the probe head are only queued on abortQ; this handler takes no
            // other action.
            abortQ.Enqueue(obj);
        }

        private void m_PH_o_PHStatus(PH_STATUS obj)
        {
        }

        /// <summary>
        /// Clears the rotation flag for every result, failures included; only non-success results
        /// are traced.
        /// </summary>
        private void m_PH_o_PHEndRotation(PH_ERROR obj)
        {
            m_PHRotInProgress = false;

            if (obj != PH_ERROR.PH_ERROR_SUCCESS)
            {
                trace(true, "WPC_CMM.m_PH_o_PHEndRotation", "Error (" + obj.ToString() + ")");
            }
        }

        private tResponse m_PH_o_Send(string command, ref string response)
        {
            // Probe-head commands go out through the host's cmcProbeHeadSend delegate, and its
            // response is written back through the same ref string.
            return cmcProbeHeadSend(command, ref response);
        }

		/// <summary>
		/// Shuts down in a fixed order: stop and join the polling thread, reset the flags,
		/// terminate the CNC, tear down the probe head, then end the controller session. It returns
		/// SUCCESS even when ending the session reports an error.
		/// </summary>
		private RETURN_CODE CmmClose()
		{
            #region Check setup
            // most events are not used so we need to check just a few and any of them can cause the linkage 
            // problem but none of them is more critical than others ...

            if (cmcEndSession == null)
            {
                trace(true, "WPC_CMM.CmmClose", "problem in event setup!");
                return RETURN_CODE.SERVER_ERROR;
            }
            #endregion

            if (!m_CmmInit)
			{
				return RETURN_CODE.CMC_NOT_INITIALIZED;
			}

			// The stop flag is set before Join, so the polling thread can finish on its own. Join
			// waits up to 10000 ms, that is 10 s, before Abort is tried.
			m_StopFlag = true;

			if (m_tmrPolling != null)
			{
				m_tmrPolling.Join(10000);
				if (m_tmrPolling.IsAlive)
				{
					m_tmrPolling.Abort();
				}
				m_tmrPolling = null;
			}

			m_JoystickEnabled = false;
			m_AutoEnabled = false;
			m_OpticalEnabled = false;

			m_HomeInProcess = false;
			m_CalibInProgress = false;

            m_currWPCERR = WPC_ERROR.WPC_ERROR_NR_NULL;
            m_currCMMERR = CMM_ERROR.CMM_ERROR_NUMBER_NULL;

			CNC_Terminate();

			if (m_PH != null)
			{
				m_PH.i_EndSession();
				m_PH.i_Stop();
                // Removing handlers with new delegate instances works because delegate equality
                // compares the target object and the method.
                m_PH.o_Aborted -= new Action<CMM_ABORT_STATUS>(m_PH_o_Aborted);
                m_PH.o_PHEndRotation -= new Action<PH_ERROR>(m_PH_o_PHEndRotation);
                m_PH.o_PHStatus -= new Action<PH_STATUS>(m_PH_o_PHStatus);
                m_PH.o_PH_Send -= new d_Cmc_ProbeHead_Send(m_PH_o_Send);
                m_PH = null;
			}

            // Final events call - end test session
            // this is the first event handle that needs to be called in the order of
            // initialization as mandated by the Controller - if this one fails, others fail as well
            if (cmcEndSession().Code < 0)
            {
                // A negative end-session code is only traced; m_CmmInit is still cleared and the
                // method reports SUCCESS.
                trace(true, "WPC_CMM.CmmClose", "problem in event setup!");
            }

			m_CmmInit = false;

			return RETURN_CODE.SUCCESS;
		}

		/// <summary>
		/// Accepts a home request only when no homing is active, the status can be read, the
		/// machine is not moving with an empty command queue, and no WPC error is set. For example,
		/// IsMoving true with two queued commands still passes.
		/// </summary>
		private RETURN_CODE CmmHome()
		{
            #region Check setup
            if ((cmcGetStatus == null)||(cmcSetMode == null))
            {
                trace(true, "WPC_CMM.CmmHome", "problem in event setup!");
                return RETURN_CODE.SERVER_ERROR;
            }
            #endregion

            if (!m_CmmInit)
			{
				return RETURN_CODE.CMC_NOT_INITIALIZED;
			}

			if (wpcInterface == null)
			{
				return RETURN_CODE.CMC_NOT_INITIALIZED;
			}

			if (m_HomeInProcess)
			{
				trace(true, "WPC_CMM.CmmHome", "CMM still homing!");
				return RETURN_CODE.CMC_BUSY;
			}

			tCmcStatus currentStatus;
			currentStatus = new tCmcStatus();
			if (!wpcInterface.wpcGetStatus(ref currentStatus, cmcGetStatus))
			{
				trace(true, "WPC_CMM.CmmHome", "could not retrieve controller status!");
				return RETURN_CODE.CMC_BUSY;
			}

			if (currentStatus.IsMoving&&(m_CMDqueue.Count == 0))
			{
				trace(true, "WPC_CMM.CmmHome", "CMM still moving!");
				return RETURN_CODE.CMC_BUSY;
			}

			if (m_currWPCERR != WPC_ERROR.WPC_ERROR_NR_NULL)
			{
				trace(true, "WPC_CMM.CmmHome", "WPC error: !" + m_currWPCERR);
				return RETURN_CODE.CMC_BUSY;
			}

			// The return value of wpcSetMode is not checked; home status goes to pending and
			// m_HomeInProcess is set as soon as the request is issued.
			wpcInterface.wpcSetMode(CMM_MODES.CM_003_HOME, cmcSetMode);

            m_currSTS = CMM_HOME_STATUS.CMM_HOME_STS_PENDING;
			m_HomeInProcess = true;

			return RETURN_CODE.SUCCESS;
		}

		private RETURN_CODE CmmAbortHome()
		{
			// Sends nothing to the controller; it only clears m_HomeInProcess and reports ABORTED.
			// CMC_NOT_INITIALIZED is also returned when no homing is active.
			if (!m_CmmInit)
			{
				trace(true, "WPC_CMM.CmmAbortHome", "CMM not initialized!");
				return RETURN_CODE.CMC_NOT_INITIALIZED;
			}

			if (!m_HomeInProcess)
			{
				trace(true, "WPC_CMM.CmmAbortHome", "no homing active!");
				return RETURN_CODE.CMC_NOT_INITIALIZED;
			}

			m_HomeInProcess = false;

            m_currSTS = CMM_HOME_STATUS.CMM_HOME_STS_ABORTED;
			
			return RETURN_CODE.SUCCESS;
		}

        private RETURN_CODE CmmAbortCalib()
        {
            #region Check setup
            // abortHandler is required because it is called after the user-stop mode has been
            // commanded.
            if (abortHandler == null)
            {
                trace(true, "WPC_CMM.CmmAbortCalib", "problem in event setup!");
                return RETURN_CODE.SERVER_ERROR;
            }
            #endregion

            if (!m_CmmInit)
            {
                trace(true, "WPC_CMM.CmmAbortCalib", "CMM not initialized!");
                return RETURN_CODE.CMC_NOT_INITIALIZED;
            }

            if (!m_CalibInProgress)
            {
                trace(true, "WPC_CMM.CmmAbortCalib", "no homing active!");
                return RETURN_CODE.CMC_NOT_INITIALIZED;
            }

            // If user stop cannot be set, abortHandler is not called and m_CalibInProgress stays
            // true.
            if (i_SetMode(CMM_MODES.CM_010_USER_STOP) != RETURN_CODE.SUCCESS)
            {
                trace(true, "WPC_CMM.CmmAbortCalib", "could not command user stop mode!");
                return RETURN_CODE.CMC_NOT_INITIALIZED;
            }

            abortHandler();

            m_CalibInProgress = false;
            m_currCalibSTS = CMM_CALIB_STATUS.CMM_CALIB_STS_ABORTED;
            return RETURN_CODE.SUCCESS;
        }

		/// <summary>
		/// qualify selects the trace prefix and which of the two handlers receives the request, but
		/// both handlers must be registered either way.
		/// </summary>
		private RETURN_CODE CmmCalibrate(tCalibrationConfig config, bool qualify)
		{
            string source = "WPC_CMM.CmmCalibrate: ";
            if (qualify)
			{
                source = "WPC_CMM.CmmCalibrate(Qualify): ";
            }

            #region Check setup
            if ((cmcGetStatus == null)||(calibrateHandler == null)||(qualifyHandler == null)||(cmcSetProp == null))
			{
                trace(true, source, "problem in event setup!");
				return RETURN_CODE.SERVER_ERROR;
			}
            #endregion

            if (!m_CmmInit)
			{
				return RETURN_CODE.CMC_NOT_INITIALIZED;
			}

			if (m_CalibInProgress)
			{
                trace(true, source, "CMM still calibrating!");
				return RETURN_CODE.CMC_BUSY;
			}

			tCmcStatus cmmStatus;
			cmmStatus = new tCmcStatus();
            if (!wpcInterface.wpcGetStatus(ref cmmStatus, cmcGetStatus))
            {
                trace(true, source, "could not retrieve controller status!");
                return RETURN_CODE.CMC_BUSY;
            }

			// Same movement rule as CmmHome: motion is tolerated only while commands are queued.
			if (cmmStatus.IsMoving&&(m_CMDqueue.Count == 0))
			{
                trace(true, source, "CMM still moving!");
				return RETURN_CODE.CMC_BUSY;
			}

			if (m_currWPCERR != WPC_ERROR.WPC_ERROR_NR_NULL)
			{
                trace(true, source, "WPC error: !" + m_currWPCERR);
				return RETURN_CODE.CMC_BUSY;
			}

			if (m_Tools == null)
			{
                trace(true, source, "problem checking tool setup!");
                return RETURN_CODE.CMC_BUSY;
			}

			// The active tool must meet the requirements that WPC_TOOLS checks against the current
			// configuration.
			if (!m_Tools.CheckToolRequirements(m_ActiveTool.Tool, m_cmmConf))
			{
                trace(true, source, " error in tool setup!");
				return RETURN_CODE.CMC_BUSY;
			}

			string response = "";
			// Sent to the controller once these checks pass, even if the alignment or sphere check
			// below then returns busy; the response is not examined.
			wpcInterface.wpcSend("M617=0", ref response, cmcControllerSend);

			// The tool has to be aligned
            if (m_cmmConf.IsPHAttached)
            {
                // Alignment is required only when a probe head is attached.
                if (m_IsToolAligned != CMM_ALIGN_STATUS.CMM_ALIGN_STS_SUCCESS)
                {
                    trace(true, source, "tool has not been aligned!");
                    return RETURN_CODE.CMC_BUSY;
                }
            }
            
            if (!qualify)
			{
				// The tool is copied field by field without TipRadius, and the position carries
				// only X, Y, Z and R from the status read above.
				calibrateHandler(
                    config,
					new tTool
					{
						MachineMatrix = m_ActiveTool.Tool.MachineMatrix,
						CompensationMatrix = m_ActiveTool.Tool.CompensationMatrix,
						Offset = m_ActiveTool.Tool.Offset,
						
						ModuleType = m_ActiveTool.Tool.ModuleType,
						PrimaryDirection = m_ActiveTool.Tool.PrimaryDirection,
						SecondaryDirection = m_ActiveTool.Tool.SecondaryDirection,
						TertiaryDirection = m_ActiveTool.Tool.TertiaryDirection
					},
					new tCmcPosition
					{
						X = cmmStatus.X,
						Y = cmmStatus.Y,
						Z = cmmStatus.Z,
						R = cmmStatus.R
					}
				);
			}
			else
			{
                // Qualification needs a sphere center from an earlier calibration, and unlike
                // calibration it also passes the tool's TipRadius.
                if (!config.Sphere.IsSphereCenterDefined)
                {
                    trace(true, source, " sphere center is not defined! Please do a calibration first.");
                    return RETURN_CODE.CMC_BUSY;
                }

				qualifyHandler(
                    config,
					new tTool
					{
						MachineMatrix = m_ActiveTool.Tool.MachineMatrix,
						CompensationMatrix = m_ActiveTool.Tool.CompensationMatrix,
						Offset = m_ActiveTool.Tool.Offset,
						
						ModuleType = m_ActiveTool.Tool.ModuleType,
						PrimaryDirection = m_ActiveTool.Tool.PrimaryDirection,
						SecondaryDirection = m_ActiveTool.Tool.SecondaryDirection,
						TertiaryDirection = m_ActiveTool.Tool.TertiaryDirection,

                        TipRadius = m_ActiveTool.Tool.TipRadius
					},
					new tCmcPosition
					{
						X = cmmStatus.X,
						Y = cmmStatus.Y,
						Z = cmmStatus.Z,
						R = cmmStatus.R
					}
				);
			}

            // The handler has already been called, so the pending status and in-progress flag are
            // set only after the request has been handed off.
            m_currCalibSTS = CMM_CALIB_STATUS.CMM_CALIB_STS_PENDING;
			m_CalibInProgress = true;

			return RETURN_CODE.SUCCESS;
		}

		#endregion
	}
}
