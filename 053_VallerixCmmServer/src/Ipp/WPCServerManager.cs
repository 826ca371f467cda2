/*
 * Translates client commands for a measuring machine into calls on a driver layer, and turns the
 * driver's asynchronous callbacks back into client responses. Each i_ command method checks the
 * command and may open a TransactionInternal in execQ, keyed by the client tag. It then raises one
 * of the o_Wpc events, whose returned RETURN_CODE becomes a LastErrorType and, on failure, an
 * error response. The driver later calls the i_Wpc methods, which post responses under an internal
 * tag: -1 for home, calibrate, qualify and align, -3 for abort, or the client's own tag for GoTo
 * and PtMeas. i_Response routes them to the waiting transaction, relabels them with the client tag
 * and retires the transaction at its Complete. bInitDone, set by StartSession and cleared by
 * EndSession, gates motion, mode, tool and calibration requests, while a Configuration is read
 * from and written to XML by i_Load and i_Unload and pushed to the driver by i_Start.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Diagnostics;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

using Vallerix.Diagnostics;
using Vallerix.Cmm.Driver.Interface;
using Vallerix.Cmm.Server.Interface;
using Vallerix.Cmm.Server.Interface.Properties.Configuration;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Base;
using Vallerix.Cmm.Server.Devices.Interface;

using Trace = Vallerix.Diagnostics.Trace;
using tResponse = Vallerix.Cmm.Driver.Interface.v400.tResponse;
using tProbePoint = Vallerix.Cmm.Driver.Interface.v400.tProbePoint;
using CMM_MODES = Vallerix.Cmm.Driver.Interface.v400.CMM_MODES;
using RETURN_CODE = Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE;
using tTool = Vallerix.Cmm.Server.Devices.Interface.tTool;

namespace Vallerix.Cmm.Server.Ipp
{
	/// <summary>
	/// All session state lives in plain instance fields and dictionaries that the command methods
	/// and the driver callbacks read and change without any locking.
	/// </summary>
	public class WPCServerManager : IWPCServerManager
	{
	    // TRACE PARAMETERS
        private static string source = Assembly.GetExecutingAssembly().GetName().Name;
        private static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        private static Int32 baseId = 3000;

		/// <summary>
		/// Result of every Do* helper. NoneError means success, and GenerateErrorResponse turns any
		/// other value into a client ErrorResponse. ValueOutOfRange and NotAvailable have no case
		/// of their own there and fall through to its default text.
		/// </summary>
		enum LastErrorType
		{
			NoneError,			
			ComComponentError,			
			MissingServerConfigFile,			
			MissingDriverConfigFile,			
			MissingControlConfigFile,			
			ComunicationError,
			GenericError,
            GenericDrvError,
			InitNeverDone,
			InitAlreadyDone,
            PHNotPresent,
            UnableToDoHome,
			NotValidRequest,
            ValueOutOfRange,
			NotAvailable,
            Unknown_Control,
            Control_Mismatch,
            Interface_Error,
            Runtime_Not_Running,
            PowerOnFail,
            AutoModeSetFail,
            JogModeSetFail,
            ConfigFileError,
            WPCTimeout,
            UnableToDoCalibrate,
            UnableToDoQualify,
            UnsupportedCommand
		};

        /// <summary>
        /// Set only by a successful DoInitDriver and cleared only by a successful
        /// DoTerminateDriver. While it is true, a second StartSession answers InitAlreadyDone
        /// without calling the driver.
        /// </summary>
        private bool bInitDone = false; // Access to WPC is lock if this is false
        /// <summary>
        /// Starts as an empty Configuration, so i_Start and the property commands have an object
        /// even if i_Load never runs. i_Load may replace it and i_Unload serializes it. GetProp and
        /// SetProp write values into it, and AlignTool reads its probe head setting.
        /// </summary>
        private Configuration config = new Configuration();
        /// <summary>
        /// Records whether the most recently accepted command allowed queueing. GoTo, PtMeas,
        /// property and controller-send commands may join a non-empty execQ only when this flag and
        /// the new command's own flag are both true. Every non-queueable command resets it to
        /// false. Example: while a queueable GoTo is pending, a second queueable GoTo is accepted,
        /// but a Home is refused with CustErrBadConditions because Home needs an empty queue.
        /// </summary>
        bool canBeQueued = false;

		/// <summary>
		/// Pending client transactions, keyed by the client tag number. i_Abort and the removal in
		/// i_Response negate the key for a non-command tag. Each entry's Tags dictionary holds the
		/// internal sub-tags still waiting for their Complete, and i_Response removes the entry
		/// once that dictionary is empty. Dictionary.Add throws if the key is already present, so a
		/// new transaction that reuses a pending client tag fails before any driver call.
		/// </summary>
		protected Dictionary<int, TransactionInternal> execQ = new Dictionary<int, TransactionInternal>();
        
        /// <summary>
        /// Tool kind last accepted by the driver in i_SetTool; until then it holds the enum's
        /// default value. DoSetAutoMode reads it to choose between manual and joystick mode, and
        /// ro_Tool returns it.
        /// </summary>
        private ToolTypes tool;
        /// <summary>
        /// Three-state flag: 1 for joystick or manual mode, 0 for CNC mode, and -1 after a failed
        /// mode change or any controller error report. As an unassigned int it starts at 0, so the
        /// first DisableUser answers Complete at once without calling the driver.
        /// </summary>
        private int isUserEnabled;
        /// <summary>
        /// Becomes true only when i_WpcHomeStatus receives CMM_HOME_FINISH, and false for every
        /// other home status.
        /// </summary>
        private bool isHomed = false;
        
       
        // I/R OUT
        public event Action<Response> o_ActualPosition;
        /// <summary>
        /// i_WpcError raises this event with EventTag responses carrying tag 0. The events below
        /// carry key presses, finished moves and measured points from the driver callbacks, and
        /// each is raised only when it has subscribers.
        /// </summary>
        public event Action<Response> o_Status;
        public event Action<Response> o_KeyPressed;
        public event Action<Response> o_GoTo;
        public event Action<Response> o_PtMeas;

		//config
		public void i_Load (String context)
		{
			// Replaces config with the contents of an XML string whose root element must be named
			// config. A null context changes nothing, and a well-formed document with another root
			// returns at once. Text that is not well-formed XML passes the first check and then
			// fails deserialization, so in both failure cases the previous config is kept.
			const String s = "config";

            if (context != null)
            {
                // This first pass only parses the text to check the root name. A StringReader is
                // consumed as it is read, so a second reader is opened below for the serializer.
                using (StringReader r = new StringReader(context))
                {
                    // try to validate 	
                    try
                    {
                        XmlDocument doc = new XmlDocument();
                        doc.Load(r);
                        XmlElement root = doc.DocumentElement;
                        if (root.Name != s)
                            return;
                    }
                    catch
                    {              // will go with default
                    }
                }

                using (StringReader r = new StringReader(context))
                {
                    // The XmlRootAttribute makes the serializer expect a root named config instead
                    // of the type name. This matches the check above and the root element that
                    // i_Unload writes.
                    XmlSerializer ser = new XmlSerializer(config.GetType(), new XmlRootAttribute(s));
                    try
                    {
                        config = (Configuration)ser.Deserialize(r);
                    }
                    catch (Exception)
                    { }
                }	    // will keep prev config
            }
		}
		
		//config
		public void i_Unload ()
		{
		    // Serializes config under a root named config and hands the text to o_Unloaded
		    // together with that name. If config is null or serialization throws, the event still
		    // fires with a null context, so subscribers must accept null.
		    string context = null;
			const String s = "config";
			
			// store
			if (config != null)
			{
				try
				{
					using (StringWriter w = new StringWriter())
					{
						XmlSerializer ser = new XmlSerializer (config.GetType(), new XmlRootAttribute(s));
						try
						{
							ser.Serialize (w, config);
							context = w.ToString();
						}  catch (Exception)
						{	}
					}
				}	
				catch (Exception)
				{	}
			}
			
			if (o_Unloaded!=null)
				o_Unloaded (s, context);
		}
		
		//config
		public event Action<String, String> o_Unloaded;
		
		//config
		public void i_Start()
		{
		    // Recreates an empty Configuration if config is null, then copies every configured
		    // property into the driver. EnumAllProp lists the names, GetProp reads each value and
		    // DoSetProp sends it on. A failing property is only traced at Verbose level and the
		    // loop continues, so a partial push still ends in o_WpcStart. DoSetProp does not check
		    // bInitDone, so this works before any session is open.
		    if (config==null)
		    {
		        config = new Configuration();
		    }

            List<Vallerix.Cmm.Driver.Interface.v400.tProperty> all = new List<Vallerix.Cmm.Driver.Interface.v400.tProperty>();
            tResponse resp = config.EnumAllProp(null, null, all);
            if (resp.Code >= 0)
            {
                string configInfo = null;
                foreach (Vallerix.Cmm.Driver.Interface.v400.tProperty p in all)
                {
                    string value = null;
                    resp = config.GetProp(null, p.Name, ref value);
                    configInfo += p.Name + " | " + p.Type + " | " + value + "\r\n";
                    if (resp.Code >= 0)
                    {
                        LastErrorType err = DoSetProp(p.Name, value);
                        if (err != LastErrorType.NoneError)
                        {
                            Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId,
                                "ServerIpp.Server.WPCServerManager.Start: Error driver.SetProp("
                                + p.Name + ", " + value + ")");
                        }
                    }
                    else
                    {
                        Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, 
                            "ServerIpp.Server.WPCServerManager.Start: Error config.GetProp(" + p.Name + ")");
                    }
                }
            }
            else
            {
                Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, 
                    "ServerIpp.Server.WPCServerManager.Start: Error config.EnumAllProp()");
            }

            // o_WpcStart is raised even when enumerating the configuration failed, or when some
            // properties could not be pushed.
            if (o_WpcStart != null)
				o_WpcStart ();			
		}
		
		//config
		public void i_Stop()
		{
            // Only forwards the stop to o_WpcStop; no session, queue or mode state is changed.
            if (o_WpcStop != null)
				o_WpcStop ();			
		}
		
		//config
		public event Action<String> o_Error;

		// I/S IN
		public void i_StartSession (Command cmd, Action<Response> rd)
		{
            // Every i_ entry point first checks that the command name matches the method. On a
            // mismatch it answers BadProperty and then Complete, so the client's transaction still
            // closes.
            if (cmd.getCommandName() != commandNameType.StartSession)
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.StartSession"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }

            // StartSession runs synchronously and needs an idle queue. It never enters execQ, so
            // its error and Complete go straight to rd instead of through i_Response.
            if (execQ.Count == 0)
            {
                canBeQueued = false;

                LastErrorType err = DoInitDriver();

                if (rd != null)
                {
                    // As in every handler here, any error response comes before the Complete that
                    // closes the client transaction.
                    if (err != LastErrorType.NoneError)
                    {
                        rd.Invoke(GenerateErrorResponse(cmd.getTag(), err, "ServerIpp.Server.WPCServerManager.StartSession"));
                    }   
    
                    rd.Invoke(new CompleteResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType()));
                }
            }
            else
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.WPCServerManager.StartSession"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
            }
		}

        /// <summary>
        /// Opens the driver session only once: if bInitDone is already true, it returns
        /// InitAlreadyDone without calling the driver. The handler reports success as a bool, and
        /// with several handlers attached a multicast delegate yields only the last handler's
        /// result. bInitDone is set only on true, so after a false result the motion requests keep
        /// answering InitNeverDone.
        /// </summary>
        private LastErrorType DoInitDriver()
        {
            if (bInitDone == true)
                return LastErrorType.InitAlreadyDone;

			if (o_WpcStartSession != null)
			{
                bool e = o_WpcStartSession.Invoke();
                if (e == false)
				{
					return LastErrorType.GenericDrvError;
				}

                bInitDone = true;

				return LastErrorType.NoneError;
			}

			// With no subscriber the session cannot be opened, and the client sees BadProperty
			// from GenerateErrorResponse.
			return LastErrorType.UnsupportedCommand;
		}
		
		// I/S IN
		public void i_EndSession (Command cmd, Action<Response> rd)
		{
            if (cmd.getCommandName() != commandNameType.EndSession)
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.EndSession"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }


            // Like StartSession, this needs an empty execQ and answers directly through rd.
            if (execQ.Count == 0)
            {
                canBeQueued = false;

                LastErrorType err = DoTerminateDriver();

                if (rd != null)
                {
                    if (err != LastErrorType.NoneError)
                    {
                        rd.Invoke(GenerateErrorResponse(cmd.getTag(), err, "ServerIpp.Server.WPCServerManager.EndSession"));
                    }

                    rd.Invoke(new CompleteResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType()));
                     
                }
            }
            else
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.WPCServerManager.EndSession"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
            }
		}


        /// <summary>
        /// Unlike the other motion helpers, this does not check bInitDone, so EndSession calls the
        /// driver even when no session was opened. A non-OK code maps to ComComponentError, which
        /// the client sees as BufferFull with a communication message, and bInitDone stays
        /// unchanged.
        /// </summary>
        private LastErrorType DoTerminateDriver()
        {
            if (o_WpcEndSession != null)
            {
                RETURN_CODE e = o_WpcEndSession();
                if (e != RETURN_CODE.RETURN_OK)
                {
                    return LastErrorType.ComComponentError;
                }

                bInitDone = false;

                return LastErrorType.NoneError;
            }

            return LastErrorType.UnsupportedCommand;
        }

		// I/S IN
		public void i_Abort (Command cmd, Action<Response> rd)
		{
            if (cmd.getCommandName() != commandNameType.AbortE)
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.Abort"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }
            
            // Abort has no empty-queue check, so it is accepted while other transactions are
            // pending. Clearing canBeQueued then keeps queueable commands from joining until execQ
            // is empty again.
            canBeQueued = false;

            LastErrorType err;
        
            // Create a transactionInternal for this command with a command Cmd with tag [-3][performAbort]
            TransactionInternal tq = new TransactionInternal(cmd, rd);              // create internal transaction
            // A non-command tag is negated here, the same rule i_Response uses when it removes the
            // finished transaction, so both places compute the same key. Example: a command tag 5
            // is stored under 5, and a non-command tag 5 under -5.
            execQ.Add(tq.Tag.getTagType() == tagIdType.CommandTag ? tq.Tag.getTagNumber() : -tq.Tag.getTagNumber(), tq);
            // i_WpcAborted later posts the driver's abort result under tag -3. The sub-transaction
            // registered here with that tag is what those responses find.
            Command cmd1 = new Command(-3, Vallerix.Cmm.Server.Interface.commandNameType.AbortE);
            tq.Tags.Add(cmd1.getTag().getTagNumber(), new Transaction(cmd1));       // add command


            // If the request fails at once, the error and Complete are pushed through i_Response
            // under tag -3. It relays them to rd with the client's tag and retires the
            // transaction. On success the transaction waits for i_WpcAborted.
            err = DoAbort();
            if (err != LastErrorType.NoneError)
            {
                i_Response(GenerateErrorResponse(cmd1.getTag(), err, "ServerIpp.Server.WPCServerManager.Abort"));

                i_Response(new CompleteResponse(cmd1.getTag().getTagNumber(), cmd1.getTag().getTagType()));
            }
		}
				
		//async results
		private LastErrorType DoAbort()
		{
            // Needs an open session; any non-OK driver code becomes GenericDrvError.
            if (bInitDone == false)
                return LastErrorType.InitNeverDone;
				
			if (o_WpcAbort != null)
			{
				RETURN_CODE e = o_WpcAbort();
				if (e != RETURN_CODE.RETURN_OK)
				{
					return LastErrorType.GenericDrvError;
				}
				
				return LastErrorType.NoneError;
			}
			
			return LastErrorType.UnsupportedCommand;
		}
		
		// I/S IN
		public void i_Home (Command cmd, Action<Response> rd)
		{

            if (cmd.getCommandName() != commandNameType.Home)
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.Home"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }

            
            // Home needs an empty queue and, once accepted, stays in execQ until i_WpcHomeStatus
            // delivers Complete for tag -1. Until then every non-queueable command is refused and
            // queueable ones cannot join, because canBeQueued was cleared.
            if (execQ.Count == 0)
            {
                canBeQueued = false;

                LastErrorType err;
            
                // Create a transactionInternal for this command with a command Cmd with tag [-1][performHome]
                TransactionInternal tq = new TransactionInternal(cmd, rd);              // create internal transaction
                execQ.Add(tq.Tag.getTagNumber(), tq);
                Command cmd1 = new Command(-1, Vallerix.Cmm.Server.Interface.commandNameType.Home);
                tq.Tags.Add(cmd1.getTag().getTagNumber(), new Transaction(cmd1));       // add command

                // An immediate failure takes the same path as the driver's later answer, through
                // i_Response with tag -1, so the transaction is removed in the same way.
                err = DoHome();
                if (err != LastErrorType.NoneError)
                {
                    i_Response(GenerateErrorResponse(cmd1.getTag(), err, "ServerIpp.Server.WPCServerManager.Home"));

                    i_Response(new CompleteResponse(cmd1.getTag().getTagNumber(), cmd1.getTag().getTagType()));
                }
            }
            else
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.WPCServerManager.Home"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
            }
		}
		
				
		//async results
		private LastErrorType DoHome()
		{
            // Needs an open session. A non-OK code maps to UnableToDoHome, which reaches the
            // client as ErrorDuringHome.
            if (bInitDone == false)
                return LastErrorType.InitNeverDone;
				
			if (o_WpcHome != null)
			{
				RETURN_CODE e = o_WpcHome();
				if (e != RETURN_CODE.RETURN_OK)
				{
					return LastErrorType.UnableToDoHome;
				}
				
				return LastErrorType.NoneError;
			}
			
			return LastErrorType.UnsupportedCommand;
		}

        // I/S IN
        public void i_GoTo (Command cmd, Action<Response> rd)
		{
            if (cmd.getCommandName() != Vallerix.Cmm.Server.Interface.commandNameType.GoTo)
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.GoTo"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }
                        
            // The command name can match while the object is not a GoToCommand; this cast check
            // answers BadProperty and Complete in that case.
            GoToCommand gtc = cmd as GoToCommand;
            if (gtc == null)
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.GoTo"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }
            
            // GoTo may join a pending queue. Its only sub-tag is the client's own tag, which the
            // driver also receives as the move identifier and echoes back to i_WpcGoTo. Example:
            // GoTo with tag 12 stores execQ[12] with Tags {12}, and i_WpcGoTo(12, EOM_END, p)
            // closes it.
            if (execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();
            

                LastErrorType err;
            
                TransactionInternal tq = new TransactionInternal(cmd, rd);              // create internal transaction
                execQ.Add(tq.Tag.getTagNumber(), tq);
                tq.Tags.Add(cmd.getTag().getTagNumber(), new Transaction(cmd));       // add command

                // X, Y and Z go into a tCmcPosition unchanged, with no range check here. The
                // driver's RETURN_INVALID_REQUEST comes back as NotValidRequest.
                err = DoGotoXYZ(gtc.getX(), gtc.getY(), gtc.getZ(), gtc.getTag().getTagNumber());
                if (err != LastErrorType.NoneError)
                {
                    // Early errors go through i_Response, so the transaction just added is removed
                    // from execQ instead of staying there.
                    i_Response(GenerateErrorResponse(cmd.getTag(), err, "ServerIpp.Server.WPCServerManager.GoTo"));

                    i_Response(new CompleteResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType()));
                }
            }
            else
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(gtc.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.WPCServerManager.GoTo"));
                    rd.Invoke(new Response(gtc.getTag(), responseNameType.Complete));
                }
            }
        }

		//async results
		private LastErrorType DoGotoXYZ (Double x, Double y, Double z, Int32 tag)
		{
            // Returns InitNeverDone before any driver call when no session is open;
            // GenerateErrorResponse reports that as IllegalCommand. Otherwise OK maps to
            // NoneError, RETURN_INVALID_REQUEST to NotValidRequest, and any other code to
            // GenericDrvError.
            if (bInitDone == false)
                return LastErrorType.InitNeverDone;

			if (o_WpcGoTo != null)
			{
                RETURN_CODE wpc_e = o_WpcGoTo(tag, new tCmcPosition() { X = x, Y = y, Z = z });
                if (wpc_e == RETURN_CODE.RETURN_OK)
				{
					return LastErrorType.NoneError;
				}

                if (wpc_e == RETURN_CODE.RETURN_INVALID_REQUEST)
                {
                    return LastErrorType.NotValidRequest;
                }
				
				return LastErrorType.GenericDrvError;
			}
			
			return LastErrorType.UnsupportedCommand;

		}

		// I/S IN
		public void i_PtMeas (Command cmd, Action<Response> rd)
		{		    
            if (cmd.getCommandName() != commandNameType.PtMeas)
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.PtMeas"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }

            // PtMeas is admitted and tracked like GoTo: the client tag is both the execQ key and
            // the only sub-tag. It is passed to the driver, so i_WpcPtMeas can return points under
            // it.
            PtMeasCommand pmc = cmd as PtMeasCommand;
            if (pmc == null)
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.PtMeas"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }
            
            if (execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();
            
                LastErrorType err;
            
                TransactionInternal tq = new TransactionInternal(cmd, rd);              // create internal transaction
                execQ.Add(tq.Tag.getTagNumber(), tq);
                tq.Tags.Add(cmd.getTag().getTagNumber(), new Transaction(cmd));       // add command

                // The coordinates go to the driver unchanged. Measured points come back later
                // through i_WpcPtMeas, possibly in several MEAS_RESPONSE batches before the final
                // status.
                err = DoMeasXYZ(pmc.getX(), pmc.getY(), pmc.getZ(), pmc.getTag().getTagNumber());
                if (err != LastErrorType.NoneError)
                {
                    i_Response(GenerateErrorResponse(cmd.getTag(), err, "ServerIpp.Server.WPCServerManager.PtMeas"));

                    i_Response(new CompleteResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType()));
                }
            }
            else
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(pmc.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.WPCServerManager.PtMeas"));
                    rd.Invoke(new Response(pmc.getTag(), responseNameType.Complete));
                }
            }

		}
		
		//async results
		private LastErrorType DoMeasXYZ (Double x, Double y, Double z, Int32 tag)
		{
            // Same session check and result mapping as DoGotoXYZ.
            if (bInitDone == false)
                return LastErrorType.InitNeverDone;

			if (o_WpcPtMeas != null)
			{
                RETURN_CODE wpc_e = o_WpcPtMeas(tag, new tCmcPosition() {X = x, Y = y, Z = z });

                if (wpc_e == RETURN_CODE.RETURN_OK)
                {
                    return LastErrorType.NoneError;
                }

                if (wpc_e == RETURN_CODE.RETURN_INVALID_REQUEST)
                {
                    return LastErrorType.NotValidRequest;
                }

                return LastErrorType.GenericDrvError;
			}
			
			return LastErrorType.UnsupportedCommand;
		}

		// I/S IN
		public void i_EnableUser (Command cmd, Action<Response> rd)
		{
            if (cmd.getCommandName() != commandNameType.EnableUser)
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.EnableUser"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }

            // The user mode is already active, so Complete is sent without contacting the driver.
            // A value of -1 does not take this shortcut, so after an error both EnableUser and
            // DisableUser retry the mode change.
            if (isUserEnabled == 1)
            {
                if (rd != null)
                {
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }

            if (execQ.Count == 0)
            {
                canBeQueued = false;

                LastErrorType err;

                // Enabling the user means leaving automatic mode, so the mode is set with Auto
                // false.
                err = DoSetAutoMode(false);

                if (rd != null)
                {
                    if (err != LastErrorType.NoneError)
                    {
                        rd.Invoke(GenerateErrorResponse(cmd.getTag(), err, "ServerIpp.Server.WPCServerManager.EnableUser"));
                        // After a failed change the actual mode is unknown, so -1 is stored rather
                        // than the previous state.
                        isUserEnabled = -1;
                    }
                    else
                    {
                        isUserEnabled = 1;
                    }
                    rd.Invoke(new CompleteResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType()));
                }
            }
            else
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.WPCServerManager.EnableUser"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
            }
		}
		
		// I/S IN
		public void i_DisableUser (Command cmd, Action<Response> rd)
		{
            if (cmd.getCommandName() != commandNameType.DisableUser)
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.DisableUser"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }

            // 0 means CNC mode is already active. It is also the field's starting value, so this
            // shortcut applies before any mode change has happened.
            if (isUserEnabled == 0)
            {
                if (rd != null)
                {
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }

            if (execQ.Count == 0)
            {
                canBeQueued = false;

                LastErrorType err;

                // Disabling the user returns the machine to automatic CNC mode.
                err = DoSetAutoMode(true);

                if (rd != null)
                {
                    if (err != LastErrorType.NoneError)
                    {
                        rd.Invoke(GenerateErrorResponse(cmd.getTag(), err, "ServerIpp.Server.WPCServerManager.DisableUser"));
                        isUserEnabled = -1;
                    }
                    else
                    {
                        isUserEnabled = 0;
                    }
                    rd.Invoke(new CompleteResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType()));
                }
            }
            else
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.WPCServerManager.DisableUser"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
            }
        }
		
		//async results
		private LastErrorType DoSetAutoMode(Boolean Auto)
		{
            // Chooses the mode from Auto and the current tool. Auto gives CM_002_CNC for every
            // tool. Otherwise a TOOL_TACTILE tool gives CM_009_MANUAL and any other tool
            // CM_001_JOYSTICK. Example: with tool TOOL_TACTILE, EnableUser calls this with Auto
            // false and sends CM_009_MANUAL.
            if (bInitDone == false)
                return LastErrorType.InitNeverDone;
				
			if (o_WpcSetMode != null)
			{
                RETURN_CODE e2;
                // joystick mode can not be activated if a touchprobe is selected
                if (Auto)
                {
                    if (tool == ToolTypes.TOOL_TACTILE)
                        e2 = o_WpcSetMode(CMM_MODES.CM_002_CNC);
                    else
                        e2 = o_WpcSetMode(CMM_MODES.CM_002_CNC);
                }
                else if (tool == ToolTypes.TOOL_TACTILE)
                    e2 = o_WpcSetMode(CMM_MODES.CM_009_MANUAL);
                else
                    e2 = o_WpcSetMode(CMM_MODES.CM_001_JOYSTICK);

                if (e2 == RETURN_CODE.RETURN_OK)
				{
					return LastErrorType.NoneError;
				}

                // RETURN_INVALID_REQUEST maps to NotValidRequest in both directions. Any other
                // failure names the direction that was tried: AutoModeSetFail or JogModeSetFail.
                if (e2 == RETURN_CODE.RETURN_INVALID_REQUEST)
                {
                    return LastErrorType.NotValidRequest;
                }

                if (Auto)
                {
                    return LastErrorType.AutoModeSetFail;
                }
				
				return LastErrorType.JogModeSetFail;
			}
			
			return LastErrorType.UnsupportedCommand;
		}

        // I/S IN
        public void i_SetTool(Command cmd, Action<Response> rd)
        {
		    // Tool is the property group name passed to DoEnumAllProp. The driver's list of
		    // properties in that group decides which members of the command's tool object are
		    // copied to it.
		    const String s = "Tool";

            if (cmd.getCommandName() != commandNameType.SetTool)
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.SetTool"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }

            SetToolCommand stc = cmd as SetToolCommand;
            if (stc == null)
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.SetTool"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }

            // SetTool needs an idle queue and runs synchronously, replying straight to rd. It
            // first pushes the tool's property values, then sends the tool record itself, and
            // updates the tool field only if the driver accepts that record.
            if (execQ.Count == 0)
            {
                canBeQueued = false;

                Response err = null;

                // get tool info
                LastErrorType err1;
                Vallerix.Cmm.Driver.Interface.v400.tProperty[] t_tool = null;
                // If the driver cannot list the Tool properties, err is set and both later steps
                // are skipped, so the driver receives neither the values nor the tool record.
                err1 = DoEnumAllProp(s, ref t_tool);
                if (err1 != LastErrorType.NoneError)
                {
                    err = GenerateErrorResponse(cmd.getTag(), err1, "ServerIpp.Server.WPCServerManager.SetTool");
                    Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId,
                        "ServerIpp.Server.WPCServerManager.SetTool: Error driver.EnumAllProp("
                        + s + ")");
                }
                if (err == null)
                {
                    string value;
                    // store old values first
                    foreach (var val in t_tool)
                    {
                        PropertyInfo pI = null;
                        Property prop = null;
                        value = null;
                        // Each driver property name is looked up on the tool object, and only a
                        // found, writable property is read and forwarded. A name that cannot be
                        // found is traced, a read-only property is skipped without a trace, and a
                        // failed DoSetProp is only traced. None of these stop the loop or produce
                        // a client error.
                        tResponse resp = stc.getTool().FindProp(null, val.Name, ref pI, ref prop);
                        if (resp.Code >= 0)
                        {
                            if (pI != null && pI.CanWrite)
                            {
                                resp = stc.getTool().GetProp(null, val.Name, ref value);
                                if (resp.Code >= 0)
                                {
                                    err1 = DoSetProp(val.Name, value);
                                    if (err1 != LastErrorType.NoneError)
                                    {
                                        Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId,
                                            "ServerIpp.Server.WPCServerManager.SetTool: Error driver.SetProp("
                                            + val.Name + ", " + value + ")");
                                    }
                                }
                                else
                                {
                                    Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId,
                                        "ServerIpp.Server.WPCServerManager.SetTool: Error tool.GetProp("
                                        + val.Name + ")");
                                }
                            }
                        }
                        else
                        {
                            Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId,
                                "ServerIpp.Server.WPCServerManager.SetTool: Error tool.FindProp("
                                + val.Name + ")");
                        }
                    }
                }

                // update new values
                if (err == null)
                {
                    // The tool record is sent after the single properties; its failure is the only
                    // error from this stage that reaches the client.
                    tTool wpc_t = stc.getTool().getWpcTool();	// wpc param from Ktool
                    err1 = DoSetTool (wpc_t);
                    if (err1 != LastErrorType.NoneError)
                    {
                        err = GenerateErrorResponse(cmd.getTag(), err1, "ServerIpp.Server.WPCServerManager.SetTool");
                    }
                    else
                    {
                        // ToolType is a string parsed by name into ToolTypes, and Enum.Parse
                        // throws ArgumentException when no member has that name. Example: ToolType
                        // TOOL_TACTILE sets tool to ToolTypes.TOOL_TACTILE, which later makes
                        // EnableUser ask for manual instead of joystick mode.
                        tool = (ToolTypes)Enum.Parse(typeof(ToolTypes), stc.getTool().ToolType);
                    }
                }


                // The client gets at most one error response, followed by Complete.
                if (rd != null)
                {
                    if (err != null)
                        rd.Invoke(err);

                    rd.Invoke(new CompleteResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType()));
                }
            }
            else
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.WPCServerManager.SetTool"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
            }
		}

		//async results
		private LastErrorType DoSetTool (tTool wpc_t)
		{
            // Needs an open session; any non-OK code becomes GenericDrvError.
            if (bInitDone == false)
                return LastErrorType.InitNeverDone;
				
			if (o_WpcSetTool != null)
			{
                RETURN_CODE e = o_WpcSetTool(wpc_t);
				if (e != RETURN_CODE.RETURN_OK)
				{
					return LastErrorType.GenericDrvError;
				}
				
				return LastErrorType.NoneError;
			}
			
			return LastErrorType.UnsupportedCommand;
		}

        /// <summary>
        /// These read-only accessors return state kept by the driver callbacks, the user-mode
        /// commands and SetTool.
        /// </summary>
        public bool ro_IsHomed()
        {
            return isHomed;
        }

        public ToolTypes ro_Tool()
        {
            return tool;
        }

        public int ro_IsUserEnabled()
        {
            return isUserEnabled;
        }
			
        /// <summary>
        /// Handles GetProp, SetProp, EnumAllProp and EnumProp synchronously. It may run while other
        /// transactions are pending if the queueing rule allows, but it never adds to execQ: the
        /// TransactionInternal only supplies the tag number used in GetProp and Enum responses.
        /// Each case stops at the first failing property, and a Complete follows in every case.
        /// </summary>
        public void i_Prop(Command cmd, Action<Response> rd)
		{
            if (execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();

                TransactionInternal tq = new TransactionInternal(cmd, rd);              // create internal transaction
                int tag = tq.Tag.getTagNumber();
                switch (cmd.getCommandName())
                {
                    case commandNameType.GetProp:
                        GetPropCommand gpc = cmd as GetPropCommand;
                        if (gpc == null)
                        {
                            if (rd != null)
                            {
                                rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.GetProp"));
                            }
                        }
                        else
                        {
                            LastErrorType err;
                            GetPropResponse gpr = new GetPropResponse(tag, tagIdType.CommandTag);         // create response
                            Response r1 = null;
                            Int32 i;
                            foreach (OneProperty p in gpc.Props)
                            {
                                // A property with no keys has no name to ask for, so it ends the
                                // loop with BadProperty.
                                if (p.Keys.Count > 0)
                                {
                                    string value = null;

                                    // KeysToString builds the single name used both for the driver
                                    // request and for the config cache.
                                    string name = p.KeysToString();

                                    err = DoGetProp(name, ref value);
                                    if (err != LastErrorType.NoneError)
                                    {
                                        r1 = GenerateErrorResponse(cmd.getTag(), err, "ServerIpp.Server.WPCServerManager.GetProp " + p.ToString());
                                    }
                                    else
                                    {
                                        // The reply string is typed for the client by trying
                                        // Int32, then Double, and otherwise leaving it as a
                                        // string. Example: 12 becomes Int32 12, 0.5 becomes Double
                                        // 0.5 when the current culture uses a dot as decimal
                                        // separator, and ON stays a string. Both TryParse calls
                                        // use the current culture.
                                        if (Int32.TryParse(value, out i))
                                        {
                                            OneProperty r = new OneProperty(p.Keys, new List<object>() { i });
                                            gpr.Props.Add(r);
                                        }
                                        else
                                        {
                                            Double d;
                                            if (Double.TryParse(value, out d))
                                            {
                                                OneProperty r = new OneProperty(p.Keys, new List<object>() { d });
                                                gpr.Props.Add(r);
                                            }
                                            else
                                            {
                                                OneProperty r = new OneProperty(p.Keys, new List<object>() { value });
                                                gpr.Props.Add(r);
                                            }
                                        }

                                        // check if the property is in memory and try to store it
                                        tResponse resp = config.SetProp(null, name, value);
                                        // Only RC_ERROR from config.SetProp ends the loop with an
                                        // error; any other code lets the property through with its
                                        // value already added to gpr.
                                        if (resp.Code == Vallerix.Cmm.Driver.Interface.v400.RETURN_CODES.RC_ERROR)
                                        {
                                            r1 = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.GetProp Error on config.SetProp("
                                                + name + ", " + value + ") message: " + resp.ErrorResponse.Text);
                                        }
                                    }
                                }
                                else
                                {
                                    r1 = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.GetProp");
                                }
                                // The first error ends the loop. Properties already added to gpr
                                // are then dropped, because the client receives r1 instead of gpr.
                                if (r1 != null)
                                {
                                    break;
                                }
                            }
                            if (rd != null)
                            {
                                if (r1 != null)
                                {
                                    rd.Invoke(r1);
                                }
                                else
                                {
                                    rd.Invoke(gpr);         // send response
                                }
                            }
                        }
                        break;
                    case commandNameType.SetProp:

                        // Values are sent as text: the DataToString output with every double quote
                        // removed. A quoted string value "abc" therefore reaches the driver and
                        // the config as abc.
                        SetPropCommand spc = cmd as SetPropCommand;
                        if (spc == null)
                        {
                            if (rd != null)
                            {
                                rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.SetProp"));
                            }
                        }
                        else
                        {
                            Response r1 = null;

                            foreach (OneProperty p in spc.Props)
                            {
                                if (p.Keys.Count > 0)
                                {
                                    string value = "";

                                    string name = p.KeysToString();
                                    value = p.DataToString().Replace("\"", "");

                                    if (r1 == null)
                                    {
                                        // The driver is written first and the config cache second,
                                        // even when the driver call failed. A config RC_ERROR then
                                        // overwrites the driver error in r1, so the client sees at
                                        // most one error, the later one.
                                        LastErrorType err = DoSetProp(name, value);
                                        if (err != LastErrorType.NoneError)
                                        {
                                            r1 = GenerateErrorResponse(cmd.getTag(), err, "ServerIpp.Server.WPCServerManager.SetProp " + p.ToString());
                                        }
                                        
                                        // check if the property is in memory and try to store it
                                        tResponse resp = config.SetProp(null, name, value);
                                        if (resp.Code == Vallerix.Cmm.Driver.Interface.v400.RETURN_CODES.RC_ERROR)
                                        {
                                            r1 = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.SetProp Error on config.SetProp("
                                                + name + ", " + value + ") message: " + resp.ErrorResponse.Text);
                                        }
                                    }
                                }
                                else
                                {
                                    r1 = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.SetProp");
                                }
                                if (r1 != null)
                                {
                                    break;
                                }
                            }
                            // A successful SetProp sends no property response, only the Complete
                            // after the switch.
                            if (r1 != null)
                            {
                                if (rd != null)
                                {
                                    rd.Invoke(r1);
                                }
                            }
                        }
                        break;

                    // For each named group, the driver's list is streamed back as one
                    // EnumPropResponse per property. These use the tag number of the created
                    // transaction and are sent before any error or the Complete.
                    case commandNameType.EnumAllProp:
                        EnumAllPropCommand eapc = cmd as EnumAllPropCommand;
                        if (eapc == null)
                        {
                            if (rd != null)
                            {
                                rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.EnumAllProp"));
                            }
                        }
                        else
                        {
                            LastErrorType err;
                            Response r1 = null;

                            foreach (OneProperty p in eapc.Props)
                            {
                                if (p.Keys.Count > 0)
                                {
                                    Vallerix.Cmm.Driver.Interface.v400.tProperty[] outProps = null;

                                    string name = p.KeysToString();

                                    err = DoEnumAllProp(name, ref outProps);
                                    if (err != LastErrorType.NoneError)
                                    {
                                        r1 = GenerateErrorResponse(cmd.getTag(), err, "ServerIpp.Server.WPCServerManager.EnumAllProp " + p.ToString());
                                    }
                                    else
                                    {
                                        foreach (var prop in outProps)
                                        {
                                            // one ENUM_PROP response for each property
                                            EnumPropResponse r = new EnumPropResponse(tag, prop.Name, prop.Type);
                                            rd.Invoke(r);
                                        }
                                    }
                                }
                                else
                                {
                                    r1 = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.EnumAllProp");
                                }
                                if (r1 != null)
                                {
                                    break;
                                }
                            }
                            if (rd != null && r1 != null)
                            {
                                rd.Invoke(r1);
                            }
                        }
                        break;

                    // Streams results like EnumAllProp but through DoEnumProp. Responses already
                    // sent for earlier groups stay sent when a later group fails.
                    case commandNameType.EnumProp:
                        EnumPropCommand epc = cmd as EnumPropCommand;
                        if (epc == null)
                        {
                            if (rd != null)
                            {
                                rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.EnumProp"));
                            }
                        }
                        else
                        {
                            LastErrorType err;
                            Response r1 = null;
                            foreach (OneProperty p in epc.Props)
                            {
                                if (p.Keys.Count > 0)
                                {
                                    Vallerix.Cmm.Driver.Interface.v400.tProperty[] outProps = null;
                                    string name = p.KeysToString();

                                    err = DoEnumProp(name, ref outProps);
                                    if (err != LastErrorType.NoneError)
                                    {
                                        r1 = GenerateErrorResponse(cmd.getTag(), err, "ServerIpp.Server.WPCServerManager.EnumProp " + p.ToString());
                                    }
                                    else
                                    {
                                        foreach (var prop in outProps)
                                        {
                                            // one ENUM_PROP response for each property
                                            EnumPropResponse r = new EnumPropResponse(tag, prop.Name, prop.Type);
                                            rd.Invoke(r);
                                        }
                                    }
                                }
                                else
                                {
                                    r1 = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.EnumProp");
                                }
                                if (r1 != null)
                                {
                                    break;
                                }
                            }
                            if (rd != null && r1 != null)
                            {
                                rd.Invoke(r1);
                            }
                        }
                        break;
                    // Any other command name reaching this method is refused with BadProperty and
                    // still receives the Complete below.
                    default:
                        if (rd != null)
                        {
                            rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.Prop"));
                        }
                        break;
                }
                // Complete is sent in every case, including failed casts and errors, and closes
                // the client's transaction.
                rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
            }
            else
            {
                // Refused because a pending transaction cannot be joined: either the queue holds a
                // non-queueable command or this command cannot be queued.
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.WPCServerManager.Prop"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
            }
		}

		//async results
        private LastErrorType DoGetProp(String name, ref String value)
		{
			// The property helpers do not check bInitDone, so property access works before
			// StartSession whenever a handler is attached. A non-OK code becomes GenericDrvError,
			// and a missing handler UnsupportedCommand.
			if (o_WpcGetProp != null)
			{
				RETURN_CODE e = o_WpcGetProp (name, ref value);
				if (e != RETURN_CODE.RETURN_OK)
				{
					return LastErrorType.GenericDrvError;
				}
				
				return LastErrorType.NoneError;
			}
			
			return LastErrorType.UnsupportedCommand;
		}
		
		//async results
        private LastErrorType DoSetProp(String name, String value)
		{
			// The value travels as text; this helper only maps the driver's code, like DoGetProp.
			if (o_WpcSetProp != null)
			{
				RETURN_CODE e = o_WpcSetProp (name, value);
				if (e != RETURN_CODE.RETURN_OK)
				{
					return LastErrorType.GenericDrvError;
				}
				
				return LastErrorType.NoneError;
			}
			
			return LastErrorType.UnsupportedCommand;
		}
		
		
		//async results
        private LastErrorType DoEnumAllProp(String name, ref Vallerix.Cmm.Driver.Interface.v400.tProperty[] props)
		{
			// The handler fills props through ref. Callers read it only after NoneError, so its
			// contents after a failure are never used.
			if (o_WpcEnumAllProp != null)
			{
				RETURN_CODE e = o_WpcEnumAllProp (name, ref props);
				if (e != RETURN_CODE.RETURN_OK)
				{
					return LastErrorType.GenericDrvError;
				}
				
				return LastErrorType.NoneError;
			}
			
			return LastErrorType.UnsupportedCommand;
		}

        private LastErrorType DoEnumProp(String name, ref Vallerix.Cmm.Driver.Interface.v400.tProperty[] props)
        {
            // Same mapping as DoEnumAllProp, but the driver decides through its own handler which
            // properties a name lists.
            if (o_WpcEnumProp != null)
            {
				RETURN_CODE e = o_WpcEnumProp (name, ref props);
				if (e != RETURN_CODE.RETURN_OK)
				{
					return LastErrorType.GenericDrvError;
				}
				
				return LastErrorType.NoneError;
			}
			
			return LastErrorType.UnsupportedCommand;
		}
		
        /// <summary>
        /// Requests to the driver side. Each Do* helper raises one of these and reads its return
        /// value, and with no subscriber the helper returns UnsupportedCommand instead.
        /// </summary>
        public event Action o_WpcStart;
        public event Action o_WpcStop;
        public event Func<bool> o_WpcStartSession;
        public event Func<RETURN_CODE> o_WpcEndSession;
        public event Func<RETURN_CODE> o_WpcAbort;
        public event Func<RETURN_CODE> o_WpcHome;
        public event Func<CMM_MODES, RETURN_CODE> o_WpcSetMode;
        /// <summary>
        /// GoTo and PtMeas pass the client tag, so the driver can echo it to i_WpcGoTo and
        /// i_WpcPtMeas and the responses reach the right transaction.
        /// </summary>
        public event Func<Int32, tCmcPosition, RETURN_CODE > o_WpcGoTo;
        public event Func<Int32, tCmcPosition, RETURN_CODE> o_WpcPtMeas;
        public event Func<String, String, RETURN_CODE> o_WpcSetProp;
        /// <summary>
        /// FuncRefStr and FuncRefProp handlers return data through a ref parameter next to their
        /// RETURN_CODE, as DoGetProp, DoEnumProp and DoControllerSend expect.
        /// </summary>
        public event FuncRefStr o_WpcGetProp;
        public event FuncRefProp o_WpcEnumProp;
        public event FuncRefProp o_WpcEnumAllProp;
        public event Func<tTool, RETURN_CODE> o_WpcSetTool;
        public event Func<tCalibrationConfig, RETURN_CODE> o_WpcCalibrate;
        public event Func<tCalibrationConfig, RETURN_CODE> o_WpcQualify;
        public event Func<tAlignment, RETURN_CODE> o_WpcAlignTool;
        public event FuncRefStr o_WpcControllerSend;

        #region IWPCServerManager Members


        /// <summary>
        /// Mirrors the mode reported by the driver into isUserEnabled, so EnableUser and
        /// DisableUser can skip redundant changes. Joystick or manual gives 1, CNC gives 0, and any
        /// other mode gives -1.
        /// </summary>
        public void i_WpcModeChanged(CMM_MODES mode)
        {
            if (mode == CMM_MODES.CM_001_JOYSTICK || mode == CMM_MODES.CM_009_MANUAL)
                isUserEnabled = 1;
            else
                if (mode == CMM_MODES.CM_002_CNC || mode == CMM_MODES.CM_002_CNC)
                    isUserEnabled = 0;
                else
                    isUserEnabled = -1;
        }

        /// <summary>
        /// Wraps the position into an event response in which every numeric field except X, Y and Z
        /// is zero. Nothing is built when there is no subscriber.
        /// </summary>
        public void i_WpcActualPosition(tCmcPosition position)
        {
            if (o_ActualPosition != null)
            {
                o_ActualPosition(new PtMeasEResponse(false, false, false, false, false, false,
                    true, true, true, 0, 0, 0, 0, 0, 0, 0, 0, position.X, position.Y, position.Z));
            }
        }

        /// <summary>
        /// Translates a controller error code into an EventTag error response with tag 0 for
        /// o_Status. The three control codes share one message, the three axis-lag codes share
        /// another, and unknown codes become ErrorProcessingMethod. CMM_ERROR_OK is also sent, as
        /// an error response named Unknown.
        /// </summary>
        public void i_WpcError(CMM_ERROR cmmError)
        {
            if (o_Status != null)
            {
                switch (cmmError)
                {
                    case CMM_ERROR.CMM_ERROR_OK:
                        o_Status(new ErrorResponse(0, Vallerix.Cmm.Server.Interface.tagIdType.EventTag, errorNameType.Unknown, ""));
                        break;
                    case CMM_ERROR.CMM_ERROR_POWERON:
                        o_Status(new ErrorResponse(0, Vallerix.Cmm.Server.Interface.tagIdType.EventTag, errorNameType.MachineInErrorState, ""));
                        break;
                    case CMM_ERROR.CMM_ERROR_EMERGENCY:
                        o_Status(new ErrorResponse(0, Vallerix.Cmm.Server.Interface.tagIdType.EventTag, errorNameType.EmergencyStop, ""));
                        break;
                    case CMM_ERROR.CMM_ERROR_NOTRUNNING:
                        o_Status(new ErrorResponse(0, Vallerix.Cmm.Server.Interface.tagIdType.EventTag, errorNameType.MachineInErrorState, ""));
                        break;
                    case CMM_ERROR.CMM_ERROR_REQUEST:
                        o_Status(new ErrorResponse(0, Vallerix.Cmm.Server.Interface.tagIdType.EventTag, errorNameType.IllegalCommand, ""));
                        break;
                    case CMM_ERROR.CMM_ERROR_RANGE:
                        o_Status(new ErrorResponse(0, Vallerix.Cmm.Server.Interface.tagIdType.EventTag, errorNameType.ArgumentOutOfRange, ""));
                        break;
                    case CMM_ERROR.CMM_ERROR_CONTROL:
                    case CMM_ERROR.CMM_ERROR_CONTROL2:
                    case CMM_ERROR.CMM_ERROR_CONTROL3:
                        o_Status(new ErrorResponse(0, Vallerix.Cmm.Server.Interface.tagIdType.EventTag, errorNameType.ControllerCommFailure, "Control position error"));
                        break;
                    case CMM_ERROR.CMM_ERROR_AXISLAG:
                    case CMM_ERROR.CMM_ERROR_AXISLAG2:
                    case CMM_ERROR.CMM_ERROR_AXISLAG3:
                        o_Status(new ErrorResponse(0, Vallerix.Cmm.Server.Interface.tagIdType.EventTag, errorNameType.ControllerCommFailure, "Axis counter error"));
                        break;
                    default:
                        o_Status(new ErrorResponse(0, Vallerix.Cmm.Server.Interface.tagIdType.EventTag, errorNameType.ErrorProcessingMethod, "Generic controller error"));
                        break;
                }
            }
            // Runs for every code, including CMM_ERROR_OK, and whether or not anyone subscribed.
            // The user-mode state stays unknown until the next mode report or mode command.
            isUserEnabled = -1;
            return;
        }

        public void i_WpcKeyPressed(string keyName)
        {
            Response r = new KeyPressEResponse(keyName);
            if (o_KeyPressed != null)
            {
                o_KeyPressed(r);
            }
        }

        public void i_WpcHomeStatus(CMM_HOME_STATUS cmmStatus)
        {
            // This Command only supplies tag -1, the sub-tag i_Home registered. i_Response uses it
            // to find the Home transaction and relabels the responses with the client's tag.
            Command cmd = new Command(-1, commandNameType.Home);
            switch (cmmStatus)
            {
                // Each final status sends its error before Complete, because Complete removes the
                // transaction and an error sent after it would find nothing to attach to.
                case CMM_HOME_STATUS.CMM_HOME_ERROR:
                    {
                        // fake response, only for internal tag. The real response will be sent to driver client as response to home command
                        i_Response(new ErrorResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType(),
                            errorNameType.ErrorDuringHome, "ServerIpp.Server.WPCServerManager.Home"));
                        i_Response(new CompleteResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType()));
                        isHomed = false;
                        break;
                    }
                case CMM_HOME_STATUS.CMM_HOME_FINISH:
                    // fake response, only for internal tag. The real response will be sent to driver client as response to home command
                    i_Response(new CompleteResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType()));
                    isHomed = true;
                    break;

                case CMM_HOME_STATUS.CMM_HOME_ABORT:
                    // fake response, only for internal tag. The real response will be sent to driver client as response to home command
                    i_Response(new ErrorResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType(), errorNameType.TransactionAborted, "ServerIpp.Server.WPCServerManager.Home"));
                    i_Response(new CompleteResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType()));
                    isHomed = false;
                    break;
                // BUSY is an interim state: no response is sent, the transaction stays open and
                // isHomed is cleared.
                case CMM_HOME_STATUS.CMM_HOME_BUSY:
                    isHomed = false;
                    break;
                default:
                    // fake response, only for internal tag. The real response will be sent to driver client as response to home command
                    i_Response(new ErrorResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType(), errorNameType.ErrorDuringHome, "ServerIpp.Server.WPCServerManager.Home"));
                    i_Response(new CompleteResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType()));
                    isHomed = false;
                    break;
            }
            return;
        }


        public void i_WpcGoTo(Int32 tag, EOM_STATUS sts, tCmcPosition point)
        {
            // Ends the GoTo transaction whose tag the driver echoes. A tag that matches no pending
            // transaction makes i_Response drop these responses, but the o_GoTo event is still
            // raised.
            switch (sts)
            {
                // BUSY and MORE already send Complete and retire the transaction, so later
                // statuses for the same tag find no transaction in i_Response.
                case EOM_STATUS.EOM_BUSY:
                case EOM_STATUS.EOM_MORE:
                    // Abortable
                    i_Response(new Response(tag, tagIdType.CommandTag, responseNameType.Complete));
                    return;
                
                // End of move (the driver's EOM_OK) raises the o_GoTo event and completes the GoTo
                // with that tag; a jog-box point (tag 0) has no transaction.
                case EOM_STATUS.EOM_END:
                    if (o_GoTo != null)
                    {
                        o_GoTo(new GoToEResponse(false, false, false, false, false, false, true, true, true, 0, 0, 0, 0, 0, point.X, point.Y, point.Z));
                    }
                    i_Response(new Response(tag, tagIdType.CommandTag, responseNameType.Complete));
                    break;

                // Every failure status sends its error first and Complete second. EOM_ERROR and
                // EOM_ALARM map to ErrorProcessingMethod, EOM_LAG to ArgumentOutOfRange,
                // EOM_SFTYTO to MachineLimitEncountered and EOM_OT to TransactionAborted.
                case EOM_STATUS.EOM_ERROR:
                    // fake response, only for internal tag. The real response will be sent to driver client as response to goto command
                    i_Response(new ErrorResponse(tag, tagIdType.CommandTag, errorNameType.ErrorProcessingMethod, "ServerIpp.Server.WPCServerManager.GoTo: Unable to complete movement"));
                   
                    // fake response, only for internal tag. The real response will be sent to driver client as response to goto command
                    i_Response(new Response(tag, tagIdType.CommandTag, responseNameType.Complete));
                    break;

                case EOM_STATUS.EOM_LAG:
                    // fake response, only for internal tag. The real response will be sent to driver client as response to goto command
                    i_Response(new ErrorResponse(tag, tagIdType.CommandTag, errorNameType.ArgumentOutOfRange, "ServerIpp.Server.WPCServerManager.GoTo"));

                    // fake response, only for internal tag. The real response will be sent to driver client as response to goto command
                    i_Response(new Response(tag, tagIdType.CommandTag, responseNameType.Complete));
                    break;

                case EOM_STATUS.EOM_SFTYTO:
                    // fake response, only for internal tag. The real response will be sent to driver client as response to goto command
                    i_Response(new ErrorResponse(tag, tagIdType.CommandTag, errorNameType.MachineLimitEncountered, "ServerIpp.Server.WPCServerManager.GoTo"));
                    
                    // fake response, only for internal tag. The real response will be sent to driver client as response to goto command
                    i_Response(new Response(tag, tagIdType.CommandTag, responseNameType.Complete));
                    break;

                case EOM_STATUS.EOM_ALARM:
                    // fake response, only for internal tag. The real response will be sent to driver client as response to goto command
                    i_Response(new ErrorResponse(tag, tagIdType.CommandTag, errorNameType.ErrorProcessingMethod, "ServerIpp.Server.WPCServerManager.GoTo: Unable to complete movement"));

                    // fake response, only for internal tag. The real response will be sent to driver client as response to goto command
                    i_Response(new Response(tag, tagIdType.CommandTag, responseNameType.Complete));
                    break;

                case EOM_STATUS.EOM_OT:
                    // fake response, only for internal tag. The real response will be sent to driver client as response to goto command
                    i_Response(new ErrorResponse(tag, tagIdType.CommandTag, errorNameType.TransactionAborted, "ServerIpp.Server.WPCServerManager.GoTo"));

                    // fake response, only for internal tag. The real response will be sent to driver client as response to goto command
                    i_Response(new Response(tag, tagIdType.CommandTag, responseNameType.Complete));
                    break;

                // Unknown statuses send nothing and leave the transaction pending.
                default:
                    break;
            }

            
            return;
        }

        /// <summary>
        /// Delivers measured points to the PtMeas transaction with this tag, one response per
        /// point. All points are sent before any error or Complete, because Complete retires the
        /// transaction and later responses would be dropped.
        /// </summary>
        public void i_WpcPtMeas(Int32 tag, MEAS_STATUS sts, tProbePoint[] points)
        {
            switch (sts)
            {
                // An intermediate batch: the points are forwarded without a Complete, so the
                // transaction stays open for more batches and the final status.
                case MEAS_STATUS.MEAS_RESPONSE:
                    {       // this is a buffer with points
                        foreach (tProbePoint p in points)          // send all measure points
                        {
                            i_Response(new PtMeasOrGetResponse(tag,
                                false, true, false, false, false, false,        // page 4-34 CMM Driver Interface Specification Manual
                                true, true, true, 
                                0.0, p.I, p.J, p.K, 0.0, 0.0, 0.0, 0.0, 
                                p.X, p.Y, p.Z));
                        }
                        break;
                    }
                case MEAS_STATUS.MEAS_END:
                    // Here a null points array means there are no points, and only the Complete is
                    // sent.
                    if (points != null)
                    {
                        foreach (tProbePoint p in points)          // send all measure points
                        {
                            i_Response(new PtMeasOrGetResponse(tag,
                                false, true, false, false, false, false,
                                true, true, true, 
                                0.0, p.I, p.J, p.K, 0.0, 0.0, 0.0, 0.0, 
                                p.X, p.Y, p.Z));
                        }
                    }

                    i_Response(new Response(tag, tagIdType.CommandTag, responseNameType.Complete));
                    break;

                // The driver's MEAS_OK: the points go to the o_PtMeas event, then, as MEAS_END, to
                // the measurement with that tag, if one waits (a joystick point has none).
                case MEAS_STATUS.MEAS_POINT:
                    if (o_PtMeas != null)
                    {
                        foreach (tProbePoint p in points)          // send all measure points as events
                        {
                            o_PtMeas(new PtMeasEResponse(
                                false, true, false, false, false, false,
                                true, true, true,
                                0.0, p.I, p.J, p.K, 0.0, 0.0, 0.0, 0.0,
                                p.X, p.Y, p.Z));
                        }
                    }
                    goto case MEAS_STATUS.MEAS_END;

                case MEAS_STATUS.MEAS_ERROR:
                    if (points != null)
                    {
                        foreach (tProbePoint p in points)          // send all measure points
                        {
                            i_Response(new PtMeasOrGetResponse(tag,
                                false, true, false, false, false, false,
                                true, true, true, 
                                0.0, p.I, p.J, p.K, 0.0, 0.0, 0.0, 0.0, 
                                p.X, p.Y, p.Z));
                        }
                    }

                    // MEAS_ERROR reaches the client as ProbeNotArmed, after any points already
                    // collected.
                    i_Response(new ErrorResponse(tag, tagIdType.CommandTag, errorNameType.ProbeNotArmed, "ServerIpp.Server.WPCServerManager.PtMeas"));
                    i_Response(new Response(tag, tagIdType.CommandTag, responseNameType.Complete));
                    break;

                case MEAS_STATUS.MEAS_ABORT:
                    foreach (tProbePoint p in points)          // send all measure points
                    {
                        i_Response(new PtMeasOrGetResponse(tag,
                            false, true, false, false, false, false,
                            true, true, true, 
                            0.0, p.I, p.J, p.K, 0.0, 0.0, 0.0, 0.0, 
                            p.X, p.Y, p.Z));
                    }

                    i_Response(new ErrorResponse(tag, tagIdType.CommandTag, errorNameType.ErrorProcessingMethod, "ServerIpp.Server.WPCServerManager.PtMeas: Measure aborted"));
                    i_Response(new Response(tag, tagIdType.CommandTag, responseNameType.Complete));
                    break;

                // A measurement timeout sends the collected points and then
                // MachineLimitEncountered before Complete.
                case MEAS_STATUS.MEAS_TO:
                    foreach (tProbePoint p in points)          // send all measure points
                    {
                        i_Response(new PtMeasOrGetResponse(tag,
                            false, true, false, false, false, false,
                            true, true, true, 
                            0.0, p.I, p.J, p.K, 0.0, 0.0, 0.0, 0.0, 
                            p.X, p.Y, p.Z));
                    }
                    
                    i_Response(new ErrorResponse(tag, tagIdType.CommandTag, errorNameType.MachineLimitEncountered, "ServerIpp.Server.WPCServerManager.PtMeas"));
                    i_Response(new Response(tag, tagIdType.CommandTag, responseNameType.Complete));
                    break;

                // The safety timeout and the three axis-lag statuses share ErrorProcessingMethod
                // with an unable-to-complete message.
                case MEAS_STATUS.MEAS_SFTYTO:
                case MEAS_STATUS.MEAS_AXISLAG1:
                case MEAS_STATUS.MEAS_AXISLAG2:
                case MEAS_STATUS.MEAS_AXISLAG3:
                    {
                        foreach (tProbePoint p in points)          // send all measure points
                        {
                            i_Response(new PtMeasOrGetResponse(tag,
                                false, true, false, false, false, false,
                                true, true, true, 
                                0.0, p.I, p.J, p.K, 0.0, 0.0, 0.0, 0.0, 
                                p.X, p.Y, p.Z));
                        }
                        
                        i_Response(new ErrorResponse(tag, tagIdType.CommandTag, errorNameType.ErrorProcessingMethod, "ServerIpp.Server.WPCServerManager.PtMeas: Unable to complete measure"));
                        i_Response(new Response(tag, tagIdType.CommandTag, responseNameType.Complete));
                        break;
                    }
                // A stylus status sends no points, only TransactionAborted and then Complete.
                case MEAS_STATUS.MEAS_STYLUS:
                    {
                        i_Response(new ErrorResponse(tag, tagIdType.CommandTag, errorNameType.TransactionAborted, "ServerIpp.Server.WPCServerManager.PtMeas"));
                        i_Response(new Response(tag, tagIdType.CommandTag, responseNameType.Complete));
                        break;
                    }
                // Unknown statuses send nothing and leave the transaction open.
                default:
                    break;
            }
        }

        /// <summary>
        /// Free-text driver errors are passed to o_Error unchanged; no transaction or mode state
        /// changes.
        /// </summary>
        public void i_WpcUnexpectedError(string err)
        {
            if (o_Error != null)
            {
                o_Error(err);
            }
        }

        /// <summary>
        /// Routes every response that belongs to a pending transaction. It turns the response tag
        /// into the key form used for sub-tags, negated for non-command tags, and finds the first
        /// transaction whose Tags contain it. There it queues the response and relabels it with the
        /// client tag before handing it to rd. Example: Home from client tag 8 is execQ[8] with
        /// Tags {-1}; a Complete under -1 empties Tags, removes and disposes execQ[8], and reaches
        /// rd as Complete for tag 8. A response matching no transaction is dropped.
        /// </summary>
        public void i_Response(Response r)
        {
            int tag = r.getTag().getTagType() == tagIdType.CommandTag ? r.getTag().getTagNumber() : -r.getTag().getTagNumber();
            // Iterates over a copy of the values, because a Complete can remove the transaction
            // from execQ inside the loop, which would break an enumerator over the dictionary
            // itself.
            List<TransactionInternal> list = new List<TransactionInternal>(execQ.Values);
            foreach (TransactionInternal tq in list)
            {
                if (tq.Tags != null && tq.Tags.ContainsKey(tag))
                {
                    Action<Response> rd = tq.Rd;
                    tq.Responses.Enqueue(r);
                    // The tag object is changed in place before rd sees it. The local tag keeps
                    // the internal key, so the removal below still uses the sub-tag.
                    r.getTag().setTagNumber(tq.Tag.getTagNumber());
                    r.getTag().setTagType(tq.Tag.getTagType());

                    if (r.getResponseName() == responseNameType.Complete)
                    {
                        tq.Tags.Remove(tag);
                        // A transaction with several sub-tags stays pending until each one has
                        // received its own Complete.
                        if (tq.Tags.Count == 0)
                        {
                            OnCommandComplete(tq);
                            execQ.Remove(tq.Tag.getTagType() == tagIdType.CommandTag ? tq.Tag.getTagNumber() : -tq.Tag.getTagNumber());
                            tq.Dispose();
                        }
                    }

                    else if (r.getResponseName() == responseNameType.Error)
                    {
                        // HasError only records that an error passed through; the transaction
                        // stays open until its Complete.
                        tq.HasError = true;
                    }

                    if (rd != null)
                    {
                        rd(r);
                    }
                    // Only the first matching transaction receives the response. Home, Calibrate,
                    // Qualify and AlignTool all use sub-tag -1, but each needs an empty execQ to
                    // start, so at most one of them holds -1 at a time.
                    break;
                }
            }
        }

        /// <summary>
        /// Called with the finished transaction after its last sub-tag completes and before it is
        /// removed from execQ and disposed; its body is empty.
        /// </summary>
        private void OnCommandComplete(TransactionInternal t)
        {
        }

        /// <summary>
        /// Converts an internal error into a client ErrorResponse for the given tag, with the
        /// calling method's name plus a cause as text. Component and configuration-file problems
        /// share BufferFull, and session-state and generic errors share IllegalCommand. Most
        /// controller problems get ErrorProcessingMethod. UnsupportedCommand carries only the
        /// method name, and NotValidRequest always speaks of a Joystick/Auto change, also when it
        /// came from GoTo or PtMeas.
        /// </summary>
        private Response GenerateErrorResponse(Tag tag, LastErrorType errorCode, String inErrorCausingMethod)
        {
            Response response;
            switch (errorCode)
            {
                case LastErrorType.ComComponentError:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.BufferFull, inErrorCausingMethod + ": Driver component communication error");
                    break;
                case LastErrorType.MissingServerConfigFile:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.BufferFull, inErrorCausingMethod + ": Missing or bad Server ConfigManClass.Config file");
                    break;
                case LastErrorType.MissingDriverConfigFile:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.BufferFull, inErrorCausingMethod + ": Missing or bad Driver ConfigManClass.Config file");
                    break;
                case LastErrorType.MissingControlConfigFile:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.BufferFull, inErrorCausingMethod + ": Missing or bad Vallerix Control ConfigManClass.Config file");
                    break;

                case LastErrorType.ComunicationError:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.MachineInErrorState, inErrorCausingMethod + ": Error on Vallerix Control communication");
                    break;

                case LastErrorType.InitNeverDone:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.IllegalCommand, inErrorCausingMethod + ": Initialization never done");
                    break;

                case LastErrorType.InitAlreadyDone:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.IllegalCommand, inErrorCausingMethod + ": Initialization already done");				
                    break;

                case LastErrorType.PHNotPresent:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.MachineInErrorState, inErrorCausingMethod + ": PH not present or not configured");
                    break;

                case LastErrorType.Unknown_Control:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.ErrorProcessingMethod, inErrorCausingMethod + ": Unknown_Control : the controller type is unknown");
                    break;

                case LastErrorType.Control_Mismatch:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.ErrorProcessingMethod, inErrorCausingMethod + ": Control_Mismatch : current controller mismatches with configured type");
                    break;

                case LastErrorType.Interface_Error:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.ErrorProcessingMethod, inErrorCausingMethod + ": Interface_Error : generic interface error");
                    break;

                case LastErrorType.Runtime_Not_Running:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.ErrorProcessingMethod, inErrorCausingMethod + ": Runtime_Not_Running : controller firmware not running or not updated");
                    break;

                case LastErrorType.PowerOnFail:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.ErrorProcessingMethod, inErrorCausingMethod + ": Power-ON Fail : check controller error status");
                    break;

                case LastErrorType.AutoModeSetFail:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.ErrorProcessingMethod, inErrorCausingMethod + ": Unable to set controller in Auto mode");
                    break;

                case LastErrorType.JogModeSetFail:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.ErrorProcessingMethod, inErrorCausingMethod + ": Unable to set controller in Joystick mode");
                    break;

                case LastErrorType.NotValidRequest:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.ErrorProcessingMethod, inErrorCausingMethod + ": Unable to change Joystick/Auto mode");
                    break;

                case LastErrorType.ConfigFileError:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.ErrorProcessingMethod, inErrorCausingMethod + ": Error in .PMC configuration file");
                    break;
                case LastErrorType.WPCTimeout:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.ErrorProcessingMethod, inErrorCausingMethod + ": WPC Timeout");
                    break;
                case LastErrorType.UnableToDoHome:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.ErrorDuringHome, inErrorCausingMethod + ": Unable to do home procedure");
                    break;
                case LastErrorType.UnableToDoCalibrate:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.CustErrorDuringCalibrate, inErrorCausingMethod + ": Unable to do calibration procedure");
                    break;
                case LastErrorType.UnableToDoQualify:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.CustErrorDuringCalibrate, inErrorCausingMethod + ": Unable to do qualification procedure");
                    break;
                case LastErrorType.GenericDrvError:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.IllegalCommand, inErrorCausingMethod + ": Generic driver error");
                    break;
                case LastErrorType.GenericError:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.IllegalCommand, inErrorCausingMethod + ": Generic error");
                    break;
                case LastErrorType.UnsupportedCommand:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.BadProperty, inErrorCausingMethod);
                    break;
                // Reached by NoneError, ValueOutOfRange and NotAvailable, which have no case
                // above.
                default:
                    response = new ErrorResponse(tag.getTagNumber(), tag.getTagType(),
                        errorNameType.ErrorProcessingMethod, inErrorCausingMethod + ": Unable to initialize controller. Check if controller is powered and reset error status");
                    break;
            }
            return response;
        }



        public void i_Calibrate(Command cmd, Action<Response> rd)
        {
            if (cmd.getCommandName() != commandNameType.Calibrate)
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.Calibrate"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }

            CalibrateCommand cc = cmd as CalibrateCommand;
            if (cc == null)
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.Calibrate"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }

            if (execQ.Count == 0)
            {
                canBeQueued = false;

                LastErrorType err;

                // The calibration request always uses stem direction (0, 0, 1) and strategy 1.
                // Only the sphere diameter comes from the command, and without it the command is
                // refused before any transaction exists.
                tCalibrationConfig arg = new tCalibrationConfig();
                arg.Sphere.StemDirection.I = 0;
                arg.Sphere.StemDirection.J = 0;
                arg.Sphere.StemDirection.K = 1;
                arg.Sphere.Strategy = 1;
                if (cc.getHasSphereDiameter())
                {
                    arg.Sphere.Diameter = cc.getSphereDiameter();
                }
                else
                {
                    if (rd != null)
                    {
                        rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.CustErrorDuringCalibrate, "ServerIpp.Server.WPCServerManager.Calibrate: Parameter Sphere.Diameter/Radius is missing"));
                        rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                    }
                    return;
                }

                TransactionInternal tq = new TransactionInternal(cmd, rd);              // create internal transaction
                execQ.Add(tq.Tag.getTagNumber(), tq);
                // Once accepted, the transaction waits for i_WpcCalibrated, which answers under
                // this internal tag -1.
                Command cmd1 = new Command(-1, Vallerix.Cmm.Server.Interface.commandNameType.Calibrate);
                tq.Tags.Add(cmd1.getTag().getTagNumber(), new Transaction(cmd1));       // add command

                err = DoCalibrate(arg);
                if (err != LastErrorType.NoneError)
                {
                    i_Response(GenerateErrorResponse(cmd1.getTag(), err, "ServerIpp.Server.WPCServerManager.Calibrate"));

                    i_Response(new CompleteResponse(cmd1.getTag().getTagNumber(), cmd1.getTag().getTagType()));
                }
            }
            else
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.WPCServerManager.Calibrate"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
            }


        }


        /// <summary>
        /// Needs an open session. A non-OK code maps to UnableToDoCalibrate, which reaches the
        /// client as CustErrorDuringCalibrate.
        /// </summary>
        private LastErrorType DoCalibrate(tCalibrationConfig calibrationConfig)
        {
            if (bInitDone == false)
                return LastErrorType.InitNeverDone;

            if (o_WpcCalibrate != null)
            {
                RETURN_CODE e = o_WpcCalibrate(calibrationConfig);
                if (e != RETURN_CODE.RETURN_OK)
                {
                    return LastErrorType.UnableToDoCalibrate;
                }

                return LastErrorType.NoneError;
            }

            return LastErrorType.UnsupportedCommand;
        }


        public void i_Qualify(Command cmd, Action<Response> rd)
        {
            if (cmd.getCommandName() != commandNameType.Qualify)
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.Qualify"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }

            QualifyCommand qc = cmd as QualifyCommand;
            if (qc == null)
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.Qualify"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }

            if (execQ.Count == 0)
            {
                canBeQueued = false;

                LastErrorType err;

                // Qualification uses the same fixed stem direction and strategy as Calibrate, but
                // needs both the sphere diameter and the sphere center. If either is missing, the
                // command is refused before a transaction exists.
                tCalibrationConfig arg = new tCalibrationConfig();
                arg.Sphere.StemDirection.I = 0;
                arg.Sphere.StemDirection.J = 0;
                arg.Sphere.StemDirection.K = 1;
                arg.Sphere.Strategy = 1;
                if (qc.getHasSphereDiameter())
                {
                    arg.Sphere.Diameter = qc.getSphereDiameter();
                }
                else
                {
                    if (rd != null)
                    {
                        rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.CustErrorDuringCalibrate, "ServerIpp.Server.WPCServerManager.Qualify: Parameter Sphere.Diameter/Radius is missing"));
                        rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                    }
                    return;
                }

                if (qc.getHasSphereCenter())
                {
                    arg.Sphere.IsSphereCenterDefined = true;
                    // The sphere center's X, Y and Z values are stored in the I, J and K members
                    // of Center.
                    arg.Sphere.Center.I = qc.getSphereCenterX();
                    arg.Sphere.Center.J = qc.getSphereCenterY();
                    arg.Sphere.Center.K = qc.getSphereCenterZ();
                }
                else
                {
                    if (rd != null)
                    {
                        rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.CustErrorDuringCalibrate, "ServerIpp.Server.WPCServerManager.Qualify: Parameter Sphere.Center is missing"));
                        rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                    }
                    return;
                }

                TransactionInternal tq = new TransactionInternal(cmd, rd);              // create internal transaction
                execQ.Add(tq.Tag.getTagNumber(), tq);
                Command cmd1 = new Command(-1, Vallerix.Cmm.Server.Interface.commandNameType.Qualify);
                tq.Tags.Add(cmd1.getTag().getTagNumber(), new Transaction(cmd1));       // add command

                err = DoQualify(arg);
                if (err != LastErrorType.NoneError)
                {
                    i_Response(GenerateErrorResponse(cmd1.getTag(), err, "ServerIpp.Server.WPCServerManager.Qualify"));

                    i_Response(new CompleteResponse(cmd1.getTag().getTagNumber(), cmd1.getTag().getTagType()));
                }
            }
            else
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.WPCServerManager.Qualify"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
            }
        }


        /// <summary>
        /// Needs an open session. A non-OK code maps to UnableToDoQualify, also reported as
        /// CustErrorDuringCalibrate.
        /// </summary>
        private LastErrorType DoQualify(tCalibrationConfig calibrationConfig)
        {
            if (bInitDone == false)
                return LastErrorType.InitNeverDone;

            if (o_WpcQualify != null)
            {
                RETURN_CODE e = o_WpcQualify(calibrationConfig);
                if (e != RETURN_CODE.RETURN_OK)
                {
                    return LastErrorType.UnableToDoQualify;
                }

                return LastErrorType.NoneError;
            }

            return LastErrorType.UnsupportedCommand;
        }

        /// <summary>
        /// Answers the Calibrate transaction through internal tag -1. Complete is sent after the
        /// switch for every status, including CALIB_BUSY, so a busy report also ends the
        /// transaction. On CALIB_FINISH the client first receives sigma and the fitted sphere
        /// center.
        /// </summary>
        public void i_WpcCalibrated(CALIB_RETURN_CODE status, tCalibrationResult result)
        {
            Command cmd1 = new Command(-1, Vallerix.Cmm.Server.Interface.commandNameType.Calibrate);
            switch (status)
            {
                case CALIB_RETURN_CODE.CALIB_ERROR:
                    i_Response(new ErrorResponse(cmd1.getTag().getTagNumber(), cmd1.getTag().getTagType(),
                        errorNameType.CustErrorDuringCalibrate, "ServerIpp.Server.WPCServerManager.Calibrate"));
                    break;
                case CALIB_RETURN_CODE.CALIB_FINISH:
                    i_Response(new CalibrateResponse(cmd1.getTag().getTagNumber(), result.SigmaValue,
                        result.SphereCenter.I, result.SphereCenter.J, result.SphereCenter.K));
                    break;
                case CALIB_RETURN_CODE.CALIB_ABORT:
                    i_Response(new ErrorResponse(cmd1.getTag().getTagNumber(), cmd1.getTag().getTagType(),
                        errorNameType.TransactionAborted, "ServerIpp.Server.WPCServerManager.Calibrate"));
                    break;
                case CALIB_RETURN_CODE.CALIB_BUSY:
                    break;
                default:
                    i_Response(new ErrorResponse(cmd1.getTag().getTagNumber(), cmd1.getTag().getTagType(),
                        errorNameType.CustErrorDuringCalibrate, "ServerIpp.Server.WPCServerManager.Calibrate"));
                    break;
            }
            i_Response(new CompleteResponse(cmd1.getTag().getTagNumber(), cmd1.getTag().getTagType()));
        }

        /// <summary>
        /// Works like i_WpcCalibrated, with Complete sent for every status including CALIB_BUSY. On
        /// CALIB_FINISH the response carries sigma, the tool offset and the machine and polynomial
        /// coefficient arrays.
        /// </summary>
        public void i_WpcQualified(CALIB_RETURN_CODE status, tCalibrationResult result)
        {
            Command cmd1 = new Command(-1, Vallerix.Cmm.Server.Interface.commandNameType.Qualify);
            switch (status)
            {
                case CALIB_RETURN_CODE.CALIB_ERROR:
                    i_Response(new ErrorResponse(cmd1.getTag().getTagNumber(), cmd1.getTag().getTagType(),
                        errorNameType.CustErrorDuringCalibrate, "ServerIpp.Server.WPCServerManager.Qualify"));
                    break;
                case CALIB_RETURN_CODE.CALIB_FINISH:
                    i_Response(new QualifyResponse(cmd1.getTag().getTagNumber(), result.SigmaValue,
                        result.ToolOffset.I, result.ToolOffset.J, result.ToolOffset.K,
                        result.MachineCoefficients.Array, result.PolynomialCoefficients.Array));
                    break;
                case CALIB_RETURN_CODE.CALIB_ABORT:
                    i_Response(new ErrorResponse(cmd1.getTag().getTagNumber(), cmd1.getTag().getTagType(),
                        errorNameType.TransactionAborted, "ServerIpp.Server.WPCServerManager.Qualify"));
                    break;
                case CALIB_RETURN_CODE.CALIB_BUSY:
                    break;
                default:
                    i_Response(new ErrorResponse(cmd1.getTag().getTagNumber(), cmd1.getTag().getTagType(),
                        errorNameType.CustErrorDuringCalibrate, "ServerIpp.Server.WPCServerManager.Qualify"));
                    break;
            }
            i_Response(new CompleteResponse(cmd1.getTag().getTagNumber(), cmd1.getTag().getTagType()));
        }

        public void i_AlignTool(Command cmd, Action<Response> rd)
        {
            if (cmd.getCommandName() != commandNameType.AlignTool)
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.AlignTool"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }

            AlignToolCommand atc = cmd as AlignToolCommand;
            if (atc == null)
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.Tool.AlignTool"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
                return;
            }

            if (execQ.Count == 0)
            {
                canBeQueued = false;

                // Alignment is sent only when the configuration marks a probe head as configured.
                // The command's alpha, beta and gamma become A, B and C of the request.
                if (config.Devices.ProbeHead.IsConfigured)
                {
                    LastErrorType err;

                    tAlignment arg = new tAlignment();
                    arg.A = atc.getAlpha();
                    arg.B = atc.getBeta();
                    arg.C = atc.getGamma();

                    TransactionInternal tq = new TransactionInternal(cmd, rd);              // create internal transaction
                    execQ.Add(tq.Tag.getTagNumber(), tq);
                    Command cmd1 = new Command(-1, Vallerix.Cmm.Server.Interface.commandNameType.AlignTool);
                    tq.Tags.Add(cmd1.getTag().getTagNumber(), new Transaction(cmd1));       // add command

                    err = DoAlign(arg);
                    if (err != LastErrorType.NoneError)
                    {
                        i_Response(GenerateErrorResponse(cmd1.getTag(), err, "ServerIpp.Server.WPCServerManager.AlignTool"));

                        i_Response(new CompleteResponse(cmd1.getTag().getTagNumber(), cmd1.getTag().getTagType()));
                    }
                }
                else
                {
                    // no probe head: nothing to align
                    if (rd != null)
                    {
                        // The client gets a bare Complete with no error, and no transaction or
                        // driver call takes place.
                        rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                    }
                }
            }
            else
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.WPCServerManager.AlignTool"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
            }
        }

        /// <summary>
        /// Needs an open session; any non-OK code becomes GenericDrvError.
        /// </summary>
        private LastErrorType DoAlign(tAlignment alignment)
        {
            if (bInitDone == false)
                return LastErrorType.InitNeverDone;

            if (o_WpcAlignTool != null)
            {
                RETURN_CODE e = o_WpcAlignTool(alignment);
                if (e != RETURN_CODE.RETURN_OK)
                {
                    return LastErrorType.GenericDrvError;
                }

                return LastErrorType.NoneError;
            }

            return LastErrorType.UnsupportedCommand;
        }

        /// <summary>
        /// Unlike the calibration callbacks, BUSY sends nothing here, so the AlignTool transaction
        /// stays open until a final status. Errors and unknown statuses both become
        /// ToolNotAlignable before Complete.
        /// </summary>
        public void i_WpcToolAligned(CMM_ALIGN_STATUS status)
        {
            Command cmd1 = new Command(-1, Vallerix.Cmm.Server.Interface.commandNameType.AlignTool);
            switch (status)
            {
                case CMM_ALIGN_STATUS.CMM_ALIGN_ERROR:
                    {
                        i_Response(new ErrorResponse(cmd1.getTag().getTagNumber(), cmd1.getTag().getTagType(),
                                    errorNameType.ToolNotAlignable, "ServerIpp.Server.WPCServerManager.AlignTool"));
                        i_Response(new CompleteResponse(cmd1.getTag().getTagNumber(), cmd1.getTag().getTagType()));
                    }
                    break;
                case CMM_ALIGN_STATUS.CMM_ALIGN_FINISH:
                    i_Response(new CompleteResponse(cmd1.getTag().getTagNumber(), cmd1.getTag().getTagType()));
                    break;

                case CMM_ALIGN_STATUS.CMM_ALIGN_BUSY:
                    break;

                default:
                    i_Response(new ErrorResponse(cmd1.getTag().getTagNumber(), cmd1.getTag().getTagType(), 
                        errorNameType.ToolNotAlignable, "ServerIpp.Server.WPCServerManager.AlignTool"));
                    i_Response(new CompleteResponse(cmd1.getTag().getTagNumber(), cmd1.getTag().getTagType()));
                    break;
            }
            return;
        }

        /// <summary>
        /// The Command only supplies tag -3, the sub-tag i_Abort registered. i_Response matches on
        /// the tag alone, so the command name given here does not affect routing. Error and unknown
        /// statuses both report TransactionAborted, and BUSY keeps the abort pending.
        /// </summary>
        public void i_WpcAborted(CMM_ABORT_STATUS status)
        {
            Command cmd = new Command(-3, Vallerix.Cmm.Server.Interface.commandNameType.AlignTool);
            switch (status)
            {
                case CMM_ABORT_STATUS.CMM_ABORT_ERROR:
                    // fake response, only for internal tag. The real response will be sent to driver client as response to abort command
                    i_Response(new ErrorResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType(), errorNameType.TransactionAborted, "ServerIpp.Server.WPCServerManager.Abort"));
                    i_Response(new CompleteResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType()));
                    break;
                  
                case CMM_ABORT_STATUS.CMM_ABORT_FINISH:
                    i_Response(new CompleteResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType()));
                    break;

                case CMM_ABORT_STATUS.CMM_ABORT_BUSY:
                    break;
               
                default:
                    // fake response, only for internal tag. The real response will be sent to driver client as response to abort command
                    i_Response(new ErrorResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType(), errorNameType.TransactionAborted, "ServerIpp.Server.WPCServerManager.Abort"));
                    i_Response(new CompleteResponse(cmd.getTag().getTagNumber(), cmd.getTag().getTagType()));
                    break;
            }
            return;
        }

        /// <summary>
        /// Sends raw text to the controller in three forms. It runs synchronously under the same
        /// queueing rule as i_Prop and never adds to execQ. Each form gives at most one error, and
        /// Complete always follows.
        /// </summary>
        public void i_ControllerSend(Command cmd, Action<Response> rd)
        {
            if (execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();

                TransactionInternal tq = new TransactionInternal(cmd, rd);              // create internal transaction
                int tag = tq.Tag.getTagNumber();
                switch (cmd.getCommandName())
                {
                    case commandNameType.ControllerSend:
                        {
                            ControllerSendCommand gpc = cmd as ControllerSendCommand;
                            if (gpc == null)
                            {
                                if (rd != null)
                                {
                                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.ControllerSend"));
                                }
                            }
                            else
                            {
                                LastErrorType err;
                                Response r1 = null;
                                string value = null;
                                string command = null;

                                // Plain sends join the keys of the properties with a carriage
                                // return between them. Example: keys A and B give the command A,
                                // carriage return, B. The client receives only an error or the
                                // Complete, never the reply text.
                                foreach (OneProperty p in gpc.Props)
                                {
                                    if (p.Keys.Count > 0)
                                    {
                                        if (command != null)
                                            command += '\r';
                                        command += p.KeysToString();
                                    }
                                    else
                                    {
                                        r1 = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.ControllerSend");
                                    }
                                    if (r1 != null)
                                    {
                                        break;
                                    }
                                }
                                // The driver call runs after the loop even when the loop stopped
                                // on a property without keys, and a driver error then overwrites
                                // that BadProperty in r1.
                                err = DoControllerSend(command, ref value);
                                if (err != LastErrorType.NoneError)
                                {
                                    r1 = GenerateErrorResponse(cmd.getTag(), err, "ServerIpp.Server.WPCServerManager.ControllerSend " + command);
                                }

                                if (rd != null && r1 != null)
                                {
                                    rd.Invoke(r1);
                                }
                            }
                            break;
                        }
                    case commandNameType.ControllerSendQuery:
                        {
                            ControllerSendQueryCommand gpc = cmd as ControllerSendQueryCommand;
                            if (gpc == null)
                            {
                                if (rd != null)
                                {
                                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.ControllerSendQuery"));
                                }
                            }
                            else
                            {
                                ControllerSendQueryResponse gpr = new ControllerSendQueryResponse(tag, tagIdType.CommandTag);
                                Response r1 = null;
                                string value = null;
                                string values = null;
                                string command = null;
                                string[] parameters = null;

                                // Query keys are joined with no separator. The reply is expected
                                // as values separated by single spaces, one per property, in the
                                // same order.
                                foreach (OneProperty p in gpc.Props)
                                {
                                    if (p.Keys.Count > 0)
                                    {
                                        command += p.KeysToString();
                                    }
                                    else
                                    {
                                        r1 = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.ControllerSendQuery");
                                    }
                                    if (r1 != null)
                                    {
                                        break;
                                    }
                                }
                                LastErrorType err = DoControllerSend(command, ref values);
                                if (err != LastErrorType.NoneError)
                                {
                                    r1 = GenerateErrorResponse(cmd.getTag(), err, "ServerIpp.Server.WPCServerManager.ControllerSendQuery " + command);
                                }

                                if (r1 == null)
                                {
                                    // Carriage returns are removed and the reply is split on
                                    // spaces, and the count must equal the number of properties.
                                    // Example: two properties and the reply "1.5 ON" ending in a
                                    // carriage return give 1.5 and ON. A trailing or doubled space
                                    // adds an empty element, so the count check fails with
                                    // GenericDrvError.
                                    parameters = values.Replace("\r", "").Split(' ');
                                    if (parameters.Length != gpc.Props.Count)
                                    {
                                        r1 = GenerateErrorResponse(cmd.getTag(), LastErrorType.GenericDrvError, "ServerIpp.Server.WPCServerManager.ControllerSendQuery");
                                    }
                                }

                                if (r1 == null)
                                {
                                    Int32 i = 0;
                                    foreach (OneProperty p in gpc.Props)
                                    {
                                        value = parameters[i];
                                        i++;

                                        // Try parse a double value from the answer string
                                        double d;
                                        // Only Double is tried here, unlike GetProp, so an integer
                                        // reply such as 3 comes back as Double 3.0. The parse uses
                                        // the current culture.
                                        if (Double.TryParse(value, out d))
                                        {
                                            OneProperty r = new OneProperty(p.Keys, new List<object>() { d });
                                            gpr.Props.Add(r);
                                        }
                                        else
                                        {
                                            // could not parse a double value -> put the value directly into the response
                                            OneProperty r = new OneProperty(p.Keys, new List<object>() { value });
                                            gpr.Props.Add(r);
                                        }
                                    }
                                }

                                if (rd != null)
                                {
                                    if (r1 != null)
                                    {
                                        rd.Invoke(r1);
                                    }
                                    else
                                    {
                                        rd.Invoke(gpr);
                                    }
                                }
                            }
                            break;
                        }
                    case commandNameType.ControllerSendAssignment:
                        {
                            ControllerSendAssignmentCommand gpc = cmd as ControllerSendAssignmentCommand;
                            if (gpc == null)
                            {
                                if (rd != null)
                                {
                                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.ControllerSendAssignment"));
                                }
                            }
                            else
                            {
                                LastErrorType err;
                                Response r1 = null;
                                string value = null;
                                string command = null;

                                foreach (OneProperty p in gpc.Props)
                                {
                                    if (p.Keys.Count > 0)
                                    {
                                        // Assignments are written as key=data with nothing between
                                        // successive pairs. Example: if DataToString yields 10 and
                                        // 20 for keys X and Y, the command is X=10Y=20.
                                        command = command + p.KeysToString() + "=" + p.DataToString();
                                    }
                                    else
                                    {
                                        r1 = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.ControllerSendAssignment");
                                    }
                                    if (r1 != null)
                                    {
                                        break;
                                    }
                                }
                                err = DoControllerSend(command, ref value);
                                if (err != LastErrorType.NoneError)
                                {
                                    r1 = GenerateErrorResponse(cmd.getTag(), err, "ServerIpp.Server.WPCServerManager.ControllerSendAssignment " + command);
                                }

                                if (rd != null && r1 != null)
                                {
                                    rd.Invoke(r1);
                                }
                            }
                            break;
                        }
                    default:
                        if (rd != null)
                        {
                            rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.WPCServerManager.ControllerSend"));
                        }
                        break;
                }
                // Complete is sent after the switch in every case, closing the client's
                // transaction.
                rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
            }
            else
            {
                if (rd != null)
                {
                    rd.Invoke(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.WPCServerManager.ControllerSend"));
                    rd.Invoke(new Response(cmd.getTag(), responseNameType.Complete));
                }
            }
        }

        /// <summary>
        /// Has no bInitDone check, like the property helpers. A missing handler gives
        /// UnsupportedCommand and any non-OK code GenericDrvError.
        /// </summary>
        private LastErrorType DoControllerSend(String command, ref String response)
        {
            if (o_WpcControllerSend != null)
            {
                RETURN_CODE e = o_WpcControllerSend(command, ref response);
                if (e != RETURN_CODE.RETURN_OK)
                {
                    return LastErrorType.GenericDrvError;
                }

                return LastErrorType.NoneError;
            }
            return LastErrorType.UnsupportedCommand;
        }

        #endregion

    }
}
