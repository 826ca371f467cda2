/*
 * Runs commands one at a time through a single polling worker thread, dispatching each to the
 * handler event for its command name and attaching the handlers' replies to the transaction that
 * owns them. Callers submit transactions through i_Execute, which admits them, registers them by
 * tag in tagsSQ or tagsFQ, and puts them in execQ, or in the t_abort slot for an abort. Handlers
 * answer through i_Response, which only queues into respQ. Each pass of the worker started by
 * i_Start does four things: it dispatches the abort and the front of execQ once their State reads
 * EXECUTING, moves dispatched commands to acquQ, releases the front of acquQ once it reaches
 * COMPLETING, and matches queued responses to transactions by tag type and number. A transaction
 * goes from ACK to ACQUIRING on admission, to EXECUTE after a successful dispatch, to COMPLETING
 * on a Complete response or a dispatch error, and to COMPLETE when released, and both tag maps are
 * read and written only under the lock on tagsSQ.
 */
#region

using System;
using System.Collections.Generic;
using System.Threading;
using Vallerix.Cmm.Server.Interface;

#endregion

namespace Vallerix.Cmm.Server.Ipp
{
    /// <summary>
    /// Callers drive the manager through the i_ methods, and subscribers receive work and
    /// notifications through the o_ events. A command whose event has no subscriber at the moment
    /// the worker dispatches it fails with UnsupportedCommand.
    /// </summary>
    public class CommandManager : ICommandManager
    {
        #region Fields

        /// <summary>
        /// Milliseconds the worker sleeps after each pass, so at most about 100 passes run per
        /// second (1000 / 10), fewer when a pass itself takes time. Each pass dispatches at most
        /// one command from execQ and releases at most one from acquQ.
        /// </summary>
        private const int SLEEP_LOOP_INTERVAL = 10;
        /// <summary>
        /// The assembly name and version are read once when the type is loaded and are passed,
        /// together with baseId as the event id, to the trace call in the worker's exception
        /// handler.
        /// </summary>
        private static string source = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;
        private static string version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
        private static int baseId = 3000;
        /// <summary>
        /// Holds CommandTag transactions keyed by tag number, from their acceptance in i_Execute
        /// until the worker removes them on completion. The response step uses it to find the owner
        /// of each reply.
        /// </summary>
        private readonly Dictionary<int, Transaction> tagsSQ = new Dictionary<int, Transaction>();
        /// <summary>
        /// Holds transactions with any other tag type, keyed the same way. It is guarded by the
        /// lock on tagsSQ rather than its own, so both maps share one lock and the same number may
        /// appear once in each map.
        /// </summary>
        private readonly Dictionary<int, Transaction> tagsFQ = new Dictionary<int, Transaction>();
        /// <summary>
        /// Holds accepted non-abort transactions waiting to be dispatched. Only the element Peek
        /// returns is examined, so a transaction whose State does not yet read EXECUTING holds back
        /// every transaction behind it.
        /// </summary>
        private readonly Q<Transaction> execQ = new Q<Transaction>();
        /// <summary>
        /// Holds dispatched transactions awaiting completion. They are released only from the
        /// front, so a finished transaction behind an unfinished one keeps its tag registered until
        /// the one in front completes.
        /// </summary>
        private readonly Q<Transaction> acquQ = new Q<Transaction>();
        /// <summary>
        /// Holds responses posted by handlers through i_Response. The worker drains them in full on
        /// every pass.
        /// </summary>
        private readonly Q<Response> respQ = new Q<Response>();
        private Thread th;
        /// <summary>
        /// Loop flag that the worker reads at the top of each pass. It is set by th_Stop and
        /// cleared only by i_Start.
        /// </summary>
        private bool th_stop;
        /// <summary>
        /// Queuing property of the most recently accepted command. i_Execute lets a new command
        /// join busy queues only when both this flag and the new command allow queuing.
        /// </summary>
        private bool canBeQueued;

