using System;
using Vallerix.Cmm.Server.Interface;
using Vallerix.Diagnostics;

namespace Vallerix.Cmm.Server.Ipp
{
    /// <summary>
    /// Handles session and identity commands. Session start and end are split into sub-steps run by
    /// subscribed device handlers through Execute and Acquire.
    /// </summary>
    public class SessionManager : BaseManager, ISessionManager
    {
        /// <summary>
        /// Simple variable to store whether the CMM is currently in session (which is already enough in this very simplistic implementation).
        /// </summary>
		private bool inSession;
		
		/// <summary>
		/// Accepts only STARTSESSION. Every rejection sends an error and then DONE to rd, and
		/// nothing is sent when rd is null.
		/// </summary>
		public void i_StartSession(Command cmd, Action<Response> rd)
        {
        	if (cmd.getCommandName() != commandNameType.StartSession)
        	{
                if (rd != null)
                {
                	rd(new ErrorResponse(cmd.getTag(),errorNameType.UnsupportedCommand,"ServerIpp.Server.SessionManager.StartSession"));
                	rd(new Response(cmd.getTag(),responseNameType.Complete)); 
                }
                return;
        	}
        	if(inSession)
			{
                if (rd != null)
                {
                	rd(new ErrorResponse(cmd.getTag(),errorNameType.BadContext,"ServerIpp.Server.SessionManager.StartSession"));
                	rd(new Response(cmd.getTag(),responseNameType.Complete)); 
                }
                return;
			}
			// If ExecQ is empty or command can be queued then we can proceed to add the transaction to PendQ
			if(execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
			{
				// Records whether the command now being accepted may be followed by others, which
				// the next arrival checks.
				canBeQueued = cmd.getCommandCanBeQueued();	// Check whether command can be queued
				
				TransactionInternal ti = new TransactionInternal(cmd, rd);
				int tag = ti.Tag.getTagNumber();
				
				// Set before any sub-step runs so a second StartSession arriving meanwhile is
				// rejected with NOTINSESSION instead of queuing another session.
				inSession = true;   // Declare our intent to start a session now (we may back out later)
				                    // to ensure that we don't start more than one session
				
				if(o_ClearAllErrors != null)
				{
					Command c = new Command(tag,commandNameType.ClearAllErrors);
					Transaction t = new Transaction(c);
					// Invks is the number of handlers subscribed to the event, since each
					// subscriber is invoked once and answers separately. With two handlers on
					// o_ClearAllErrors, Invks is 2.
					t.Invks = o_ClearAllErrors.GetInvocationList().Length;
					ti.PendQ.Enqueue(t);
				}
				
				if(o_StartSession != null)
				{
					Command c = new Command(tag,commandNameType.StartSession);
					Transaction t = new Transaction(c);
					t.Invks = o_StartSession.GetInvocationList().Length;
					ti.PendQ.Enqueue(t);
				}

				// Errors are cleared a second time after the start-session step, so the queue
				// holds up to six sub-steps: clear errors, start session, clear errors, stop
				// daemons, point report, scan report.
				if(o_ClearAllErrors != null)
				{
					Command c = new Command(tag,commandNameType.ClearAllErrors);
					Transaction t = new Transaction(c);
					t.Invks = o_ClearAllErrors.GetInvocationList().Length;
					ti.PendQ.Enqueue(t);
				}

				if(o_StopAllDaemons != null)
				{
					// StopAllDaemons is the command name used for the stop-daemons step; Execute
					// routes StopAllDaemons to o_StopAllDaemons, so these two places must change
					// together.
					Command c = new Command(tag,commandNameType.StopAllDaemons);
					Transaction t = new Transaction(c);
					t.Invks = o_StopAllDaemons.GetInvocationList().Length;
					ti.PendQ.Enqueue(t);
				}

				// Don't cancel auto reports
				if(o_OnPtMeasReport != null)
				{
					Command c = new OnPtMeasReportCommand(tag,false,false,false,true,true,true,false,false,false);
					Transaction t = new Transaction(c);
					t.Invks = o_OnPtMeasReport.GetInvocationList().Length;
					ti.PendQ.Enqueue(t);
				}
				
				if(o_OnScanReport != null)
				{
					Command c = new OnScanReportCommand(tag, false, false, true, false, true, true, true, false, false, false);
					Transaction t = new Transaction(c);
					t.Invks = o_OnScanReport.GetInvocationList().Length;
					ti.PendQ.Enqueue(t);
				}
					
				// All sub-steps share the tag of the client's command. If no handler is
				// subscribed, PendQ stays empty and the transaction is still queued.
				pendQ.Enqueue(ti);
        	}
			else   // Cannot proceed
			{
                if (rd != null)
                {
                	rd(new ErrorResponse(cmd.getTag(),errorNameType.CustErrBadConditions,"ServerIpp.Server.SessionManager.StartSession"));
                	rd(new Response(cmd.getTag(),responseNameType.Complete));
                }
                return;
			}
		}
		
		/// <summary>
		/// Ending while not in session is not an error. The client gets only DONE.
		/// </summary>
		public void i_EndSession(Command cmd, Action<Response> rd)
        {
        	if (cmd.getCommandName() != commandNameType.EndSession)
        	{
                if (rd != null)
                {
                	rd(new ErrorResponse(cmd.getTag(),errorNameType.UnsupportedCommand,"ServerIpp.Server.SessionManager.EndSession"));
                	rd(new Response(cmd.getTag(),responseNameType.Complete)); 
                }
                return;
        	}
        	if(!inSession)
			{
                if (rd != null) rd(new Response(cmd.getTag(),responseNameType.Complete));
                return;
			}
			// If ExecQ is empty or command can be queued then we can proceed to add the transaction to PendQ
			if(execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
			{
				canBeQueued = cmd.getCommandCanBeQueued();	// Check whether command can be queued			
				TransactionInternal ti = new TransactionInternal(cmd,rd);
				int tag = ti.Tag.getTagNumber();

				// Daemons are stopped before the end-session step reaches the handlers.
				if(o_StopAllDaemons != null)
				{
					Command c = new Command(tag,commandNameType.StopAllDaemons);
					Transaction t = new Transaction(c);
					t.Invks = o_StopAllDaemons.GetInvocationList().Length;
					ti.PendQ.Enqueue(t);
				}
					
				if(o_EndSession != null)
				{
					Command c = new Command(tag,commandNameType.EndSession);
					Transaction t = new Transaction(c);
					t.Invks = o_EndSession.GetInvocationList().Length;
					ti.PendQ.Enqueue(t);
				}
				else
				{
					inSession = false;		// No end-session step will respond, so leave the session now
				}
				pendQ.Enqueue(ti);
        	}
			else   // Cannot proceed
			{
                if (rd != null)
                {
                	rd(new ErrorResponse(cmd.getTag(),errorNameType.CustErrBadConditions,"ServerIpp.Server.SessionManager.EndSession"));
                	rd(new Response(cmd.getTag(),responseNameType.Complete));
                }
                return;
			}
		}
		
		/// <summary>
		/// Answered immediately with a fixed machine class; nothing is queued to the handlers.
		/// </summary>
		public void i_GetMachineClass(Command cmd, Action<Response> rd)
        {
        	if (cmd.getCommandName() != commandNameType.GetMachineClass)
        	{
                if (rd != null)
                {
                	rd(new ErrorResponse(cmd.getTag(),errorNameType.UnsupportedCommand,"ServerIpp.Server.SessionManager.GetMachineClass"));
                	rd(new Response(cmd.getTag(),responseNameType.Complete)); 
                }
                return;
        	}
			if(!inSession)
			{
                if (rd != null)
                {
                	rd(new ErrorResponse(cmd.getTag(),errorNameType.BadContext,"ServerIpp.Server.SessionManager.GetMachineClass"));
                	rd(new Response(cmd.getTag(),responseNameType.Complete)); 
                }
                return;
			}

			// If ExecQ is empty or command can be queued then we can proceed to add the transaction to PendQ
			if(execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
			{
				canBeQueued = cmd.getCommandCanBeQueued();	// Check whether command can be queued
				
                // When rd is null the query is accepted but produces no response; canBeQueued has
                // still been updated.
                if (rd != null)
                {
                	rd(new GetMachineClassResponse(cmd.getTag().getTagNumber(),"CartCMM_TouchTrigger_Fixed_Cartesian_None_None_None"));
                	rd(new Response(cmd.getTag(),responseNameType.Complete));
        			return;
                }
			}
			else   // Cannot proceed
			{
                if (rd != null)
                {
                	rd(new ErrorResponse(cmd.getTag(),errorNameType.CustErrBadConditions,"ServerIpp.Server.SessionManager.GetMachineClass"));
                	rd(new Response(cmd.getTag(),responseNameType.Complete)); 
                }
                return;
			}
		}

		/// <summary>
		/// Answered immediately with protocol version 1.4; nothing is queued to the handlers.
		/// </summary>
		public void i_GetDMEVersion(Command cmd, Action<Response> rd)
        {
        	if (cmd.getCommandName() != commandNameType.GetDMEVersion)
        	{
                if (rd != null)
                {
                	rd(new ErrorResponse(cmd.getTag(),errorNameType.UnsupportedCommand,"ServerIpp.Server.SessionManager.GetDMEVersion"));
                	rd(new Response(cmd.getTag(),responseNameType.Complete)); 
                }
                return;
        	}
			if(!inSession)
			{
                if (rd != null)
                {
                	rd(new ErrorResponse(cmd.getTag(),errorNameType.BadContext,"ServerIpp.Server.SessionManager.GetDMEVersion"));
                	rd(new Response(cmd.getTag(),responseNameType.Complete)); 
                }
                return;
			}

			// If ExecQ is empty or command can be queued then we can proceed to add the transaction to PendQ
			if(execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
			{
				canBeQueued = cmd.getCommandCanBeQueued();	// Check whether command can be queued
				
                if (rd != null)
                {
                	rd(new GetDMEVersionResponse(cmd.getTag().getTagNumber(),"1.4"));
                	rd(new Response(cmd.getTag(),responseNameType.Complete));
        			return;
                }
			}
			else   // Cannot proceed
			{
                if (rd != null)
                {
                	rd(new ErrorResponse(cmd.getTag(),errorNameType.CustErrBadConditions,"ServerIpp.Server.SessionManager.GetDMEVersion"));
                	rd(new Response(cmd.getTag(),responseNameType.Complete)); 
                }
                return;
			}
		}

		
        /// <summary>
        /// Gets whether currently in session
        /// </summary>
		public bool ro_IsInSession()
		{
			return inSession;
		}
		
		// Pre-defined events to allow dependency injection

		public event Action<Command,Action<Response>> o_StopAllDaemons;
		public event Action<Command,Action<Response>> o_OnPtMeasReport;
		public event Action<Command,Action<Response>> o_OnScanReport;
		public event Action<Command,Action<Response>> o_ClearAllErrors;
		public event Action<Command,Action<Response>> o_StartSession;
		public event Action<Command,Action<Response>> o_EndSession;
		
		// Informational events

		public event Action<string> o_Error;
		
		/// <summary>
		/// Runs one sub-step by raising the event that matches its command name; handler responses
		/// go back through i_Response. An unknown name gets an error and DONE on the sub-step's own
		/// response queue.
		/// </summary>
		protected override void Execute(TransactionInternal ti,Transaction t)
		{
			// Just to avoid compiler warning of unused variables (not really required because these dummy
			// variables will be optimised away by compiler). Remove if required. Or leave there for now in case
			// required later.
			commandNameType tc = ti.Cmd.getCommandName();
			Command c = ti.Cmd;

            switch(t.Cmd.getCommandName())
            {
            	case commandNameType.StartSession:
            		if(o_StartSession != null) o_StartSession(t.Cmd,i_Response);
            		break;
            	case commandNameType.EndSession:
            		if(o_EndSession != null) o_EndSession(t.Cmd,i_Response);
            		break;
            	case commandNameType.OnPtMeasReport:
            		if(o_OnPtMeasReport != null) o_OnPtMeasReport(t.Cmd,i_Response);
            		break;
            	case commandNameType.OnScanReport:
            		if(o_OnScanReport != null) o_OnScanReport(t.Cmd,i_Response);
            		break;
            	case commandNameType.ClearAllErrors:
            		if(o_ClearAllErrors != null) o_ClearAllErrors(t.Cmd,i_Response);
            		break;
            	case commandNameType.StopAllDaemons:
            		if(o_StopAllDaemons != null) o_StopAllDaemons(t.Cmd,i_Response);
            		break;
            	default:
					t.Responses.Enqueue(new ErrorResponse(t.Tag,errorNameType.UnsupportedCommand,"ServerIpp.Server.SessionManager.Execute"));
					t.Responses.Enqueue(new Response(t.Tag,responseNameType.Complete));            		
            		break;
            }
		}

		/// <summary>
		/// Called with each response for a sub-step. Only ENDSESSION changes state; it always
		/// returns null.
		/// </summary>
		protected override Response Acquire(TransactionInternal ti,Transaction t,Response r)
		{
			// Just to avoid compiler warning of unused variables (not really required because these dummy
			// variables will be optimised away by compiler). Remove if required. Or leave there for now in case
			// required later.
			commandNameType tc = ti.Cmd.getCommandName();
			Command c = ti.Cmd;

            Response res = null;
            
			switch(t.Cmd.getCommandName())
			{
				case commandNameType.EndSession:
					// The session flag is cleared here when the end-session step responds, not
					// when the command is accepted, so commands queued before it still see the
					// session.
					inSession = false;		// Indicate we are no longer in session
					break;
				case commandNameType.StartSession:
					break;
				case commandNameType.OnPtMeasReport:
					break;
				case commandNameType.OnScanReport:
					break;
				case commandNameType.ClearAllErrors:
					break;
				case commandNameType.StopAllDaemons:
					break;
            	default:
					// The location string names Execute although this is Acquire.
					t.Responses.Enqueue(new ErrorResponse(t.Tag,errorNameType.UnsupportedCommand,"ServerIpp.Server.SessionManager.Execute"));
					t.Responses.Enqueue(new Response(t.Tag,responseNameType.Complete));            		
            		break;
            }
            return res;
		}
		
		
    }
}
