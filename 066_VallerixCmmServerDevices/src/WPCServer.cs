// ReSharper disable RedundantAssignment
// ReSharper disable RedundantBoolCompare
using System;
using System.Collections.Generic;
using System.Reflection;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Diagnostics;
using Vallerix.LaserScanner.Client;
using Vallerix.Cmm.Driver.Interface;
using Vallerix.Cmm.Server.Calibration;
using Vallerix.Services;

namespace Vallerix.Cmm.Server.Devices
{
    /// <summary>
    /// Connects a WPC_CMM server to a CMM driver, a calibration server and a measurement server,
    /// using events only. Public i_* calls go to m_CmmServer. The requests m_CmmServer raises are
    /// answered by the m_CmmDriver_* handlers (hardware) or by the m_CalibrationServer_* and
    /// m_MeasurementServer_* handlers. Results from those servers come back through the
    /// m_CmmServer_i_* handlers into m_CmmServer. The m_CmmServer_o_* relays re-raise m_CmmServer's
    /// status events as this class's own events. Every hop first writes a Verbose trace line.
    /// </summary>
    public class WPCServer 
        : Service, ICmcServer
    {
        #region membervariables
        /// <summary>
        /// Every m_CmmDriver_* handler dereferences this driver. It is set by the second
        /// constructor or by Service_OnServiceLoaded. With the parentID-only constructor it stays
        /// null until a Driver.Devices.Cmc service loads, and any driver request routed before then
        /// throws a NullReferenceException.
        /// </summary>
        private Driver.Interface.v400.ICmc m_CmmDriver;
        /// <summary>
        /// Both constructors create this as a WPC_CMM, and the shown code assigns it nowhere else.
        /// All event wiring hangs off this object, and SetPassiveMode depends on its concrete type
        /// for the cast.
        /// </summary>
        private IWPC_CMM m_CmmServer;
        /// <summary>
        /// Answers calibrate, qualify, validate, compensate, merge and transform requests. The
        /// measurement server below is constructed on this same instance.
        /// </summary>
        private Calibration
                .ICalibrationServer m_CalibrationServer;
        /// <summary>
        /// Runs the ISO 10360 and ZRZ tests. It raises motion, user-input and abort events of its
        /// own, which are wired back into m_CmmServer just like the calibration server's.
        /// </summary>
        private ISO10360Test
                .IMeasurementServer m_MeasurementServer;

        /// <summary>
        /// The assembly name and version are read once per process. They are stamped on every trace
        /// record this class writes, as its source and version.
        /// </summary>
        private readonly static string source = Assembly.GetExecutingAssembly()
                                                        .GetName()
                                                        .Name;
        private readonly static string version = Assembly.GetExecutingAssembly()
                                                         .GetName()
                                                         .Version
                                                         .ToString();
        /// <summary>
        /// The event id passed with every trace record. All records from this class share this one
        /// value.
        /// </summary>
        private readonly static int baseId = 100000;

        #endregion

        #region constructors 
        /// <summary>
        /// Built without a driver: m_CmmDriver stays null here and is filled later by
        /// Service_OnServiceLoaded. This constructor neither wires events nor starts anything, so
        /// nothing is connected until Service_OnLoad runs.
        /// </summary>
        public WPCServer(int parentID) : base(parentID)
        {
            m_CmmServer = new WPC_CMM();
            // A new CalMerge is passed as the calibration server's ICalMerge. The second
            // constructor takes that object from its caller instead.
            m_CalibrationServer = new Calibration.CalibrationServer(new CalMerge());
            // Must come after the calibration server, because the measurement server receives that
            // instance in its constructor.
            m_MeasurementServer = new ISO10360Test.MeasurementServer(m_CalibrationServer);
        }

        /// <summary>
        /// Takes a caller-supplied driver and calimero. It then wires and starts at once by calling
        /// Service_OnLoad itself. Service_OnLoad never reads its configs argument, so passing null
        /// there has no effect.
        /// </summary>
        public WPCServer(Driver.Interface.v400.ICmc driver,ICalMerge calimero,int parentID) : base(parentID) 
        {
            m_CmmServer = new WPC_CMM();
            m_CmmDriver = driver;
            m_CalibrationServer = new Calibration.CalibrationServer(calimero);
            m_MeasurementServer = new ISO10360Test.MeasurementServer(m_CalibrationServer);
            // If Service_OnLoad is also called later for this instance, every subscription is
            // added a second time. Each event would then reach its handler twice, and each driver
            // request would run twice.
            Service_OnLoad(null);
        }
        #endregion

        #region interface

        /// <summary>
        /// A fixed identifier, independent of the assembly name used as the trace source.
        /// </summary>
        public override string Service_Name
        {
            get { return "Vallerix.Cmm.Server.Devices.WPCServer"; }
        }

        public override int Service_Priority
        {
            get { return 5; }
        }

        /// <summary>
        /// Runs for each loaded service. Only an exact Driver.Devices.Cmc matches, because
        /// GetType() is compared for equality rather than tested for assignability, so a subclass
        /// is ignored. A match replaces the current driver, including one passed to the second
        /// constructor, with a new Driver.Cmc wrapper around that service.
        /// </summary>
        protected override void Service_OnServiceLoaded(IService s)
        {
            if (s.GetType() == typeof(Driver.Devices.Cmc))
            {
                m_CmmDriver = new Driver.Cmc((Driver.Devices.Cmc)s);
            }
        }

        /// <summary>
        /// Wires every event between the four parts, then starts. Four routes are set up:
        /// m_CmmServer status events to this class's events, and m_CmmServer driver requests to
        /// m_CmmDriver. m_CmmServer's calibration and test requests go to the two servers, and
        /// those servers' results and requests come back into m_CmmServer. The configs argument is
        /// not read.
        /// </summary>
        protected override void Service_OnLoad(System.Collections.Generic.Dictionary<string, string> configs)
        {
            #region events
            //m_CmmServer
            m_CmmServer.o_ModeChanged += m_CmmServer_o_ModeChanged;
            // These status events are re-raised unchanged as this class's public events, through
            // the m_CmmServer_o_* relays.
            m_CmmServer.o_ActualPosition += m_CmmServer_o_ActualPosition;
            m_CmmServer.o_Error += m_CmmServer_o_Error;
            m_CmmServer.o_HomeStatus += m_CmmServer_o_HomeStatus;
            m_CmmServer.o_GoTo += m_CmmServer_o_GoTo;
            m_CmmServer.o_PtMeas += m_CmmServer_o_PtMeas;
            m_CmmServer.o_CalibStatus += m_CmmServer_o_CalibStatus;
            m_CmmServer.o_Calibrated += m_CmmServer_o_Calibrated;
            m_CmmServer.o_Qualified += m_CmmServer_o_Qualified;
            m_CmmServer.o_Validated += m_CmmServer_o_Validated;
            m_CmmServer.o_AlignStatus += m_CmmServer_o_AlignStatus;
            m_CmmServer.o_ActualAlignment += m_CmmServer_o_ActualAlignment;
            m_CmmServer.o_Aborted += m_CmmServer_o_Aborted;
            m_CmmServer.o_ExecutedISO10360Test += m_CmmServer_o_ExecutedISO10360Test;
            m_CmmServer.o_ISO10360TestStatus += m_CmmServer_o_ISO10360TestStatus;
            m_CmmServer.o_ExecutedZRZTest += m_CmmServer_o_ExecutedZRZTest;
            m_CmmServer.o_ZRZTestStatus += m_CmmServer_o_ZRZTestStatus;
            m_CmmServer.o_RequestUserInput += m_CmmServer_o_RequestUserInput;

            //m_CmmServer.DriverServer
            m_CmmServer.o_StartSession += m_CmmDriver_o_StartSession;
            // Driver-facing requests. i_Disable_Driver_Com and i_Enable_Driver_Com remove and
            // re-add this same set, so a driver handler added here must be added to both of those
            // lists too.
            m_CmmServer.o_EndSession += m_CmmDriver_o_EndSession;
            m_CmmServer.o_SetProp += m_CmmDriver_o_SetProp;
            m_CmmServer.o_GetProp += m_CmmDriver_GetProp;
            m_CmmServer.o_EnumProp += m_CmmDriver_EnumProp;
            m_CmmServer.o_EnumAllProp += m_CmmDriver_EnumAllProp;
            m_CmmServer.o_GetXtdStatus += m_CmmDriver_GetXtdStatus;
            m_CmmServer.o_GetStatus += m_CmmDriver_GetStatus;
            m_CmmServer.o_SetMode += m_CmmDriver_SetMode;
            m_CmmServer.o_Probe_SetEnabled += m_CmmDriver_o_Probe_SetEnabled;
            m_CmmServer.o_Probe_GetDesiredDeflection += m_CmmDriver_o_Probe_GetDesiredDeflection;
            m_CmmServer.o_Probe_SetDesiredDeflection += m_CmmDriver_o_Probe_SetDesiredDeflection;
            m_CmmServer.o_Probe_GetMaximumDeflection += m_CmmDriver_o_Probe_GetMaximumDeflection;
            m_CmmServer.o_Probe_SetMaximumDeflection += m_CmmDriver_o_Probe_SetMaximumDeflection;
            m_CmmServer.o_Probe_SetMinimumDeflectionForMeas += m_CmmDriver_Probe_SetMinimumDeflectionForMeas;
            m_CmmServer.o_Probe_GetActualDeflection += m_CmmDriver_o_Probe_GetActualDeflection;

            m_CmmServer.o_Probe_SetCalibrationMatrix += m_CmmDriver_o_Probe_SetCalibrationMatrix;
            m_CmmServer.o_Probe_GetCalibrationMatrix += m_CmmDriver_o_Probe_GetCalibrationMatrix;

            m_CmmServer.o_Probe_SetZeroDeflectionProbePointsEnabled += m_CmmDriver_o_Probe_SetZeroDeflectionProbePointEnabled;
            m_CmmServer.o_Probe_GetZeroDeflectionOffset += m_CmmDriver_o_Probe_GetZeroDeflectionOffset;

            m_CmmServer.o_Controller_Send += m_CmmDriver_o_Controller_Send;

            m_CmmServer.o_SetMoves += m_CmmDriver_o_SetMoves;
            m_CmmServer.o_SetMovesBufferLocked += m_CmmDriver_o_SetMovesBufferLocked;
            m_CmmServer.o_SetEndOfSequence += m_CmmDriver_o_SetEndOfSequence;
            m_CmmServer.o_GetProbePoints += m_CmmDriver_o_GetProbePoints;
            m_CmmServer.o_OpticalGetProbePoints += m_CmmDriver_o_OpticalGetProbePoints;
            m_CmmServer.o_OpticalGetStatus += m_CmmDriver_o_OpticalGetStatus;
            m_CmmServer.o_OpticalClearBuffer += m_CmmDriver_o_OpticalClearBuffer;
            m_CmmServer.o_OpticalStartDataAcquisition += m_CmmDriver_o_OpticalStartDataAcquisition;
            m_CmmServer.o_OpticalStopDataAcquisition += m_CmmDriver_o_OpticalStopDataAcquisition;
            m_CmmServer.o_OpticalSetTriggersEnabled += m_CmmDriver_o_OpticalSetTriggersEnabled;
            m_CmmServer.o_ProbeHeadSend += m_CmmDriver_o_ProbeHeadSend;

            //m_CmmServer.CalibrationServer
            m_CmmServer.o_Start += m_CalibrationServer_i_Start;
            // o_Start and o_Stop each get a measurement-server handler further down as well. The
            // calibration handler runs first on each raise, because it is added first.
            m_CmmServer.o_Stop += m_CalibrationServer_i_Stop;

            m_CmmServer.o_Calibrate += m_CalibrationServer_i_Calibrate;
            m_CmmServer.o_Qualify += m_CalibrationServer_i_Qualify;
            m_CmmServer.o_Validate += m_CalibrationServer_i_Validate;
            m_CmmServer.o_Abort += m_CalibrationServer_i_Abort;

            m_CmmServer.o_CompensatePoints += m_CalibrationServer_i_CompensatePoints;
            m_CmmServer.o_Merge += m_CalibrationServer_i_Merge;
            m_CmmServer.o_SetTool += m_CalibrationServer_i_SetTool;
            m_CmmServer.o_TransformPoints += m_CalibrationServer_i_TransformPoints;
            m_CmmServer.o_TransformDeflection += m_CalibrationServer_i_TransformDeflection;
            m_CmmServer.o_TransformVector += m_CalibrationServer_i_TransformVector;
            m_CmmServer.o_TransformMatrix += m_CalibrationServer_i_TransformMatrix;
            m_CmmServer.o_GetDefaultMatrix += m_CalibrationServer_i_GetDefaultMatrix;

            // From here, results and requests from the calibration server flow back into
            // m_CmmServer. Five of these handlers are also attached to the measurement server
            // below: i_Aborted, i_EnableUser, i_GoTo, i_PtMeas and i_SetMovesBufferLocked. Both
            // servers therefore feed the same path into m_CmmServer.
            m_CalibrationServer.o_Aborted += m_CmmServer_i_Aborted;
            m_CalibrationServer.o_Calibrated += m_CmmServer_i_Calibrated;
            m_CalibrationServer.o_Qualified += m_CmmServer_i_Qualified;
            m_CalibrationServer.o_Validated += m_CmmServer_i_Validated;
            m_CalibrationServer.o_CalibStatus += m_CmmServer_i_CalibStatus;
            m_CalibrationServer.o_CompensatedPoints += m_CmmServer_i_CompensatedPoints;
            m_CalibrationServer.o_Merged += m_CmmServer_i_Merged;
            m_CalibrationServer.o_GoTo += m_CmmServer_i_GoTo;
            m_CalibrationServer.o_GoToOnCircle += m_CmmServer_i_GoToOnCircle;
            m_CalibrationServer.o_PtMeas += m_CmmServer_i_PtMeas;

            m_CalibrationServer.o_EnableUser += m_CmmServer_i_EnableUser;
            m_CalibrationServer.o_SetProp += m_CmmServer_i_SetProp;
            m_CalibrationServer.o_GetProp += m_CmmServer_i_GetProp;

            m_CalibrationServer.o_Probe_GetDesiredDeflection += m_CmmServer_i_GetDesiredDeflection;
            m_CalibrationServer.o_Probe_SetDesiredDeflection += m_CmmServer_i_SetDesiredDeflection;
            m_CalibrationServer.o_Probe_SetMinimumDeflectionForMeas += m_CmmServer_i_SetMinimumDeflectionForMeas;
            m_CalibrationServer.o_Probe_GetActualDeflection += m_CmmServer_i_GetActualDeflection;
            m_CalibrationServer.o_Probe_GetCalibrationMatrix += m_CmmServer_i_GetCalibrationMatrix;
            m_CalibrationServer.o_Probe_SetCalibrationMatrix += m_CmmServer_i_SetCalibrationMatrix;
            m_CalibrationServer.o_Probe_SetZeroDeflectionProbePointsEnabled += m_CmmServer_i_SetZeroDeflectionProbePointsEnabled;

            m_CalibrationServer.o_SetMovesBufferLocked += m_CmmServer_i_SetMovesBufferLocked;
            m_CalibrationServer.o_HomeProbe += m_CmmServer_i_HomeProbe;
            m_CalibrationServer.o_SetScanRetractDistance += m_CmmServer_i_SetScanRetractDistance;
            m_CalibrationServer.o_ScanOnCurve += m_CmmServer_i_ScanOnCurve;
            m_CalibrationServer.o_ScanOnPoint += m_CmmServer_i_ScanOnPoint;
            #endregion
            #region ISO10360Driver events
            // This is the second handler on o_Start, o_Stop and o_Abort. One raise of each event
            // therefore starts, stops or aborts both servers, calibration first, then measurement.
            m_CmmServer.o_Start += m_MeasurementServer_i_Start;
            m_CmmServer.o_Stop += m_MeasurementServer_i_Stop;
            
            // o_Abort returns a RETURN_CODE. With two handlers attached, a plain invocation of the
            // multicast delegate yields only the last handler's result, which here is the
            // measurement server's.
            m_CmmServer.o_Abort += m_MeasurementServer_i_Abort;

            m_CmmServer.o_ExecuteISO10360Test += m_MeasurementServer_i_ExecuteISO10360Test;
            m_CmmServer.o_ExecuteZRZTest += m_MeasurementServer_i_ExecuteZRZTest;

            m_MeasurementServer.o_Aborted += m_CmmServer_i_Aborted;

            m_MeasurementServer.o_ExecutedISO10360Test += m_CmmServer_i_ExecutedISO10360Test;
            m_MeasurementServer.o_ISO10360TestStatus += m_CmmServer_i_ISO10360TestStatus;

            m_MeasurementServer.o_ExecutedZRZTest += m_CmmServer_i_ExecutedZRZTest;
            m_MeasurementServer.o_ZRZTestStatus += m_CmmServer_i_ZRZTestStatus;

            m_MeasurementServer.o_RequestUserInput += m_CmmServer_i_RequestUserInput;

            m_MeasurementServer.o_EnableUser += m_CmmServer_i_EnableUser;

            m_MeasurementServer.o_GoTo += m_CmmServer_i_GoTo;
            m_MeasurementServer.o_PtMeas += m_CmmServer_i_PtMeas;

            m_MeasurementServer.o_SetMovesBufferLocked += m_CmmServer_i_SetMovesBufferLocked;
            #endregion
            // Starts only after every subscription is in place, so anything m_CmmServer raises
            // while starting already has a handler.
            i_Start();
        }

        /// <summary>
        /// Stops what Service_OnLoad started (the session's status poll, the calibration and
        /// measurement servers' threads), so the host can end.
        /// </summary>
        protected override void Service_OnUnload(Dictionary<string, string> configs)
        {
            // Only m_CmmServer is stopped directly; the two servers stop through its o_Stop
            // handlers. All subscriptions are left in place.
            i_Stop();
        }

 
        #region calibrationserver
        /// <summary>
        /// Calibration handlers. Each one logs, forwards its arguments unchanged to
        /// m_CalibrationServer and returns that server's result. Return codes therefore reach
        /// m_CmmServer exactly as the calibration server produced them.
        /// </summary>
        private void m_CalibrationServer_i_Start()
        {
            trace(true, "WPCServer.i_Start", "()");
            m_CalibrationServer.i_Start();
        }
        private void m_CalibrationServer_i_Stop()
        {
            trace(true, "WPCServer.i_Stop", "()");
            m_CalibrationServer.i_Stop();
        }
        /// <summary>
        /// Calibrate, Qualify and Validate receive the tool and current position from m_CmmServer's
        /// request. The public i_Calibrate and its siblings pass only the config. Only
        /// config.CalibID is logged.
        /// </summary>
        private CALIB_RETURN_CODE m_CalibrationServer_i_Calibrate(tCalibrationConfig config, tTool tool, tCmcPosition currpos)
        {
            trace(true, "WPCServer.i_Calibrate", " CALIBID=" + config.CalibID);
            return m_CalibrationServer.i_Calibrate(config, tool, currpos);
        }
        private CALIB_RETURN_CODE m_CalibrationServer_i_Qualify(tCalibrationConfig config, tTool tool, tCmcPosition currpos)
        {
            trace(true, "WPCServer.i_Qualify", " CALIBID=" + config.CalibID);
            return m_CalibrationServer.i_Qualify(config, tool, currpos);
        }
        private CALIB_RETURN_CODE m_CalibrationServer_i_Validate(tValidationConfig config, tTool tool, tCmcPosition currpos)
        {
            trace(true, "WPCServer.i_Validate", " CALIBID=" + config.CalibID);
            return m_CalibrationServer.i_Validate(config, tool, currpos);
        }
        /// <summary>
        /// Reached only through o_Abort, which also runs the measurement server's abort handler.
        /// </summary>
        private RETURN_CODE m_CalibrationServer_i_Abort()
        {
            trace(true, "WPCServer.i_Abort", "()");
            return m_CalibrationServer.i_Abort();
        }
        /// <summary>
        /// measComplete and tag are forwarded as given. This layer keeps no points between calls.
        /// </summary>
        private CALIB_RETURN_CODE m_CalibrationServer_i_CompensatePoints(int tag, Driver.Interface.v400.tProbePoint[] pts, bool measComplete)
        {
            // pts must not be null, because its Length is read for the log before forwarding.
            trace(true, "WPCServer.i_CompensatePoints", "TAG=" + tag + " CMM_COUNT=" + pts.Length + " MEAS_CMPL=" + measComplete);
            return m_CalibrationServer.i_CompensatePoints(tag, pts, measComplete);
        }
        private CALIB_RETURN_CODE m_CalibrationServer_i_Merge(int tag, Driver.Interface.v400.tProbePoint[] pp, Driver.Interface.v400.tLineScanPoint[] lsp, bool measComplete)
        {
            // pp and lsp must both be non-null, because their Length is read for the log before
            // forwarding. A call with no laser points must therefore pass an empty lsp array.
            trace(true, "WPCServer.i_Merge", "TAG=" + tag + " CMM_COUNT=" + pp.Length + " LAS_COUNT=" + lsp.Length + " MEAS_CMPL=" + measComplete);
            return m_CalibrationServer.i_Merge(tag, pp, lsp, measComplete);
        }
        private CALIB_RETURN_CODE m_CalibrationServer_i_SetTool(tTool tool)
        {
            trace(true, "WPCServer.i_SetTool", "TOOL=" + tool.ModuleType.ToString());
            return m_CalibrationServer.i_SetTool(tool);
        }
        /// <summary>
        /// compensatedPoints is passed by ref, so whatever array the calibration server assigns is
        /// what m_CmmServer receives. uncompensatedPoints must be non-null, because its Length is
        /// logged.
        /// </summary>
        private CALIB_RETURN_CODE m_CalibrationServer_i_TransformPoints(Driver.Interface.v400.tProbePoint[] uncompensatedPoints, ref Driver.Interface.v400.tProbePoint[] compensatedPoints)
        {
            trace(true, "WPCServer.i_TransformPoints", "COUNT=" + uncompensatedPoints.Length);
            return m_CalibrationServer.i_TransformPoints(uncompensatedPoints, ref compensatedPoints);
        }

        /// <summary>
        /// The correction comes back by ref from the calibration server. Only the deflection's P, Q
        /// and R values appear in the log.
        /// </summary>
        private CALIB_RETURN_CODE m_CalibrationServer_i_TransformDeflection(Driver.Interface.v400.tDeflection deflection, ref tCmcPosition correction)
        {
            trace(true, "WPCServer.i_TransformDeflection", "DEFL=(" + deflection.P + "," + deflection.Q + "," + deflection.R + ")");
            return m_CalibrationServer.i_TransformDeflection(deflection, ref correction); 
        }

        private CALIB_RETURN_CODE m_CalibrationServer_i_TransformVector(tVector inDirection, tProbeMount mount, tAlignment alignment, ref tVector outDirection)
        {
            trace(true, "WPCServer.i_TransformVector", "");
            return m_CalibrationServer.i_TransformVector(inDirection,mount,alignment, ref outDirection);
        }
        /// <summary>
        /// moduleType, inMatrix, mount and alignment pass through, and outMatrix returns by ref. No
        /// argument values are logged here.
        /// </summary>
        private CALIB_RETURN_CODE m_CalibrationServer_i_TransformMatrix(CMM_PROBE_TYPE moduleType, tPolynomialCoefficients inMatrix, tProbeMount mount, tAlignment alignment, ref tPolynomialCoefficients outMatrix)
        {
            trace(true, "WPCServer.i_TransformMatrix", "");
            return m_CalibrationServer.i_TransformMatrix(moduleType,inMatrix, mount, alignment, ref outMatrix);
        }
        /// <summary>
        /// defaultMatrix is filled by ref for the given moduleType.
        /// </summary>
        private CALIB_RETURN_CODE m_CalibrationServer_i_GetDefaultMatrix(CMM_PROBE_TYPE moduleType, ref tPolynomialCoefficients defaultMatrix)
        {
            trace(true, "WPCServer.i_GetDefaultMatrix", "PROBE=" + moduleType.ToString());
            return m_CalibrationServer.i_GetDefaultMatrix(moduleType, ref defaultMatrix);
        }


        #endregion
        /// <summary>
        /// From here to the Drivers region, handlers carry calibration-server and
        /// measurement-server output back into m_CmmServer. Each logs, then calls the m_CmmServer
        /// method of the same name and returns its result. The calibration and measurement servers
        /// both feed m_CmmServer_i_Aborted.
        /// </summary>
        private void m_CmmServer_i_Aborted(CMM_ABORT_STATUS status)
        {
            trace(true, "WPCServer.i_Aborted", "STS=" + status.ToString());
            m_CmmServer.i_Aborted(status);
        }
        /// <summary>
        /// Qualified and Validated below follow this same shape. result.CalibID and SigmaValue are
        /// read for the log.
        /// </summary>
        private void m_CmmServer_i_Calibrated(CALIB_RETURN_CODE status, tCalibrationResult result)
        {
            trace(true, "WPCServer.i_Calibrated", "RET=" + status.ToString() + " CALIBID=" + result.CalibID + " SIGMA=" +result.SigmaValue);
            m_CmmServer.i_Calibrated(status, result);
        }
        private void m_CmmServer_i_Qualified(CALIB_RETURN_CODE status, tCalibrationResult result)
        {
            trace(true, "WPCServer.i_Qualified", "RET=" + status.ToString() + " CALIBID=" + result.CalibID + " SIGMA=" + result.SigmaValue);
            m_CmmServer.i_Qualified(status, result);
        }
        private void m_CmmServer_i_Validated(CALIB_RETURN_CODE status, tCalibrationResult result)
        {
            trace(true, "WPCServer.i_Validated", "RET=" + status.ToString() + " CALIBID=" + result.CalibID + " SIGMA=" + result.SigmaValue);
            m_CmmServer.i_Validated(status, result);
        }
        private void m_CmmServer_i_CalibStatus(CMM_CALIB_STATUS status)
        {
            trace(true, "WPCServer.i_CalibStatus", "STS=" + status.ToString());
            m_CmmServer.i_CalibStatus(status);
        }
        private void m_CmmServer_i_ExecutedISO10360Test(ISO10360_RETURN_CODE status, tISO10360Result result)
        {
            trace(true, "WPCServer.i_ExecutedISO10360Test", "RET=" + status.ToString());
            m_CmmServer.i_ExecutedISO10360Test(status,result);
        }
        private void m_CmmServer_i_ISO10360TestStatus(ISO10360_STATUS status)
        {
            trace(true, "WPCServer.i_ISO10360TestStatus", "STS=" + status.ToString());
            m_CmmServer.i_ISO10360TestStatus(status);
        }
          
        private void m_CmmServer_i_ExecutedZRZTest(ZRZ_RETURN_CODE status, tZRZResult result)
        {
            trace(true, "WPCServer.i_ExecutedZRZTest", "RET=" + status.ToString());
            m_CmmServer.i_ExecutedZRZTest(status,result);
        }
        private void m_CmmServer_i_ZRZTestStatus(ZRZ_STATUS status)
        {
            trace(true, "WPCServer.i_ZRZTestStatus", "STS=" + status.ToString());
            m_CmmServer.i_ZRZTestStatus(status);
        }

        /// <summary>
        /// Attached to the measurement server's o_RequestUserInput. The int answer comes from
        /// m_CmmServer and goes back to the measurement server.
        /// </summary>
        private int m_CmmServer_i_RequestUserInput(string msg)
        {
            // msg must not be null, because ToString is called on it for the log.
            trace(true, "WPCServer.i_RequestUserInput", "STS=" + msg.ToString());
            return m_CmmServer.i_RequestUserInput(msg);
        }

        private void m_CmmServer_i_CompensatedPoints(int tag, CALIB_RETURN_CODE status, Driver.Interface.v400.tProbePoint[] pps)
        {
            // pps must not be null. Unlike i_Merged, there is no null guard here.
            trace(true, "WPCServer.i_CompensatedPoints", "TAG=" + tag + " RET=(" + status + " COUNT=" + pps.Length);
            m_CmmServer.i_CompensatedPoints(tag, status, pps);
        }
        /// <summary>
        /// A null pts is logged as NULL and still forwarded as null, so m_CmmServer.i_Merged is the
        /// one that receives it.
        /// </summary>
        private void m_CmmServer_i_Merged(int tag, CALIB_RETURN_CODE status, Driver.Interface.v400.tProbePoint[] pts)
        {
            trace(true, "WPCServer.i_Merged", "TAG=" + tag + " RET=(" + status + " COUNT=" + ((pts == null) ? "NULL" : pts.Length.ToString()));
            m_CmmServer.i_Merged(tag, status, pts);
        }


        /// <summary>
        /// Attached to both servers' o_GoTo. Motion requests from calibration and from ISO 10360
        /// tests both land here with their own tag values.
        /// </summary>
        private RETURN_CODE m_CmmServer_i_GoTo(int tag, tCmcPosition pt)
        {
            trace(true, "WPCServer.i_GoTo", "TAG=" + tag + " POINT=(" + pt.X + "," + pt.Y + "," + pt.Z + ")");
            return m_CmmServer.i_GoTo(tag, pt);
        }

        /// <summary>
        /// Only the calibration server is wired to this request; the measurement server has no
        /// o_GoToOnCircle subscription.
        /// </summary>
        private RETURN_CODE m_CmmServer_i_GoToOnCircle(int tag, tCmcPosition targetPosition, tCmcPosition circularCenter, tCmcPosition circularPlaneNormalVector)
        {
            trace(true, "WPCServer.i_GoToOnCircle", "TAG=" + tag + " POINT=(" + targetPosition.X + "," + targetPosition.Y + "," + targetPosition.Z + ") CIRCULAR_CENTER=(" + circularCenter.X + "," + circularCenter.Y + "," + circularCenter.Z + ") CIRCULAR_NORMAL=(" + circularPlaneNormalVector.X + "," + circularPlaneNormalVector.Y + "," + circularPlaneNormalVector.Z + ")");
            return m_CmmServer.i_GoToOnCircle(tag, targetPosition, circularCenter, circularPlaneNormalVector);
        }

        private RETURN_CODE m_CmmServer_i_PtMeas(int tag, tCmcPosition pt)
        {
            trace(true, "WPCServer.i_PtMeas", "TAG=" + tag + " POSITION=(" + pt.X + "," + pt.Y + "," + pt.Z + ")");
            return m_CmmServer.i_PtMeas(tag, pt);
        }

        /// <summary>
        /// Attached to both servers' o_EnableUser. force is forwarded unchanged and logged
        /// alongside value.
        /// </summary>
        private RETURN_CODE m_CmmServer_i_EnableUser(bool value, bool force)
        {
            trace(true, "WPCServer.i_EnableUser", "VALUE=" + value + " FORCE=" + force);
            return m_CmmServer.i_EnableUser(value, force);
        }
        private RETURN_CODE m_CmmServer_i_SetProp(string name, string value)
        {
            trace(true, "WPCServer.i_SetProp", "NAME=" + name + " VALUE=" + value);
            return m_CmmServer.i_SetProp(name, value);
        }
        /// <summary>
        /// value is passed by ref, so the property value m_CmmServer returns reaches the
        /// calibration server that asked for it.
        /// </summary>
        private RETURN_CODE m_CmmServer_i_GetProp(string name, ref string value)
        {
            trace(true, "WPCServer.i_GetProp", "NAME=" + name);
            return m_CmmServer.i_GetProp(name, ref value);
        }
        private RETURN_CODE m_CmmServer_i_GetDesiredDeflection(ref double deflection)
        {
            trace(true, "WPCServer.i_GetDesiredDeflection", "()");
            return m_CmmServer.i_GetDesiredDeflection(ref deflection);
        }
        private RETURN_CODE m_CmmServer_i_SetDesiredDeflection(double deflection)
        {
            trace(true, "WPCServer.i_SetDesiredDeflection", "VALUE=" + deflection);
            return m_CmmServer.i_SetDesiredDeflection(deflection);
        }

        private RETURN_CODE m_CmmServer_i_SetMinimumDeflectionForMeas(double deflection)
        {
            trace(true, "WPCServer.i_SetMinimumDeflectionForMeas", "VALUE=" + deflection);
            return m_CmmServer.i_SetMinimumDeflectionForMeas(deflection);
        }
        private RETURN_CODE m_CmmServer_i_GetActualDeflection(ref Driver.Interface.v400.tDeflection deflection)
        {
            trace(true, "WPCServer.i_GetActualDeflection", "()");
            return m_CmmServer.i_GetActualDeflection(ref deflection);
        }

        private RETURN_CODE m_CmmServer_i_GetCalibrationMatrix(ref Driver.Interface.v400.tMatrix matrix)
        {
            trace(true, "WPCServer.i_GetCalibrationMatrix", "()");
            return m_CmmServer.i_GetCalibrationMatrix(ref matrix);
        }
        private RETURN_CODE m_CmmServer_i_SetCalibrationMatrix(Driver.Interface.v400.tMatrix matrix)
        {
            trace(true, "WPCServer.i_SetCalibrationMatrix", "MATRIX=("
                                                                + matrix.X1 + ","
                                                                + matrix.X2 + ","
                                                                + matrix.X3 + ","
                                                                + matrix.Y1 + ","
                                                                + matrix.Y2 + ","
                                                                + matrix.Y3 + ","
                                                                + matrix.Z1 + ","
                                                                + matrix.Z2 + ","
                                                                + matrix.Z3 + ")");
            return m_CmmServer.i_SetCalibrationMatrix(matrix);
        }
      

        private RETURN_CODE m_CmmServer_i_SetZeroDeflectionProbePointsEnabled(bool value)
        {
            trace(true, "WPCServer.i_SetZeroDeflectionProbePointsEnabled", "VALUE=" + value);
            return m_CmmServer.i_SetZeroDeflectionProbePointsEnabled(value);
        }
        /// <summary>
        /// Attached to both servers. It goes to m_CmmServer, not directly to the driver's
        /// SetMovesBufferLocked handler.
        /// </summary>
        private RETURN_CODE m_CmmServer_i_SetMovesBufferLocked(bool value)
        {
            trace(true, "WPCServer.i_SetMovesBufferLocked", "VALUE=" + value);
            return m_CmmServer.i_SetMovesBufferLocked(value);
        }
        /// <summary>
        /// offsets is passed by ref, so the values m_CmmServer writes flow back to the calibration
        /// server.
        /// </summary>
        private RETURN_CODE m_CmmServer_i_HomeProbe(ref Driver.Interface.v400.tDeflection offsets)
        {
            trace(true, "WPCServer.i_HomeProbe", "()");
            return m_CmmServer.i_HomeProbe(ref offsets);
        }
        private RETURN_CODE m_CmmServer_i_SetScanRetractDistance(double distance)
        {
            trace(true, "WPCServer.i_SetScanRetractDistance", "VALUE=" + distance);
            return m_CmmServer.i_SetScanRetractDistance(distance);
        }

        /// <summary>
        /// scanData.pointPath must hold at least one point. The log reads the last entry at index
        /// Count-1, which is -1 for an empty path, so that read throws before the request is
        /// forwarded.
        /// </summary>
        private RETURN_CODE m_CmmServer_i_ScanOnCurve(int tag, tScanCurve scanData)
        {
            trace(true, "WPCServer.i_ScanOnCurve", "TAG=" + tag + " PTSCOUNT=" + scanData.pointPath.Count + " END_POINT=(" + scanData.pointPath[scanData.pointPath.Count-1].point.X + "," + scanData.pointPath[scanData.pointPath.Count-1].point.Y + "+" + scanData.pointPath[scanData.pointPath.Count-1].point.Z + ")");
            return m_CmmServer.i_ScanOnCurve(tag, scanData);
        }

        private RETURN_CODE m_CmmServer_i_ScanOnPoint(int tag, tCmcPosition targetPosition)
        {
            trace(true, "WPCServer.i_ScanOnPoint", "TAG=" + tag + " POSITION=(" + targetPosition.X + "," + targetPosition.Y + "," + targetPosition.Z + ")");
            return m_CmmServer.i_ScanOnPoint(tag, targetPosition);
        }
        #region Drivers
        /// <summary>
        /// Drivers region. Each handler answers a request raised by m_CmmServer by calling
        /// m_CmmDriver, or its Probe, Controller, Optical or ProbeHead member. It returns the
        /// driver's tResponse unchanged, so each of these handlers needs m_CmmDriver to be set.
        /// </summary>
        private Driver.Interface.v400.tResponse m_CmmDriver_o_StartSession()
        {
            trace(true, "WPCServer.o_StartSession", "()");
            return m_CmmDriver.StartSession();
        }

        private Driver.Interface.v400.tResponse m_CmmDriver_o_EndSession()
        {
            trace(true, "WPCServer.o_EndSession", "()");
            return m_CmmDriver.EndSession();
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_o_SetProp(string name,string value)
        {
            trace(true, "WPCServer.o_SetProp", "NAME=" + name + ", VALUE=" + value);
            return m_CmmDriver.SetProp(name,value);
        }
        /// <summary>
        /// value is passed by ref, so the property the driver reads flows back to m_CmmServer.
        /// </summary>
        private Driver.Interface.v400.tResponse m_CmmDriver_GetProp(string name, ref string value)
        {
            trace(true, "WPCServer.o_GetProp", "VALUE=" + name);
            return m_CmmDriver.GetProp(name, ref value);
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_EnumProp(string name, ref Driver.Interface.v400.tProperty[] props)
        {
            trace(true, "WPCServer.o_EnumProp", "VALUE=" + name);
            return m_CmmDriver.EnumProp(name, ref props); 
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_EnumAllProp(string name, ref Driver.Interface.v400.tProperty[] props)
        {
            trace(true, "WPCServer.o_EnumAllProp", "VALUE=" + name);
            return m_CmmDriver.EnumAllProp(name, ref props);
        }
        /// <summary>
        /// Both status structures are filled by the driver through ref and returned to m_CmmServer.
        /// </summary>
        private Driver.Interface.v400.tResponse m_CmmDriver_GetXtdStatus(ref Driver.Interface.v400.tCmcStatus status, ref Driver.Interface.v400.tCmcXtdStatus statusxtd)
        {
            trace(true, "WPCServer.o_GetXtdStatus", "()");
            return m_CmmDriver.GetXtdStatus(ref status, ref statusxtd); 
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_GetStatus(ref Driver.Interface.v400.tCmcStatus status)
        {
            trace(true, "WPCServer.o_GetStatus", "()");
            return m_CmmDriver.GetStatus(ref status); 
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_SetMode(Driver.Interface.v400.CMM_MODES modeNumber)
        {
            trace(true, "WPCServer.o_SetMode", "VALUE=" + modeNumber);
            return m_CmmDriver.SetMode(modeNumber);
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_o_Probe_SetEnabled(bool flag)
        {
            trace(true, "WPCServer.o_Probe_SetEnabled", "VALUE=" + flag);
            // Probe is read from m_CmmDriver on every call and is not cached here, so a driver
            // replaced by Service_OnServiceLoaded is used at once.
            return m_CmmDriver.Probe.SetEnabled(flag);
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_o_Probe_GetDesiredDeflection(ref double deflection)
        {
            trace(true, "WPCServer.o_Probe_GetDesiredDeflection", "()");
            return m_CmmDriver.Probe.GetDesiredDeflection(ref deflection);
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_o_Probe_SetDesiredDeflection(double deflection)
        {
            trace(true, "WPCServer.o_Probe_SetDesiredDeflection", "VALUE=" + deflection);
            return m_CmmDriver.Probe.SetDesiredDeflection(deflection);
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_o_Probe_GetMaximumDeflection(ref Driver.Interface.v400.tDeflection deflection)
        {
            trace(true, "WPCServer.o_Probe_GetMaximumDeflection", "()");
            return m_CmmDriver.Probe.GetMaximumDeflection(ref deflection);
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_o_Probe_SetMaximumDeflection(Driver.Interface.v400.tDeflection deflection)
        {
            trace(true, "WPCServer.o_Probe_SetMaximumDeflection", "VALUE=" + deflection);
            return m_CmmDriver.Probe.SetMaximumDeflection(deflection);
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_Probe_SetMinimumDeflectionForMeas(double deflection)
        {
            trace(true, "WPCServer.o_Probe_SetMinimumDeflectionForMeas", "VALUE=" + deflection);
            return m_CmmDriver.Probe.SetMinimumDeflectionForMeas(deflection);
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_o_Probe_GetActualDeflection(ref Driver.Interface.v400.tDeflection deflection)
        {
            trace(true, "WPCServer.o_Probe_GetActualDeflection", "()");
            return m_CmmDriver.Probe.GetActualDeflection(ref deflection);
        }

        /// <summary>
        /// The nine matrix entries are logged in X, Y, Z row order before the matrix is forwarded.
        /// </summary>
        private Driver.Interface.v400.tResponse m_CmmDriver_o_Probe_SetCalibrationMatrix(Driver.Interface.v400.tMatrix matrix)
        {
            trace(true, "WPCServer.o_Probe_SetCalibrationMatrix", "MATRIX=("
                                                                + matrix.X1 + ","
                                                                + matrix.X2 + ","
                                                                + matrix.X3 + ","
                                                                + matrix.Y1 + ","
                                                                + matrix.Y2 + ","
                                                                + matrix.Y3 + ","
                                                                + matrix.Z1 + ","
                                                                + matrix.Z2 + ","
                                                                + matrix.Z3 + ")");
            return m_CmmDriver.Probe.SetCalibrationMatrix(matrix);
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_o_Probe_GetCalibrationMatrix(ref Driver.Interface.v400.tMatrix matrix)
        {
            trace(true, "WPCServer.o_Probe_GetCalibrationMatrix", "()");
            return m_CmmDriver.Probe.GetCalibrationMatrix(ref matrix);
        }
      

        private Driver.Interface.v400.tResponse m_CmmDriver_o_Probe_SetZeroDeflectionProbePointEnabled(bool flag)
        {
            trace(true, "WPCServer.o_Probe_SetZeroDeflectionProbePointEnabled", "VALUE=" + flag);
            return m_CmmDriver.Probe.SetZeroDeflectionProbePointEnabled(flag);
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_o_Probe_GetZeroDeflectionOffset(ref Driver.Interface.v400.tDeflection offset)
        {
            trace(true, "WPCServer.o_Probe_GetZeroDeflectionOffset", "()");
            return m_CmmDriver.Probe.GetZeroDeflectionOffset(ref offset);
        }
        /// <summary>
        /// This handler also has a second caller: the public i_Controller_Send calls it directly.
        /// </summary>
        private Driver.Interface.v400.tResponse m_CmmDriver_o_Controller_Send(string command, ref string response)
        {
            trace(true, "WPCServer.o_Controller_Send", "VALUE=" + command);
            return m_CmmDriver.Controller.Send(command, ref response);
        }
        /// <summary>
        /// The log shows pts.Length, the array size, not count, so pts must be non-null. Both
        /// arguments are passed by ref, so changes the driver makes to them reach m_CmmServer.
        /// </summary>
        private Driver.Interface.v400.tResponse m_CmmDriver_o_SetMoves(ref Driver.Interface.v400.tMovePoint[] pts, ref int count)
        {
            trace(true, "WPCServer.o_SetMoves", "COUNT=" + pts.Length);
            return m_CmmDriver.SetMoves(ref pts, ref count);  
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_o_SetMovesBufferLocked(bool flag)
        {
            trace(true, "WPCServer.o_SetMovesBufferLocked", "VALUE=" + flag);
            return m_CmmDriver.SetMovesBufferLocked(flag);
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_o_SetEndOfSequence(bool flag)
        {
            trace(true, "WPCServer.o_SetEndOfSequence", "VALUE=" + flag);
            return m_CmmDriver.SetEndOfSequence(flag);
        }
        /// <summary>
        /// Nothing is read from pts for the log, so a null array is passed to the driver as is. The
        /// points and count return through ref.
        /// </summary>
        private Driver.Interface.v400.tResponse m_CmmDriver_o_GetProbePoints(ref Driver.Interface.v400.tProbePoint[] pts,ref int count)
        {
            trace(true, "WPCServer.o_GetProbePoints", "()");
            return m_CmmDriver.GetProbePoints(ref pts,ref count);
        }
        /// <summary>
        /// maxNumLines and maxNumPoints go in by value as limits. The driver returns the lines, the
        /// points and fifoCount through ref.
        /// </summary>
        private Driver.Interface.v400.tResponse m_CmmDriver_o_OpticalGetProbePoints(ref Driver.Interface.v400.tLineScanPoint[] pps,int maxNumLines,ref int numLines,int maxNumPoints,ref int numPoints,ref int fifoCount)
        {
            trace(true, "WPCServer.o_OpticalGetProbePoints", "()");
            return m_CmmDriver.Optical.GetProbePoints(ref pps, maxNumLines, ref numLines, maxNumPoints, ref numPoints, ref fifoCount);             
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_o_OpticalGetStatus(ref Driver.Interface.v400.tLineScanStatus status)
        {
            trace(true, "WPCServer.o_OpticalGetStatus", "()");
            return m_CmmDriver.Optical.GetStatus(ref status);            
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_o_OpticalClearBuffer()
        {
            trace(true, "WPCServer.o_OpticalClearBuffer", "()");
            return m_CmmDriver.Optical.ClearBuffer();            
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_o_OpticalStartDataAcquisition()
        {
            trace(true, "WPCServer.o_OpticalStartDataAcquisition", "()");
            return m_CmmDriver.Optical.StartDataAcquisition();
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_o_OpticalStopDataAcquisition()
        {
            trace(true, "WPCServer.o_OpticalStopDataAcquisition", "()");
            return m_CmmDriver.Optical.StopDataAcquisition();            
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_o_OpticalSetTriggersEnabled(bool value)
        {
            trace(true, "WPCServer.o_OpticalSetTriggersEnabled", "VALUE=" + value);
            return m_CmmDriver.Optical.SetTriggersEnabled(value);            
        }
        private Driver.Interface.v400.tResponse m_CmmDriver_o_ProbeHeadSend(string command, ref string response)
        {
            trace(true, "WPCServer.o_ProbeHead_Send", "VALUE=" + command);
            return m_CmmDriver.ProbeHead.Send(command, ref response);  
        }


        #endregion

        /// <summary>
        /// Relays. Each logs, then raises this class's event only if it has subscribers; with none,
        /// the status is logged and dropped.
        /// </summary>
        private void m_CmmServer_o_ActualAlignment(tAlignment alignment)
        {
            trace(true, "WPCServer.o_ActualAlignment", "ALIGNMENT=(" + alignment.A + "," + alignment.B + "," + alignment.C + ")");
            if (o_ActualAlignment != null)
            {
                o_ActualAlignment(alignment);
            }
        }
        private void m_CmmServer_o_Aborted(CMM_ABORT_STATUS status)
        {
            trace(true, "WPCServer.o_Aborted", "STATUS=" + status.ToString());
            if (o_Aborted != null)
            {
                o_Aborted(status);
            }
        }
        private void m_CmmServer_o_AlignStatus(CMM_ALIGN_STATUS status, PH_ERROR phErr)
        {
            trace(true, "WPCServer.o_AlignStatus", "STS=" + status.ToString() + " ERR=" + phErr.ToString());
            if (o_AlignStatus != null)
            {
                o_AlignStatus(status, phErr);
            }
        }
        /// <summary>
        /// msg must not be null, because ToString is called on it for the log.
        /// </summary>
        private int m_CmmServer_o_RequestUserInput(string msg)
        {
            trace(true, "WPCServer.o_RequestUserInput", "ARG=" + msg.ToString());
            if (o_RequestUserInput != null)
            {
                return o_RequestUserInput(msg);
            }
            // -1 is the answer when no one subscribes to o_RequestUserInput, so the measurement
            // server gets -1 rather than an exception. With several subscribers, only the last
            // one's int is returned.
            return -1;
        }
        private void m_CmmServer_o_ISO10360TestStatus(ISO10360_STATUS status)
        {
            trace(true, "WPCServer.o_ISO10360TestStatus", "STS=" + status.ToString());
            if (o_ISO10360TestStatus != null)
            {
                o_ISO10360TestStatus(status);
            }
        }
        /// <summary>
        /// ISO 10360 and ZRZ results are logged by return code only. The result objects reach
        /// subscribers untouched.
        /// </summary>
        private void m_CmmServer_o_ExecutedISO10360Test(ISO10360_RETURN_CODE status, tISO10360Result result)
        {
            trace(true, "WPCServer.o_ExecutedISO10360", "RET=" + status.ToString());
            if (o_ExecutedISO10360Test != null)
            {
                o_ExecutedISO10360Test(status,result);
            }
        }
        private void m_CmmServer_o_ZRZTestStatus(ZRZ_STATUS status)
        {
            trace(true, "WPCServer.o_ZRZTestStatus", "STS=" + status.ToString());
            if (o_ZRZTestStatus != null)
            {
                o_ZRZTestStatus(status);
            }
        }
        private void m_CmmServer_o_ExecutedZRZTest(ZRZ_RETURN_CODE status, tZRZResult result)
        {
            trace(true, "WPCServer.o_ExecutedZRZ", "RET=" + status.ToString());
            if (o_ExecutedZRZTest != null)
            {
                o_ExecutedZRZTest(status, result);
            }
        }
        /// <summary>
        /// The Validated, Qualified and Calibrated relays log only the return code and CalibID.
        /// SigmaValue appears only in the m_CmmServer_i_* logs.
        /// </summary>
        private void m_CmmServer_o_Validated(CALIB_RETURN_CODE sts, tCalibrationResult result)
        {
            trace(true, "WPCServer.o_Validated", "RET=" + sts.ToString() + " CALIB_ID=" + result.CalibID);
            if (o_Validated != null)
            {
                o_Validated(sts, result);
            }
        }
        private void m_CmmServer_o_Qualified(CALIB_RETURN_CODE sts, tCalibrationResult result)
        {
            trace(true, "WPCServer.o_Qualified", "RET=" + sts.ToString() + " CALIB_ID=" + result.CalibID);
            if (o_Qualified != null)
            {
                o_Qualified(sts, result);
            }
        }

        private void m_CmmServer_o_Calibrated(CALIB_RETURN_CODE sts, tCalibrationResult result)
        {
            trace(true, "WPCServer.o_Calibrated", "RET=" + sts.ToString() + " CALIB_ID=" + result.CalibID);
            if (o_Calibrated != null)
            {
                o_Calibrated(sts, result);
            }
        }
        private void m_CmmServer_o_CalibStatus(CMM_CALIB_STATUS status)
        {
            trace(true, "WPCServer.o_CalibStatus", "STS=" + status.ToString());
            if (o_CalibStatus != null)
            {
                o_CalibStatus(status);
            }
        }

        private void m_CmmServer_o_PtMeas(int tag, MEAS_STATUS status, Driver.Interface.v400.tProbePoint[] pts)
        {
            // A null pts is logged as COUNT=0 and forwarded to subscribers as null.
            trace(true, "WPCServer.o_PtMeas", "TAG=" + tag.ToString() + " STS=" + status.ToString() + " COUNT=" + ((pts == null) ? 0 : pts.Length));
            if (o_PtMeas != null)
            {
                o_PtMeas(tag,status, pts);
            }
        }

        private void m_CmmServer_o_GoTo(int tag, EOM_STATUS status, tCmcPosition pt)
        {
            // The tag, status and the point's X, Y and Z are all logged before the event is
            // raised.
            trace(true, "WPCServer.o_GoTo", "TAG=" + tag.ToString() + " STS=" + status.ToString() + " POINT=(" + pt.X + "," + pt.Y + "," + pt.Z + ")");
            if (o_GoTo != null)
            {
                o_GoTo(tag, status, pt);
            }
        }
        private void m_CmmServer_o_HomeStatus(CMM_HOME_STATUS status)
        {
            trace(true, "WPCServer.o_HomeStatus", "STS=" + status.ToString());
            if (o_HomeStatus != null)
            {
                o_HomeStatus(status);
            }
        }
        private void m_CmmServer_o_Error(CMM_ERROR error)
        {
            trace(true, "WPCServer.o_Error", "ERR=" + error.ToString());
            if (o_Error != null)
            {
                o_Error(error);
            }
        }

        /// <summary>
        /// The only relay without a trace call, so position updates never appear in the log.
        /// </summary>
        private void m_CmmServer_o_ActualPosition(tCmcPosition position)
        {
            if (o_ActualPosition != null)
            {
                o_ActualPosition(position);
            }
        }

        private void m_CmmServer_o_ModeChanged(Driver.Interface.v400.CMM_MODES mode)
        {
            trace(true, "WPCServer.o_ModeChanged", "MODE=" + mode.ToString());
            if (o_ModeChanged != null)
            {
                o_ModeChanged(mode);
            }
        }
        #endregion


        #region ICmcServer Members
        /// <summary>
        /// Public entry points. Each logs, then delegates to m_CmmServer and returns its result.
        /// Calibration, test and transform calls therefore reach the servers only through the
        /// m_CmmServer events wired in Service_OnLoad.
        /// </summary>
        public void i_Start()
        {
            trace(true, "WPCServer.i_Start", "()");
            m_CmmServer.i_Start();
        }

        /// <summary>
        /// Service_OnUnload calls this too.
        /// </summary>
        public void i_Stop()
        {
            trace(true, "WPCServer.i_Stop", "()");
            m_CmmServer.i_Stop();
        }

        /// <summary>
        /// Returns a bool, unlike the other calls here, because m_CmmServer.i_StartSession does.
        /// </summary>
        public bool i_StartSession()
        {
            trace(true, "WPCServer.i_StartSession", "()");
            return m_CmmServer.i_StartSession();
        }

        public RETURN_CODE i_EndSession()
        {
            trace(true, "WPCServer.i_EndSession", "()");
            return m_CmmServer.i_EndSession();
        }

        public RETURN_CODE i_Home()
        {
            trace(true, "WPCServer.i_Home", "()");
            return m_CmmServer.i_Home();
        }

        public RETURN_CODE i_SetMode(Driver.Interface.v400.CMM_MODES modeID)
        {
            trace(true, "WPCServer.i_SetMode", "MODE=" + modeID.ToString());
            return m_CmmServer.i_SetMode(modeID); 
        }

        public RETURN_CODE i_Abort()
        {
            trace(true, "WPCServer.i_Abort", "()");
            return m_CmmServer.i_Abort();
        }

        /// <summary>
        /// The caller-chosen tag reaches m_CmmServer unchanged.
        /// </summary>
        public RETURN_CODE i_GoTo(int tag, tCmcPosition targetPosition)
        {
            trace(true, "WPCServer.i_GoTo", "TAG=" + tag + " POINT=(" + targetPosition.X + "," + targetPosition.Y + "," + targetPosition.Z + ")");
            return m_CmmServer.i_GoTo(tag, targetPosition);
        }

        public RETURN_CODE i_GoToOnCircle(int tag, tCmcPosition targetPosition,tCmcPosition circularCenter,tCmcPosition circularPlaneNormalVector)
        {
            trace(true, "WPCServer.i_GoToOnCircle", "TAG=" + tag + " POINT=(" + targetPosition.X + "," + targetPosition.Y + "," + targetPosition.Z + ")" + " CIRCULAR_CENTER=(" + circularCenter.X + "," + circularCenter.Y + "," + circularCenter.Z + ")"+ " CIRCULAR_NORMAL=(" + circularPlaneNormalVector.X + "," + circularPlaneNormalVector.Y + "," + circularPlaneNormalVector.Z + ")");
            return m_CmmServer.i_GoToOnCircle(tag, targetPosition,circularCenter,circularPlaneNormalVector);
        }
        public RETURN_CODE i_PtMeas(int tag, tCmcPosition pt)
        {
            trace(true, "WPCServer.i_PtMeas", "TAG=" + tag + " POINT=(" + pt.X + "," + pt.Y + "," + pt.Z + ")");
            return m_CmmServer.i_PtMeas(tag, pt);
        }

        public RETURN_CODE i_EnableUser(bool value, bool force)
        {
            // Only value is logged; force is forwarded but does not appear in the record.
            trace(true, "WPCServer.i_EnableUser", value.ToString());
            return m_CmmServer.i_EnableUser(value, force);
        }

        public RETURN_CODE i_SetProp(string name, string value)
        {
            // value must be non-null, because ToString is called on it for the log.
            trace(true, "WPCServer.i_SetProp", "KEY=" + name + " VALUE=" + value.ToString());
            return m_CmmServer.i_SetProp(name, value);
        }

        public RETURN_CODE i_GetProp(string name, ref string value)
        {
            trace(true, "WPCServer.i_GetProp", "KEY=" + name);
            return m_CmmServer.i_GetProp(name, ref value);
        }

        public RETURN_CODE i_EnumProp(string name, ref Driver.Interface.v400.tProperty[] props)
        {
            trace(true, "WPCServer.i_EnumProp", "KEY=" + name);
            return m_CmmServer.i_EnumProp(name, ref props);
        }

        public RETURN_CODE i_EnumAllProp(string name, ref Driver.Interface.v400.tProperty[] props)
        {
            trace(true, "WPCServer.i_EnumAllProp", "KEY=" + name);
            return m_CmmServer.i_EnumAllProp(name, ref props);
        }
        public RETURN_CODE i_SetTool(tTool tool)
        {
            // tool.MachineMatrix is formatted with its own ToString for the log.
            trace(true, "WPCServer.i_SetTool", "TYPE=" + tool.ModuleType.ToString() + " MACHINE_MATRIX=" + tool.MachineMatrix.ToString());
            return m_CmmServer.i_SetTool(tool);
        }

        public RETURN_CODE i_AlignTool(tAlignment alignment)
        {
            trace(true, "WPCServer.i_AlignTool", "A=" + alignment.A + " B=" + alignment.B + " C=" + alignment.C);
            return m_CmmServer.i_AlignTool(alignment);
        }

        public RETURN_CODE i_Calibrate(tCalibrationConfig config)
        {
            trace(true, "WPCServer.i_Calibrate", "ID=" + config.CalibID);
            return m_CmmServer.i_Calibrate(config);
        }

        public RETURN_CODE i_Qualify(tCalibrationConfig config)
        {
            trace(true, "WPCServer.i_Qualify", "ID=" + config.CalibID);
            return m_CmmServer.i_Qualify(config);
        }

        public RETURN_CODE i_Validate(tValidationConfig config)
        {
            trace(true, "WPCServer.i_Validate", "ID=" + config.CalibID);
            return m_CmmServer.i_Validate(config);
        }

        /// <summary>
        /// Not traced here. The trace appears when m_CmmServer's request reaches
        /// m_MeasurementServer_i_ExecuteISO10360Test.
        /// </summary>
        public RETURN_CODE i_ExecuteISO10360Test(tISO10360Config config)
        {
            return m_CmmServer.i_ExecuteISO10360Test(config);
        }

        public RETURN_CODE i_ExecuteZRZTest(tZRZConfig config)
        {
            return m_CmmServer.i_ExecuteZRZTest(config);
        }

        public RETURN_CODE i_TransformPoints(Driver.Interface.v400.tProbePoint[] uncompensatedPoints, ref Driver.Interface.v400.tProbePoint[] compensatedPoints)
        {
            // uncompensatedPoints must be non-null, because its Length is logged.
            trace(true, "WPCServer.i_TransformPoints", "COUNT=" + uncompensatedPoints.Length);
            return m_CmmServer.i_TransformPoints(uncompensatedPoints,ref compensatedPoints);
        }

        public RETURN_CODE i_TransformDeflection(Driver.Interface.v400.tDeflection deflection, ref tCmcPosition correction)
        {
            trace(true, "WPCServer.i_TransformDeflection", "DEFL=(" + deflection.P + "," + deflection.Q + "," + deflection.R + ")");
            return m_CmmServer.i_TransformDeflection(deflection, ref correction); 
        }

        public RETURN_CODE i_TransformVector(tVector inDirection, tProbeMount mount, tAlignment alignment, ref tVector outDirection)
        {
            trace(true, "WPCServer.i_TransformVector", "DIR=(" + inDirection.I + "," + inDirection.J + "," + inDirection.K + ")");
            return m_CmmServer.i_TransformVector(inDirection,mount,alignment, ref outDirection);
        }

        public RETURN_CODE i_TransformMatrix(CMM_PROBE_TYPE type, tPolynomialCoefficients inMatrix, tProbeMount mount, tAlignment alignment, ref tPolynomialCoefficients outMatrix)
        {
            // inMatrix.Array must be non-null, because ToString is called on it for the log.
            trace(true, "WPCServer.i_TransformMatrix", "MTX=(" + inMatrix.Array.ToString() + ")");
            return m_CmmServer.i_TransformMatrix(type ,inMatrix, mount, alignment, ref outMatrix);
        }
        public RETURN_CODE i_GetDefaultMatrix(CMM_PROBE_TYPE moduleType, ref tPolynomialCoefficients defaultMatrix)
        {
            trace(true, "WPCServer.i_GetDefaultMatrix", "TYPE=(" + moduleType.ToString() + ")");
            return m_CmmServer.i_GetDefaultMatrix(moduleType, ref defaultMatrix);
        }

        /// <summary>
        /// Goes straight to the driver handler rather than through m_CmmServer, so it still works
        /// after i_Disable_Driver_Com. The tResponse is reduced to two codes: a negative Code such
        /// as -3 gives ERROR_COMMUNICATION, and zero or any positive Code gives OK. response is
        /// passed by ref to the driver.
        /// </summary>
        public RETURN_CODE i_Controller_Send(string command, ref string response)
        {
            Driver.Interface.v400.tResponse res = m_CmmDriver_o_Controller_Send(command, ref response);
            if (res.Code < 0)
            {
                return RETURN_CODE.ERROR_COMMUNICATION;
            }
            else
            {
                return RETURN_CODE.OK;
            }
        }
        #endregion
        #region ISO10360Driver interface
        /// <summary>
        /// Measurement-server handlers, reached through m_CmmServer's o_Start, o_Stop, o_Abort and
        /// test events. Each forwards its arguments unchanged and returns the server's result.
        /// </summary>
        private void m_MeasurementServer_i_Start()
        {
            trace(true, "WPCServer.i_Start", "()");
            m_MeasurementServer.i_Start();
        }
        private void m_MeasurementServer_i_Stop()
        {
            trace(true, "WPCServer.i_Stop", "()");
            m_MeasurementServer.i_Stop();
        }
        private RETURN_CODE m_MeasurementServer_i_Abort()
        {
            trace(true, "WPCServer.i_Abort", "()");
            return m_MeasurementServer.i_Abort();
        }
        /// <summary>
        /// tool and currpos come from m_CmmServer's request; the public i_ExecuteISO10360Test
        /// passes only the config.
        /// </summary>
        private ISO10360_RETURN_CODE m_MeasurementServer_i_ExecuteISO10360Test(tISO10360Config config,tTool tool,tCmcPosition currpos)
        {
            trace(true, "WPCServer.i_ExecuteISO10360Test", "()");
            return m_MeasurementServer.i_ExecuteISO10360Test(config,tool,currpos);
        }
        private ZRZ_RETURN_CODE m_MeasurementServer_i_ExecuteZRZTest(tZRZConfig config, tTool tool,tCmcPosition currpos)
        {
            trace(true, "WPCServer.i_ExecuteZRZTest", "()");
            return m_MeasurementServer.i_ExecuteZRZTest(config,tool,currpos);            
        }
        #endregion
        #region Support
        /// <summary>
        /// Cuts m_CmmServer off from the driver by removing every driver-facing handler that
        /// Service_OnLoad added. The calibration, measurement and status wiring stays in place.
        /// With standard event accessors, removing a handler that is not attached does nothing, so
        /// a second call changes nothing.
        /// </summary>
        public void i_Disable_Driver_Com()
        {
            // Returns without change if m_CmmServer is null. In the shown code both constructors
            // set it.
            if (m_CmmServer == null)
            {
                return;
            }
            #region Disable
            m_CmmServer.o_StartSession -= m_CmmDriver_o_StartSession;
            m_CmmServer.o_EndSession -= m_CmmDriver_o_EndSession;
            m_CmmServer.o_SetProp -= m_CmmDriver_o_SetProp;
            m_CmmServer.o_GetProp -= m_CmmDriver_GetProp;
            m_CmmServer.o_EnumProp -= m_CmmDriver_EnumProp;
            m_CmmServer.o_EnumAllProp -= m_CmmDriver_EnumAllProp;
            m_CmmServer.o_GetXtdStatus -= m_CmmDriver_GetXtdStatus;
            m_CmmServer.o_GetStatus -= m_CmmDriver_GetStatus;
            m_CmmServer.o_SetMode -= m_CmmDriver_SetMode;
            m_CmmServer.o_Probe_SetEnabled -= m_CmmDriver_o_Probe_SetEnabled;
            m_CmmServer.o_Probe_GetDesiredDeflection -= m_CmmDriver_o_Probe_GetDesiredDeflection;
            m_CmmServer.o_Probe_SetDesiredDeflection -= m_CmmDriver_o_Probe_SetDesiredDeflection;
            m_CmmServer.o_Probe_GetMaximumDeflection -= m_CmmDriver_o_Probe_GetMaximumDeflection;
            m_CmmServer.o_Probe_SetMaximumDeflection -= m_CmmDriver_o_Probe_SetMaximumDeflection;
            m_CmmServer.o_Probe_SetMinimumDeflectionForMeas -= m_CmmDriver_Probe_SetMinimumDeflectionForMeas;
            m_CmmServer.o_Probe_GetActualDeflection -= m_CmmDriver_o_Probe_GetActualDeflection;

            m_CmmServer.o_Probe_SetCalibrationMatrix -= m_CmmDriver_o_Probe_SetCalibrationMatrix;
            m_CmmServer.o_Probe_GetCalibrationMatrix -= m_CmmDriver_o_Probe_GetCalibrationMatrix;

            m_CmmServer.o_Probe_SetZeroDeflectionProbePointsEnabled -= m_CmmDriver_o_Probe_SetZeroDeflectionProbePointEnabled;
            m_CmmServer.o_Probe_GetZeroDeflectionOffset -= m_CmmDriver_o_Probe_GetZeroDeflectionOffset;

            m_CmmServer.o_Controller_Send -= m_CmmDriver_o_Controller_Send;
            m_CmmServer.o_SetMoves -= m_CmmDriver_o_SetMoves;
            m_CmmServer.o_SetMovesBufferLocked -= m_CmmDriver_o_SetMovesBufferLocked;
            m_CmmServer.o_SetEndOfSequence -= m_CmmDriver_o_SetEndOfSequence;
            m_CmmServer.o_GetProbePoints -= m_CmmDriver_o_GetProbePoints;
            m_CmmServer.o_OpticalGetProbePoints -= m_CmmDriver_o_OpticalGetProbePoints;
            m_CmmServer.o_OpticalGetStatus -= m_CmmDriver_o_OpticalGetStatus;
            m_CmmServer.o_OpticalClearBuffer -= m_CmmDriver_o_OpticalClearBuffer;
            m_CmmServer.o_OpticalStartDataAcquisition -= m_CmmDriver_o_OpticalStartDataAcquisition;
            m_CmmServer.o_OpticalStopDataAcquisition -= m_CmmDriver_o_OpticalStopDataAcquisition;
            m_CmmServer.o_OpticalSetTriggersEnabled -= m_CmmDriver_o_OpticalSetTriggersEnabled;
            m_CmmServer.o_ProbeHeadSend -= m_CmmDriver_o_ProbeHeadSend;
            #endregion
        }
        /// <summary>
        /// Re-adds the same handlers, one subscription per event per call. It should follow
        /// i_Disable_Driver_Com. Calling it while the handlers are still attached, for example
        /// right after Service_OnLoad, makes every driver request run twice.
        /// </summary>
        public void i_Enable_Driver_Com()
        {
            if (m_CmmServer == null)
            {
                return;
            }
            #region Enable
            m_CmmServer.o_StartSession += m_CmmDriver_o_StartSession;
            m_CmmServer.o_EndSession += m_CmmDriver_o_EndSession;
            m_CmmServer.o_SetProp += m_CmmDriver_o_SetProp;
            m_CmmServer.o_GetProp += m_CmmDriver_GetProp;
            m_CmmServer.o_EnumProp += m_CmmDriver_EnumProp;
            m_CmmServer.o_EnumAllProp += m_CmmDriver_EnumAllProp;
            m_CmmServer.o_GetXtdStatus += m_CmmDriver_GetXtdStatus;
            m_CmmServer.o_GetStatus += m_CmmDriver_GetStatus;
            m_CmmServer.o_SetMode += m_CmmDriver_SetMode;
            m_CmmServer.o_Probe_SetEnabled += m_CmmDriver_o_Probe_SetEnabled;
            m_CmmServer.o_Probe_GetDesiredDeflection += m_CmmDriver_o_Probe_GetDesiredDeflection;
            m_CmmServer.o_Probe_SetDesiredDeflection += m_CmmDriver_o_Probe_SetDesiredDeflection;
            m_CmmServer.o_Probe_GetMaximumDeflection += m_CmmDriver_o_Probe_GetMaximumDeflection;
            m_CmmServer.o_Probe_SetMaximumDeflection += m_CmmDriver_o_Probe_SetMaximumDeflection;
            m_CmmServer.o_Probe_SetMinimumDeflectionForMeas += m_CmmDriver_Probe_SetMinimumDeflectionForMeas;
            m_CmmServer.o_Probe_GetActualDeflection += m_CmmDriver_o_Probe_GetActualDeflection;

            m_CmmServer.o_Probe_SetCalibrationMatrix += m_CmmDriver_o_Probe_SetCalibrationMatrix;
            m_CmmServer.o_Probe_GetCalibrationMatrix += m_CmmDriver_o_Probe_GetCalibrationMatrix;

            m_CmmServer.o_Probe_SetZeroDeflectionProbePointsEnabled += m_CmmDriver_o_Probe_SetZeroDeflectionProbePointEnabled;
            m_CmmServer.o_Probe_GetZeroDeflectionOffset += m_CmmDriver_o_Probe_GetZeroDeflectionOffset;

            m_CmmServer.o_Controller_Send += m_CmmDriver_o_Controller_Send;
            m_CmmServer.o_SetMoves += m_CmmDriver_o_SetMoves;
            m_CmmServer.o_SetMovesBufferLocked += m_CmmDriver_o_SetMovesBufferLocked;
            m_CmmServer.o_SetEndOfSequence += m_CmmDriver_o_SetEndOfSequence;
            m_CmmServer.o_GetProbePoints += m_CmmDriver_o_GetProbePoints;
            m_CmmServer.o_OpticalGetProbePoints += m_CmmDriver_o_OpticalGetProbePoints;
            m_CmmServer.o_OpticalGetStatus += m_CmmDriver_o_OpticalGetStatus;
            m_CmmServer.o_OpticalClearBuffer += m_CmmDriver_o_OpticalClearBuffer;
            m_CmmServer.o_OpticalStartDataAcquisition += m_CmmDriver_o_OpticalStartDataAcquisition;
            m_CmmServer.o_OpticalStopDataAcquisition += m_CmmDriver_o_OpticalStopDataAcquisition;
            m_CmmServer.o_OpticalSetTriggersEnabled += m_CmmDriver_o_OpticalSetTriggersEnabled;
            m_CmmServer.o_ProbeHeadSend += m_CmmDriver_o_ProbeHeadSend;
            #endregion
        }
        #endregion
        #region ICmcController Members

        /// <summary>
        /// These public events are raised only by the m_CmmServer_o_* relays. They carry
        /// m_CmmServer's status unchanged.
        /// </summary>
        public event Action<CMM_ERROR> o_Error;

        public event Action<Driver.Interface.v400.CMM_MODES> o_ModeChanged;

        public event Action<tCmcPosition> o_ActualPosition;

        public event Action<CMM_HOME_STATUS> o_HomeStatus;

        public event Action<int, EOM_STATUS, tCmcPosition> o_GoTo;

        public event Action<int, MEAS_STATUS, Driver.Interface.v400.tProbePoint[]> o_PtMeas;

        public event Action<CMM_CALIB_STATUS> o_CalibStatus;

        public event Action<CALIB_RETURN_CODE, tCalibrationResult> o_Calibrated;

        public event Action<CALIB_RETURN_CODE, tCalibrationResult> o_Qualified;

        public event Action<CALIB_RETURN_CODE, tCalibrationResult> o_Validated;

        public event Action<CMM_ALIGN_STATUS,PH_ERROR> o_AlignStatus;

        public event Action<tAlignment> o_ActualAlignment;

        public event Action<CMM_ABORT_STATUS> o_Aborted;

        public event Action<ISO10360_RETURN_CODE, tISO10360Result> o_ExecutedISO10360Test;

        public event Action<ISO10360_STATUS> o_ISO10360TestStatus;

        public event Action<ZRZ_RETURN_CODE, tZRZResult> o_ExecutedZRZTest;

        public event Action<ZRZ_STATUS> o_ZRZTestStatus;

        /// <summary>
        /// A Func rather than an Action: the relay returns the last subscriber's int, or -1 when
        /// there is none.
        /// </summary>
        public event Func<string,int> o_RequestUserInput;

        /// <summary>
        /// Returns the current driver. It can be null with the parentID-only constructor until
        /// Service_OnServiceLoaded runs, and it changes whenever a matching service loads.
        /// </summary>
        public Driver.Interface.v400.ICmc ro_Cmc()
        {
            return m_CmmDriver;
        }
 

        #endregion

        #region ICmcServer Members


        /// <summary>
        /// The cast to WPC_CMM holds because both constructors create that type; value is passed
        /// through unchanged.
        /// </summary>
        public void SetPassiveMode(bool value)
        {
            if (m_CmmServer == null)
            {
                return;
            }
            ((WPC_CMM)m_CmmServer).SetPassiveMode(value);            
        }

        #endregion
        /// <summary>
        /// Joins method and message as "method: message", for example "WPCServer.i_Home: ()". It
        /// emits the text as a Verbose event with this assembly's name and version and the shared
        /// event id.
        /// </summary>
        private void trace(bool time, string method, string message) 
        {
            string s = method + ": " + message;
            Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, baseId, s);           
        }
 
    }
}