        #endregion

        public void i_Load(string context)
        {
            if (o_Load != null) o_Load(context);
        }
        public void i_Unload()
        {
            if (o_Unload != null) o_Unload();
        }
        /// <summary>
        /// Forwards the notification only when context is not null. A null context drops it even if
        /// o_Unloaded has subscribers.
        /// </summary>
        public void i_Unloaded(string name, string context) { if (context != null) { if (o_Unloaded != null) o_Unloaded(name, context); } }

        /// <summary>
        /// Restarts the worker. Any running worker is stopped first, so calling i_Start twice still
        /// leaves a single worker thread. o_Start fires once the new thread has been started, which
        /// may be before its first pass has run.
        /// </summary>
        public void i_Start()
        {
            th_Stop();
            // Reset here because th_Stop leaves the flag set, and the new thread would otherwise
            // exit immediately.
            th_stop = false;
            // The worker runs th_Start until th_stop is set, and queued transactions are only
            // dispatched while it runs.
            th = new Thread(th_Start);
            th.Name = "Vallerix.Cmm.Server.Ipp.Server.CommandManager";
            th.Start();
            if (o_Start != null) o_Start();
        }


        /// <summary>
        /// Each pass handles, in order, the pending abort, the front of execQ, the front of acquQ
        /// and then every queued response. Because of this order, a response a handler posts
        /// synchronously during Execute is matched later in the same pass, after the state has
        /// already become EXECUTE.
        /// </summary>
        private void th_Start()
        {
            // The flag is checked once per pass, so stopping can take one full pass plus the 10 ms
            // sleep.
            while (!th_stop)
            {
                try
                {
                    // The abort slot holds at most one transaction and is handled before execQ on
                    // each pass, so an abort is dispatched even while other commands are still
                    // queued or executing.
                    if (t_abort != null)
                    {
                        // Like a queued command, the abort is dispatched only once its State reads
                        // EXECUTING. While it stays ACQUIRING, the slot is left untouched and
                        // checked again on the next pass.
                        if (t_abort.State == TransactionState.EXECUTING)
                        {
                            errorNameType err = errorNameType.OK;
                            // Execute calls the subscribed handler synchronously on this thread
                            // and reports only whether dispatch succeeded. The handler's actual
                            // results arrive as responses through i_Response.
                            err = Execute(t_abort.Cmd);
                            if (err == errorNameType.OK)
                            {
                                t_abort.State = TransactionState.EXECUTE;
                            }
                            else
                            {
                                // On a dispatch failure the manager answers on the handler's
                                // behalf with an error response carrying the error code, followed
                                // by a Complete response. Both are stored straight on the
                                // transaction rather than going through respQ, and the state jumps
                                // to COMPLETING.
                                t_abort.Responses.Enqueue(new ErrorResponse(t_abort.Tag.getTagNumber(), t_abort.Tag.getTagType(), err, "ServerIpp.Server.CommandManager.Execute"));
                                t_abort.Responses.Enqueue(new Response(t_abort.Tag.getTagNumber(), t_abort.Tag.getTagType(), responseNameType.Complete));
                                t_abort.State = TransactionState.COMPLETING;
                            }
                        }
                        // This check runs in the same pass, so a failed abort is cleaned up right
                        // after dispatch. A successful one reaches COMPLETING only when its
                        // Complete response is matched in the response step, and is then cleaned
                        // up on the next pass.
                        if (t_abort.State == TransactionState.COMPLETING)
                        {
                            // Removing the tag from the map for its type stops later responses
                            // with this tag from being assigned to it and lets i_Execute accept
                            // the tag number again.
                            lock (tagsSQ)
                                if (t_abort.Tag.getTagType() == tagIdType.CommandTag) tagsSQ.Remove(t_abort.Tag.getTagNumber());
                                else tagsFQ.Remove(t_abort.Tag.getTagNumber());
                            t_abort.State = TransactionState.COMPLETE;
                            // Clearing the slot lets later passes skip the abort step. The abort
                            // never enters acquQ, so this is its only release.
                            t_abort = null;
                        }
                    }

                    //------------------------------------------
                    // Executes the next queued command once its transaction is ready
                    if (execQ.Count > 0)
                    {
                        Transaction t = null;
                        // Only the transaction Peek returns is inspected. It is dequeued only once
                        // its State reads EXECUTING; otherwise it is tried again on the next pass.
                        t = execQ.Peek();
                        if (t.State == TransactionState.EXECUTING)
                        {
                            t = execQ.Dequeue();
                            // The transaction moves to acquQ before Execute runs, so one whose
                            // dispatch fails is still released through the acquQ step below.
                            acquQ.Enqueue(t);
                            errorNameType err = errorNameType.OK;
                            // Execute turns any exception thrown by the handler into
                            // ErrorProcessingMethod. The transaction then gets an error and a
                            // Complete response rather than ending the pass.
                            err = Execute(t.Cmd);
                            if (err == errorNameType.OK)
                            {
                                t.State = TransactionState.EXECUTE;
                            }
                            else
                            {
                                // Same failure path as for the abort: an error response, a
                                // Complete response and state COMPLETING. The acquQ step below
                                // then releases it, in this same pass if it is the front of acquQ.
                                t.Responses.Enqueue(new ErrorResponse(t.Tag.getTagNumber(), t.Tag.getTagType(), err, "ServerIpp.Server.CommandManager.Execute"));
                                t.Responses.Enqueue(new Response(t.Tag.getTagNumber(), t.Tag.getTagType(), responseNameType.Complete));
                                t.State = TransactionState.COMPLETING;
                            }
                        }
                    }

                    //------------------------------------------
                    // Releases the oldest acquiring transaction once it is done
                    if (acquQ.Count > 0)
                    {
                        // Only the front is checked, and at most one transaction is released per
                        // pass. For example, if two finished transactions are at the front, the
                        // second is released on the following pass, about 10 ms later.
                        Transaction t = acquQ.Peek();
                        if (t.State == TransactionState.COMPLETING)
                        {
                            // Both maps are written here under the lock on tagsSQ, the same lock
                            // that i_Execute and the response lookup below take.
                            lock (tagsSQ)
                                if (t.Tag.getTagType() == tagIdType.CommandTag) tagsSQ.Remove(t.Tag.getTagNumber());
                                else tagsFQ.Remove(t.Tag.getTagNumber());
                            acquQ.Dequeue();
                            // COMPLETE is the last state. By now the transaction is in neither
                            // queue nor either tag map of this class.
                            t.State = TransactionState.COMPLETE;
                        }
                    }

                    // Assigns every response to its transaction
                    while (respQ.Count > 0)
                    {
                        // Every queued response is processed before the sleep, so a response waits
                        // at most one pass.
                        Transaction t = null;
                        Response r = respQ.Dequeue();
                        // The response's own tag type chooses the map, so it matches only a
                        // transaction registered with the same tag type and the same number.
                        int tagNum = r.getTag().getTagNumber();
                        if (r.getTag().getTagType() == tagIdType.CommandTag)
                        {
                            lock (tagsSQ) if (tagsSQ.ContainsKey(tagNum)) t = tagsSQ[tagNum];
                        }
                        else
                        {
                            lock (tagsSQ) if (tagsFQ.ContainsKey(tagNum)) t = tagsFQ[tagNum];
                        }
                        if (t != null)
                        {
                            // Responses are accepted only while the transaction is in EXECUTE,
                            // that is, after a successful dispatch and before its Complete
                            // response. Any that arrive while it is ACQUIRING, COMPLETING or
                            // COMPLETE are reported and dropped.
                            if (t.State == TransactionState.EXECUTE)
                            {
                                t.Responses.Enqueue(r);
                                // A DataString response is stored on the transaction and is also
                                // passed to o_Status as it arrives.
                                if (r.getResponseName() == responseNameType.DataString && o_Status != null)
                                    o_Status(r);
                                // A Complete response ends the transaction. The acquQ step, or the
                                // abort step for an abort, releases it on a later pass, because
                                // both steps run before this one.
                                if (r.getResponseName() == responseNameType.Complete)
                                    t.State = TransactionState.COMPLETING;
                            }
                            else
                            {
                                // The response is not stored and the transaction state is
                                // unchanged. The message carries the raw response text.
                                if (o_Error != null)
                                    o_Error("ServerIpp.Server.CommandManager.th_Start: Warning, transaction is not in ACQUIRING state, response will be ignored\r\n" + r.getResponseString());
                            }
                        }
                        else
                        {
                            // No transaction is registered under this tag type and number, for
                            // example because it was already completed and removed. The response
                            // is dropped after being reported.
                            if (o_Error != null)
                                o_Error("ServerIpp.Server.CommandManager.th_Start: Received response can not be assigned to any transaction in execution\r\n" + r.getResponseString());
                        }
                    }
                }
                catch (Exception e)
                {
                    // An exception ends only the current pass. It is traced as Critical with
                    // baseId as the event id, and the loop continues after the sleep.
                    Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Critical, baseId, "ServerIpp.Server.CommandManager: Exception occurred:" + e.ToString());
                }
                Thread.Sleep(SLEEP_LOOP_INTERVAL);
            }
        }

