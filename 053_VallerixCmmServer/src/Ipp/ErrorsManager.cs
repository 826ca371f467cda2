/*
 * Handles the server's error commands: abort, clearing errors, looking up error text, and
 * reporting basic and extended error status. Each i_ method first checks the command name and the
 * session state, and answers every rejected command through rd with an ErrorResponse followed by a
 * Complete response. i_Status collects non-OK, command-tagged error responses in errsQ, empties
 * that queue when an OK one arrives, and raises clearAllErrorsNeeded on severe errors until
 * i_ClearAllErrors resets it. Abort is the only command that is deferred: i_Abort leaves a
 * transaction on pendQ, and Execute and Acquire later raise o_Abort with it and set
 * clearAllErrorsNeeded. The other commands answer at once and dispose their transaction.
 */
using System;
using System.Collections.Generic;
using Vallerix.Cmm.Server.Interface;
using System.Reflection;

namespace Vallerix.Cmm.Server.Ipp
{
    public class ErrorsManager : BaseManager, IErrorsManager
    {
        #region Implementation of IErrorsManager
        /// <summary>
        /// Unlike the other commands, abort is refused when no IsInSession handler is attached, not
        /// only when the handler reports no session. It also skips the execQ check, so it is
        /// accepted even while other work is queued.
        /// </summary>
        public void i_Abort(Command cmd, Action<Response> rd)
        {
            if (cmd.getCommandName() != commandNameType.AbortE)
            {
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.ArgumentOutOfRange, "ServerIpp.Server.ErrorsManager.Abort"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }
            }
            else
            {
                // A missing session checker is answered with ArgumentOutOfRange rather than
                // BadContext, and the method returns before any transaction is created.
                if (this.IsInSession != null)
                {
                    if (!IsInSession())
                    {
                        if (rd != null)
                        {
                            rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.ErrorsManager.Abort"));
                            rd(new Response(cmd.getTag(), responseNameType.Complete));
                        }
                        return;
                    }
                }
                else
                {
                    if (rd != null)
                    {
                        rd(new ErrorResponse(cmd.getTag(), errorNameType.ArgumentOutOfRange, "ServerIpp.Server.ErrorsManager.Abort"));
                        rd(new Response(cmd.getTag(), responseNameType.Complete));
                    }
                    return;
                }

                // Recording this command's queueable flag changes the gate used by the later
                // commands in this class, which run while execQ is non-empty only if this flag and
                // their own flag are both true.
                canBeQueued = cmd.getCommandCanBeQueued();
                TransactionInternal ti = new TransactionInternal(cmd, rd);

                // With no o_Abort subscribers, the command is answered with an error at once and
                // its transaction is disposed instead of being queued.
                if (o_Abort == null) // if server says nothing can be done here
                {
                    if (rd != null)
                    {
                        rd(new ErrorResponse(ti.Tag, errorNameType.ArgumentOutOfRange, "ServerIpp.Server.ErrorsManager.Abort"));
                        rd(new Response(ti.Tag, responseNameType.Complete));
                    }
                    ti.Dispose();
                }
                else // if server has a handler
                {
                    // A fresh AbortE command with the same tag number is wrapped as the inner
                    // Transaction that Execute and Acquire receive as t.
                    int newTagNumber = ti.Tag.getTagNumber();
                    Command c = new Command(newTagNumber, commandNameType.AbortE);
                    Transaction t = new Transaction(c);
                    // Invks is set to the number of delegates subscribed to o_Abort, so two
                    // attached handlers give 2.
                    t.Invks = o_Abort.GetInvocationList().Length;
                    // Nothing is sent to rd on this path; the inner transaction is placed on ti's
                    // own PendQ, and ti is left on the manager's pendQ.
                    ti.PendQ.Enqueue(t);
                    pendQ.Enqueue(ti);
                }
            }
        }

