/*
 * Wraps calls into the CMM controller driver, which callers pass in as delegates, so that each
 * call runs under one shared lock and yields a plain bool. wpcInit drives start-up. First,
 * initComm closes and reopens the driver session. Then wpcSetting reads the connection type, the
 * attached devices and the speed and acceleration values through wpcGetProp, and writes them into
 * the caller's CMM_CONF. wpcConfig separately fills default blending values and a default tool.
 * Each wrapper turns a negative response code or an exception into a false result, tracing the
 * error instead of throwing.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using Vallerix.Cmm.Driver;
using Vallerix.Cmm.Server.Calibration;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Driver.Interface.v400;

namespace Vallerix.Cmm.Server.Devices
{
    /// <summary>
    /// The only state is the lock object. Driver functions are passed in on each call rather than
    /// stored, so one instance works with whichever driver API the caller holds.
    /// </summary>
    public class WPCInterface
    {
        public static String SCAN_KNOWN_PATH_CNCBUFFER      = "M945=3";
        public static String SCAN_UNKNOWN_PROFILE_CNCBUFFER = "M945=10";

        /// <summary>
        /// We use this CommLock object to lock out all WPC access.
        /// </summary>
        private Object m_CommLock = new Object();

        public WPCInterface()
        {
        }

        /// <summary>
        /// Initialize default setting of WPC configuration and active tool configuration.
        /// </summary>
        /// <param name="cmmConf">Input WPC configuration data.</param>
        /// <param name="activeTool">Input active tool configuration data.</param>
        /// <returns>True if successful; otherwise False.</returns>
        public bool wpcConfig(ref CMM_CONF cmmConf, ref TOOL_CONFIG activeTool)
        {
            //
            //blending
            //
            cmmConf.moveParam.maxBlendingDist  = 10;
            // Together with the maximum of 10 above, the current blending distance starts at 1 and
            // blending is enabled; nothing else in cmmConf is changed here.
            cmmConf.moveParam.currBlendingDist = 1;
            cmmConf.moveParam.blendEnabled     = true;

            //
            //active tool
            //
            activeTool = new TOOL_CONFIG();

            // activeTool has just been replaced by a fresh TOOL_CONFIG, so whatever tool the
            // caller passed in is discarded and each part is built from scratch.
            activeTool.ProbeMount = new tProbeMount();

            // The probe mount points its primary axis along -K and its secondary axis along -J,
            // both unit vectors.
            activeTool.ProbeMount.PrimaryDirection.I   = 0.0d;
            activeTool.ProbeMount.PrimaryDirection.J   = 0.0d;
            activeTool.ProbeMount.PrimaryDirection.K   = -1.0d;

            activeTool.ProbeMount.SecondaryDirection.I = 0.0d;
            activeTool.ProbeMount.SecondaryDirection.J = -1.0d;
            activeTool.ProbeMount.SecondaryDirection.K = 0.0d;

            // Probe head angles A, B and C all start at zero.
            activeTool.ProbeHead = new tAlignment();

            activeTool.ProbeHead.A        = 0.0d;
            activeTool.ProbeHead.B        = 0.0d;
            activeTool.ProbeHead.C        = 0.0d;

            activeTool.Tool = new tTool();

            activeTool.Tool.ModuleType    = 0;

            // dim_0 and dim_1 are the 4 and 3 sizes of a transpose: nullMatrix is laid out 3 rows
            // by 4 columns, and MachineMatrix is written with the indices swapped.
            const int dim_0 = 4;
            const int dim_1 = 3;

            // MachineMatrix starts from tPolynomialCoefficients.Empty(), and the loop below
            // overwrites only the twelve [j, i] entries with j below 4 and i below 3.
            activeTool.Tool.MachineMatrix = tPolynomialCoefficients.Empty();
            
            // Each row holds a single 1: row 0 at column 2, row 1 at column 0 and row 2 at column
            // 1. Column 3 is all zeros.
            double[,] nullMatrix = new double[dim_1, dim_0]{ { 0.0, 0.0, 1.0, 0.0 }, { 1.0, 0.0, 0.0, 0.0 }, { 0.0, 1.0, 0.0, 0.0 } };
            // Transposes into MachineMatrix. nullMatrix[0, 2] = 1 lands at MachineMatrix[2, 0],
            // nullMatrix[1, 0] at [0, 1] and nullMatrix[2, 1] at [1, 2]. Every [3, i] entry
            // receives 0.
            for (int j = 0; j < dim_0; j++)
            {
                for (int i = 0; i < dim_1; i++)
                {
                    activeTool.Tool.MachineMatrix[j, i] = nullMatrix[i, j];
                }
            }

            //set to zero based on assumption that no active tool has been set yet
            activeTool.Tool.Offset.I = 0.0d;
            activeTool.Tool.Offset.J = 0.0d;
            activeTool.Tool.Offset.K = -415;

            // Tool directions mirror the probe mount above: primary along -K, secondary along -J.
            activeTool.Tool.PrimaryDirection.I   = 0.0d;
            activeTool.Tool.PrimaryDirection.J   = 0.0d;
            activeTool.Tool.PrimaryDirection.K   = -1.0d;

            activeTool.Tool.SecondaryDirection.I = 0.0d;
            activeTool.Tool.SecondaryDirection.J = -1.0d;
            activeTool.Tool.SecondaryDirection.K = 0.0d;

            // No failure result is ever produced here; with no try block, any exception from the
            // assignments above propagates to the caller.
            return true;
        }

        /// <summary>
        /// Initialize communication connection with WPC driver.
        /// </summary>
        /// <param name="cmmConf">Input WPC configuration data.</param>
        /// <returns>True if successful; otherwise False.</returns>
        private bool initComm(CMM_CONF cmmConf, Func<tResponse> o_StartSession, Func<tResponse> o_EndSession, Func<String, String, tResponse> o_SetProp)
        {
            try
            {
                // When cmmConf.valid is false, no session call is made and the method still
                // returns true, so wpcInit goes on to read properties without a fresh session.
                if (cmmConf.valid)
                {
                    //
                    //connection to CMM WPC
                    //
                    o_EndSession();

                    // The response from o_EndSession above is discarded, so a failure it reports
                    // never stops start-up; only the start-session code is checked.
                    tResponse resp = o_StartSession();
                    // Negative codes mean failure; zero and positive codes count as success.
                    if ((int)resp.Code < 0)
                    {
                        trace(true, "WPCInterface.wpcInit", (" o_StartSession error: " + resp.Code + ", " + resp.ErrorResponse.Text));
                        return false;
                    }
                }
            }
            catch (Exception e)
            {
                // Any exception from either session delegate ends here as false, including the
                // NullReferenceException from invoking a null delegate.
                trace(true, "WPCInterface.wpcInit", ("error: " + e.ToString()));
                return false;
            }

            return true;
        }

        /// <summary>
        /// Read WPC configurations and update WPC default setting.
        /// </summary>
        /// <param name="cmmConf">Ref to output WPC configuration data.</param>
        /// <returns>True if successful; otherwise False.</returns>
        public bool wpcSetting(ref CMM_CONF cmmConf, d_Cmc_GetProp o_GetProp)
        {
            // prop is shared by all the reads below and passed by ref, so each getter starts from
            // whatever text the previous read left in it.
            String prop = null;

            //CMM machine type
            if (!wpcGetProp("Configuration.Devices.Controller.Connection.Type", ref prop, o_GetProp))
            {
                // Each failed read is traced and skipped, leaving that cmmConf field at its
                // incoming value; the method never returns false for it.
                trace(true, "WPCInterface.wpcSetting", "error reading Configuration.Devices.Controller.Connection.Type");
                //keep going
            }
            else
            {
                // The read value is raised by one before the cast, so "0" becomes
                // (WPC_CONNECTION)1. Non-numeric text makes Convert.ToInt32 throw and leaves the
                // connection unchanged. An enum cast does not check range, so a large number gives
                // an undefined value without any error.
                try
                {
                    //set to default in Driver Connection Type naming
                    cmmConf.connection = (WPC_CONNECTION) ((Convert.ToInt32(prop)) + 1);
                }
                catch (Exception e)
                {
                    trace(true, "WPCInterface.wpcSetting", "error reading value of Configuration.Devices.Controller.Connection.Type");
                    //keep going
                }
            }

            //probe head attached
            if (!wpcGetProp("Configuration.Devices.ProbeHead.IsConfigured", ref prop, o_GetProp))
            {
                trace(true, "WPCInterface.wpcSetting", "error reading Configuration.Devices.ProbeHead.IsConfigured");
                //keep going
            }
            else
            {
                try
                {
                    // Convert.ToBoolean accepts "True" or "False" in any letter case. Other text
                    // such as "1" throws FormatException, so IsPHAttached keeps its incoming
                    // value.
                    cmmConf.IsPHAttached = Convert.ToBoolean(prop);
                }
                catch (Exception e)
                {
                    trace(true, "WPCInterface.wpcSetting", "error reading value of Configuration.Devices.ProbeHead.IsConfigured");
                    //keep going
                }
            }

            //line scanner attached
            if (!wpcGetProp("Configuration.Devices.LineScanController.IsConfigured", ref prop, o_GetProp))
            {
                trace(true, "WPCInterface.wpcSetting", "error reading Configuration.Devices.LineScanController.IsConfigured");
                //keep going
            }
            else
            {
                try
                {
                    // Same parsing rule as the probe head flag: a value like "yes" is rejected and
                    // the flag is left unchanged.
                    cmmConf.IsLineScannerAttached = Convert.ToBoolean(prop);
                }
                catch (Exception e)
                {
                    trace(true, "WPCInterface.wpcSetting", "error reading value of Configuration.Devices.LineScanController.IsConfigured");
                    //keep going
                }
            }

            double value;

            //read machine travel property settings and choose the default values
            //for NC commands

            //used for XYZ machine travel when positioning

            // ---
            // Configure the managed move speed 
            // ---
            if (!wpcGetProp("Tool.GoToPar.Speed.Act", ref prop, o_GetProp))
            {
                trace(true, "WPCInterface.wpcSetting", "error reading Tool.GoToPar.Speed.Act");
                //keep going
            }
            else
            {
                try
                {
                    // Parsing with the invariant culture means "250.5" reads as 250.5 whatever the
                    // server's regional settings are.
                    value = Convert.ToDouble(prop, CultureInfo.InvariantCulture);

                    cmmConf.moveParam.actMovSpeed = value;
                    // Both percentages become 100, so current and previous agree right after
                    // setup. The parse runs first, so if it throws, neither the speed nor the
                    // percentages change.
                    cmmConf.moveParam.currMovSpeedPercent = 100;
                    cmmConf.moveParam.prevMovSpeedPercent = 100;
                }
                catch (Exception e)
                {
                    trace(true, "WPCInterface.wpcSetting", ("error: " + e.ToString()));
                    //keep going
                }
            }

            // ---
            // Configure the managed move acceleration 
            // ---
            if (!wpcGetProp("Tool.GoToPar.Accel.Act", ref prop, o_GetProp))
            {
                trace(true, "WPCInterface.wpcSetting", "error reading Tool.GoToPar.Accel.Act");
                //keep going
            }
            else
            {
                try
                {
                    // Same pattern for positioning acceleration: a bad value leaves actMovAcc and
                    // both of its percentages as they were.
                    value = Convert.ToDouble(prop, CultureInfo.InvariantCulture);

                    cmmConf.moveParam.actMovAcc = value;
                    cmmConf.moveParam.currMovAccPercent = 100;
                    cmmConf.moveParam.prevMovAccPercent = 100;
                }
                catch (Exception e)
                {
                    trace(true, "WPCInterface.wpcSetting", (" error: " + e.ToString()));
                    //keep going
                }
            }

            // ---
            // Configure the "measurement" speed 
            // ---
            if (!wpcGetProp("Tool.PtMeasPar.Speed.Act", ref prop, o_GetProp))
            {
                trace(true, "WPCInterface.wpcSetting", "error reading Tool.PtMeasPar.Speed.Act");
                //keep going
            }
            else
            {
                try
                {
                    // Measurement speed follows the same parse-then-assign order, so a failed
                    // parse leaves all three measurement speed fields untouched.
                    value = Convert.ToDouble(prop, CultureInfo.InvariantCulture);

                    cmmConf.moveParam.actMeasSpeed        = value;
                    cmmConf.moveParam.currMeasSpeedPercent = 100;
                    cmmConf.moveParam.prevMeasSpeedPercent = 100;
                }
                catch (Exception e)
                {
                    trace(true, "WPCInterface.wpcSetting", ("error: " + e.ToString()));
                    //keep going
                }
            }

            // ---
            // Configure the "measurement" acceleration 
            // ---
            if (!wpcGetProp("Tool.PtMeasPar.Accel.Act", ref prop, o_GetProp))
            {
                trace(true, "WPCInterface.wpcSetting", "error reading Tool.PtMeasPar.Accel.Act");
                //keep going
            }
            else
            {
                try
                {
                    // actMeasAcc set here is copied into maxCalibAcc at the end of the method, so
                    // this read must stay before that copy.
                    value = Convert.ToDouble(prop, CultureInfo.InvariantCulture);

                    cmmConf.moveParam.actMeasAcc = value;
                    cmmConf.moveParam.currMeasAccPercent = 100;
                    cmmConf.moveParam.prevMeasAccPercent = 100;
                }
                catch (Exception e)
                {
                    trace(true, "WPCInterface.wpcSetting", ("error: " + e.ToString()));
                    //keep going
                }
            }

            // ---
            // Configure the "scanning" speed 
            // ---
            if (!wpcGetProp("Tool.ScanPar.Speed.Act", ref prop, o_GetProp))
            {
                trace(true, "WPCInterface.wpcSetting", "error reading Tool.ScanPar.Speed.Act");
                //keep going
            }
            else
            {
                try
                {
                    // Only scan speed is read from the driver; no scan acceleration field is
                    // assigned anywhere in this method.
                    value = Convert.ToDouble(prop, CultureInfo.InvariantCulture);

                    cmmConf.moveParam.actScanSpeed        = value;
                    cmmConf.moveParam.currScanSpeedPercent = 100;
                    cmmConf.moveParam.prevScanSpeedPercent = 100;
                }
                catch (Exception e)
                {
                    trace(true, "WPCInterface.wpcSetting", ("error: " + e.ToString()));
                    //keep going
                }
            }

            //used for XYZ machine travel when doing positioning (in automation mode) and when tool approaches or leaves a feature (in manual/teaching mode and automation mode) or between features (in manual/teaching mode)
            cmmConf.moveParam.maxCalibSpeed         = 10;
            // Calibration speed is not read from the driver: its base is fixed at 10 just above,
            // with both percentages at 100.
            cmmConf.moveParam.currCalibSpeedPercent = 100;
            cmmConf.moveParam.prevCalibSpeedPercent = 100;

            // Calibration acceleration reuses the measurement acceleration. If
            // Tool.PtMeasPar.Accel.Act failed to read or parse, this copies whatever actMeasAcc
            // already held, e.g. 0 from MOVE_PARAM.Empty().
            cmmConf.moveParam.maxCalibAcc         = cmmConf.moveParam.actMeasAcc;
            cmmConf.moveParam.currCalibAccPercent = 100;
            cmmConf.moveParam.prevCalibAccPercent = 100;

            // Returns true even when every read failed, so in wpcInit only session start or an
            // escaping exception can produce false.
            return true;
        }

        //
        // WPC initialize
        //
        public bool wpcInit(ref CMM_CONF cmmConf, Func<tResponse> o_StartSession, Func<tResponse> o_EndSession, Func<String, String, tResponse> o_SetProp, d_Cmc_GetProp o_GetProp)
        {
            try
            {
                // The session is started before wpcSetting reads properties. If starting fails,
                // wpcSetting is never called and cmmConf is left untouched, since initComm only
                // receives a copy of it.
                if (!initComm(cmmConf, o_StartSession, o_EndSession, o_SetProp))
                    return false;

                if (!wpcSetting(ref cmmConf, o_GetProp))
                    return false;

                return true;
            }
            catch (Exception e)
            {
                trace(true, "WPCInterface.wpcInit", ("error: " + e.ToString()));
                return false;
            }
        }

        //
        // Generic command interface
        //
        public bool wpcGetXtdStatus(ref tCmcStatus status, ref tCmcXtdStatus statusxtd, d_Cmc_GetXtdStatus o_GetXtdStatus)
        {
            // Only this wrapper checks its delegate for null, returning false without a trace. The
            // other wrappers get a NullReferenceException from a null delegate, which their catch
            // turns into a traced false.
            if ((o_GetXtdStatus == null))
                return false;

            try
            {
                tResponse resp;
                // The lock covers only the driver call; the response check and tracing run after
                // it is released, so another thread may start its own driver call in the meantime.
                lock (m_CommLock)
                {                 
                   resp = o_GetXtdStatus(ref status, ref statusxtd);
                }
                if ((int)resp.Code < 0)
                {
                    // A negative code is logged together with the text from ErrorResponse and
                    // reported as false; the code itself is not returned to the caller.
                    trace(true, "WPCInterface.wpcGetXtdStatus", ("error: " + resp.Code + ", " + resp.ErrorResponse.Text));
                    return false;
                }
            }
            catch (Exception e)
            {
                trace(true, "WPCInterface.wpcGetXtdStatus", ("error: " + e.ToString()));
                return false;
            }

            return true;
        }

        /// <summary>
        /// Same locked call pattern as wpcGetXtdStatus, but for the basic status alone; status is
        /// passed by ref, so the driver writes into the caller's variable.
        /// </summary>
        public bool wpcGetStatus(ref tCmcStatus status, d_Cmc_GetStatus o_GetStatus)
        {
            try
            {
                tResponse resp;
                lock (m_CommLock)
                {                 
                   resp = o_GetStatus(ref status);
                }
                if ((int)resp.Code < 0)
                {
                    trace(true, "WPCInterface.wpcGetStatus", ("error: " + resp.Code + ", " + resp.ErrorResponse.Text));
                    return false;
                }
            }
            catch (Exception e)
            {
                trace(true, "WPCInterface.wpcGetStatus", ("error: " + e.ToString()));
                return false;
            }

            return true;
        }

        /// <summary>
        /// Set WPC mode.
        /// </summary>
        /// <param name="mode">Input mode.</param>
        /// <param name="o_SetMode">Input function to execute set mode (in CMM_WPC_Api class).</param>
        /// <returns>True if successful; otherwise False.</returns>
        public bool wpcSetMode(CMM_MODES mode, Func<CMM_MODES, tResponse> o_SetMode)
        {
            try
            {
                tResponse resp;
                lock (m_CommLock)
                {                 
                   resp = o_SetMode(mode);
                }
                // Mode changes go through the same lock as status polling, so a mode switch never
                // overlaps another driver call made through this instance.
                if ((int)resp.Code < 0)
                {
                    trace(true, "WPCInterface.wpcSetMode", ("error: " + resp.Code + ", " + resp.ErrorResponse.Text));
                    return false;
                }
            }
            catch (Exception e)
            {
                trace(true, "WPCInterface.wpcSetMode", ("error: " + e.ToString()));
                return false;
            }

            return true;
        }

        /// <summary>
        /// wpcSetting uses this for every configuration read. value is passed by ref so the
        /// caller's string receives the property text, and a false result tells the caller to skip
        /// parsing it.
        /// </summary>
        public bool wpcGetProp(String name, ref String value, d_Cmc_GetProp o_GetProp)
        {
            try
            {
                tResponse resp;
                lock (m_CommLock)
                {                 
                   resp = o_GetProp(name, ref value);
                }
                if ((int)resp.Code < 0)
                {
                    trace(true, "WPCInterface.wpcGetProp", ("error: " + resp.Code + ", " + resp.ErrorResponse.Text));
                    return false;
                }
            }
            catch (Exception e)
            {
                trace(true, "WPCInterface.wpcGetProp", ("error: " + e.ToString()));
                return false;
            }

            return true;
        }

        /// <summary>
        /// value goes to the driver exactly as given, so any number formatting, culture included,
        /// is the caller's job.
        /// </summary>
        public bool wpcSetProp(String name, String value, Func<String, String, tResponse> o_SetProp)
        {
            try
            {
                tResponse resp;
                lock (m_CommLock)
                {                 
                   resp = o_SetProp(name, value);
                }
                if ((int)resp.Code < 0)
                {
                    trace(true, "WPCInterface.wpcSetProp", ("error: " + resp.Code + ", " + resp.ErrorResponse.Text));
                    return false;
                }
            }
            catch (Exception e)
            {
                trace(true, "WPCInterface.wpcSetProp", ("error: " + e.ToString()));
                return false;
            }

            return true;
        }

        /// <summary>
        /// props is passed by ref, so the driver may hand back a different array from the one
        /// supplied.
        /// </summary>
        public bool wpcEnumProp(String name, ref tProperty[] props, d_Cmc_EnumProp o_EnumProp)
        {
            try
            {
                tResponse resp;
                lock (m_CommLock)
                {                 
                   resp = o_EnumProp(name, ref props);
                }
                if ((int)resp.Code < 0)
                {
                    trace(true, "WPCInterface.wpcEnumProp", ("error: " + resp.Code + ", " + resp.ErrorResponse.Text));
                    return false;
                }
            }
            catch (Exception e)
            {
                trace(true, "WPCInterface.wpcEnumProp", ("error: " + e.ToString()));
                return false;
            }

            return true;
        }

        /// <summary>
        /// Same as wpcEnumProp except for which driver delegate runs; props is likewise passed by
        /// ref.
        /// </summary>
        public bool wpcEnumAllProp(String name, ref tProperty[] props, d_Cmc_EnumAllProp o_EnumAllProp)
        {
            try
            {
                tResponse resp;
                lock (m_CommLock)
                {                 
                   resp = o_EnumAllProp(name, ref props);
                }
                if ((int)resp.Code < 0)
                {
                    trace(true, "WPCInterface.wpcEnumAllProp", ("error: " + resp.Code + ", " + resp.ErrorResponse.Text));
                    return false;
                }
            }
            catch (Exception e)
            {
                trace(true, "WPCInterface.wpcEnumAllProp", ("error: " + e.ToString()));
                return false;
            }

            return true;
        }

        /// <summary>
        /// Sends a named command to the controller; value is passed by ref, so the driver's reply
        /// can come back in the same string.
        /// </summary>
        public bool wpcSend(String name, ref String value, d_Cmc_Controller_Send o_Controller_Send)
        {
            try
            {
                tResponse resp;
                lock (m_CommLock)
                {                 
                   resp = o_Controller_Send(name, ref value);
                }
                if ((int)resp.Code < 0)
                {
                    trace(true, "WPCInterface.wpcSend", ("error: " + resp.Code + ", " + resp.ErrorResponse.Text));
                    return false;
                }
            }
            catch (Exception e)
            {
                trace(true, "WPCInterface.wpcSend", ("error: " + e.ToString()));
                return false;
            }

            return true;
        }

        public bool wpcSetMoves(ref tMovePoint[] mps, ref int count, d_Cmc_SetMoves o_SetMoves)
        {
            try
            {
                tResponse resp;
                lock (m_CommLock)
                {            
                    // This trace runs inside the lock and reads mps.Length, so a null array throws
                    // here and is caught below, returning false before the driver is called. count
                    // is passed separately and need not equal mps.Length; the driver may change
                    // both through ref.
                    trace(true, "WPCInterface.wpcSetMoves", "Attempt sending moves ... Count=" + mps.Length);     
                    resp = o_SetMoves(ref mps, ref count);
                }
                if ((int)resp.Code < 0)
                {
                    trace(true, "WPCInterface.wpcSetMoves", ("error: " + resp.Code + ", " + resp.ErrorResponse.Text));
                    return false;
                }
            }
            catch (Exception e)
            {
                trace(true, "WPCInterface.wpcSetMoves", ("error: " + e.ToString()));
                return false;
            }

            return true;
        }

        /// <summary>
        /// Passes the flag straight to the driver under the comm lock; the driver's moves-buffer
        /// lock is a separate thing from m_CommLock.
        /// </summary>
        public bool wpcSetMovesBufferLocked(bool value, Func<bool, tResponse> o_SetMovesBufferLocked)
        {
            try
            {
                tResponse resp;
                lock (m_CommLock)
                {                 
                    resp = o_SetMovesBufferLocked(value);
                }
                if ((int)resp.Code < 0)
                {
                    trace(true, "WPCInterface.wpcSetMovesBufferLocked", ("error: " + resp.Code + ", " + resp.ErrorResponse.Text));
                    return false;
                }
            }
            catch (Exception e)
            {
                trace(true, "WPCInterface.wpcSetMovesBufferLocked", ("error: " + e.ToString()));
                return false;
            }

            return true;
        }

        /// <summary>
        /// Forwards the end-of-sequence flag under the same lock; like the other wrappers, it
        /// reports only success or failure, not the response code.
        /// </summary>
        public bool wpcSetEndOfSequence(bool value, Func<bool, tResponse> o_SetEndOfSequence)
        {
            try
            {
                tResponse resp;
                lock (m_CommLock)
                {                 
                   resp = o_SetEndOfSequence(value);
                }
                if ((int)resp.Code < 0)
                {
                    trace(true, "WPCInterface.wpcSetEndOfSequence", ("error: " + resp.Code + ", " + resp.ErrorResponse.Text));
                    return false;
                }
            }
            catch (Exception e)
            {
                trace(true, "WPCInterface.wpcSetEndOfSequence", ("error: " + e.ToString()));
                return false;
            }

            return true;
        }

        /// <summary>
        /// Probe points and their count come back through the ref arguments; a false result means
        /// the driver call returned a negative code or threw.
        /// </summary>
        public bool wpcGetProbePoints(ref tProbePoint[] pps, ref int count, d_Cmc_GetProbePoints o_GetProbePoints)
        {
            try
            {
                tResponse resp;
                lock (m_CommLock)
                {                 
                   resp = o_GetProbePoints(ref pps, ref count);
                }
                if ((int)resp.Code < 0)
                {
                    trace(true, "WPCInterface.wpcGetProbePoints", ("error: " + resp.Code + ", " + resp.ErrorResponse.Text));
                    return false;
                }
            }
            catch (Exception e)
            {
                trace(true, "WPCInterface.wpcGetProbePoints", ("error: " + e.ToString()));
                return false;
            }

            return true;
        }

        /// <summary>
        /// Prefixes the message with the method tag, e.g. "WPCInterface.wpcSend: error: ...", and
        /// emits it at Verbose level with the source, version and id taken from WPC_CMM.
        /// </summary>
        public void trace(Boolean time, String method, String message)
        {
            String msg = (method + ": " + message);

            Vallerix.Diagnostics.Trace.TraceEvent(WPC_CMM.source,
                                                WPC_CMM.version,
                                                TraceEventType.Verbose,
                                                WPC_CMM.baseId,
                                                msg);
        }
    }
}