        /// <summary>
        /// Stops the worker and then raises o_Stop. Queued transactions and responses stay in their
        /// queues and are processed again if i_Start is called later.
        /// </summary>
        public void i_Stop()
        {
            th_Stop();
            if (o_Stop != null) o_Stop();
        }


        /// <summary>
        /// Does nothing before the first i_Start. Otherwise it sets the stop flag, which stays set
        /// until i_Start clears it.
        /// </summary>
        private void th_Stop()
        {
            if (th != null)
            {
                th_stop = true;
                // The worker gets one second to finish its current pass and notice the flag. If it
                // has not exited by then, the thread is aborted.
                if (!th.Join(1000)) th.Abort();
            }
        }

        public event Action<string> o_Load;
        public event Action o_Unload;
        public event Action o_Start;
        public event Action o_Stop;
        /// <summary>
        /// Raised on the worker thread for each DataString response accepted for a transaction in
        /// EXECUTE.
        /// </summary>
        public event Action<Response> o_Status;

        //---------- Abort
        private Transaction t_abort = null;

        /// <summary>
        /// Maps a command to its handler event and invokes it with the command and i_Response as
        /// the reply callback; the return value only says whether dispatch happened. A null command
        /// gives IllegalCommand, a name with no case or an event with no subscriber gives
        /// UnsupportedCommand, and an exception from a handler gives ErrorProcessingMethod.
        /// </summary>
        private errorNameType Execute(Command cmd)
        {
            errorNameType err = errorNameType.OK;
            if (cmd == null) err = errorNameType.IllegalCommand;
            else
            {
                try
                {
                    // Every case follows one pattern: invoke the event if it has a subscriber,
                    // else report UnsupportedCommand. The transaction leaves EXECUTE only when a
                    // Complete response with its tag comes back through the callback, so a handler
                    // that never sends one keeps it in acquQ.
                    switch (cmd.getCommandName())
                    {
                        //-----------------------------------------------------------
                        // AbortAll
                        case commandNameType.AbortE:
                            // AbortE goes to o_Abort. i_Execute routes this command only through
                            // the t_abort slot, so it reaches this case from the abort step of the
                            // worker loop.
                            if (o_Abort != null)
                            {
                                o_Abort(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // StartSession
			case commandNameType.StartSession:
                            if (o_StartSession != null)
                            {
                                o_StartSession(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // EndSession
                        case commandNameType.EndSession:
                            if (o_EndSession != null)
                            {
                                o_EndSession(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // GetMachineClass
                        case commandNameType.GetMachineClass:
                            if (o_GetMachineClass != null)
                            {
                                o_GetMachineClass(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // GetDMEVersion
                        case commandNameType.GetDMEVersion:
                            if (o_GetDMEVersion != null)
                            {
                                o_GetDMEVersion(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // ClearAllErrors
                        case commandNameType.ClearAllErrors:
                            if (o_ClearAllErrors != null)
                            {
                                o_ClearAllErrors(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // Get
                        case commandNameType.Get:
                            if (o_Get != null)
                            {
                                o_Get(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // GoTo
                        case commandNameType.GoTo:
                            if (o_GoTo != null)
                            {
                                o_GoTo(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // PtMeas
                        case commandNameType.PtMeas:
                            if (o_PtMeas != null)
                            {
                                o_PtMeas(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // EnableUser
                        case commandNameType.EnableUser:
                            if (o_EnableUser != null)
                            {
                                o_EnableUser(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // DisableUser
                        case commandNameType.DisableUser:
                            if (o_DisableUser != null)
                            {
                                o_DisableUser(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // IsUserEnabled
                        case commandNameType.IsUserEnabled:
                            if (o_IsUserEnabled != null)
                            {
                                o_IsUserEnabled(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // DataAcquire
                        case commandNameType.DataAcquire:
                            if (o_DataAcquire != null)
                            {
                                o_DataAcquire(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // GetRawDataFile
                        case commandNameType.GetRawDataFile:
                            if (o_GetRawDataFile != null)
                            {
                                o_GetRawDataFile(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // DelRawDataFile
                        case commandNameType.DelRawDataFile:
                            if (o_DelRawDataFile != null)
                            {
                                o_DelRawDataFile(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // DeleteAcquisition
                        case commandNameType.DeleteAcquisition:
                            if (o_DeleteAcquisition != null)
                            {
                                o_DeleteAcquisition(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // DeleteAllAcquisitions
                        case commandNameType.DeleteAllAcquisitions:
                            if (o_DeleteAllAcquisitions != null)
                            {
                                o_DeleteAllAcquisitions(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // Home
                        case commandNameType.Home:
                            if (o_Home != null)
                            {
                                o_Home(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // IsHomed
                        case commandNameType.IsHomed:
                            if (o_IsHomed != null)
                            {
                                o_IsHomed(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // GetErrorInfo
                        case commandNameType.GetErrorInfo:
                            if (o_GetErrorInfo != null)
                            {
                                o_GetErrorInfo(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // GetErrStatus
                        case commandNameType.GetErrStatusE:
                            // The enum name GetErrStatusE is served by the o_GetErrStatus event.
                            if (o_GetErrStatus != null)
                            {
                                o_GetErrStatus(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // GetXtdErrStatus
                        case commandNameType.GetXtdErrStatus:
                            if (o_GetXtdErrStatus != null)
                            {
                                o_GetXtdErrStatus(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // Calibrate
                        case commandNameType.Calibrate:
                            if (o_Calibrate != null)
                            {
                                o_Calibrate(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // Qualify
                        case commandNameType.Qualify:
                            if (o_Qualify != null)
                            {
                                o_Qualify(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // IsAlignable
                        case commandNameType.IsAlignable:
                            if (o_IsAlignable != null)
                            {
                                o_IsAlignable(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // SetTool
                        case commandNameType.SetTool:
                            if (o_SetTool != null)
                            {
                                o_SetTool(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // ChangeTool
                        case commandNameType.ChangeTool:
                            if (o_ChangeTool != null)
                            {
                                o_ChangeTool(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // FindTool
                        case commandNameType.FindTool:
                            if (o_FindTool != null)
                            {
                                o_FindTool(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // GetChangeToolAction
                        case commandNameType.GetChangeToolAction:
                            if (o_GetChangeToolAction != null)
                            {
                                o_GetChangeToolAction(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // AlignTool
                        case commandNameType.AlignTool:
                            if (o_AlignTool != null)
                            {
                                o_AlignTool(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // StopDaemon
                        case commandNameType.StopDaemon:
                            if (o_StopDaemon != null)
                            {
                                o_StopDaemon(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // OnMoveReportE
                        case commandNameType.OnMoveReportE:
                            // The enum name OnMoveReportE is served by the o_OnMoveReport event.
                            if (o_OnMoveReport != null)
                            {
                                o_OnMoveReport(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // OnPtMeasReport, OnScanReport
                        case commandNameType.OnPtMeasReport:
                        // OnScanReport falls through to the same o_OnPtMeasReport handler as
                        // OnPtMeasReport.
                        case commandNameType.OnScanReport:
                            if (o_OnPtMeasReport != null)
                            {
                                o_OnPtMeasReport(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // EnumTools
                        case commandNameType.EnumTools:
                            if (o_EnumTools != null)
                            {
                                o_EnumTools(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // Prop
                        case commandNameType.EnumAllProp:
                        // All five property commands share the single o_Prop handler.
                        case commandNameType.EnumProp:
                        case commandNameType.GetProp:
                        case commandNameType.GetPropE:
                        case commandNameType.SetProp:
                            if (o_Prop != null)
                            {
                                o_Prop(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // EnumJoints
                        case commandNameType.EnumJoints:
                            if (o_EnumJoints != null)
                            {
                                o_EnumJoints(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // EnumModules
                        case commandNameType.EnumModules:
                            if (o_EnumModules != null)
                            {
                                o_EnumModules(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // SelectJoint
                        case commandNameType.SelectJoint:
                            if (o_SelectJoint != null)
                            {
                                o_SelectJoint(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // SelectModule
                        case commandNameType.SelectModule:
                            if (o_SelectModule != null)
                            {
                                o_SelectModule(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // SelectTool
                        case commandNameType.SelectTool:
                            if (o_SelectTool != null)
                            {
                                o_SelectTool(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // CreateJoint
                        case commandNameType.CreateJoint:
                            if (o_CreateJoint != null)
                            {
                                o_CreateJoint(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // CreateModule
                        case commandNameType.CreateModule:
                            if (o_CreateModule != null)
                            {
                                o_CreateModule(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // CreateTool
                        case commandNameType.CreateTool:
                            if (o_CreateTool != null)
                            {
                                o_CreateTool(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // DeleteJoint
                        case commandNameType.DeleteJoint:
                            if (o_DeleteJoint != null)
                            {
                                o_DeleteJoint(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // DeleteModule
                        case commandNameType.DeleteModule:
                            if (o_DeleteModule != null)
                            {
                                o_DeleteModule(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // DeleteTool
                        case commandNameType.DeleteTool:
                            if (o_DeleteTool != null)
                            {
                                o_DeleteTool(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // CalculateJoint
                        case commandNameType.CalculateJoint:
                            if (o_CalculateJoint != null)
                            {
                                o_CalculateJoint(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // CalculateModule
                        case commandNameType.CalculateModule:
                            if (o_CalculateModule != null)
                            {
                                o_CalculateModule(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // CalculateTool
                        case commandNameType.CalculateTool:
                            if (o_CalculateTool != null)
                            {
                                o_CalculateTool(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;
                        //-----------------------------------------------------------
                        // ControllerSend
                        case commandNameType.ControllerSend:
                        // The three controller-send variants share the single o_ControllerSend
                        // handler.
                        case commandNameType.ControllerSendQuery:
                        case commandNameType.ControllerSendAssignment:
                            if (o_ControllerSend != null)
                            {
                                o_ControllerSend(cmd, i_Response);
                            }
                            else { err = errorNameType.UnsupportedCommand; }
                            break;

                        //-----------------------------------------------------------
                        // Not implemented yet, return an error response
                        default:
                            // Any command name not listed above is refused with
                            // UnsupportedCommand, whatever events have subscribers.
                            err = errorNameType.UnsupportedCommand;
                            break;
                    }
                }
                catch (Exception) { err = errorNameType.ErrorProcessingMethod; }

            }
            // err stays OK only when a handler was invoked and returned without throwing. The
            // catch above turns handler exceptions into ErrorProcessingMethod.
            return err;
        }



        /// <summary>
        /// Raised on the thread that calls i_Execute, after the transaction is registered and
        /// marked ACQUIRING and before it is queued or placed in the abort slot.
        /// </summary>
        public event Action<Transaction> o_Execute;
        /// <summary>
        /// Accepts a transaction for execution. A transaction that fails the admission test or is
        /// not in ACK state is ignored without any response or state change.
        /// </summary>
        public void i_Execute(Transaction t)
        {
            // Admission requires one of three things: both queues are idle, the previous accepted
            // command and this one can both be queued, or this is an abort. Example: with a
            // non-queueable command still in acquQ, canBeQueued is false, so a second ordinary
            // command is ignored until execQ and acquQ are empty, while an AbortE is still
            // accepted.
            if (execQ.Count == 0 && acquQ.Count == 0
              || (canBeQueued && t.Cmd.getCommandCanBeQueued())
              || t.Cmd.getCommandName() == commandNameType.AbortE
         )
            {
                if (t.State == TransactionState.ACK)
                {
                    // Only accepted ACK transactions update the flag, so admission of the next
                    // command depends on this command's queuing property.
                    canBeQueued = t.Cmd.getCommandCanBeQueued();
                    // Sequential and other tags live in separate maps, so the same tag number can
                    // exist once in each. Dictionary.Add throws ArgumentException if the number is
                    // already in its map; that happens before the state changes and before the
                    // transaction is queued. Both maps are changed and read under the lock of
                    // tagsSQ, as the worker thread removes and looks up tags while this runs.
                    lock (tagsSQ)
                        if (t.Tag.getTagType() == tagIdType.CommandTag) tagsSQ.Add(t.Tag.getTagNumber(), t);
                        else tagsFQ.Add(t.Tag.getTagNumber(), t);
                    // The transaction stays ACQUIRING until its State is set to EXECUTING, and
                    // only then does the worker dispatch it.
                    t.State = TransactionState.ACQUIRING;
                    // Subscribers see the transaction already registered, so responses with its
                    // tag can be found from this point on, though they are stored only once it
                    // reaches EXECUTE.
                    if (o_Execute != null) { o_Execute(t); }

                    //abort is a special case because it bypasses the queue entirely
                    if (t.Cmd.getCommandName() == commandNameType.AbortE)
                    {
                        // t_abort is the single abort slot, read and cleared by the worker. The
                        // abort is kept out of execQ so it is not held behind a queued command
                        // whose state is not yet EXECUTING.
                        t_abort = t;
                    }
                    else { execQ.Enqueue(t); }
                }
            }

        }

        /// <summary>
        /// Raised on the worker thread when a response cannot be assigned, and by i_Error on the
        /// caller's thread.
        /// </summary>
        public event Action<string> o_Error;
        public event Action<string, string> o_Unloaded;
        /// <summary>
        /// Forwards an error message to the same o_Error subscribers that receive the worker's
        /// warnings.
        /// </summary>
        public void i_Error(string err) { if (o_Error != null) { o_Error(err); } }

        /// <summary>
        /// The reply callback passed to every handler. It only queues the response, and the worker
        /// assigns it to a transaction in the response step of a pass.
        /// </summary>
        public void i_Response(Response r) { respQ.Enqueue(r); }

        /// <summary>
        /// Handler events for the command cases in Execute. Each is invoked synchronously on the
        /// worker thread with the command and i_Response, so a handler's running time delays every
        /// other step of the loop.
        /// </summary>
        public event Action<Command, Action<Response>> o_Abort;
        public event Action<Command, Action<Response>> o_StopDaemon;
        public event Action<Command, Action<Response>> o_OnMoveReport;
        /// <summary>
        /// Serves both OnPtMeasReport and OnScanReport.
        /// </summary>
        public event Action<Command, Action<Response>> o_OnPtMeasReport;
        public event Action<Command, Action<Response>> o_StartSession;
        public event Action<Command, Action<Response>> o_EndSession;
        public event Action<Command, Action<Response>> o_GetMachineClass;
        public event Action<Command, Action<Response>> o_GetDMEVersion;
        public event Action<Command, Action<Response>> o_ClearAllErrors;
        public event Action<Command, Action<Response>> o_Get;
        public event Action<Command, Action<Response>> o_GoTo;
        public event Action<Command, Action<Response>> o_PtMeas;
        public event Action<Command, Action<Response>> o_EnableUser;
        public event Action<Command, Action<Response>> o_DisableUser;
        public event Action<Command, Action<Response>> o_IsUserEnabled;
        public event Action<Command, Action<Response>> o_DataAcquire;
        public event Action<Command, Action<Response>> o_GetRawDataFile;
        public event Action<Command, Action<Response>> o_DelRawDataFile;
        public event Action<Command, Action<Response>> o_DeleteAcquisition;
        public event Action<Command, Action<Response>> o_DeleteAllAcquisitions;
        public event Action<Command, Action<Response>> o_Home;
        public event Action<Command, Action<Response>> o_IsHomed;
        public event Action<Command, Action<Response>> o_GetErrorInfo;
        public event Action<Command, Action<Response>> o_GetErrStatus;
        public event Action<Command, Action<Response>> o_GetXtdErrStatus;
        public event Action<Command, Action<Response>> o_Calibrate;
        public event Action<Command, Action<Response>> o_IsAlignable;
        public event Action<Command, Action<Response>> o_SetTool;
        public event Action<Command, Action<Response>> o_ChangeTool;
        public event Action<Command, Action<Response>> o_FindTool;
        public event Action<Command, Action<Response>> o_GetChangeToolAction;
        public event Action<Command, Action<Response>> o_AlignTool;
        public event Action<Command, Action<Response>> o_EnumTools;
        /// <summary>
        /// Serves EnumAllProp, EnumProp, GetProp, GetPropE and SetProp.
        /// </summary>
        public event Action<Command, Action<Response>> o_Prop;
        public event Action<Command, Action<Response>> o_Qualify;
        public event Action<Command, Action<Response>> o_EnumJoints;
        public event Action<Command, Action<Response>> o_EnumModules;
        public event Action<Command, Action<Response>> o_SelectJoint;
        public event Action<Command, Action<Response>> o_SelectModule;
        public event Action<Command, Action<Response>> o_SelectTool;
        public event Action<Command, Action<Response>> o_CreateJoint;
        public event Action<Command, Action<Response>> o_CreateModule;
        public event Action<Command, Action<Response>> o_CreateTool;
        public event Action<Command, Action<Response>> o_DeleteJoint;
        public event Action<Command, Action<Response>> o_DeleteModule;
        public event Action<Command, Action<Response>> o_DeleteTool;
        public event Action<Command, Action<Response>> o_CalculateJoint;
        public event Action<Command, Action<Response>> o_CalculateModule;
        public event Action<Command, Action<Response>> o_CalculateTool;
        /// <summary>
        /// Serves ControllerSend, ControllerSendQuery and ControllerSendAssignment.
        /// </summary>
        public event Action<Command, Action<Response>> o_ControllerSend;
    }
}
