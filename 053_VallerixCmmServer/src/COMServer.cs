/*
 * Exposes a coordinate measuring machine over COM and TCP by linking four parts through events: a
 * socket listener, a TCP server, an IPP protocol server and a WPCServer device service. The
 * constructor wires these parts so that received bytes flow from the listener through the TCP
 * server into the protocol server, and protocol commands flow on to the WPCServer. Device events
 * flow back the same way as protocol responses, and they are also raised again as this object's
 * own events for COM or in-process clients. Direct ICmcServer and ICmc calls bypass the protocol
 * layer and go straight to the WPCServer or to the driver object it returns. Context text can be
 * loaded from files in a directory when the object is built, and is written back to that directory
 * when the protocol server reports an unload.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Net.Sockets;
using System.ComponentModel;

using System.IO;
using System.Text;

using Vallerix.Services;
using Vallerix.Diagnostics;

using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Interface;
using Vallerix.Cmm.Server.Ipp;
using Vallerix.Cmm.Server.Devices;
using Vallerix.Cmm.Server.Devices.Interface;

using Trace = Vallerix.Diagnostics.Trace;


namespace Vallerix.Cmm.Server
    {
	/// <summary>
	/// The four source interfaces are what COM clients can sink for events, and
	/// ClassInterfaceType.None means COM clients see only the implemented interfaces, not a
	/// generated class interface.
	/// </summary>
	[ComVisible(true)]
	[ProgId("Vallerix.Cmm.Server.v400.Cmc")]
	[ClassInterface(ClassInterfaceType.None)]
	[Guid(ClassId)]
	[ComSourceInterfaces(typeof(IServerEvents), typeof(ICmcServerEvents), typeof(IProbeHeadEvents), typeof(IHandTerminalEvents))]
	public class COMServer : ReferenceCountedObject, 
							 Vallerix.Cmm.Server.Interface.IServer,
							 ICmcServer,
			                 ICmc
		{
		#region - fields -
		/// <summary>
		/// Kept as a const so the Guid attribute on the class can use it.
		/// </summary>
		internal const String ClassId = "B5C45C7B-AD0F-4CC1-AE10-4E7E4E2E86F0";

		/// <summary>
		/// Shared by every instance and passed to each trace call; each constructor overwrites it
		/// with the namespace-qualified type name, so the assembly name only applies until the
		/// first instance is built.
		/// </summary>
		private static String source  = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;
		private static String version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

		/// <summary>
		/// Hub of the event wiring: it sits between the TCP server and the WPCServer and also feeds
		/// the o_Server_* events.
		/// </summary>
		private IServerIpp server;

		/// <summary>
		/// The TCP server and the socket listener are wired to each other in the constructor; the
		/// listener is never used directly after that.
		/// </summary>
		private ITCPServer tcp;
		private ITCPSocketListener sl;

		/// <summary>
		/// Fetched from the service registry under this instance's hash code; almost every device
		/// call and device event passes through it.
		/// </summary>
		private WPCServer wpc_s;

		/// <summary>
		/// Only the KeyEvent and StatusEvent of these two objects are used here, and both are
		/// forwarded as this object's KeyEvent and StatusEvent.
		/// </summary>
		private Vallerix.BrileLin.Driver.HandTerminal ht;
		private Vallerix.BrileLin.Driver.ProbeHead    ph;

	    /// <summary>
	    /// Passed unchanged to ExeCOMServer when registering and unregistering this instance.
	    /// </summary>
	    private Boolean iscom;

	    /// <summary>
	    /// Directory for context files; when it is null, no files are loaded at construction, none
	    /// are saved on unload, and Name falls back to the hash-code form.
	    /// </summary>
	    private String ctx_path;
		#endregion

		#region - delegates -
		/// <summary>
		/// Signatures match the WPCServer and protocol-server events that this class re-raises, so
		/// each handler can pass its arguments through unchanged.
		/// </summary>
		public delegate void d_Aborted(CMM_ABORT_STATUS sts);
		public delegate void d_ActualAlignment(tAlignment alg);
		public delegate void d_ActualPosition(tCmcPosition pos);
		public delegate void d_AlignStatus(CMM_ALIGN_STATUS sts, PH_ERROR err);
		public delegate void d_CalibStatus(CMM_CALIB_STATUS sts);
		public delegate void d_Calibrated(CALIB_RETURN_CODE ret, tCalibrationResult res);
		public delegate void d_Error(CMM_ERROR err);
		public delegate void d_GoTo(int tag, EOM_STATUS sts, tCmcPosition pt);
		public delegate void d_HomeStatus(CMM_HOME_STATUS sts);
		public delegate void d_ISO10360TestStatus(ISO10360_STATUS sts);
		public delegate void d_KeyEvent(String key);
		public delegate void d_ModeChanged(CMM_MODES mod);
		public delegate void d_PtMeas(int tag, MEAS_STATUS sts, tProbePoint[] pts);
		public delegate void d_Qualified(CALIB_RETURN_CODE ret, tCalibrationResult res);
		public delegate void d_Server_ActualPosition(Double x, Double y, Double z);
		public delegate void d_Server_Error(String err);
		public delegate void d_Server_Loaded();
		public delegate void d_Server_Message(String msg);
		public delegate void d_Server_ResponseText(String res);
		public delegate void d_Server_ResponseXml(String sres);
		public delegate void d_Server_Started();
		public delegate void d_Server_Status(String sts);
		public delegate void d_Server_Stopped();
		public delegate void d_Server_Unloaded(String context);
		public delegate void d_StatusEvent(String status);
		public delegate void d_Validated(CALIB_RETURN_CODE ret, tCalibrationResult res);
		public delegate void d_ZRZTestStatus(ZRZ_STATUS sts);
		#endregion

		#region - com register -

	    /// <summary>
	    /// Runs when the assembly is registered for COM and registers the type as a local server;
	    /// any failure is printed to the console and then rethrown, so registration fails.
	    /// </summary>
	    [ComRegisterFunction]
    	[EditorBrowsable(EditorBrowsableState.Never)]
	    public static void Register(Type t)
    		{
    		try
	    		{
				COMHelper.RegasmRegisterLocalServer(t);
			    }
    		catch (Exception ex)
	    		{
    			System.Console.WriteLine(ex.Message);
    			throw ex;
	    		}
		    }

	    /// <summary>
	    /// Mirror of Register; it undoes the local-server registration and prints and rethrows
	    /// errors the same way.
	    /// </summary>
	    [ComUnregisterFunction]
    	[EditorBrowsable(EditorBrowsableState.Never)]
	    public static void Unregister(Type t)
    		{
    		try
	    		{
				COMHelper.RegasmUnregisterLocalServer(t);
			    }
    		catch (Exception ex)
	    		{
    			System.Console.WriteLine(ex.Message);
    			throw ex;
	    		}
		    }
		#endregion

		/// <summary>
		/// Built from the same hash code that the constructor uses as the key for creating and
		/// looking up services.
		/// </summary>
		public String ID
			{
			get { return GetHashCode().ToString(); }
			}

		public String Name
			{
			get 
				{
				// Used when there is no context path, or when splitting the path throws.
				String ret = "[none]:" + GetHashCode().ToString();

				if (ctx_path != null)
					{
					try
						{
						// Takes the last path segment, so a context path such as "C:\ctx\cmm1" on
						// Windows gives the name "cmm1".
						ret = ctx_path.Split(Path.DirectorySeparatorChar).Last();
						}
					catch
						{
						}
					}

				return ret;
				}
			}

		#region - events exposed to manager or tcp client to proxy -

		/// <summary>
		/// Raised for each hand-terminal key and each probe-head status report; exceptions thrown
		/// by subscribers are swallowed without any report.
		/// </summary>
		public event d_KeyEvent KeyEvent;

		public event d_StatusEvent StatusEvent;

		/// <summary>
		/// The o_Server_* events are raised from the server_o_* handlers below. Except for
		/// o_Server_Error itself, a subscriber exception is turned into an o_Server_Error call.
		/// </summary>
		public event d_Server_Error o_Server_Error;

		public event d_Server_Status o_Server_Status;

		public event d_Server_Message o_Server_Message;

		public event d_Server_ActualPosition o_Server_ActualPosition;

		public event d_Server_Loaded o_Server_Loaded;

		public event d_Server_Unloaded o_Server_Unloaded;

		public event d_Server_Started o_Server_Started;

		public event d_Server_Stopped o_Server_Stopped;

		public event d_Server_ResponseText o_Server_ResponseText;

		public event d_Server_ResponseXml o_Server_ResponseXml;
		#endregion

		#region - interface events implementation -

		/// <summary>
		/// Raised from the wpc_s_o_* handlers without any try/catch, so an exception from a
		/// subscriber propagates back into the WPCServer event that triggered it.
		/// </summary>
		public event d_ModeChanged o_ModeChanged;

		public event d_ActualPosition o_ActualPosition;

		public event d_Error o_Error;

		public event d_HomeStatus o_HomeStatus;

		public event d_GoTo o_GoTo;

		public event d_PtMeas o_PtMeas;

        public event d_Calibrated o_Calibrated;

        public event d_Qualified o_Qualified;

        public event d_Validated o_Validated;

		public event d_AlignStatus o_AlignStatus;

		public event d_ActualAlignment o_ActualAlignment;

		public event d_Aborted o_Aborted;

		public event d_CalibStatus o_CalibStatus;

		public event d_ISO10360TestStatus o_ISO10360TestStatus;

		public event d_ZRZTestStatus o_ZRZTestStatus;
		#endregion

		#region - construction -
		/// <summary>
		/// Parameterless form used for COM activation: it marks the instance as COM-created and
		/// gives no context path, so nothing is loaded or saved.
		/// </summary>
		public COMServer()
			: this(true, null)
			{ }

		/// <summary>
		/// The wiring below has to finish before the context is loaded, because loading drives the
		/// protocol server, which depends on the TCP and WPC links.
		/// </summary>
		public COMServer(bool isCOM, String path)
			{
			// This assignment changes the trace source for every instance, since the field is
			// static.
			source     = this.GetType().Namespace + "." + this.GetType().Name;
			iscom      = isCOM;

			ctx_path   = path;

			// Protocol-server events are routed to the handlers that raise the o_Server_* events.
			server     = new ServerIpp();
			server.o_Started            += server_o_Started;
			server.o_Stopped            += server_o_Stopped;
			server.o_Error              += server_o_Error;
			server.o_Status             += server_o_Status;
			server.o_Message            += server_o_Message;
			server.o_ActualPosition     += server_o_ActualPosition;
			server.o_ResponseText       += server_o_ResponseText;
			server.o_ResponseXml        += server_o_ResponseXml;
			server.o_Loaded             += server_o_Loaded;
			server.o_Unloaded           += server_o_Unloaded;

			// The TCP server controls the listener (connection query, start, stop, transmit), and
			// the listener reports received data, errors and status back to it.
			tcp        = new TCPServer();
			sl         = new TCPSocketListener();

			tcp.o_IsConnected           += sl.ro_IsConnected;
			tcp.o_Start                 += sl.i_Start;
			tcp.o_Stop                  += sl.i_Stop;
			tcp.o_Tx                    += sl.i_Tx;

			sl.o_Rx                     += tcp.i_Rx;
			sl.o_Error                  += tcp.i_Error;
			sl.o_Status                 += tcp.i_Status;
			
			// Data received over TCP is queued into the protocol server, and the TCP server
			// dequeues outgoing data from it. TCP status, errors and unload notices also reach the
			// protocol server.
			tcp.o_DeqTx                 += server.i_DeqTx;
			tcp.o_EnqRx                 += server.i_Rx;
			tcp.o_Status                += server.i_Status;
			tcp.o_Error                 += server.i_Error;
			tcp.o_Unloaded              += server.i_Unloaded;

			// The protocol server drives the TCP side: start, stop, transmit, load and unload.
			server.o_Start              += tcp.i_Start;
			server.o_Stop               += tcp.i_Stop;
			server.o_Tx                 += tcp.i_DeqTx;
			server.o_Load               += tcp.i_Load;
			server.o_Unload             += tcp.i_Unload;

			// CreateServices has to run before the lookup. The hash code is the key for this call
			// and for the hand-terminal and probe-head lookups below, and a lookup result of the
			// wrong type makes the cast throw.
			Service.CreateServices(GetHashCode(), null); wpc_s = (WPCServer)Service.Service_GetRunningService(GetHashCode(), typeof(WPCServer));
			// Device events go into the protocol server so they can become protocol responses.
			// CalibStatus, Validated and ActualAlignment are not routed there; they only reach
			// this object's handlers further down.
			wpc_s.o_ActualPosition      += server.i_WpcActualPosition;
			wpc_s.o_Error               += server.i_WpcError;
			wpc_s.o_GoTo                += server.i_WpcGoTo;
			wpc_s.o_HomeStatus          += server.i_WpcHomeStatus;
			wpc_s.o_ModeChanged         += server.i_WpcModeChanged;
			wpc_s.o_PtMeas              += server.i_WpcPtMeas;
			wpc_s.o_AlignStatus         += server.i_WpcToolAligned;
			wpc_s.o_Calibrated          += server.i_WpcCalibrated;
			wpc_s.o_Qualified           += server.i_WpcQualified;
			wpc_s.o_Aborted             += server.i_WpcAborted;
			wpc_s.o_ISO10360TestStatus  += server.i_WpcISO10360TestStatus;
			wpc_s.o_ZRZTestStatus       += server.i_WpcZRZTestStatus;

			// Commands parsed by the protocol server are carried out by the WPCServer.
			server.o_WpcStart             += wpc_s.i_Start;
			server.o_WpcStop              += wpc_s.i_Stop;
			server.o_WpcAbort             += wpc_s.i_Abort;
			server.o_WpcEndSession        += wpc_s.i_EndSession;
			server.o_WpcGoTo              += wpc_s.i_GoTo;
			server.o_WpcHome              += wpc_s.i_Home;
			server.o_WpcPtMeas            += wpc_s.i_PtMeas;
			server.o_WpcSetMode           += wpc_s.i_SetMode;
			server.o_WpcSetTool           += wpc_s.i_SetTool;
			server.o_WpcStartSession      += wpc_s.i_StartSession;
			server.o_WpcCalibrate         += wpc_s.i_Calibrate;
			server.o_WpcQualify           += wpc_s.i_Qualify;
			server.o_WpcAlignTool         += wpc_s.i_AlignTool;
			server.o_WpcGetProp           += wpc_s.i_GetProp;
			server.o_WpcSetProp           += wpc_s.i_SetProp;
			server.o_WpcEnumAllProp       += wpc_s.i_EnumAllProp;
			server.o_WpcEnumProp          += wpc_s.i_EnumProp;
			server.o_WpcControllerSend    += wpc_s.i_Controller_Send;

			// These are second subscribers to the same WPC events. Multicast delegates run in
			// subscription order, so the protocol server sees each event before this object
			// re-raises it.
			wpc_s.o_ActualPosition      += wpc_s_o_ActualPosition;
			wpc_s.o_Error               += wpc_s_o_Error;
			wpc_s.o_GoTo                += wpc_s_o_GoTo;
			wpc_s.o_HomeStatus          += wpc_s_o_HomeStatus;
			wpc_s.o_ModeChanged         += wpc_s_o_ModeChanged;
			wpc_s.o_PtMeas              += wpc_s_o_PtMeas;
			wpc_s.o_CalibStatus         += wpc_s_o_CalibStatus;
			wpc_s.o_AlignStatus         += wpc_s_o_AlignStatus;
			wpc_s.o_Calibrated          += wpc_s_o_Calibrated;
			wpc_s.o_Qualified           += wpc_s_o_Qualified;
			wpc_s.o_Validated           += wpc_s_o_Validated;
			wpc_s.o_Aborted             += wpc_s_o_Aborted;
			wpc_s.o_ActualAlignment     += wpc_s_o_ActualAlignment;
			wpc_s.o_ISO10360TestStatus  += wpc_s_o_ISO10360TestStatus;
			wpc_s.o_ZRZTestStatus       += wpc_s_o_ZRZTestStatus;

			ht         = (Vallerix.BrileLin.Driver.HandTerminal)Service.Service_GetRunningService(GetHashCode(), typeof(Vallerix.BrileLin.Driver.HandTerminal));
			ht.KeyEvent += ht_KeyEvent;

			ph         = (Vallerix.BrileLin.Driver.ProbeHead)Service.Service_GetRunningService(GetHashCode(), typeof(Vallerix.BrileLin.Driver.ProbeHead));
			ph.StatusEvent += ph_StatusEvent;

			// Registration happens after all wiring and before the context files are loaded.
			Vallerix.Cmm.Server.ExeCOMServer.RegisterCOMServer(this, iscom);

			// try to repopulate the context from the given path
			try
				{
				// A missing directory is skipped without any message. An error while listing the
				// directory is reported through server_o_Error by the outer catch.
				if (ctx_path != null && Directory.Exists(ctx_path))
					{
					String contextFile = null;

					// Every file in the directory is read as UTF-8 and loaded, whatever its
					// extension. A file that fails to read or load is reported, and the loop goes
					// on to the next file.
					foreach (String file in Directory.GetFiles(ctx_path))
						{
						try 
							{
							using (StreamReader input = new StreamReader(file, Encoding.UTF8))
								{
								contextFile = input.ReadToEnd();
								}

							i_Server_Load(contextFile);
							}
						catch (Exception exc)
							{ server_o_Error("An error ocurred while loading context file: " + file + " Exception: " + exc.Message); }
						}
					}
				}
			catch (Exception e)
				{ server_o_Error("An error ocurred while populating context file from directory: " + ctx_path + " Exception: " + e.Message); }
			}

		/// <summary>
		/// Runs on the finalizer thread once the object becomes unreachable. It reverses the
		/// registration and asks the protocol server to unload, and that unload path is wired to
		/// end in server_o_Unloaded and its context save.
		/// </summary>
		~COMServer()
			{
			Vallerix.Cmm.Server.ExeCOMServer.UnregisterCOMServer(this, iscom);
			i_Server_Unload();
			}
		#endregion

		#region - delegates providers
		/// <summary>
		/// Calls the WPCServer afresh on every explicit ICmc member, so the driver object is not
		/// cached here.
		/// </summary>
		private ICmc ro_Cmc() { return wpc_s.ro_Cmc(); }
		#endregion

		#region - inbound calls to the Cmc -

		/// <summary>
		/// Passes the whole context text to the protocol server, which sends it on to the TCP
		/// server's load input. The verbose trace also includes the full text.
		/// </summary>
		public void i_Server_Load(String context)
			{
			Trace.TraceEvent(source, version, TraceEventType.Verbose, 0, "<-i_Server_Load(" + context + ")");
			server.i_Load(context);
			}

		public void i_Server_Unload()
			{
			Trace.TraceEvent(source, version, TraceEventType.Verbose, 0, "<-i_Server_Unload()");
			server.i_Unload();
			}

		public void i_Server_Start()
			{
			Trace.TraceEvent(source, version, TraceEventType.Verbose, 0, "<-i_Server_Start()");
			server.i_Start();
			}

		public void i_Server_Stop()
			{
			Trace.TraceEvent(source, version, TraceEventType.Verbose, 0, "<-i_Server_Stop()");
			server.i_Stop();
			}

		/// <summary>
		/// Responses are not returned here; they arrive later through o_Server_ResponseText or
		/// o_Server_ResponseXml.
		/// </summary>
		public void i_Server_CommandText(String cmd)
			{
			Trace.TraceEvent(source, version, TraceEventType.Verbose, 0, "<-i_Server_CommandText(" + cmd + ")");
			server.i_CommandText(cmd);
			}

		public void i_Server_CommandXml(String scmd)
			{
			Trace.TraceEvent(source, version, TraceEventType.Verbose, 0, "<-i_Server_CommandXml(" + scmd + ")");
			server.i_CommandXml(scmd);
			}
		#endregion

		#region - events from IServer -

		/// <summary>
		/// Each server_o_* handler follows the same pattern: trace, raise the event only if it has
		/// subscribers, and report a subscriber exception through server_o_Error.
		/// </summary>
		private void server_o_Started()
			{
			Trace.TraceEvent(source, version, TraceEventType.Verbose, 0, "->o_Server_Started()");
			if (o_Server_Started != null)
				{
				try
					{ o_Server_Started(); }
				catch (Exception exc)
					{ 
					server_o_Error("An error ocurred while triggering event: o_Server_Started" + " Exception: " + exc.Message);
					}
				}
			}

		private void server_o_Stopped()
			{
			Trace.TraceEvent(source, version, TraceEventType.Verbose, 0, "->o_Server_Stopped()");
			if (o_Server_Stopped != null)
				{
				try
					{ o_Server_Stopped(); }
				catch (Exception exc)
					{ 
					server_o_Error("An error ocurred while triggering event: o_Server_Stopped" + " Exception: " + exc.Message);
					}
				}
			}

		/// <summary>
		/// Subscriber exceptions are swallowed here instead of being reported, because reporting
		/// them would call this same method again.
		/// </summary>
		private void server_o_Error(String err)
			{
			Trace.TraceEvent(source, version, TraceEventType.Verbose, 0, "->o_Server_Error(" + err + ")");
			if (o_Server_Error != null)
				{
				try
					{ o_Server_Error(err); }
				catch (Exception)
					{ }
				}
			}

		private void server_o_Status(String sts)
			{
			Trace.TraceEvent(source, version, TraceEventType.Verbose, 0, "->o_Server_Status(" + sts + ")");
			if (o_Server_Status != null)
				{
				try
					{ o_Server_Status(sts); }
				catch (Exception exc)
					{ 
					server_o_Error("An error ocurred while triggering event: o_Server_Status" + " Exception: " + exc.Message);
					}
				}
			}

		private void server_o_Message(String msg)
			{
			Trace.TraceEvent(source, version, TraceEventType.Verbose, 0, "->o_Server_Message(" + msg + ")");
			if (o_Server_Message != null)
				{
				try
					{ o_Server_Message(msg); }
				catch (Exception exc)
					{ 
					server_o_Error("An error ocurred while triggering event: o_Server_Message" + " Exception: " + exc.Message);
					}
				}
			}

		private void server_o_ActualPosition(double x, double y, double z)
			{
			Trace.TraceEvent(source, version, TraceEventType.Verbose, 0, "->o_Server_ActualPosition("+x+", "+y+", "+z+")");
			if (o_Server_ActualPosition != null)
				{
				try
					{ o_Server_ActualPosition(x, y, z); }
				catch (Exception exc)
					{ 
					server_o_Error("An error ocurred while triggering event: o_Server_ActualPosition" + " Exception: " + exc.Message);
					}
				}
			}

		private void server_o_ResponseText(String res)
			{
			Trace.TraceEvent(source, version, TraceEventType.Verbose, 0, "->o_Server_ResponseText(" + res + ")");
			if (o_Server_ResponseText != null)
				{
				try
					{ o_Server_ResponseText(res); }
				catch (Exception exc)
					{ 
					server_o_Error("An error ocurred while triggering event: o_Server_ResponseText" + " Exception: " + exc.Message);
					}
				}
			}

		private void server_o_ResponseXml(String sres)
			{
			Trace.TraceEvent(source, version, TraceEventType.Verbose, 0, "->o_Server_ResponseXml(" + sres + ")");
			if (o_Server_ResponseXml != null)
				{
				try
					{ o_Server_ResponseXml(sres); }
				catch (Exception exc)
					{ 
					server_o_Error("An error ocurred while triggering event: o_Server_ResponseXml" + " Exception: " + exc.Message);
					}
				}
			}

		private void server_o_Loaded()
			{
			Trace.TraceEvent(source, version, TraceEventType.Verbose, 0, "->o_Server_Loaded()");
			if (o_Server_Loaded != null)
				{
				try
					{ o_Server_Loaded(); }
				catch (Exception exc)
					{ 
					server_o_Error("An error ocurred while triggering event: o_Server_Loaded" + " Exception: " + exc.Message);
					}
				}
			}

		/// <summary>
		/// Only the context text is passed to subscribers. The name is used only to build the file
		/// name for the save below.
		/// </summary>
		private void server_o_Unloaded(String name, String ctx)
			{
			Trace.TraceEvent(source, version, TraceEventType.Verbose, 0, "->o_Server_Unloaded(" + name + ", " + ctx + ")");
			if (o_Server_Unloaded != null)
				{
				try
					{ o_Server_Unloaded(ctx); }
				catch (Exception exc)
					{ 
					server_o_Error("An error ocurred while triggering event: o_Server_Unloaded" + " Exception: " + exc.Message);
					}
				}

			// save context into file
			try
				{
				// Runs even when a subscriber above threw. For example, with ctx_path "C:\ctx" and
				// name "m1", the text goes to "C:\ctx\m1.xml", replacing any earlier content
				// because append is false.
				if (ctx_path != null && ctx != null)
					{
					using (StreamWriter output = new StreamWriter(ctx_path + "\\" + name + ".xml", false, Encoding.UTF8))
						{
						output.Write(ctx);
						}
					}
				}
			catch (Exception e)
				{ server_o_Error("An error ocurred while writing context file: " + ctx_path + " Exception: " + e.Message); }
			}
		#endregion

		#region - interface implementation -

		// Vallerix.Cmm.Server.Devices.Interface - ICmcServer
		
		public void i_Start() { wpc_s.i_Start(); }

		/// <summary>
		/// The ICmcServer members pass their arguments and ref values straight through to the
		/// WPCServer and return its RETURN_CODE unchanged.
		/// </summary>
		public void i_Stop() { wpc_s.i_Stop(); }

		public Boolean i_StartSession() { return wpc_s.i_StartSession(); }

		public RETURN_CODE i_EndSession() { return wpc_s.i_EndSession(); }

		public RETURN_CODE i_Home() { return wpc_s.i_Home(); }

		public RETURN_CODE i_SetMode(CMM_MODES modeID) { return wpc_s.i_SetMode(modeID); }

		public RETURN_CODE i_Abort() { return wpc_s.i_Abort(); }

		public RETURN_CODE i_GoTo(Int32 tag, tCmcPosition pt) { return wpc_s.i_GoTo(tag, pt); }

		public RETURN_CODE i_GoToOnCircle(Int32 tag, tCmcPosition targetPosition, tCmcPosition circularCenter, tCmcPosition circularPlaneNormalVector ) { return wpc_s.i_GoToOnCircle(tag, targetPosition, circularCenter, circularPlaneNormalVector ); }

		public RETURN_CODE i_PtMeas(Int32 tag, tCmcPosition pt) { return wpc_s.i_PtMeas(tag, pt); }

		public RETURN_CODE i_EnableUser(Boolean value, Boolean force) { return wpc_s.i_EnableUser(value, force); }

		public RETURN_CODE i_SetProp(String name, String value) { return wpc_s.i_SetProp(name, value); }

		public RETURN_CODE i_GetProp(String name, ref String value) { return wpc_s.i_GetProp(name, ref value); }

		public RETURN_CODE i_EnumProp(String name, ref tProperty[] props) { return wpc_s.i_EnumProp(name, ref props); }

		public RETURN_CODE i_EnumAllProp(String name, ref tProperty[] props) { return wpc_s.i_EnumAllProp(name, ref props); }

		public RETURN_CODE i_SetTool(tTool tool ) { return wpc_s.i_SetTool(tool); }

		public RETURN_CODE i_AlignTool(tAlignment alignment) { return wpc_s.i_AlignTool(alignment); }

		public RETURN_CODE i_Calibrate(tCalibrationConfig config) { return wpc_s.i_Calibrate(config); }

		public RETURN_CODE i_Qualify(tCalibrationConfig config) { return wpc_s.i_Qualify(config); }

		public RETURN_CODE i_Validate(tValidationConfig config) { return wpc_s.i_Validate(config); }

		public RETURN_CODE i_ExecuteISO10360Test(tISO10360Config config) { return wpc_s.i_ExecuteISO10360Test(config); }

		public RETURN_CODE i_ExecuteZRZTest(tZRZConfig config) { return wpc_s.i_ExecuteZRZTest(config); }

		public RETURN_CODE i_TransformPoints(tProbePoint[] uncompensatedPoints, ref tProbePoint[] compensatedPoints) { return wpc_s.i_TransformPoints(uncompensatedPoints, ref compensatedPoints); }

		public RETURN_CODE i_TransformDeflection(tDeflection deflection, ref tCmcPosition correction) { return wpc_s.i_TransformDeflection(deflection, ref correction); }

		public RETURN_CODE i_TransformVector(tVector inDirection, tProbeMount mount, tAlignment alignment, ref tVector outDirection) { return wpc_s.i_TransformVector(inDirection, mount, alignment, ref outDirection); }

		public RETURN_CODE i_TransformMatrix(CMM_PROBE_TYPE type, tPolynomialCoefficients inMatrix, tProbeMount mount, tAlignment alignment, ref tPolynomialCoefficients outMatrix) { return wpc_s.i_TransformMatrix(type, inMatrix, mount, alignment, ref outMatrix); }

		public RETURN_CODE i_GetDefaultMatrix(CMM_PROBE_TYPE type, ref tPolynomialCoefficients defaultMatrix) { return wpc_s.i_GetDefaultMatrix(type, ref defaultMatrix); }

		
		// WPCServer...

		private void wpc_s_o_Aborted(CMM_ABORT_STATUS sts) 
			{
			// The WPC event forwarders check for subscribers but do not trace or catch exceptions.
			if (o_Aborted != null) o_Aborted(sts);
			}

		private void wpc_s_o_Qualified(CALIB_RETURN_CODE ret, tCalibrationResult res)
			{
			if (o_Qualified != null) o_Qualified(ret, res);
			}

		private void wpc_s_o_Calibrated(CALIB_RETURN_CODE ret, tCalibrationResult res)
			{
			if (o_Calibrated != null) o_Calibrated(ret, res);
			}

        private void wpc_s_o_Validated(CALIB_RETURN_CODE ret, tCalibrationResult res)
            {
            if (o_Validated != null) o_Validated(ret, res);
            }

		private void wpc_s_o_AlignStatus(CMM_ALIGN_STATUS sts, PH_ERROR err)
			{
			if (o_AlignStatus!= null) o_AlignStatus(sts, err);
			}

		private void wpc_s_o_PtMeas(int tag, MEAS_STATUS sts, tProbePoint[] pts)
			{
			if (o_PtMeas != null) o_PtMeas(tag, sts, pts);
			}

		private void wpc_s_o_ModeChanged(CMM_MODES mod)
			{
			if (o_ModeChanged != null) o_ModeChanged(mod);
			}

		private void wpc_s_o_HomeStatus(CMM_HOME_STATUS sts)
			{
			if (o_HomeStatus != null) o_HomeStatus(sts);
			}

		private void wpc_s_o_GoTo(int tag, EOM_STATUS sts, tCmcPosition pt)
			{
			if (o_GoTo != null) o_GoTo(tag, sts, pt);
			}

		private void wpc_s_o_Error(CMM_ERROR err)
			{
			if (o_Error != null) o_Error(err);
			}

		private void wpc_s_o_ActualPosition(tCmcPosition pos)
			{
			if (o_ActualPosition != null) o_ActualPosition(pos);
			}

		private void wpc_s_o_ActualAlignment(tAlignment alg)
			{
			if (o_ActualAlignment != null) o_ActualAlignment(alg);
			}

		private void wpc_s_o_CalibStatus(CMM_CALIB_STATUS sts)
			{
			if (o_CalibStatus != null) o_CalibStatus(sts);
			}

		private void wpc_s_o_ISO10360TestStatus(ISO10360_STATUS sts)
			{
			if (o_ISO10360TestStatus != null) o_ISO10360TestStatus(sts);
			}

		private void wpc_s_o_ZRZTestStatus(ZRZ_STATUS sts)
			{
			if (o_ZRZTestStatus != null) o_ZRZTestStatus(sts);
			}

		// HandTerminal

		private void ht_KeyEvent(string key)
			{
			// Unlike the server_o_* handlers, a subscriber exception here is dropped without an
			// error event.
			Trace.TraceEvent(source, version, TraceEventType.Verbose, 0, "->KeyEvent(" + key + ")");

			if (KeyEvent != null)
				{
				try
					{ KeyEvent(key); }
				catch (Exception)
					{ }
				}
			}

		// ProbeHead

		private void ph_StatusEvent(String status)
			{
			Trace.TraceEvent(source, version, TraceEventType.Verbose, 0, "->StatusEvent(" + status + ")");
			if (StatusEvent != null)
				{
				try
					{ StatusEvent(status); }
				catch (Exception)
					{ }
				}
			}
		#endregion

		#region - Vallerix.Cmm.Driver.Interface.v400.ICmc -

		/// <summary>
		/// The explicit ICmc members forward to the driver object returned by the WPCServer, so
		/// they behave exactly as that driver does and return its tResponse unchanged.
		/// </summary>
		IProbe ICmc.Probe { get { return ro_Cmc().Probe; } }

		IController ICmc.Controller { get { return ro_Cmc().Controller; } }

		IOptical ICmc.Optical { get { return ro_Cmc().Optical; } }

		IProbeHead ICmc.ProbeHead { get { return ro_Cmc().ProbeHead; } }

		IHandTerminal ICmc.HandTerminal { get { return ro_Cmc().HandTerminal; } }

		tResponse ICmc.StartSession()
			{
			return ro_Cmc().StartSession();
			}

		tResponse ICmc.EndSession()
			{
			return ro_Cmc().EndSession();
			}

		tResponse ICmc.AbortE()
			{
			return ro_Cmc().AbortE();
			}

		/// <summary>
		/// The ref arguments are passed on directly, so values the driver writes reach the caller.
		/// </summary>
		tResponse ICmc.GetErrorInfo(CMM_ERRORS errorNumber, ref String info)
			{
			return ro_Cmc().GetErrorInfo(errorNumber, ref info);
			}

		tResponse ICmc.GetModeInfo(CMM_MODES modeNumber, ref String info)
			{
			return ro_Cmc().GetModeInfo(modeNumber, ref info);
			}

		tResponse ICmc.GetPhaseInfo(CMM_PHASES phaseNumber, ref String info)
			{
			return ro_Cmc().GetPhaseInfo(phaseNumber, ref info);
			}

		tResponse ICmc.GetStatus(ref tCmcStatus status)
			{
			return ro_Cmc().GetStatus(ref status);
			}

		tResponse ICmc.GetXtdStatus(ref tCmcStatus status, ref tCmcXtdStatus statusxtd)
			{
			return ro_Cmc().GetXtdStatus(ref status, ref statusxtd);
			}

		/// <summary>
		/// The array and count are both ref, so the driver can replace the array and set how many
		/// entries are valid.
		/// </summary>
		tResponse ICmc.GetProbePoints(ref tProbePoint[] pps, ref Int32 count)
			{
			return ro_Cmc().GetProbePoints(ref pps, ref count);
			}

		/// <summary>
		/// The move array and count are passed by ref, so the driver's changes to either reach the
		/// caller.
		/// </summary>
		tResponse ICmc.SetMoves(ref tMovePoint[] mps, ref Int32 count)
			{
			return ro_Cmc().SetMoves(ref mps, ref count);
			}

		tResponse ICmc.SetMode(CMM_MODES modeNumber)
			{
			return ro_Cmc().SetMode(modeNumber);
			}

		tResponse ICmc.SetOverrideActive(Boolean flag)
			{
			return ro_Cmc().SetOverrideActive(flag);
			}

		tResponse ICmc.SetMovesBufferLocked(Boolean flag)
			{
			return ro_Cmc().SetMovesBufferLocked(flag);
			}

		tResponse ICmc.SetEndOfSequence(Boolean flag)
			{
			return ro_Cmc().SetEndOfSequence(flag);
			}

		tResponse ICmc.SetProp(String name, String value)
			{
			return ro_Cmc().SetProp(name, value);
			}

		tResponse ICmc.GetProp(String name, ref String value)
			{
			return ro_Cmc().GetProp(name, ref value);
			}

		tResponse ICmc.EnumProp(String name, ref tProperty[] props)
			{
			return ro_Cmc().EnumProp(name, ref props);
			}

		tResponse ICmc.EnumAllProp(String name, ref tProperty[] props)
			{
			return ro_Cmc().EnumAllProp(name, ref props);
			}

        tResponse ICmc.SetFastBuffersEnabled(Boolean flag)
            {
            return ro_Cmc().SetFastBuffersEnabled(flag);
            }
		#endregion

		}
	}
