/*
 * Exposes a v400 CMM controller interface on top of one device object. It converts interface enums
 * and structures to device types and back, and reports each outcome as a tResponse code.
 * StartSession connects the controller, then the hand terminal, probe head and line scanner when
 * each is configured. EndSession disconnects them, and the session flag in the properties
 * configuration follows these calls. Device calls lock the shared device object, scanner calls
 * lock the scanner, and exceptions are traced with an event id of baseId plus a per-method offset
 * and then become RC_ERROR.
 */
namespace Vallerix.Cmm.Driver
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;

    using Vallerix.Cmm.Driver.Devices;
    using Vallerix.Cmm.Driver.Interface;
    using Vallerix.Cmm.Driver.Interface.v400;
    using Vallerix.Diagnostics;

    using Trace = Vallerix.Diagnostics.Trace;
    using Exception = System.Exception;
    using CmcModes = Vallerix.Cmm.Driver.Devices.CmcModes;
    using CMM_ERRORS = Vallerix.Cmm.Driver.Interface.v400.CMM_ERRORS;
    using CMM_MODES = Vallerix.Cmm.Driver.Interface.v400.CMM_MODES;
    using CMM_PHASES = Vallerix.Cmm.Driver.Interface.v400.CMM_PHASES;
    using tMovePoint = Vallerix.Cmm.Driver.Interface.v400.tMovePoint;
    using tProperty = Vallerix.Cmm.Driver.Interface.v400.tProperty;
    using tProbePoint = Vallerix.Cmm.Driver.Interface.v400.tProbePoint;
    using tResponse = Vallerix.Cmm.Driver.Interface.v400.tResponse;

    /// <summary>
    /// Implements ICmc by adapting calls to the device given to the constructor. The properties
    /// object and every sub-device adapter are built from that same device, and the private fields
    /// holding them are only assigned in the constructor.
    /// </summary>
    public class Cmc : CmcHelper, ICmc
    {
        protected static string source = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;
        /// <summary>
        /// Assembly version text, read once from the executing assembly and passed with every trace
        /// event this class raises.
        /// </summary>
        protected static string version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
        /// <summary>
        /// Base for trace event ids. Each method adds its own offset, so StartSession traces as
        /// 100001 and GetStatus as 100011.
        /// </summary>
        private static int baseId = 100000;
        /// <summary>
        /// Type name of the properties class, which is "Properties". It is passed as the root to
        /// every property get, set and enumeration call below.
        /// </summary>
        private static string root = typeof(v400.Properties.Properties).Name;
        
        /// <summary>
        /// Holds the configuration read by StartSession and EndSession, including the in-session
        /// flag and whether the line scan controller is configured.
        /// </summary>
        private v400.Properties.Properties  properties;
        private Controller      _controller;
        private Probe               _probe;
        private Optical             _optical;
        private ProbeHead           _probehead;
        private HandTerminal        _handTerminal;

        /// <summary>
        /// Hands the device to the base class and wraps the same instance in the properties object
        /// and in one adapter per sub-device exposed below.
        /// </summary>
        public Cmc(Devices.Cmc cmc)
            : base(cmc)
        {
            this.properties = new Vallerix.Cmm.Driver.v400.Properties.Properties(cmc);
            this._controller = new Controller(cmc);
            this._probe = new Probe(cmc);
            this._optical = new Optical(cmc);
            this._probehead = new ProbeHead(cmc);
            this._handTerminal = new HandTerminal(cmc);
        }

        /// <summary>
        /// These accessors return the adapters created in the constructor, typed as their
        /// interfaces, so every call returns the same instance.
        /// </summary>
        public IController Controller
        {
            get { return this._controller;  }
        }
        public IProbe Probe
        {
            get { return this._probe; }
        }
        public IOptical Optical
        {
            get { return this._optical; }
        }
        public IProbeHead ProbeHead
        {
            get { return this._probehead; }
        }
        public IHandTerminal HandTerminal
        {
            get { return this._handTerminal; }
        }

        /// <summary>
        /// Brings devices up in a fixed order: controller first, then hand terminal and probe head
        /// if configured, then the line scanner if its configuration says so. A failing step stops
        /// the sequence and returns RC_ERROR, and any return before the end leaves the session flag
        /// false.
        /// </summary>
        public tResponse StartSession()
        {
            tResponse response = new tResponse();
            // ret carries success from one step to the next. An unconfigured hand terminal or
            // probe head leaves it at the previous step's value.
            bool ret = false;

            // Initial session flag
            this.properties.Configuration._inSession = false;

            try
            {
                // Each device step takes the lock on its own, so another thread's call on the
                // device can run between two connect steps.
                lock (this.cmc)
                {
                    ret = this.cmc.Connect();
                    Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Information, baseId + 1, "Controller connect: RET=" + ret);
                }
                // A controller failure returns at once, before any other device has been
                // connected.
                if (!ret)
                {
                    Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 1, "Controller connection failed");
                    response.Code = RETURN_CODES.RC_ERROR;
                    return response;
                }

                lock (this.cmc)
                {
                    if (this.cmc.HandTerminal.IsConfigured == true)
                    {
                        ret = this.cmc.HandTerminal.Connect();
                        Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Information, baseId + 1, "HandTerminal connect: RET=" + ret);
                    }
                }
                // With no hand terminal configured, ret still holds the controller's true and this
                // check passes.
                if (!ret)
                {
                    Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 1, "HandTerminal connection failed");
                    // The controller was connected above, so it is disconnected before the failure
                    // is reported.
                    this.cmc.Disconnect();
                    response.Code = RETURN_CODES.RC_ERROR;
                    return response;
                }

                lock (this.cmc)
                {
                    if (this.cmc.ProbeHead.IsConfigured == true)
                    {
                        ret = this.cmc.ProbeHead.Connect();
                        Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Information, baseId + 1, "ProbeHead connect: RET=" + ret);
                    }
                }
                // Same check for the probe head. When it is not configured, ret still holds the
                // previous step's result.
                if (!ret)
                {
                    Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 1, "ProbeHead connection failed");
                    this.cmc.Disconnect();
                    response.Code = RETURN_CODES.RC_ERROR;
                    return response;
                }

                // The scanner step is chosen from the properties configuration, not from the
                // device's IsConfigured flags used above.
                if (this.properties.Configuration.Devices.LineScanController.IsConfigured == true)
                {
                    // Scanner calls lock the scanner object reached through the static member, not
                    // the device.
                    lock (Cmc.scanner)
                    {

                        // The scanner's network id is set from the configured Ethernet IP before
                        // connecting. SCANNER_CHECK_RETURN turns the scanner call's result into
                        // the bool kept in ret, using the label given as its second argument.
                        ret = CmcHelper.SCANNER_CHECK_RETURN(Cmc.scanner, "LS.SetAMSNetID", Cmc.scanner.SetAMSNetID(this.properties.Configuration.Devices.LineScanController.Connection.Ethernet.IP));
                        if (ret == false) Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 1, "Failed to set scanner AMSNetID!");

                        if (ret == true)
                        {
                            // Connects on the Axis1 channel, but only if the network id was
                            // accepted.
                            ret = CmcHelper.SCANNER_CHECK_RETURN(Cmc.scanner, "LS.Connect", Cmc.scanner.Connect((int)Scanner.Channel.Axis1));
                            if (ret == true)
                            {
                                Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Information, baseId + 1, "Scanner connect: RET=" + ret);
                                try
                                {
                                    // A scanner left in an error state is reset before the default
                                    // settings are applied. If either call throws, the step fails
                                    // and the scanner is disconnected.
                                    if (Cmc.scanner.IsInErrorState() == true) Cmc.scanner.ResetErrorState();
                                    this.SetDefaultScannerSettings();
                                }
                                catch (Exception ex)
                                {
                                    ret = false;
                                    Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 1, ex.ToString());
                                    Cmc.scanner.Disconnect();
                                }
                            }
                            else
                            {
                                Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 1, "Scanner connection failed");
                            }
                        }
                        // On a scanner failure, the configured probe head and hand terminal are
                        // disconnected first and the controller last.
                        if (ret == false)
                        {
                            if (this.cmc.ProbeHead.IsConfigured == true) this.cmc.ProbeHead.Disconnect();
                            if (this.cmc.HandTerminal.IsConfigured == true) this.cmc.HandTerminal.Disconnect();
                            this.cmc.Disconnect();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // An exception from any step lands here and is traced with id 100001. No device is
                // disconnected on this path.
                Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 1, ex.ToString());
            }

            // The exception path leaves ret at whatever it held when the throw happened. A throw
            // while the scanner is reset or set up is caught above and sets ret to false.
            if (ret == true)
            {
                // Initial session flag
                this.properties.Configuration._inSession = true;
                // Only a run that ends with ret true sets the session flag and returns RC_OK. The
                // early returns above skip this.
                response.Code = RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code = RETURN_CODES.RC_ERROR;
            }

            return response;
        }
        /// <summary>
        /// Tears down the controller first, then the hand terminal and probe head if configured,
        /// then the scanner if configured. ret becomes true once the controller's Disconnect
        /// returns, and each configured device's result then replaces it in turn. The session flag
        /// is cleared only when ret is true at the end, otherwise it keeps its value.
        /// </summary>
        public tResponse EndSession()
        {
            tResponse response = new tResponse();
            bool ret = false;

            try
            {

                lock (this.cmc)
                {
                     // The controller step counts as successful whenever Disconnect returns. Only
                     // an exception from it leaves ret false.
                     this.cmc.Disconnect();
                     ret = true;
                    Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Information, baseId + 1, "Controller disconnect: RET=" + ret);
                }
                if (ret == true)
                {

                    lock (this.cmc)
                    {
                        if (this.cmc.HandTerminal.IsConfigured == true)
                        {
                             ret = this.cmc.HandTerminal.Disconnect();
                            Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Information, baseId + 1, "HandTerminal disconnect: RET=" + ret);
                        }
                    }
                    lock (this.cmc)
                    {
                        if (this.cmc.ProbeHead.IsConfigured == true)
                        {
                             ret = this.cmc.ProbeHead.Disconnect();
                            Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Information, baseId + 1, "ProbeHead disconnect: RET=" + ret);
                        }
                    }
                }
                // By now ret holds the probe head's result when a probe head is configured, which
                // replaced the hand terminal's. That value decides whether the scanner is
                // disconnected.
                if (ret == true)
                {
                    if (this.properties.Configuration.Devices.LineScanController.IsConfigured == true)
                    {
                        lock (Cmc.scanner)
                        {

                            ret = CmcHelper.SCANNER_CHECK_RETURN(Cmc.scanner, "LS.Disconnect", Cmc.scanner.Disconnect());
                            Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Information, baseId + 1, "Scanner disconnect: RET=" + ret);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Traced with id 100002. As in StartSession, ret keeps whatever value it had when
                // the exception was thrown.
                Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 2, ex.ToString());
            }

            if (ret == true)
            {
                // Initial session flag
                this.properties.Configuration._inSession = false;
                response.Code = RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code = RETURN_CODES.RC_ERROR;
            }

            return response;
        }

        /// <summary>
        /// Looks up the device's name for an error number. The interface value is cast to CmcErrors
        /// by its number, so it maps to whichever device member has the same value. info is cleared
        /// first, so a lookup that throws hands back an empty string with RC_ERROR.
        /// </summary>
        public tResponse GetErrorInfo(CMM_ERRORS errorNumber, ref string info)
        {
            tResponse response = new tResponse();
            bool ret = false;

            info = "";
            try
            {
                lock (this.cmc)
                {
                    CmcErrors errors = (CmcErrors)errorNumber;
                    info = this.cmc.GetErrorName(ref errors);
                    ret = true;
                }
            }
            catch (Exception ex)
            {
                Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 5, ex.ToString());
            }

            if (ret == true)
            {
                response.Code = RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code = RETURN_CODES.RC_ERROR;
            }

            return response;
        }
        /// <summary>
        /// Same pattern for modes: the value is cast to CmcModes by number, info starts empty, and
        /// failures are traced with id 100006.
        /// </summary>
        public tResponse GetModeInfo(CMM_MODES modeNumber, ref string info)
        {
            tResponse response = new tResponse();
            bool ret = false;

            info = "";
            try
            {
                lock (this.cmc)
                {
                    CmcModes mode = (CmcModes)modeNumber;
                    info = this.cmc.GetModeName(ref mode);
                    ret = true;
                }
            }
            catch (Exception ex)
            {
                Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 6, ex.ToString());
            }

            if (ret == true)
            {
                response.Code = RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code = RETURN_CODES.RC_ERROR;
            }

            return response;
        }
        /// <summary>
        /// Same pattern for phases: the value is cast to CmcPhases by number, info starts empty,
        /// and failures are traced with id 100008.
        /// </summary>
        public tResponse GetPhaseInfo(CMM_PHASES phaseNumber, ref string info)
        {
            tResponse response = new tResponse();
            bool ret = false;

            info = "";
            try
            {
                lock (this.cmc)
                {
                    CmcPhases phase = (CmcPhases)phaseNumber;
                    info = this.cmc.GetPhaseName(ref phase);
                    ret = true;
                }
            }
            catch (Exception ex)
            {
                Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 8, ex.ToString());
            }

            if (ret == true)
            {
                response.Code = RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code = RETURN_CODES.RC_ERROR;
            }

            return response;
        }
        /// <summary>
        /// Copies the device's probe points field by field into interface structures, with PHS_A
        /// and PHS_B going to A and B. pps is replaced only when the device call returns true,
        /// otherwise the caller's array is left as passed. The response is RC_OK whenever nothing
        /// throws, whatever the device call returned.
        /// </summary>
        public tResponse GetProbePoints(ref tProbePoint[] pps, ref int count)
        {
            tResponse response = new tResponse();
            bool ret = false;
            bool ppsFlag = false;

            count = 0;
            try
            {
                lock (this.cmc)
                {
                    // A new list for each call, which the device fills through ref.
                    List<IProbePoint> pp = new List<IProbePoint>();
                    ppsFlag = this.cmc.GetProbePoints(ref pp);
                    if (ppsFlag)
                    {
                        List<tProbePoint> tpp = new List<tProbePoint>();
                        foreach (IProbePoint p in pp)
                        {
                            tProbePoint _p = new tProbePoint();
                            _p.X = p.X;
                            _p.Y = p.Y;
                            _p.Z = p.Z;
                            _p.I = p.I;
                            _p.J = p.J;
                            _p.K = p.K;
                            _p.A = p.PHS_A;
                            _p.B = p.PHS_B;
                            _p.X2 = p.X2;
                            _p.Y2 = p.Y2;
                            _p.R = p.R;
                            _p.TimeStamp = p.TimeStamp;
                            _p.MoveID = p.MoveID;
                            _p.PointID = p.PointID;
                            tpp.Add(_p);
                        }
                        pps = tpp.ToArray();
                    }
                    // count comes from the list, not from pps, and is written even when pps was
                    // left unchanged.
                    count = pp.Count;
                    ret = true;
                }
            }
            catch (Exception ex)
            {
                Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 9, ex.ToString());
            }

            if (ret == true)
            {
                response.Code = RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code = RETURN_CODES.RC_ERROR;
            }

            return response;
        }
        /// <summary>
        /// Reads one status snapshot from the device into ref locals, then copies it into a new
        /// tCmcStatus. The locals start at false and zero, and status is replaced before the call,
        /// so a throw returns RC_ERROR with a default status. Mode and phase are cast to the
        /// interface enums by number.
        /// </summary>
        public tResponse GetStatus(ref tCmcStatus status)
        {
            tResponse response = new tResponse();
            bool ret = false;

            bool bIsMoving = false;
            bool bIsProbeDeflected = false;
            bool bIsMovesBufferFull = false;
            bool bHaveError = false;
            bool bIsHomed = false;
            bool bIsHomedHead = false;
            bool bIsEndOfSequence = false;
            bool bHaveProbePoints = false;
            CmcModes modeNumber = 0;
            CmcPhases phaseNumber = 0;
            double x = 0;
            double y = 0;
            double z = 0;
            double r = 0;
            double a = 0;
            double b = 0;
            double i = 0;
            double j = 0;
            double k = 0;

            status = new Vallerix.Cmm.Driver.Interface.v400.tCmcStatus();

            try
            {
                lock (this.cmc)
                {
                    // The arguments are passed by ref by position, so swapping two of the same
                    // type would still compile but would swap the values.
                    this.cmc.GetStatus(ref bIsMoving, ref bHaveProbePoints, ref bIsProbeDeflected, ref bIsMovesBufferFull, ref bHaveError, ref bIsHomed, ref bIsHomedHead, ref bIsEndOfSequence, ref modeNumber, ref phaseNumber, ref x, ref y, ref z, ref r, ref a, ref b, ref i, ref j, ref k);
                    status.A = a;
                    status.B = b;
                    status.HaveError = bHaveError;
                    status.HaveProbePoints = bHaveProbePoints;
                    status.IsEndOfSequence = bIsEndOfSequence;
                    status.IsHomed = bIsHomed;
                    status.IsHomedHead = bIsHomedHead;
                    status.IsMovesBufferFull = bIsMovesBufferFull;
                    status.IsMoving = bIsMoving;
                    status.IsProbeDeflected = bIsProbeDeflected;
                    status.ModeNumber = (CMM_MODES)modeNumber;
                    status.PhaseNumber = (CMM_PHASES)phaseNumber;
                    status.R = r;
                    status.X = x;
                    status.Y = y;
                    status.Z = z;
                    status.I = i;
                    status.J = j;
                    status.K = k;
                    ret = true;
                }
            }
            catch (Exception ex)
            {
                Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 11, ex.ToString());
            }
            if (ret == true)
            {
                response.Code = RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code = RETURN_CODES.RC_ERROR;
            }

            return response;
        }
        /// <summary>
        /// Reads the basic status and the extended fields in one device call under one lock. status
        /// is recreated here but statusxtd is not, so after a throw statusxtd keeps the caller's
        /// values. This call gives no I, J or K, so those fields of status stay at the new
        /// instance's defaults.
        /// </summary>
        public tResponse GetXtdStatus(ref tCmcStatus status, ref tCmcXtdStatus statusxtd)
        {
            tResponse response = new tResponse();
            bool ret = false;

            bool bIsMoving = false;
            bool bIsProbeDeflected = false;
            bool bIsMovesBufferFull = false;
            bool bIsOverrideActive = false;
            bool bHaveError = false;
            bool bIsHomed = false;
            bool bIsHomedHead = false;
            bool bIsEndOfSequence = false;
            bool bHaveProbePoints = false;
            CmcModes modeNumber = 0;
            CmcPhases phaseNumber = 0;
            double x = 0;
            double y = 0;
            double z = 0;
            double r = 0;
            double a = 0;
            double b = 0;
            
            bool bIsProbeEnabled = false;
            bool bIsProbeChangeDetected = false;
            bool bIsProbeChangeInProgress = false;
            bool bIsServoPowerOn = false;
            bool bIsMovesBufferLocked = false;
            bool bIsEmergencyButtonPressed = false;
             int iErrorNumber = 0;
             int iErrorAxesBits = 0;
             int iMoveID = 0;
             int iMovesBufferCount = 0;
             int iProbePointsBufferCount = 0;

            status = new Vallerix.Cmm.Driver.Interface.v400.tCmcStatus();

            try
            {
                lock (this.cmc)
                {

                    // Arguments are matched by position. The order of the ref locals must follow
                    // the device method's parameter list exactly, because many of them share the
                    // bool or int type.
                    this.cmc.GetXtdStatus(ref bIsMoving, ref bHaveProbePoints, ref bIsProbeDeflected, 
                        ref bIsMovesBufferFull, ref bHaveError, ref bIsHomed, ref bIsHomedHead, ref bIsEndOfSequence, 
                        ref modeNumber, ref phaseNumber, 
                        ref x, ref y, ref z, ref r, ref a, ref b,
                        ref bIsOverrideActive, ref bIsProbeEnabled, ref bIsProbeChangeDetected,
                        ref bIsProbeChangeInProgress, ref bIsServoPowerOn, ref bIsMovesBufferLocked,
                        ref bIsEmergencyButtonPressed, ref iErrorNumber, ref iErrorAxesBits,
                        ref iMoveID, ref iMovesBufferCount, ref iProbePointsBufferCount);

                    status.A = a;
                    status.B = b;
                    status.HaveError = bHaveError;
                    status.HaveProbePoints = bHaveProbePoints;
                    status.IsEndOfSequence = bIsEndOfSequence;
                    status.IsHomed = bIsHomed;
                    status.IsHomedHead = bIsHomedHead;
                    status.IsMovesBufferFull = bIsMovesBufferFull;
                    status.IsMoving = bIsMoving;
                    status.IsProbeDeflected = bIsProbeDeflected;
                    status.ModeNumber = (CMM_MODES)modeNumber;
                    status.PhaseNumber = (CMM_PHASES)phaseNumber;
                    status.R = r;
                    status.X = x;
                    status.Y = y;
                    status.Z = z;


                    // ErrorAxesBits is passed through as the raw int. ErrorNumber arrives as an
                    // int and is cast to CMM_ERRORS by value.
                    statusxtd.ErrorAxesBits = iErrorAxesBits;
                    statusxtd.ErrorNumber = (CMM_ERRORS)iErrorNumber;
                    statusxtd.IsEmergencyButtonPressed = bIsEmergencyButtonPressed;
                    statusxtd.IsMovesBufferLocked = bIsMovesBufferLocked;
                    statusxtd.IsOverrideActive = bIsOverrideActive;
                    statusxtd.IsProbeChangeDetected = bIsProbeChangeDetected;
                    statusxtd.IsProbeChangeInProgress = bIsProbeChangeInProgress;
                    statusxtd.IsProbeEnabled = bIsProbeEnabled;
                    statusxtd.IsServoPowerOn = bIsServoPowerOn;
                    statusxtd.MoveId = iMoveID;
                    statusxtd.MovesBufferCount = iMovesBufferCount;
                    statusxtd.ProbePointsBufferCount = iProbePointsBufferCount;
                    ret = true;
                }
            }
            catch (Exception ex)
            {
                Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 12, ex.ToString());
            }
            if (ret == true)
            {
                response.Code = RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code = RETURN_CODES.RC_ERROR;
            }

            return response;
        }

        /// <summary>
        /// Converts each interface move point, in array order, into a device MovePoint and queues
        /// them first-in first-out for the device. count is whatever SendMoves returns, and stays 0
        /// if anything throws. A null mps makes the foreach throw, which is caught and reported as
        /// RC_ERROR.
        /// </summary>
        public tResponse SetMoves(ref tMovePoint[] mps, ref int count)
        {
            tResponse response = new tResponse();
            bool ret = false;

            count = 0;
            try
            {
                lock (this.cmc)
                {
                    Queue<IMovePoint> mp = new Queue<IMovePoint>();
                    foreach (tMovePoint p in mps)
                    {
                        // Val01 to Val11 and Par01 are passed by position, so their order must
                        // match the MovePoint constructor's parameters.
                        IMovePoint _p = new Vallerix.Cmm.Driver.Devices.MovePoint(
                            p.Val01, p.Val02, p.Val03, p.Val04, p.Val05, p.Val06,
                            p.Val07, p.Val08, p.Val09, p.Val10, p.Val11, p.Par01,
                            p.MoveID, p.Type);
                        mp.Enqueue(_p);
                    }
                    // The queue is passed by ref and is not read again here.
                    count = this.cmc.SendMoves(ref mp);
                    ret = true;
                }
            }
            catch (Exception ex)
            {
                Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 13, ex.ToString());
            }
            if (ret == true)
            {
                response.Code = RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code = RETURN_CODES.RC_ERROR;
            }

            return response;
        }
        /// <summary>
        /// Sets the device mode directly. The interface value is cast to CmcModes by number with no
        /// range check here, and an exception from the setter becomes RC_ERROR.
        /// </summary>
        public tResponse SetMode(CMM_MODES modeNumber)
        {
            tResponse response = new tResponse();
            bool ret = false;
            try
            {
                lock (this.cmc)
                {
                    this.cmc.Mode = (CmcModes)modeNumber;
                    ret = true;
                }
            }
            catch (Exception ex)
            {
                Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 14, ex.ToString());
            }
            if (ret == true)
            {
                response.Code = RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code = RETURN_CODES.RC_ERROR;
            }

            return response;
        }
        /// <summary>
        /// Writes the flag to the device's Override property. As with the other setters, RC_OK
        /// means only that no exception was thrown.
        /// </summary>
        public tResponse SetOverrideActive(bool flag)
        {
            tResponse response = new tResponse();
            bool ret = false;
            try
            {
                lock (this.cmc)
                {
                    this.cmc.Override = flag;
                    ret = true;
                }
            }
            catch (Exception ex)
            {
                Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 15, ex.ToString());
            }
            if (ret == true)
            {
                response.Code = RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code = RETURN_CODES.RC_ERROR;
            }

            return response;
        }
        /// <summary>
        /// Writes the flag to the device's MovesBufferLocked property. It shares trace event id
        /// 100016 with the next two setters.
        /// </summary>
        public tResponse SetMovesBufferLocked(bool flag)
        {
            tResponse response = new tResponse();
            bool ret = false;
            try
            {
                lock (this.cmc)
                {
                    this.cmc.MovesBufferLocked = flag;
                    ret = true;
                }
            }
            catch (Exception ex)
            {
                Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 16, ex.ToString());
            }
            if (ret == true)
            {
                response.Code = RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code = RETURN_CODES.RC_ERROR;
            }

            return response;
        }
        /// <summary>
        /// Writes the flag to the device's DPRAMBufferEnabled property, under the same lock and
        /// error handling as the other setters.
        /// </summary>
        public tResponse SetFastBuffersEnabled(bool flag)
        {
            tResponse response = new tResponse();
            bool ret = false;
            try
            {
                lock (this.cmc)
                {
                    this.cmc.DPRAMBufferEnabled = flag;
                    ret = true;
                }
            }
            catch (Exception ex)
            {
                Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 16, ex.ToString());
            }
            if (ret == true)
            {
                response.Code = RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code = RETURN_CODES.RC_ERROR;
            }

            return response;
        }
        /// <summary>
        /// Writes the flag to the device's EndOfSequence property, under the same lock and error
        /// handling as the other setters.
        /// </summary>
        public tResponse SetEndOfSequence(bool flag)
        {
            tResponse response = new tResponse();
            bool ret = false;
            try
            {
                lock (this.cmc)
                {
                    this.cmc.EndOfSequence = flag;
                    ret = true;
                }
            }
            catch (Exception ex)
            {
                Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 16, ex.ToString());
            }
            if (ret == true)
            {
                response.Code = RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code = RETURN_CODES.RC_ERROR;
            }

            return response;
        }
        /// <summary>
        /// Stops by putting the device into UserStop mode, the same property SetMode writes. RC_OK
        /// reports only that the mode was set without an exception.
        /// </summary>
        public tResponse AbortE()
        {
            tResponse response = new tResponse();
            bool ret = false;
            try
            {
                lock (this.cmc)
                {
                    this.cmc.Mode = CmcModes.UserStop;
                    ret = true;
                }
            }
            catch (Exception ex)
            {
                Trace.TraceEvent(this.GetType().FullName, Cmc.version, TraceEventType.Error, baseId + 17, ex.ToString());
            }
            if (ret == true)
            {
                response.Code = RETURN_CODES.RC_OK;
            }
            else
            {
                response.Code = RETURN_CODES.RC_ERROR;
            }

            return response;
        }

        /// <summary>
        /// Delegates to the properties object under the fixed root. The response comes entirely
        /// from that call, and exceptions from it are not caught here.
        /// </summary>
        public tResponse SetProp(string name, string value)
        {
            tResponse response = new tResponse();

            response = this.properties.SetProp(Cmc.root, name, value);

            return response;
        }
        /// <summary>
        /// value is passed through by ref, so what the caller gets on failure is decided by the
        /// properties object.
        /// </summary>
        public tResponse GetProp(string name, ref string value)
        {
            tResponse response = new tResponse();

            response = this.properties.GetProp(Cmc.root, name, ref value);

            return response;
        }
        /// <summary>
        /// The properties object fills a new list, which is copied to props even when the response
        /// reports an error. With no matches props becomes an empty array, not null, unless the
        /// call throws.
        /// </summary>
        public tResponse EnumProp(string name, ref tProperty[] props)
        {
            tResponse response = new tResponse();

            // Enum properties
            List<tProperty> p = new List<tProperty>();
            response = this.properties.EnumProp(Cmc.root, name, p);
            // Set content
            props = p.ToArray();
            
            return response;
        }
        /// <summary>
        /// Same flow as EnumProp, but it calls EnumAllProp on the properties object, where the
        /// difference between the two lies.
        /// </summary>
        public tResponse EnumAllProp(string name, ref tProperty[] props)
        {
            tResponse response = new tResponse();

            // Enum properties
            List<tProperty> p = new List<tProperty>();
            response = this.properties.EnumAllProp(Cmc.root, name, p);
            // Set content
            props = p.ToArray();

            return response;
        }
    }

}
