#define DRIVER_V4

using Vallerix.Cmm.Driver.Devices;
using Vallerix.Cmm.Server.Calibration;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Diagnostics;
using System;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

using Vallerix.Cmm.Driver.Interface;

#if DRIVER_V5
using Vallerix.Cmm.Driver.Interface;
#if NOT_INTERFACE_V4
using INTERFACE = Vallerix.Cmm.Driver.Interface;
#else
using static Vallerix.Cmm.Driver.Interface.v400;
using INTERFACE = Vallerix.Cmm.Driver.Interface.v400;
#endif

#else
using INTERFACE = Vallerix.Cmm.Driver.Interface.v400;
using CMC_STATUS = Vallerix.Cmm.Driver.Interface.v400.tCmcStatus;
using PROPERTY = Vallerix.Cmm.Driver.Interface.v400.tProperty;
using POSITION = Vallerix.Cmm.Server.Devices.Interface.tCmcPosition;
using DEFLECTION = Vallerix.Cmm.Driver.Interface.v400.tDeflection;
using PROBE_POINT = Vallerix.Cmm.Driver.Interface.v400.tProbePoint;
#endif

namespace Vallerix.Cmm.Server.Devices
{
    public partial class WPC_CMM : IWPC_CMM
    {

        #region Calibration Routines
        /// <summary>
        /// Execute a volumetric compensation measurement in the range defined by the configuration
        /// </summary>
        /// <param name="config"></param>
        /// <returns></returns>
        private RETURN_CODE CmmValidate(tValidationConfig config)
        {
            string title = "WPC_CMM.CmmValidate: ";

            // check all interfaces are setup
            if( cmcGetStatus == null || 
                validateHandler == null ||
                cmcSetProp == null)
            {
                trace(true, title, "problem in event setup!");
                return RETURN_CODE.FAILED;
            }

            if (!m_CmmInit)
            {
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            if (m_CalibInProgress)
            {
                trace(true, title, "CMM still calibrating!");
                return RETURN_CODE.CMM_BUSY;
            }

            CMC_STATUS sts = new CMC_STATUS();
            if (!wpcInterface.wpcGetStatus(ref sts, cmcGetStatus))
            {
                trace(true, title, "could not retrieve controller status!");
                return RETURN_CODE.CMM_BUSY;
            }

            if (sts.IsMoving && m_CMDqueue.Count == 0)
            {
                trace(true, title, "CMM still moving!");
                return RETURN_CODE.CMM_BUSY;
            }

            if (m_currWPCERR != WPC_ERROR.WPC_ERROR_NONE)
            {
                trace(true, title, "WPC error: !" + m_currWPCERR);
                return RETURN_CODE.CMM_BUSY;
            }

            // Check tool setup
            if (m_Tools == null)
            {
                trace(true, title, "problem checking tool setup!");
                return RETURN_CODE.CMM_BUSY;
            }
            if (!m_Tools.CheckToolRequirements(m_ActiveTool.Tool, m_cmmConf))
            {
                trace(true, title, " error in tool setup!");
                return RETURN_CODE.CMM_BUSY;
            }

            if (m_cmmConf.IsPHAttached && m_IsToolAligned != CMM_ALIGN_STATUS.ALIGNED)
            {
                trace(true, title, "tool has not been aligned!");
                return RETURN_CODE.CMM_BUSY;
            }

            validateHandler(config,
                            new tTool()
                            {
                                MachineMatrix = m_ActiveTool.Tool.MachineMatrix,
                                CompensationMatrix = m_ActiveTool.Tool.CompensationMatrix,
                                HomeOffset = m_ActiveTool.Tool.HomeOffset,
                                Offset = m_ActiveTool.Tool.Offset,
                                ModuleType = m_ActiveTool.Tool.ModuleType,
                                PrimaryDirection = m_ActiveTool.Tool.PrimaryDirection,
                                SecondaryDirection = m_ActiveTool.Tool.SecondaryDirection,
                                TertiaryDirection = m_ActiveTool.Tool.TertiaryDirection,
                                TipRadius = m_ActiveTool.Tool.TipRadius
                            },
                            new tCmcPosition()
                            {
                                X = sts.X,
                                Y = sts.Y,
                                Z = sts.Z,
                                R = sts.R
                            });

            m_currCalibSTS = CMM_CALIB_STATUS.IN_PROGRESS;
            m_CalibInProgress = true;

            return RETURN_CODE.SUCCESS;

        }

        /// <summary>
        /// Execute an ISO 10360 Workflow in the range defined by the configuration
        /// </summary>
        /// <param name="config"></param>
        /// <returns></returns>
        private RETURN_CODE CmmExecuteISO10360Test(tISO10360Config config)
        {
            string title = "WPC_CMM.CmmExecuteISO10360Test: ";

            // check all interfaces are setup
            if (cmcGetStatus == null ||
                iso10360Handler == null)
            {
                trace(true, title, "problem in event setup!");
                return RETURN_CODE.FAILED;
            }

            if (!m_CmmInit)
            {
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            if (m_CalibInProgress)
            {
                trace(true, title, "CMM still measuring!");
                return RETURN_CODE.CMM_BUSY;
            }

            CMC_STATUS sts = new CMC_STATUS();
            if (!wpcInterface.wpcGetStatus(ref sts, cmcGetStatus))
            {
                trace(true, title, "could not retrieve controller status!");
                return RETURN_CODE.CMM_BUSY;
            }

            if (sts.IsMoving && m_CMDqueue.Count == 0)
            {
                trace(true, title, "CMM still moving!");
                return RETURN_CODE.CMM_BUSY;
            }

            if (m_currWPCERR != WPC_ERROR.WPC_ERROR_NONE)
            {
                trace(true, title, "WPC error: !" + m_currWPCERR);
                return RETURN_CODE.CMM_BUSY;
            }

            // Check tool setup
            if (m_Tools == null)
            {
                trace(true, title, "problem checking tool setup!");
                return RETURN_CODE.CMM_BUSY;
            }
            if (!m_Tools.CheckToolRequirements(m_ActiveTool.Tool, m_cmmConf))
            {
                trace(true, title, " error in tool setup!");
                return RETURN_CODE.CMM_BUSY;
            }

            if (m_cmmConf.IsPHAttached && m_IsToolAligned != CMM_ALIGN_STATUS.ALIGNED)
            {
                trace(true, title, "tool has not been aligned!");
                return RETURN_CODE.CMM_BUSY;
            }

            iso10360Handler(config,
                            new tTool()
                            {
                                MachineMatrix = m_ActiveTool.Tool.MachineMatrix,
                                CompensationMatrix = m_ActiveTool.Tool.CompensationMatrix,
                                HomeOffset = m_ActiveTool.Tool.HomeOffset,
                                Offset = m_ActiveTool.Tool.Offset,
                                ModuleType = m_ActiveTool.Tool.ModuleType,
                                PrimaryDirection = m_ActiveTool.Tool.PrimaryDirection,
                                SecondaryDirection = m_ActiveTool.Tool.SecondaryDirection,
                                TertiaryDirection = m_ActiveTool.Tool.TertiaryDirection,
                                TipRadius = m_ActiveTool.Tool.TipRadius
                            },
                            new tCmcPosition()
                            {
                                X = sts.X,
                                Y = sts.Y,
                                Z = sts.Z,
                                R = sts.R
                            });

            m_currCalibSTS = CMM_CALIB_STATUS.IN_PROGRESS;
            m_CalibInProgress = true;

            return RETURN_CODE.SUCCESS;

        }

        /// <summary>
        /// Execute a ZRZ test in the range defined by the configuration
        /// </summary>
        /// <param name="config"></param>
        /// <returns></returns>
        private RETURN_CODE CmmExecuteZRZTest(tZRZConfig config)
        {
            string title = "WPC_CMM.CmmExecuteZRZTest: ";

            // check all interfaces are setup
            if (cmcGetStatus == null ||
                zrzHandler == null)
            {
                trace(true, title, "problem in event setup!");
                return RETURN_CODE.FAILED;
            }

            if (!m_CmmInit)
            {
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            if (m_CalibInProgress)
            {
                trace(true, title, "CMM still measuring!");
                return RETURN_CODE.CMM_BUSY;
            }

            CMC_STATUS sts = new CMC_STATUS();
            if (!wpcInterface.wpcGetStatus(ref sts, cmcGetStatus))
            {
                trace(true, title, "could not retrieve controller status!");
                return RETURN_CODE.CMM_BUSY;
            }

            if (sts.IsMoving && m_CMDqueue.Count == 0)
            {
                trace(true, title, "CMM still moving!");
                return RETURN_CODE.CMM_BUSY;
            }

            if (m_currWPCERR != WPC_ERROR.WPC_ERROR_NONE)
            {
                trace(true, title, "WPC error: !" + m_currWPCERR);
                return RETURN_CODE.CMM_BUSY;
            }

            // Check tool setup
            if (m_Tools == null)
            {
                trace(true, title, "problem checking tool setup!");
                return RETURN_CODE.CMM_BUSY;
            }
            if (!m_Tools.CheckToolRequirements(m_ActiveTool.Tool, m_cmmConf))
            {
                trace(true, title, " error in tool setup!");
                return RETURN_CODE.CMM_BUSY;
            }

            if (m_cmmConf.IsPHAttached && m_IsToolAligned != CMM_ALIGN_STATUS.ALIGNED)
            {
                trace(true, title, "tool has not been aligned!");
                return RETURN_CODE.CMM_BUSY;
            }

            zrzHandler(config,
                            new tTool()
                            {
                                MachineMatrix = m_ActiveTool.Tool.MachineMatrix,
                                CompensationMatrix = m_ActiveTool.Tool.CompensationMatrix,
                                HomeOffset = m_ActiveTool.Tool.HomeOffset,
                                Offset = m_ActiveTool.Tool.Offset,
                                ModuleType = m_ActiveTool.Tool.ModuleType,
                                PrimaryDirection = m_ActiveTool.Tool.PrimaryDirection,
                                SecondaryDirection = m_ActiveTool.Tool.SecondaryDirection,
                                TertiaryDirection = m_ActiveTool.Tool.TertiaryDirection,
                                TipRadius = m_ActiveTool.Tool.TipRadius
                            },
                            new tCmcPosition()
                            {
                                X = sts.X,
                                Y = sts.Y,
                                Z = sts.Z,
                                R = sts.R
                            });

            m_currCalibSTS = CMM_CALIB_STATUS.IN_PROGRESS;
            m_CalibInProgress = true;

            return RETURN_CODE.SUCCESS;

        }
		
		public void ForceCalibInProgressStatus()
        {
            m_currCalibSTS = CMM_CALIB_STATUS.IN_PROGRESS;
            m_CalibInProgress = true;
        }
		
        /// <summary>
        /// Transform a set of points that were measured with the current tool.  Points have had datum transform applied
        /// </summary>
        /// <param name="uncompensatedPoints"></param>
        /// <param name="compensatedPoints"></param>
        /// <returns></returns>
        private RETURN_CODE CmmTransformPoints(PROBE_POINT[] uncompensatedPoints, ref PROBE_POINT[] compensatedPoints)
        {
            if (transformPoints == null)
            {
                trace(true, "WPC_CMM.CmmTransformPoints", "problem in event setup!");
                return RETURN_CODE.FAILED;
            }

            CALIB_RETURN_CODE result = transformPoints(uncompensatedPoints, ref compensatedPoints);
            if (result != CALIB_RETURN_CODE.SUCCESS)
            {
                trace(true, "WPC_CMM.CmmTransformPoints", "Error=" + result);
                return RETURN_CODE.CMM_BUSY;
            }

            return RETURN_CODE.SUCCESS;
        }


        /// <summary>
        /// Compute the correction for a probe deflection
        /// </summary>
        /// <param name="deflection"></param>
        /// <param name="correction"></param>
        /// <returns></returns>
        private RETURN_CODE CmmTransformDeflection(DEFLECTION deflection, ref tCmcPosition correction)
        {
            if (transformDeflection == null)
            {
                trace(true, "WPC_CMM.CmmTransformDeflection", "problem in event setup!");
                return RETURN_CODE.FAILED;
            }

            CALIB_RETURN_CODE result = transformDeflection(deflection, ref correction);
            if (result != CALIB_RETURN_CODE.SUCCESS)
            {
                trace(true, "WPC_CMM.CmmTransformDeflection", "Error=" + result);
                return RETURN_CODE.CMM_BUSY;
            }
            return RETURN_CODE.SUCCESS;
        }

        /// <summary>
        /// Change the CMM mode on the CMM
        /// </summary>
        /// <param name="mode"></param>
        /// <returns></returns>
        public RETURN_CODE CmmSetMode(INTERFACE.CMM_MODES mode)
        {
            if (cmcSetMode == null)
            {
                trace(true, "WPC_CMM.CmmSetMode", "problem in event setup!");
                return RETURN_CODE.FAILED;
            }

            if (!m_CmmInit)
            {
                trace(true, "WPC_CMM.CmmSetMode", "CMM not initialized!");
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            if (wpcInterface == null)
            {
                trace(true, "WPC_CMM.CmmSetMode", "WPC interface not initialized!");
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            if (!wpcInterface.wpcSetMode(mode, cmcSetMode))
            {
                return RETURN_CODE.CMM_ERR;
            }

            switch (mode)
            {
                case INTERFACE.CMM_MODES.CM_002_CNC:
                case INTERFACE.CMM_MODES.CM_001_JOYSTICK:
                case INTERFACE.CMM_MODES.CM_041_CNC_IMAGE:
                case INTERFACE.CMM_MODES.CM_040_CNC_OPTICAL:
                case INTERFACE.CMM_MODES.CM_042_JOYSTICK_OPTICAL:
                    CMC_STATUS sts = new CMC_STATUS();
                    sts.ModeNumber = (INTERFACE.CMM_MODES)(-1);
                    Stopwatch sw = new Stopwatch();
                    sw.Start();
                    while (sts.ModeNumber != mode)
                    {
                        this.cmcGetStatus(ref sts);
                        System.Threading.Thread.Sleep(PASSIVE_MODE_TIME_FACTOR);
                        if (sw.ElapsedMilliseconds > CHANGE_M949_TIMEOUT)
                        {
                            trace(true, "WPC_CMM.CmmSetMode", "timeout changing mode!");
                            return RETURN_CODE.CMM_TIMEOUT;
                        }
                    }
                    break;
            }
            return RETURN_CODE.SUCCESS;
        }

        /// <summary>
        /// Enable the user (the operator, joystick mode) or, with false, take the machine for the
        /// program's moves (CNC mode), as the calibration and test routines call it
        /// </summary>
        /// <returns></returns>
        private RETURN_CODE CmmEnableUser(bool value, bool force)
        {
            trace(true, "WPC_CMM.CmmEnableUser", value.ToString());

            if (!m_CmmInit)
            {
                trace(true, "WPC_CMM.CmmEnableUser", "CMM not initialized!");
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            RETURN_CODE res;
            if (m_OpticalEnabled)
            {
                // Optical tool is connected
                if (!value)
                {
                    res = wpcSetCmmMode(SERVER_CMM_MODE.NORMAL, INTERFACE.CMM_MODES.CM_040_CNC_OPTICAL);
                }
                else
                {
                    res = wpcSetCmmMode(SERVER_CMM_MODE.PASSIVE, INTERFACE.CMM_MODES.CM_042_JOYSTICK_OPTICAL);
                }
            }
            else
            {
                // no camera
                if (!value)
                {
                    res = wpcSetCmmMode(SERVER_CMM_MODE.NORMAL, INTERFACE.CMM_MODES.CM_002_CNC);
                }
                else
                {
                    res = wpcSetCmmMode(SERVER_CMM_MODE.PASSIVE, INTERFACE.CMM_MODES.CM_001_JOYSTICK);
                }
            }

            // Mode has to be changed to a USER mode
            if (res == RETURN_CODE.SUCCESS)
            {
                // have to check we switched to enabled
                if (force)
             {
                    Stopwatch sw = new Stopwatch();
                    SERVER_CMM_MODE expected_mode = SERVER_CMM_MODE.PASSIVE;
                    if (value == false)
                    {
                        expected_mode = SERVER_CMM_MODE.NORMAL;
                    }
                    sw.Start();
                    while (m_currCMMMode != expected_mode)
                    {
                        Thread.Sleep(100);
                        if (sw.ElapsedMilliseconds > 3000)
                        {
                            trace(true, "WPC_CMM.CmmEnableUser", "timeout changing mode!");
                            return RETURN_CODE.CMM_TIMEOUT;
                        }
                    };
                    Thread.Sleep(100);
                }
            }

            return res;

        }

        /// <summary>
        /// Set a property of the current tool
        /// </summary>
        /// <returns></returns>
        private RETURN_CODE CmmSetProp(string name, string value)
        {
            if (cmcSetProp == null)
            {
                trace(true, "WPC_CMM.CmmSetProp", "problem in event setup!");
                return RETURN_CODE.FAILED;
            }

            if (wpcInterface == null)
            {
                trace(true, "WPC_CMM.CmmSetProp", "WPC interface not initialized!");
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            if (!wpcInterface.wpcSetProp(name, value, cmcSetProp))
            {
                return RETURN_CODE.CMM_ERR;
            }

            return RETURN_CODE.SUCCESS;

        }

        /// <summary>
        /// Gets a property from the tool
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        private RETURN_CODE CmmGetProp(string name, ref string value)
        {

            if (cmcGetProp == null)
            {
                trace(true, "WPC_CMM.CmmGetProp", "problem in event setup!");
                return RETURN_CODE.FAILED;
            }

            if (wpcInterface == null)
            {
                trace(true, "WPC_CMM.CmmGetProp", "WPC interface not initialized!");
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            if (!wpcInterface.wpcGetProp(name, ref value, cmcGetProp))
            {
                return RETURN_CODE.CMM_ERR;
            }

            return RETURN_CODE.SUCCESS;
        }

        /// <summary>
        /// get a tool property list
        /// </summary>
        /// <param name="name"></param>
        /// <param name="value"></param>
        /// <returns></returns>
        private RETURN_CODE CmmEnumProp(string name, ref PROPERTY[] props)
        {

            if (cmcEnumProp == null)
            {
                trace(true, "WPC_CMM.CmmEnumProp", "problem in event setup!");
                return RETURN_CODE.FAILED;
            }

            if (wpcInterface == null)
            {
                trace(true, "WPC_CMM.CmmEnumProp", "WPC interface not initialized!");
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            if (!wpcInterface.wpcEnumProp(name, ref props, cmcEnumProp))
            {
                return RETURN_CODE.CMM_ERR;
            }
            return RETURN_CODE.SUCCESS;
        }

        /// <summary>
        /// Get the total properties
        /// </summary>
        /// <param name="name"></param>
        /// <param name="value"></param>
        /// <returns></returns>
        private RETURN_CODE CmmEnumAllProp(string name, ref PROPERTY[] props)
        {

            if (cmcEnumAllProp == null)
            {
                trace(true, "WPC_CMM.CmmEnumAllProp", "problem in event setup!");
                return RETURN_CODE.FAILED;
            }

            if (wpcInterface == null)
            {
                trace(true, "WPC_CMM.CmmEnumAllProp", "WPC interface not initialized!");
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            if (!wpcInterface.wpcEnumAllProp(name, ref props, cmcEnumAllProp))
            {
                return RETURN_CODE.CMM_ERR;
            }

            return RETURN_CODE.SUCCESS;
        }

        /// <summary>
        /// Change the tool to a new tool.
        /// </summary>
        /// <param name="tool"></param>
        /// <returns></returns>
        private RETURN_CODE CmmSetTool(tTool tool)
        {
            if (toolCalibHandler == null || cmcGetProp == null)
            {
                trace(true, "WPC_CMM.CmmSetTool", "problem in event setup!");
                return RETURN_CODE.FAILED;
            }

            if (!m_CmmInit)
            {
                trace(true, "WPC_CMM.CmmSetTool", "CMM not initialized!");
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            if (m_Tools == null)
            {
                trace(true, "WPC_CMM.CmmSetTool", "tools not initialized!");
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            if (!m_Tools.CheckToolRequirements(tool, m_cmmConf))
            {
                trace(true, "WPC_CMM.CmmSetTool", "tool requirements not met!");
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            if (wpcInterface == null)
            {
                trace(true, "WPC_CMM.CmmSetTool", "wpcInterface not initialized!");
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            if (!wpcInterface.wpcSetting(ref m_cmmConf,
                                        cmcGetProp))
            {

                trace(true, "WPC_CMM.CmmSetTool", "cannot read tool parameters!");
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            // Setup new tool and use it in the following calibrations.
            toolCalibHandler(tool);

            m_ActiveTool.Tool = tool;

            m_OpticalEnabled = m_Tools.IsOpticalTool(m_ActiveTool.Tool);

            return RETURN_CODE.SUCCESS;
        }

        /// <summary>
        /// Get the alignment details for the probe head
        /// </summary>
        /// <param name="alignment"></param>
        /// <returns></returns>
        private RETURN_CODE CmmGetToolAlignment(ref tAlignment alignment)
        {
            if (!m_CmmInit)
            {
                trace(true, "WPC_CMM.CmmGetToolAlignment", "CMM not initialized!");
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            if (!m_cmmConf.IsPHAttached)
            {
                trace(true, "WPC_CMM.CmmGetToolAlignment", "ProbeHead not configured!");
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            if (m_PH == null)
            {
                trace(true, "WPC_CMM.CmmGetToolAlignment", "PH not initialized!");
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            PH_POSITION ph;
            ph = new PH_POSITION();
            RETURN_CODE res = m_PH.i_GetActualPosition(ref ph);
            if (res == RETURN_CODE.SUCCESS)
            {
                m_ActiveTool.ProbeHead.A = (float)ph.A;
                m_ActiveTool.ProbeHead.B = (float)ph.B;
                alignment.A = ph.A;
                alignment.B = ph.B;
            }

            return res;
        }

        /// <summary>
        /// Initiate the Probe Head to be aligned to the same as the tool configuration.
        /// 
        /// Unexpected results may happen if:
        /// * the tool is changed without first re-calibrating using calibrate
        /// 
        /// Suggested actions would be to re-calibrate and re-align.
        /// </summary>
        /// <param name="alignment"></param>
        /// <returns></returns>
        private RETURN_CODE CmmAlignTool(tAlignment alignment)
        {
            if (onAlignStatus == null)
            {
                trace(true, "WPC_CMM.CmmAlignTool", "problem in event setup!");
                return RETURN_CODE.FAILED;
            }

            if (!m_CmmInit)
            {
                trace(true, "WPC_CMM.CmmAlignTool", "CMM not initialized!");
                return RETURN_CODE.CMM_NOT_INITIALIZED;
            }

            m_ActiveTool.ProbeHead = alignment;

            if (m_cmmConf.IsPHAttached)
            {
                if (m_PH == null)
                {
                    trace(true, "WPC_CMM.CmmAlignTool", "PH not initialized!");
                    return RETURN_CODE.CMM_NOT_INITIALIZED;
                }

                PH_POSITION phPos;
                phPos = new PH_POSITION();
                if (m_PH.i_GetActualPosition(ref phPos) == RETURN_CODE.SUCCESS)
                {
                    bool needRotation = false;
                    if (System.Math.Abs(phPos.A - alignment.A) > 0.01)
                    {
                        needRotation = true;
                    }
                    if (System.Math.Abs(phPos.B - alignment.B) > 0.01)
                    {
                        needRotation = true;
                    }

                    if (!needRotation)
                    {
                        trace(true, "WPC_CMM.CmmAlignTool", "No alignment required!");
                        m_IsToolAligned = CMM_ALIGN_STATUS.ALIGNED;
                        PH_ERROR lastError = PH_ERROR.PH_ERR;
                        if (m_PH.i_GetError(ref lastError) == RETURN_CODE.SUCCESS)
                        {
                            onAlignStatus(m_IsToolAligned, lastError);
                        }
                        else
                        {
                            onAlignStatus(m_IsToolAligned, PH_ERROR.PH_ERR);
                        }
                        return RETURN_CODE.SUCCESS;
                    }
                }

                trace(true, "WPC_CMM.CmmAlignTool", "Triggering alignment!");
                m_PHRotInProgress = true;

                m_IsToolAligned = CMM_ALIGN_STATUS.ALIGNMENT_QUEUED;
                PH_ERROR lErr = PH_ERROR.PH_ERR;
                if (m_PH.i_GetError(ref lErr) == RETURN_CODE.SUCCESS)
                {
                    onAlignStatus(m_IsToolAligned, lErr);
                }
                else
                {
                    onAlignStatus(m_IsToolAligned, PH_ERROR.PH_ERR);
                }
                PHRotate();
            }
            else
            {
                onAlignStatus(CMM_ALIGN_STATUS.NOT_REQUIRED, PH_ERROR.PH_ERR);
            }
            return RETURN_CODE.SUCCESS;
        }


        /// <summary>
        /// Rotate the Probe Head to the angles defined by the tool
        /// </summary>
        private void PHRotate()
        {
            Task rotatePH = new Task(() =>
            {
                PerformPHRotation();
           });

           rotatePH.Start();
        }
        #endregion Calibration Routines
    }
}