        /// <summary>
        /// Unlike abort, a null IsInSession counts as being in session here. The command runs if
        /// execQ is empty, or if both the stored canBeQueued and this command's flag are true. For
        /// example, with one entry in execQ and a queueable previous command, a queueable
        /// ClearAllErrors runs; if either flag is false, the command gets CustErrBadConditions.
        /// </summary>
        public void i_ClearAllErrors(Command cmd, Action<Response> rd)
        {
            if (cmd.getCommandName() != commandNameType.ClearAllErrors)
            {
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.ArgumentOutOfRange, "ServerIpp.Server.ErrorsManager.ClearAllErrors"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }
            }
            else
            {
                if ((this.IsInSession != null) && !IsInSession())
                {
                    if (rd != null)
                    {
                        rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.ErrorsManager.ClearAllErrors"));
                        rd(new Response(cmd.getTag(), responseNameType.Complete));
                    }
                }
                else
                {
                    if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
                    {
                        canBeQueued = cmd.getCommandCanBeQueued();
                        TransactionInternal ti = new TransactionInternal(cmd, rd);

                        int newTagNumber = ti.Tag.getTagNumber();

                        // Only the flag is reset; errsQ is not emptied, so the status commands
                        // keep reporting stored errors until i_Status receives an OK
                        // command-tagged error.
                        clearAllErrorsNeeded = false;
                        if (rd != null)
                        {
                            rd(new Response(ti.Tag, responseNameType.Complete));
                        }
                        ti.Dispose();
                    }
                    else // queue is blocked and can't be accessed
                    {
                        if (rd != null)
                        {
                            rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.ErrorsManager.ClearAllErrors"));
                            rd(new Response(cmd.getTag(), responseNameType.Complete));
                        }
                    }
                }
            }
        }

        public void i_GetErrorInfo(Command cmd, Action<Response> rd)
        {
            if (cmd.getCommandName() != commandNameType.GetErrorInfo)
            {
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.ArgumentOutOfRange, "ServerIpp.Server.ErrorsManager.GetErrorInfo"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }
            }
            else
            {
                // The error number can only be read from the GetErrorInfoCommand subtype, so a
                // command with the right name but another runtime type is refused with
                // ArgumentOutOfRange.
                GetErrorInfoCommand getErrCmd = cmd as GetErrorInfoCommand;
                if (getErrCmd == null)
                {
                    if (rd != null)
                    {
                        rd(new ErrorResponse(cmd.getTag(), errorNameType.ArgumentOutOfRange, "ServerIpp.Server.ErrorsManager.GetErrorInfo"));
                        rd(new Response(cmd.getTag(), responseNameType.Complete));
                    }
                }
                else
                {
                    if ((this.IsInSession != null) && !IsInSession())
                    {
                        if (rd != null)
                        {
                            rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.ErrorsManager.GetErrorInfo"));
                            rd(new Response(cmd.getTag(), responseNameType.Complete));
                        }
                    }
                    else
                    {
                        if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
                        {
                            canBeQueued = cmd.getCommandCanBeQueued();
                            TransactionInternal ti = new TransactionInternal(cmd, rd);

                            int newTagNumber = ti.Tag.getTagNumber();

                            // Enum.IsDefined tests the raw number against the declared
                            // errorNameType values. For a defined number, an ErrorResponse is
                            // built only to read the text of its error, and that text is returned
                            // as a StringResponse. Any other number returns the fixed text
                            // "Unknown error number". Both cases end with Complete.
                            if (Enum.IsDefined(typeof(errorNameType), getErrCmd.getErrorNumber()))
                            {
                                ErrorResponse err = new ErrorResponse(ti.Tag, (errorNameType)getErrCmd.getErrorNumber(), "");
                                if (rd != null)
                                {
                                    rd(new StringResponse(newTagNumber, err.getTheError().getText()));
                                }
                            }
                            else
                            {
                                if (rd != null)
                                {
                                    rd(new StringResponse(newTagNumber, "Unknown error number"));
                                }
                            }
                            if (rd != null)
                            {
                                rd(new Response(ti.Tag, responseNameType.Complete));
                            }
                            ti.Dispose();
                        }
                        else // queue is blocked and can't be accessed
                        {
                            if (rd != null)
                            {
                                rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.ErrorsManager.GetErrorInfo"));
                                rd(new Response(cmd.getTag(), responseNameType.Complete));
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// This uses the same session and execQ gate as ClearAllErrors. It reports only whether any
        /// error is stored, and it leaves errsQ unchanged.
        /// </summary>
        public void i_GetErrStatus(Command cmd, Action<Response> rd)
        {
            if (cmd.getCommandName() != commandNameType.GetErrStatusE)
            {
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.ArgumentOutOfRange, "ServerIpp.Server.ErrorsManager.GetErrStatus"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }
            }
            else
            {
                if ((this.IsInSession != null) && !IsInSession())
                {
                    if (rd != null)
                    {
                        rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.ErrorsManager.GetErrStatus"));
                        rd(new Response(cmd.getTag(), responseNameType.Complete));
                    }
                }
                else
                {
                    if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
                    {
                        canBeQueued = cmd.getCommandCanBeQueued();
                        TransactionInternal ti = new TransactionInternal(cmd, rd);

                        int newTagNumber = ti.Tag.getTagNumber();
                        if (rd != null)
                        {
                            // The response class depends on the tag type. A CommandTag gets
                            // GetErrStatusResponse, and any other tag gets GetErrStatusEResponse.
                            // Both carry true when errsQ holds at least one entry. All responses
                            // here depend on rd being non-null, but ti is disposed either way.
                            if (ti.Tag.getTagType() == tagIdType.CommandTag)
                            {
                                rd(new GetErrStatusResponse(newTagNumber, (errsQ.Count > 0)));
                            }
                            else
                            {
                                rd(new GetErrStatusEResponse(newTagNumber, (errsQ.Count > 0)));
                            }
                            rd(new Response(ti.Tag, responseNameType.Complete));
                        }
                        ti.Dispose();
                    }
                    else // queue is blocked and can't be accessed
                    {
                        if (rd != null)
                        {
                            rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.ErrorsManager.GetErrStatus"));
                            rd(new Response(cmd.getTag(), responseNameType.Complete));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Extended status sends, in order: user-enabled, homed, the basic error flag, one
        /// ErrorDataResponse for each stored error, and then Complete.
        /// </summary>
        public void i_GetXtdErrStatus(Command cmd, Action<Response> rd)
        {
            if (cmd.getCommandName() != commandNameType.GetXtdErrStatus)
            {
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.ArgumentOutOfRange, "ServerIpp.Server.ErrorsManager.GetXtdErrStatus"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }
            }
            else
            {
                if ((this.IsInSession != null) && !IsInSession())
                {
                    if (rd != null)
                    {
                        rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.ErrorsManager.GetXtdErrStatus"));
                        rd(new Response(cmd.getTag(), responseNameType.Complete));
                    }
                }
                else
                {
                    if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
                    {
                        canBeQueued = cmd.getCommandCanBeQueued();
                        TransactionInternal ti = new TransactionInternal(cmd, rd);

                        int newTagNumber = ti.Tag.getTagNumber();
                        if (rd != null)
                        {
                            // IsUserEnabled returns an int and only the value 1 counts as enabled,
                            // so 0 or 2 both report false. The user-enabled and homed responses
                            // are each left out when their handler is not attached.
                            if (this.IsUserEnabled != null)
                            {
                                rd(new IsUserEnabledResponse(newTagNumber, (IsUserEnabled() == 1)));
                            }

                            if (this.IsHomed != null)
                            {
                                rd(new IsHomedResponse(newTagNumber, IsHomed()));
                            }

                            rd(new GetErrStatusResponse(newTagNumber, (errsQ.Count > 0)));

                            // errsQ is reported without being consumed. Each entry is dequeued,
                            // held in tempQ, and sent as an ErrorDataResponse with its error type
                            // and causing method, and then all entries are put back in their
                            // original order. For example, stored errors A and B reach rd as A
                            // then B, and errsQ again holds A then B.
                            if (errsQ.Count > 0)
                            {
                                Queue<ErrorResponse> tempQ = new Queue<ErrorResponse>();
                                while (errsQ.Count > 0)
                                {
                                    ErrorResponse head = errsQ.Dequeue();
                                    tempQ.Enqueue(head);
                                    ErrorDataResponse dr = new ErrorDataResponse(newTagNumber, ti.Tag.getTagType(), head.getTheError().getType(), head.getCausingMethod());
                                    rd(dr);
                                }
                                while (tempQ.Count > 0)
                                {
                                    errsQ.Enqueue(tempQ.Dequeue());
                                }
                            }
                            
                            rd(new Response(ti.Tag, responseNameType.Complete));
                        }
                        ti.Dispose();
                    }
                    else // queue is blocked and can't be accessed
                    {
                        if (rd != null)
                        {
                            rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.ErrorsManager.GetXtdErrStatus"));
                            rd(new Response(cmd.getTag(), responseNameType.Complete));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The flag is set by severe statuses in i_Status or by Acquire for abort, and it is
        /// cleared only by i_ClearAllErrors.
        /// </summary>
        public Boolean ro_IsClearAllErrorsNeeded()
        {
            return clearAllErrorsNeeded;
        }

        #endregion
        #region Events not handled by other managers
        /// <summary>
        /// When this event has no subscribers, i_Abort refuses the command, while the other
        /// commands and i_Status behave as if a session were open.
        /// </summary>
        public event Func<bool> IsInSession;

        /// <summary>
        /// This is read only by i_GetXtdErrStatus, where the value 1 means enabled.
        /// </summary>
        public event Func<int> IsUserEnabled;

        public event Func<bool> IsHomed;
        #endregion

        #region Implementation of IServerOutputs
        /// <summary>
        /// The queue holds non-OK error responses carrying command tags, in arrival order; i_Status
        /// empties it on an OK command-tagged error.
        /// </summary>
        private Queue<ErrorResponse> errsQ = new Queue<ErrorResponse>();
        /// <summary>
        /// The text is forwarded to o_Error subscribers and dropped when there are none.
        /// </summary>
        public void i_Error(String err)
        {
            if (o_Error != null)
            {
                o_Error(err);
            }
        }

        public void i_Status(Response r)
        {
            // Statuses that arrive outside a session are ignored entirely, so neither the flag nor
            // errsQ changes.
            if ((IsInSession != null) && !IsInSession())
            {
                return;
            }
            // Responses that are not ErrorResponse instances have no effect here.
            ErrorResponse eResp = r as ErrorResponse;
            if (eResp != null)
            {
                // Indicate that the error registers should be cleared.... Should be done before 
                // the next command can be sent to the controller.
                if ((eResp.getTheError().getSeverity() >= 2) && (eResp.getTheError().getType() != errorNameType.OK))
                {
                    // The threshold is severity 2 or higher with a non-OK type. Severity 1 does
                    // not set the flag, and an OK error of any severity does not set it either.
                    clearAllErrorsNeeded = true;
                }

                // clear the queue if the error is in the preconditions, otherwise if an error add it to the queue
                if (eResp.getTag().getTagType() == tagIdType.CommandTag)
                {
                    // For command-tagged errors, OK empties errsQ. Errors with other tag types are
                    // neither queued nor used to clear the queue, although they can still set
                    // clearAllErrorsNeeded above.
                    if (eResp.getTheError().getType() == errorNameType.OK)
                    {
                        while (errsQ.Count > 0)
                        {
                            errsQ.Dequeue();
                        }
                    }
                    else
                    {
                        // Subscribers get the original response before it is stored, and the error
                        // is stored whether or not anyone is subscribed.
                        if (o_UnsolicitedError != null)
                        {
                            o_UnsolicitedError(r);
                        }
                        errsQ.Enqueue(eResp);
                    }
                }
            }
        }

        #endregion
        #region internal events for an Outputs delegate
        /// <summary>
        /// Execute raises this with the inner transaction's command and i_Response as the reply
        /// callback, so handler replies go through i_Response rather than the rd given to i_Abort.
        /// </summary>
        public event Action<Command, Action<Response>> o_Abort;

        /// <summary>
        /// This is raised by i_Status for every non-OK command-tagged error, just before the error
        /// is added to errsQ.
        /// </summary>
        public event Action<Response> o_UnsolicitedError;

        public event Action<String> o_Error;

        #endregion



        #region Event dispatchers protected
        /// <summary>
        /// AbortE is the only name dispatched, and Execute does nothing further when no handlers
        /// remain on o_Abort. Any other command name gets an error and a Complete response enqueued
        /// on t.Responses instead of being sent straight to rd.
        /// </summary>
        protected override void Execute(TransactionInternal ti, Transaction t)
        {
            commandNameType type = ti.Cmd.getCommandName();
            Command c = ti.Cmd;

            switch (type)
            {
                case commandNameType.AbortE: // 1
                    if (o_Abort != null)
                    {
                        o_Abort(t.Cmd, this.i_Response);
                    }
                    break;
                default:
                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.ArgumentOutOfRange, "ServerIpp.Server.ErrorsManager.Execute"));
                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                    break;
            }
        }

        /// <summary>
        /// For an outer AbortE, this checks that the inner command is also AbortE, as i_Abort
        /// builds it, and then marks the error registers as needing a clear. A mismatch or any
        /// other command name enqueues an error and a Complete response on t.Responses. The
        /// returned startDelayResp stays null on every path.
        /// </summary>
        protected override Response Acquire(TransactionInternal ti, Transaction t, Response r)
        {
            commandNameType type = ti.Cmd.getCommandName();
            Command c = ti.Cmd;
            Response startDelayResp = null;
            switch (type)
            {
                case commandNameType.AbortE: // 1
                    if (t.Cmd.getCommandName() == commandNameType.AbortE)
                    {
                        clearAllErrorsNeeded = true;
                    }
                    else
                    {
                        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.ArgumentOutOfRange, "ServerIpp.Server.ErrorsManager.Abort"));
                        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                    }
                    break;
                default:
                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.ArgumentOutOfRange, "ServerIpp.Server.ErrorsManager.Acquire"));
                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                    break;
            }
            return startDelayResp;
        }
        #endregion

        #region Private Members
        /// <summary>
        /// The flag starts false and is read by ro_IsClearAllErrorsNeeded.
        /// </summary>
        private bool clearAllErrorsNeeded = false;
        #endregion
    }
}
