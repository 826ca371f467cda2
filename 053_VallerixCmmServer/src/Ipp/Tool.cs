/*
 * Handles the tool commands of a measuring-machine command server. Each public i_ handler checks
 * four things in turn: the command's name and class, the session and error predicates, and whether
 * the manager can take another transaction. It then refuses with an error followed by Complete,
 * answers at once, or wraps the command in a TransactionInternal and puts it on pendQ. That
 * transaction's PendQ holds one or more sub-commands. Execute passes each sub-command to the
 * matching o_ event subscriber with base.i_Response as callback, and Acquire filters, stores or
 * reshapes each response. Named acquisitions live in acqQ, and actTool, set when SetTool
 * completes, is what the property commands address.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace Vallerix.Cmm.Server.Ipp
{
    /// <summary>
    /// All public command handlers share one reply contract. On refusal they send an ErrorResponse
    /// and then a Complete carrying the command's tag, so the caller always sees the exchange
    /// closed. A null callback rd is accepted and only suppresses the replies; the checks and
    /// queueing still run. Handlers that finish synchronously dispose their TransactionInternal
    /// themselves. Handlers that queue work hand it over to pendQ instead and do not dispose it.
    /// </summary>
    public class Tool : BaseManager,ITool
    {
        private static string source = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;
        private static string version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
        private static int baseId = 3000;

        /// <summary>
        /// Stored acquisitions, keyed by acquisition name; each value is one flat list of doubles.
        /// For a point response, Acquire appends X, Y and Z in that order. For a scan response, it
        /// appends the scan data as delivered. Example: points (1,2,3) then (4,5,6) under "a" give
        /// [1,2,3,4,5,6]. i_DataAcquire refuses a name already present, while i_GetRawDataFile
        /// requires the name to be present. i_DeleteAcquisition and i_DeleteAllAcquisitions remove
        /// entries; the raw data files on disk are left alone.
        /// </summary>
        private Dictionary<string, List<double>> acqQ = new Dictionary<string, List<double>>();

        /// <summary>
        /// Tool object read and written by GetProp, SetProp, EnumAllProp and EnumProp. Only Acquire
        /// changes it: it takes the command's tool when a SetTool sub-transaction completes without
        /// error, and falls back to unDefTool when one answers Null. While it is null, a property
        /// whose first key is "Tool" finds no target. GetProp then answers with an empty property
        /// list, and SetProp and the enumerations send only the closing Complete.
        /// </summary>
        private Interface.Properties.Catalogue.Ktool.Base.IKtool actTool = null;
        /// <summary>
        /// Remembers the last tool activated whose Name is exactly "UnDefTool" (ordinal,
        /// case-sensitive string equality). Acquire restores actTool to this value when a SetTool
        /// sub-transaction reports a Null response. If no such tool was ever activated, actTool
        /// becomes null.
        /// </summary>
        private Interface.Properties.Catalogue.Ktool.Base.IKtool unDefTool = null;

        /// <summary>
        /// Context numbers attached to the four CsyTransform sub-commands that i_SetTool queues.
        /// Acquire reads the context back from each CsyTransformResponse to choose which vector of
        /// the tool to overwrite: 0 offset, 1 primary, 2 secondary, 3 tertiary alignment. The
        /// numeric values travel in the commands, so changing them changes which vector a response
        /// updates.
        /// </summary>
        private enum CsyTransformContext
        {
            ToolOffset = 0,
            ToolAlignment1 = 1,
            ToolAlignment2 = 2,
            ToolAlignment3 = 3
        };

        /// <summary>
        /// Writer used by Execute for GetRawDataFile. It receives the target path and the stored
        /// doubles, and reports its outcome through base.i_Response.
        /// </summary>
        private IRawDataWriter rdwAscii = new RawDataAsciiWriter();
        private IRawDataWriter rdwPsl = new RawDataPslWriter();

        /// <summary>
        /// Directory that holds raw data files. GetFolderPath with SpecialFolderOption.Create
        /// creates the common application data folder if it is missing. The trailing separator
        /// matters for GetAcqPath: its prefix test compares against a directory ending in a
        /// separator, so a sibling folder whose name merely starts with "Data" does not match.
        /// </summary>
        private string acqUrl = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData, Environment.SpecialFolderOption.Create) + "\\Vallerix\\Vallerix.Cmm.Server\\Data\\";

        public Tool() { }

        #region (Static) Properties
        #endregion

        #region (Public) Events

        public event Action<string> o_Error;

        public double ro_OffsetX()
        {
            return 0.0;
        }

        public double ro_OffsetY()
        {
            return 0.0;
        }

        public double ro_OffsetZ()
        {
            return 0.0;
        }

        public double ro_ER()
        {
            return 0.0;
        }

        public double ro_DirI()
        {
            return 0.0;
        }

        public double ro_DirJ()
        {
            return 0.0;
        }

        public double ro_DirK()
        {
            return 0.0;
        }



        /// <summary>
        /// Optional session predicate, asked before any command is accepted. With no handler
        /// attached the check is skipped and the command proceeds. When it returns false, the
        /// command is refused with ToolNotFound. With several handlers, invoking a Func event
        /// returns only the last handler's result.
        /// </summary>
        public event Func<bool> IsInSession;

        /// <summary>
        /// Optional predicate that, while true, makes the handlers refuse commands with
        /// CustErrDriverError. i_SetTool does not consult it, so a tool can still be selected in
        /// that state. With no handler attached, commands are not blocked by it.
        /// </summary>
        public event Func<bool> IsClearAllErrorsNeeded;

        public event Func<bool> IsAlignable;
        #endregion

        #region (Public) Methods

        #region Commands

        /// <summary>
        /// Accepts a Get command and queues it as one sub-command. The sub-command is a fresh
        /// GetCommand carrying only the client's X, Y and Z selection. Acquire later copies the
        /// client's full selection (X, Y, Z, R and the three tool angles) onto the returned point.
        /// If no o_Get subscriber is attached, the command is refused before anything is queued.
        /// </summary>
        public void i_Get(Interface.Command cmd, Action<Interface.Response> rd)
        {

            // The name is checked before the class and before any state, so a command misrouted
            // here fails with ErrorProcessingMethod even outside a session.
            if (cmd.getCommandName() != Interface.commandNameType.Get)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Get"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }

            // Passing the name check does not guarantee the concrete class, so the cast is tested
            // separately. The typed command is needed later to read the axis flags.
            Interface.GetCommand getCmd = cmd as Interface.GetCommand;
            if (getCmd == null)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Get"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }

            // Session state is checked only after the command itself is known to be well formed.
            // An out-of-session request is therefore reported as ToolNotFound, not as a malformed
            // command.
            if (IsInSession != null)
            {
                if (!IsInSession())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ToolNotFound, "ServerIpp.Server.Tool.Get"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }


            // A pending clear-all-errors condition blocks the command here, before the admission
            // test, so canBeQueued is not touched for a blocked command.
            if (IsClearAllErrorsNeeded != null)
            {
                if (IsClearAllErrorsNeeded())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.Get"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            // Admission rule shared by every handler. A command is accepted when execQ is empty,
            // or when both the previously admitted command and this one allow queueing. Example:
            // with one transaction executing that was admitted as queueable, a queueable Get is
            // accepted, while a non-queueable Get falls through to CustErrBadConditions.
            if (execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                // Records this command's queueability for the next admission. After a
                // non-queueable command is admitted, later commands are refused until execQ is
                // empty again.
                canBeQueued = cmd.getCommandCanBeQueued();
                // Pairs the command with its callback. The tag taken from this object is used for
                // every reply and for the sub-command that is built next.
                Interface.TransactionInternal ti = new Interface.TransactionInternal(cmd, rd);

                // Without a subscriber, no one could execute the sub-command. The transaction is
                // therefore answered and disposed here instead of being queued.
                if (o_Get == null)
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(ti.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Get"));
                        rd(new Interface.Response(ti.Tag, Interface.responseNameType.Complete));
                    }
                    ti.Dispose();
                    return;
                }

                int toolTag = ti.Tag.getTagNumber();
                // The rebuilt Get reuses the transaction's tag number and asks only for the
                // client's X, Y and Z flags; the other four flags are false. Example: a client Get
                // of X, Z and R produces a sub-command with X and Z set. Acquire then marks R on
                // the returned point again.
                Interface.Command gcmd = new Interface.GetCommand(toolTag, false, getCmd.getHasX(), getCmd.getHasY(), getCmd.getHasZ(), false, false, false);
                Interface.Transaction t = new Interface.Transaction(gcmd);
                // The sub-command goes into the transaction's own queue before the transaction is
                // placed on the manager's pendQ. The transaction is therefore complete when it
                // becomes visible there.
                ti.PendQ.Enqueue(t);


                pendQ.Enqueue(ti);
                return;
            }

            // Reached only when admission failed, meaning another non-queueable transaction is in
            // progress or this command cannot be queued behind one.
            if (rd != null)
            {
                rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrBadConditions, "ServerIpp.Server.Tool.Get"));
                rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
            }
        }

        /// <summary>
        /// Accepts a GoTo and queues the client's command unchanged as the single sub-command.
        /// Execute forwards it to o_GoTo. Acquire passes no response on for GoTo because it returns
        /// null in that case. The checks and their error codes match i_Get, including the refusal
        /// when no o_GoTo subscriber is attached.
        /// </summary>
        public void i_GoTo(Interface.Command cmd, Action<Interface.Response> rd)
        {
            if (cmd.getCommandName() != Interface.commandNameType.GoTo)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.GoTo"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }

            Interface.GoToCommand goToCommand = cmd as Interface.GoToCommand;
            if (goToCommand == null)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.GoTo"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }
            if (IsInSession != null)
            {
                if (!IsInSession())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ToolNotFound, "ServerIpp.Server.Tool.GoTo"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (IsClearAllErrorsNeeded != null)
            {
                if (IsClearAllErrorsNeeded())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.GoTo"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            // Same admission rule as the other handlers: accepted when execQ is empty or when both
            // this command and the last admitted one may be queued.
            if (execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();
                Interface.TransactionInternal ti = new Interface.TransactionInternal(cmd, rd);

                if (o_GoTo == null)
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(ti.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.GoTo"));
                        rd(new Interface.Response(ti.Tag, Interface.responseNameType.Complete));
                    }
                    ti.Dispose();
                    return;
                }

                int toolTag = ti.Tag.getTagNumber();

                // The original command object is wrapped as the sub-transaction, so Execute sees
                // the name GoTo under a GoTo top-level command and passes its name check.
                ti.PendQ.Enqueue(new Interface.Transaction(cmd));

                pendQ.Enqueue(ti);
                return;
            }

            if (rd != null)
            {
                rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrBadConditions, "ServerIpp.Server.Tool.GoTo"));
                rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
            }
        }



        /// <summary>
        /// Accepts a point measurement and queues the client's command unchanged as the single
        /// sub-command. Execute hands it to o_PtMeas. Acquire returns the measured response as it
        /// arrived. The command is refused with ErrorProcessingMethod when no o_PtMeas subscriber
        /// is attached.
        /// </summary>
        public void i_PtMeas(Interface.Command cmd, Action<Interface.Response> rd)
        {
            if (cmd.getCommandName() != Interface.commandNameType.PtMeas)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.PtMeas"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }
            Interface.PtMeasCommand ptMeasCommand = cmd as Interface.PtMeasCommand;
            if (ptMeasCommand == null)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.PtMeas"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }
            if (IsInSession != null)
            {
                if (!IsInSession())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ToolNotFound, "ServerIpp.Server.Tool.PtMeas"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (IsClearAllErrorsNeeded != null)
            {
                if (IsClearAllErrorsNeeded())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.PtMeas"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();
                Interface.TransactionInternal ti = new Interface.TransactionInternal(cmd, rd);

                if (o_PtMeas == null)
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(ti.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.PtMeas"));
                        rd(new Interface.Response(ti.Tag, Interface.responseNameType.Complete));
                    }
                    ti.Dispose();
                    return;
                }

                int toolTag = ti.Tag.getTagNumber();

                // One sub-transaction per PtMeas; Execute's PtMeas case requires this sub-command
                // to carry the name PtMeas itself.
                ti.PendQ.Enqueue(new Interface.Transaction(cmd));

                pendQ.Enqueue(ti);
                return;
            }

            if (rd != null)
            {
                rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrBadConditions, "ServerIpp.Server.Tool.PtMeas"));
                rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
            }
        }

        /// <summary>
        /// Starts a named single-shot acquisition and carries it out as one point measurement
        /// through o_PtMeas. The measured coordinates are not sent to the client. Acquire appends
        /// them to acqQ under the acquisition name, and GetRawDataFile later writes them out. Only
        /// the SingleShot type with N equal to 2 is accepted, and the name must not already be
        /// stored.
        /// </summary>
        public void i_DataAcquire(Interface.Command cmd, Action<Interface.Response> rd)
        {
            if (cmd.getCommandName() != Interface.commandNameType.DataAcquire)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.DataAcquire"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }

            Interface.DataAcquireCommand acqCommand = cmd as Interface.DataAcquireCommand;
            if (acqCommand == null)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.DataAcquire"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }

            if (IsInSession != null)
            {
                if (!IsInSession())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ToolNotFound, "ServerIpp.Server.Tool.DataAcquire"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (IsClearAllErrorsNeeded != null)
            {
                if (IsClearAllErrorsNeeded())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.DataAcquire"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();
                Interface.TransactionInternal ti = new Interface.TransactionInternal(cmd, rd);

                // The acquisition runs as a PtMeas sub-command, so it is the point-measurement
                // subscriber that must be present, not a dedicated one.
                if (o_PtMeas == null)
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(ti.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.DataAcquire"));
                        rd(new Interface.Response(ti.Tag, Interface.responseNameType.Complete));
                    }
                    ti.Dispose();
                    return;
                }

                int toolTag = ti.Tag.getTagNumber();

                // Both conditions must hold. Example: SingleShot with N=2 passes. SingleShot with
                // N=3, or any other acquisition type, is refused with ErrorProcessingMethod and
                // the transaction is disposed.
                if (acqCommand.getType() != Interface.DataAcquireType.SingleShot || acqCommand.getN() != 2)
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(ti.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.DataAcquire"));
                        rd(new Interface.Response(ti.Tag, Interface.responseNameType.Complete));
                    }
                    ti.Dispose();
                    return;
                }

                // Names are unique in acqQ. Reusing a name is refused with BadArgument until the
                // entry is removed by DeleteAcquisition or DeleteAllAcquisitions. Note that the
                // entry itself is created only in Acquire, when the first data response arrives.
                if (acqQ.ContainsKey(acqCommand.getAcqName()))
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(ti.Tag, Interface.errorNameType.BadArgument, "ServerIpp.Server.Tool.DataAcquire"));
                        rd(new Interface.Response(ti.Tag, Interface.responseNameType.Complete));
                    }
                    ti.Dispose();
                    return;
                }

                if (o_PtMeas != null)
                {
                    // Builds the point measurement from element 1 of the command's Xa, Ya and Za
                    // arrays, passes three true flags and one false flag, and uses zero for the
                    // three trailing values. It reuses the transaction's tag number so responses
                    // stay tied to this acquisition.
                    Interface.PtMeasCommand cmdPtMeas = new Interface.PtMeasCommand(ti.Tag.getTagNumber(), true, true, true, false, acqCommand.getXa()[1], acqCommand.getYa()[1], acqCommand.getZa()[1], 0.0, 0.0, 0.0);
                    Interface.Transaction t = new Interface.Transaction(cmdPtMeas);
                    ti.PendQ.Enqueue(t);
                }
                // Queued with a PtMeas sub-command under a DataAcquire top-level command. Execute
                // and Acquire both dispatch on that pairing.
                pendQ.Enqueue(ti);
                return;
            }

            if (rd != null)
            {
                rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrBadConditions, "ServerIpp.Server.Tool.DataAcquire"));
                rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
            }

        }



        /// <summary>
        /// Requests that the stored acquisition named in the command be written to a raw data file.
        /// Admission requires the name to exist in acqQ, otherwise the reply is BadArgument. The
        /// command itself is queued as the sub-command. Execute then resolves the file path with
        /// GetAcqPath and hands the stored values to the ASCII writer.
        /// </summary>
        public void i_GetRawDataFile(Interface.Command cmd, Action<Interface.Response> rd)
        {
            if (cmd.getCommandName() != Interface.commandNameType.GetRawDataFile)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.GetRawDataFile"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }

            Interface.GetRawDataFileCommand getRawDataFileCommand = cmd as Interface.GetRawDataFileCommand;

            if (getRawDataFileCommand == null)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.GetRawDataFile"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }

            if (IsInSession != null)
            {
                if (!IsInSession())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ToolNotFound, "ServerIpp.Server.Tool.GetRawDataFile"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (IsClearAllErrorsNeeded != null)
            {
                if (IsClearAllErrorsNeeded())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.GetRawDataFile"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();
                Interface.TransactionInternal ti = new Interface.TransactionInternal(cmd, rd);

                int toolTag = ti.Tag.getTagNumber();

                // The name is looked up as given, with the dictionary's default ordinal
                // comparison. Example: an acquisition stored as "Run1" is not found under "run1".
                if (!acqQ.ContainsKey(getRawDataFileCommand.getAcqName()))
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(ti.Tag, Interface.errorNameType.BadArgument, "ServerIpp.Server.Tool.GetRawDataFile"));
                        rd(new Interface.Response(ti.Tag, Interface.responseNameType.Complete));
                    }
                    ti.Dispose();
                    return;
                }

                // No subscriber is needed, because Execute performs the write itself through
                // rdwAscii rather than raising an event.
                ti.PendQ.Enqueue(new Interface.Transaction(cmd));

                pendQ.Enqueue(ti);
                return;
            }

            if (rd != null)
            {
                rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrBadConditions, "ServerIpp.Server.Tool.GetRawDataFile"));
                rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
            }


        }

        /// <summary>
        /// Deletes the raw data files of an acquisition synchronously and answers with Complete
        /// only. The stored values in acqQ are not touched, so the acquisition can be written out
        /// again. A name that resolves outside the data directory is refused with
        /// ErrorProcessingMethod.
        /// </summary>
        public void i_DelRawDataFile(Interface.Command cmd, Action<Interface.Response> rd)
        {
            if (cmd.getCommandName() != Interface.commandNameType.DelRawDataFile)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.DelRawDataFile"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }
            Interface.DelRawDataFileCommand delRawDataFileCommand = cmd as Interface.DelRawDataFileCommand;
            if (delRawDataFileCommand == null)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.DelRawDataFile"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }

            if (IsInSession != null)
            {
                if (!IsInSession())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ToolNotFound, "ServerIpp.Server.Tool.DelRawDataFile"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (IsClearAllErrorsNeeded != null)
            {
                if (IsClearAllErrorsNeeded())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.DelRawDataFile"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }


            if (execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();
                Interface.TransactionInternal ti = new Interface.TransactionInternal(cmd, rd);

                int toolTag = ti.Tag.getTagNumber();

                // GetAcqPath returns the absolute path without extension, or null when the name
                // would leave acqUrl. Example: "run1" resolves to acqUrl plus run1, while "..\x"
                // gives null.
                string url = GetAcqPath(delRawDataFileCommand.getAcqName());
                if (url == null)
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(ti.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.DelRawDataFile"));
                        rd(new Interface.Response(ti.Tag, Interface.responseNameType.Complete));
                    }
                    ti.Dispose();
                    return;
                }
                // Both known extensions are tried independently. A missing file is skipped, so
                // deleting an acquisition that was never written still succeeds.
                if (File.Exists(url + ".psl"))
                    File.Delete(url + ".psl");
                if (File.Exists(url + ".txt"))
                    File.Delete(url + ".txt");



                // Success carries no data response, only the Complete tagged with this
                // transaction.
                if (rd != null)
                {
                    rd(new Interface.Response(ti.Tag, Interface.responseNameType.Complete));
                }
                ti.Dispose();
                return;
            }

            if (rd != null)
            {
                rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrBadConditions, "ServerIpp.Server.Tool.DelRawDataFile"));
                rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
            }

        }



        /// <summary>
        /// Removes one acquisition from acqQ synchronously and answers with Complete. An unknown
        /// name is not an error; the command still completes normally. Files already written for it
        /// stay on disk.
        /// </summary>
        public void i_DeleteAcquisition(Interface.Command cmd, Action<Interface.Response> rd)
        {
            if (cmd.getCommandName() != Interface.commandNameType.DeleteAcquisition)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.DeleteAcquisition"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }

            Interface.DeleteAcquisitionCommand deleteAcquisitionCommand = cmd as Interface.DeleteAcquisitionCommand;
            if (deleteAcquisitionCommand == null)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.DeleteAcquisition"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }

            if (IsInSession != null)
            {
                if (!IsInSession())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ToolNotFound, "ServerIpp.Server.Tool.DeleteAcquisition"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (IsClearAllErrorsNeeded != null)
            {
                if (IsClearAllErrorsNeeded())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.DeleteAcquisition"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();
                Interface.TransactionInternal ti = new Interface.TransactionInternal(cmd, rd);

                int toolTag = ti.Tag.getTagNumber();

                // Looks the name up before removing it, so an absent entry leaves acqQ unchanged
                // and the reply is the same Complete as for a present one.
                if (acqQ.ContainsKey(deleteAcquisitionCommand.getAcqName()))
                {
                    acqQ.Remove(deleteAcquisitionCommand.getAcqName());
                }

                // No work is queued, so the transaction is answered and disposed here.
                if (rd != null)
                {
                    rd(new Interface.Response(ti.Tag, Interface.responseNameType.Complete));
                }
                ti.Dispose();
                return;
            }

            if (rd != null)
            {
                rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrBadConditions, "ServerIpp.Server.Tool.DeleteAcquisition"));
                rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
            }


        }

        /// <summary>
        /// Empties acqQ in one step and answers with Complete. Only the command name is checked
        /// here; the class cast that the other handlers perform is skipped, since no command fields
        /// are read.
        /// </summary>
        public void i_DeleteAllAcquisitions(Interface.Command cmd, Action<Interface.Response> rd)
        {
            if (cmd.getCommandName() != Interface.commandNameType.DeleteAllAcquisitions)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.DeleteAllAcquisitions"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }
            if (IsInSession != null)
            {
                if (!IsInSession())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ToolNotFound, "ServerIpp.Server.Tool.DeleteAllAcquisitions"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (IsClearAllErrorsNeeded != null)
            {
                if (IsClearAllErrorsNeeded())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.DeleteAllAcquisitions"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();
                Interface.TransactionInternal ti = new Interface.TransactionInternal(cmd, rd);

                int toolTag = ti.Tag.getTagNumber();

                // Every stored acquisition is dropped. Raw data files already written stay on
                // disk.
                acqQ.Clear();

                if (rd != null)
                {
                    rd(new Interface.Response(ti.Tag, Interface.responseNameType.Complete));
                }
                ti.Dispose();
                return;
            }

            if (rd != null)
            {
                rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrBadConditions, "ServerIpp.Server.Tool.DeleteAllAcquisitions"));
                rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
            }


        }

        /// <summary>
        /// Accepts a Calibrate command and queues it unchanged. Execute forwards it to o_Calibrate.
        /// Acquire passes on only responses named DataCalibrate and turns any other response into
        /// an error followed by Complete.
        /// </summary>
        public void i_Calibrate(Interface.Command cmd, Action<Interface.Response> rd)
        {
            if (cmd.getCommandName() != Interface.commandNameType.Calibrate)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Calibrate"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }

            Interface.CalibrateCommand calibrateCommand = cmd as Interface.CalibrateCommand;
            if (calibrateCommand == null)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Calibrate"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }


            if (IsInSession != null)
            {
                if (!IsInSession())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ToolNotFound, "ServerIpp.Server.Tool.Calibrate"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (IsClearAllErrorsNeeded != null)
            {
                if (IsClearAllErrorsNeeded())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.Calibrate"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();
                Interface.TransactionInternal ti = new Interface.TransactionInternal(cmd, rd);

                // Refused with ErrorProcessingMethod when there is no calibration subscriber to
                // carry out the sub-command.
                if (o_Calibrate == null)
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(ti.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Calibrate"));
                        rd(new Interface.Response(ti.Tag, Interface.responseNameType.Complete));
                    }
                    ti.Dispose();
                    return;
                }

                int toolTag = ti.Tag.getTagNumber();

                // The client's command is the only sub-command, so its name must stay Calibrate
                // for Execute's name check to pass.
                ti.PendQ.Enqueue(new Interface.Transaction(cmd));

                pendQ.Enqueue(ti);
                return;
            }

            if (rd != null)
            {
                rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrBadConditions, "ServerIpp.Server.Tool.Calibrate"));
                rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
            }
        }

        /// <summary>
        /// Accepts a Qualify command and queues it unchanged. Execute forwards it to o_Qualify.
        /// Acquire passes on only DataQualify responses and reports anything else as an error
        /// followed by Complete.
        /// </summary>
        public void i_Qualify(Interface.Command cmd, Action<Interface.Response> rd)
        {

            if (cmd.getCommandName() != Interface.commandNameType.Qualify)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Qualify"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }

            Interface.QualifyCommand qualifyCommand = cmd as Interface.QualifyCommand;
            if (qualifyCommand == null)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Qualify"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }

            if (IsInSession != null)
            {
                if (!IsInSession())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ToolNotFound, "ServerIpp.Server.Tool.Qualify"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (IsClearAllErrorsNeeded != null)
            {
                if (IsClearAllErrorsNeeded())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.Qualify"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();
                Interface.TransactionInternal ti = new Interface.TransactionInternal(cmd, rd);

                if (o_Qualify == null)
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(ti.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Qualify"));
                        rd(new Interface.Response(ti.Tag, Interface.responseNameType.Complete));
                    }
                    ti.Dispose();
                    return;
                }

                int toolTag = ti.Tag.getTagNumber();

                // As with Calibrate, the one queued sub-command is the client's own command.
                ti.PendQ.Enqueue(new Interface.Transaction(cmd));

                pendQ.Enqueue(ti);
                return;
            }

            if (rd != null)
            {
                rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrBadConditions, "ServerIpp.Server.Tool.Qualify"));
                rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
            }
        }

        /// <summary>
        /// Answers an IsAlignable request synchronously with Complete alone once the name, session,
        /// error and admission checks pass. No data response is produced, and no class cast is
        /// made, since no command fields are read.
        /// </summary>
        public void i_IsAlignable(Interface.Command cmd, Action<Interface.Response> rd)
        {
            if (cmd.getCommandName() != Interface.commandNameType.IsAlignable)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.IsAlignable"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }


            if (IsInSession != null)
            {
                if (!IsInSession())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ToolNotFound, "ServerIpp.Server.Tool.IsAlignable"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }
            if (IsClearAllErrorsNeeded != null)
            {
                if (IsClearAllErrorsNeeded())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.IsAlignable"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();
                Interface.TransactionInternal ti = new Interface.TransactionInternal(cmd, rd);

                int toolTag = ti.Tag.getTagNumber();

                // Even with no work to queue, the transaction object is created and disposed,
                // after canBeQueued has been updated by the admission step.
                if (rd != null)
                {
                    rd(new Interface.Response(ti.Tag, Interface.responseNameType.Complete));
                }
                ti.Dispose();
                return;
            }

            if (rd != null)
            {
                rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrBadConditions, "ServerIpp.Server.Tool.IsAlignable"));
                rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
            }
        }



        /// <summary>
        /// Selects a tool. When the command carries a tool of the Ref.Tool class, four coordinate
        /// transforms run first, one each for its offset and three alignment vectors. Each reply
        /// from Acquire overwrites the corresponding vector of that tool object. The SetTool
        /// sub-command follows, and when it completes without error Acquire makes the tool active.
        /// The clear-all-errors predicate is not checked here, and both o_SetTool and o_Prop must
        /// be attached.
        /// </summary>
        public void i_SetTool(Interface.Command cmd, Action<Interface.Response> rd)
        {
            if (cmd.getCommandName() != Interface.commandNameType.SetTool)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.SetTool"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }

            Interface.SetToolCommand setToolCommand = cmd as Interface.SetToolCommand;
            if (setToolCommand == null)
            {
                if (rd != null)
                {
                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.SetTool"));
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }


            if (IsInSession != null)
            {
                if (!IsInSession())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ToolNotFound, "ServerIpp.Server.Tool.SetTool"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();
                Interface.TransactionInternal ti = new Interface.TransactionInternal(cmd, rd);

                // Both subscribers are required at admission, so a missing property subscriber
                // also refuses the command.
                if (o_SetTool == null || o_Prop == null)
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(ti.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.SetTool"));
                        rd(new Interface.Response(ti.Tag, Interface.responseNameType.Complete));
                    }
                    ti.Dispose();
                    return;
                }

                int toolTag = ti.Tag.getTagNumber();

                // Without a tool, or with a tool of another class, no transforms are queued and
                // only the SetTool sub-command runs.
                if (setToolCommand.getHasTool())
                {
                    Interface.Transaction t;
                    Interface.Command cmdCsyTransform;

                    Interface.Properties.Catalogue.Ktool.Ref.Tool tool = setToolCommand.getTool() as Interface.Properties.Catalogue.Ktool.Ref.Tool;
                    
                    if (tool != null)
                    {
                        // Each transform sends one vector in the mcs coordinate system, with the
                        // three axis flags on, under its context number. Example: Offset (0, 0,
                        // 150) goes out with context 0. Acquire writes the returned X, Y and Z
                        // back into Offset.
                        cmdCsyTransform = new Interface.CsyTransformCommand(toolTag, (int)CsyTransformContext.ToolOffset, Interface.coordSysType.mcs, true, true, true, tool.Offset[0], tool.Offset[1], tool.Offset[2]); 
                        t = new Interface.Transaction(cmdCsyTransform);
                        ti.PendQ.Enqueue(t);

                        // The three alignment vectors follow in fixed order, primary, secondary
                        // and tertiary, with contexts 1, 2 and 3.
                        cmdCsyTransform = new Interface.CsyTransformCommand(toolTag, (int)CsyTransformContext.ToolAlignment1, Interface.coordSysType.mcs, true, true, true, tool.Alignment.Primary[0], tool.Alignment.Primary[1], tool.Alignment.Primary[2]);
                        t = new Interface.Transaction(cmdCsyTransform); 
                        ti.PendQ.Enqueue(t);

                        cmdCsyTransform = new Interface.CsyTransformCommand(toolTag, (int)CsyTransformContext.ToolAlignment2, Interface.coordSysType.mcs, true, true, true, tool.Alignment.Secondary[0], tool.Alignment.Secondary[1], tool.Alignment.Secondary[2]);
                        t = new Interface.Transaction(cmdCsyTransform);
                        ti.PendQ.Enqueue(t);

                        cmdCsyTransform = new Interface.CsyTransformCommand(toolTag, (int)CsyTransformContext.ToolAlignment3, Interface.coordSysType.mcs, true, true, true, tool.Alignment.Tertiary[0], tool.Alignment.Tertiary[1], tool.Alignment.Tertiary[2]);
                        t = new Interface.Transaction(cmdCsyTransform);
                        ti.PendQ.Enqueue(t);
                    }
                }
                // The SetTool sub-command is enqueued after the transforms. PendQ is a queue, so
                // it comes last. Acquire activates the tool only on that sub-command's Complete.
                ti.PendQ.Enqueue(new Interface.Transaction(cmd));

                // The top-level command name stays SetTool, which is how Execute and Acquire route
                // all of its sub-commands.
                pendQ.Enqueue(ti);
                return;
            }

            if (rd != null)
            {
                rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrBadConditions, "ServerIpp.Server.Tool.SetTool"));
                rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
            }
        }

        /// <summary>
        /// Serves GetProp, SetProp, EnumAllProp and EnumProp synchronously against actTool. There
        /// is no up-front name check; the switch decides, and any other name yields
        /// CustErrDriverError. Each property must have "Tool" as its first key; the first property
        /// that fails ends the loop. Every accepted request ends with exactly one Complete after
        /// the switch. Results or errors are sent before it.
        /// </summary>
        public void i_Prop(Interface.Command cmd, Action<Interface.Response> rd)
        {

            if (IsInSession != null)
            {
                if (!IsInSession())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ToolNotFound, "ServerIpp.Server.Tool.Prop"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            if (IsClearAllErrorsNeeded != null)
            {
                if (IsClearAllErrorsNeeded())
                {
                    if (rd != null)
                    {
                        rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.Prop"));
                        rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                    }
                    return;
                }
            }

            // Same admission rule as the queued commands, although nothing is placed on pendQ
            // here.
            if (execQ.Count == 0 || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();
                Interface.TransactionInternal ti = new Interface.TransactionInternal(cmd, rd);

                int toolTag = ti.Tag.getTagNumber();


                switch (cmd.getCommandName())
                {
                    case Interface.commandNameType.GetProp:
                        {
                            Interface.GetPropCommand getPropCmd = cmd as Interface.GetPropCommand;
                            if (getPropCmd == null)
                            {
                                if (rd != null)
                                {
                                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.GetProp"));
                                }
                            }
                            else
                            {
                                // The response carries the tag number with the CommandTag type and
                                // collects one OneProperty per requested property.
                                Interface.GetPropResponse r = new Interface.GetPropResponse(toolTag, Interface.tagIdType.CommandTag);
                                Interface.ErrorResponse er = null;
                                foreach (Interface.OneProperty pr in getPropCmd.Props)
                                {
                                    Interface.Properties.Catalogue.Ktool.Base.IKtool devProp = null;
                                    // Only properties whose first key is "Tool" are served.
                                    // Example: keys ["Tool", "Name"] go to actTool, while
                                    // ["Probe", "Name"] or an empty key list produce
                                    // CustErrDriverError.
                                    if (pr.Keys.Count > 0 && pr.Keys[0] == "Tool")
                                    {
                                        devProp = actTool;
                                    }
                                    else
                                    {
                                        er = new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.GetProp");
                                    }
                                    
                                    if (devProp != null)
                                    {
                                        object value = null;


                                        // The joined key string is passed to the tool, and the
                                        // value comes back through the ref argument. A negative
                                        // code becomes an error that carries the code and the
                                        // tool's error text.
                                        Vallerix.Cmm.Driver.Interface.v400.tResponse lr = devProp.GetProp(null, pr.KeysToString(), ref value);
                                        if (lr.Code < 0)
                                        {
                                            er = new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.Tool.GetProp return(" + lr.Code + ", " + lr.ErrorResponse.Text + ")");
                                        }
                                        else
                                        {
                                            List<object> data = new List<object>();
                                            // A null value is kept as a single null element, so
                                            // the property still appears in the response with one
                                            // entry.
                                            if (value == null)
                                            {
                                                data.Add(null);
                                            }
                                            else
                                            {
                                                // Dispatch is on the runtime type name. String,
                                                // Double, Int32 and Boolean go in as one element.
                                                // String[] and Box[] arrays are added through
                                                // object[], which array covariance allows for
                                                // reference element types. double[] and int[] cannot
                                                // be viewed as object[], so they are copied element
                                                // by element. Example: double[]{1.5, 2.5} becomes
                                                // [1.5, 2.5]. Any other type produces an error.
                                                switch (value.GetType().Name)
                                                {
                                                    case "String":
                                                    case "Double":
                                                    case "Int32":
                                                    case "Boolean":
                                                        data.Add(value);
                                                        break;
                                                    case "Double[]":
                                                        double[] dou = (double[])value;
                                                        for (int i = 0; i < dou.Length; i++)
                                                        {
                                                            double d = dou[i];
                                                            data.Add(d);
                                                        }
                                                        break;
                                                    case "Int32[]":
                                                        int[] ia = (int[])value;
                                                        for (int i = 0; i < ia.Length; i++)
                                                        {
                                                            int a = ia[i];
                                                            data.Add(a);
                                                        }
                                                        break;
                                                    case "String[]":
                                                    case "Box[]":
                                                        data.AddRange((object[])value);
                                                        break;
                                                    default:
                                                        er = new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.GetProp");
                                                        break;
                                                }
                                            }
                                            // The original keys are echoed with the collected data
                                            // so each entry in the response can be matched to its
                                            // request.
                                            Interface.OneProperty prop = new Interface.OneProperty(pr.Keys, data);

                                            r.Props.Add(prop);
                                        }
                                    }
                                    // The first error ends the loop. Properties already collected
                                    // in r are then not sent, because only the error goes out.
                                    if (er != null)
                                        break;

                                }
                                // GetProp replies with either the error or the filled response,
                                // never both. The shared Complete follows after the switch.
                                if (rd != null)
                                {
                                    if (er != null)
                                    {
                                        rd(er);
                                    }
                                    else
                                    {
                                        rd(r);                                        
                                    }
                                }
                            }
                            break;
                        }
                    case Interface.commandNameType.SetProp:
                        {
                            Interface.SetPropCommand setPropCmd = cmd as Interface.SetPropCommand;

                            if (setPropCmd == null)
                            {
                                if (rd != null)
                                {
                                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.SetProp"));
                                }
                            }
                            else
                            {
                                Interface.ErrorResponse er = null;

                                foreach (Interface.OneProperty pr in setPropCmd.Props)
                                {
                                    Interface.Properties.Catalogue.Ktool.Base.IKtool devProp = null;
                                    if (pr.Keys.Count > 0 && pr.Keys[0] == "Tool")
                                    {
                                        devProp = actTool;
                                    }
                                    else
                                    {
                                        er = new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.SetProp");
                                    }

                                    if (devProp != null)
                                    {
                                        object data = null;
                                        // Converts the property data for the tool. One element is
                                        // passed as a scalar, several as an object[], and none is
                                        // an error. Example: [10.0] is passed as 10.0, and [1, 2,
                                        // 3] as an object array of length 3.
                                        if (pr.Data.Count == 1)
                                            data = pr.Data[0];
                                        else if (pr.Data.Count > 1)
                                            data = pr.Data.ToArray();
                                        else
                                            er = new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.Tool.SetProp");

                                        if (er == null)
                                        {
                                            // The write goes to the tool directly. A negative
                                            // result code stops the loop and is reported with code
                                            // and text.
                                            Vallerix.Cmm.Driver.Interface.v400.tResponse lr = devProp.SetProp(null, pr.KeysToString(), data);
                                            if (lr.Code < 0)
                                            {
                                                er = new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.Tool.SetProp return(" + lr.Code + ", " + lr.ErrorResponse.Text + ")");
                                            }
                                        }
                                    }

                                    if (er != null)
                                        break;
                                }

                                // A successful SetProp sends no data response; the caller sees
                                // only the closing Complete.
                                if (er != null && rd != null)
                                {
                                    rd(er);
                                }
                            }

                            break;
                        }
                    case Interface.commandNameType.EnumAllProp:
                        {
                            Interface.EnumAllPropCommand getEaPropCmd = cmd as Interface.EnumAllPropCommand;
                            if (getEaPropCmd == null)
                            {
                                if (rd != null)
                                {
                                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.EnumAllProp"));
                                }
                            }
                            else
                            {
                                Interface.Response er = null;
                                foreach (Interface.OneProperty pr in getEaPropCmd.Props)
                                {
                                    Interface.Properties.Catalogue.Ktool.Base.IKtool devProp = null;
                                    if (pr.Keys.Count > 0 && pr.Keys[0] == "Tool")
                                    {
                                        devProp = actTool;
                                    }
                                    else
                                    {
                                        er = new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.EnumAllProp");
                                    }

                                    if (devProp != null)
                                    {
                                        List<Vallerix.Cmm.Driver.Interface.v400.tProperty> data = new List<Vallerix.Cmm.Driver.Interface.v400.tProperty>();
                                        // The tool fills the list with the properties found under
                                        // the given keys. Each one is sent at once as an
                                        // EnumPropResponse with its name and type.
                                        Vallerix.Cmm.Driver.Interface.v400.tResponse lr = devProp.EnumAllProp(null, pr.KeysToString(), data);
                                        if (lr.Code < 0)
                                        {
                                            er = new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.Tool.EnumAllProp return(" + lr.Code + ", " + lr.ErrorResponse.Text + ")");
                                        }
                                        else
                                        {
                                            foreach (Vallerix.Cmm.Driver.Interface.v400.tProperty prop in data)
                                            {
                                                Interface.EnumPropResponse r = new Interface.EnumPropResponse(toolTag, prop.Name, prop.Type);
                                                if (rd != null)
                                                    rd(r);
                                            }
                                        }
                                    }

                                    // Responses sent for earlier properties stay sent. A later
                                    // failure only adds one error before Complete.
                                    if (er != null)
                                        break;

                                }
                                if (rd != null && er != null)
                                {
                                    rd(er);
                                }
                            }
                            break;
                        }
                    case Interface.commandNameType.EnumProp:
                        {
                            Interface.EnumPropCommand getEPropCmd = cmd as Interface.EnumPropCommand;
                            if (getEPropCmd == null)
                            {
                                if (rd != null)
                                {
                                    rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.EnumProp"));
                                }
                            }
                            else
                            {
                                Interface.Response er = null;
                                foreach (Interface.OneProperty pr in getEPropCmd.Props)
                                {
                                    Interface.Properties.Catalogue.Ktool.Base.IKtool devProp = null;
                                    if (pr.Keys.Count > 0 && pr.Keys[0] == "Tool")
                                    {
                                        devProp = actTool;
                                    }
                                    else
                                    {
                                        er = new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.EnumProp");
                                    }

                                    if (devProp != null)
                                    {
                                        List<Vallerix.Cmm.Driver.Interface.v400.tProperty> data = new List<Vallerix.Cmm.Driver.Interface.v400.tProperty>();
                                        // EnumProp follows the same pattern as EnumAllProp,
                                        // calling the tool's EnumProp instead; entries are
                                        // reported one response each in the order the tool
                                        // returned them.
                                        Vallerix.Cmm.Driver.Interface.v400.tResponse lr = devProp.EnumProp(null, pr.KeysToString(), data);
                                        if (lr.Code < 0)
                                        {
                                            er = new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.Tool.EnumProp return(" + lr.Code + ", " + lr.ErrorResponse.Text + ")");
                                        }
                                        else
                                        {
                                            foreach (Vallerix.Cmm.Driver.Interface.v400.tProperty prop in data)
                                            {
                                                Interface.EnumPropResponse r = new Interface.EnumPropResponse(toolTag, prop.Name, prop.Type);
                                                if (rd != null)
                                                    rd(r);
                                            }
                                        }
                                    }

                                    if (er != null)
                                        break;

                                }
                                if (rd != null && er != null)
                                {
                                    rd(er);
                                }
                            }
                            break;
                        }
                    // A name outside the four property commands still receives the shared Complete
                    // after this error.
                    default:
                        {
                            if (rd != null)
                            {
                                rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrDriverError, "ServerIpp.Server.Tool.Prop"));
                            }
                            break;
                        }
                }
                // Single closing reply for every branch above, including those that already sent
                // an error.
                if (rd != null)
                    rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
                return;
            }

            // Refused because another non-queueable transaction is executing or this command
            // cannot be queued behind one.
            if (rd != null)
            {
                rd(new Interface.ErrorResponse(cmd.getTag(), Interface.errorNameType.CustErrBadConditions, "ServerIpp.Server.Tool.Prop"));
                rd(new Interface.Response(cmd.getTag(), Interface.responseNameType.Complete));
            }
        }





        #endregion

        #region NotOnlyInput Events
        public void i_GoToEvt(Interface.Response r)
        {
        }

        public void i_PtMeasEvt(Interface.Response r)
        {
        }
        #endregion

        #endregion

        #region Events

        /// <summary>
        /// Subscribers that carry out queued sub-commands. Execute raises the event matching the
        /// sub-command and passes base.i_Response as the reply callback. The handlers check the
        /// matching event at admission for Get, GoTo, PtMeas (also for DataAcquire), Calibrate,
        /// Qualify and SetTool (which also requires o_Prop).
        /// </summary>
        public event Action<Interface.Command, Action<Interface.Response>> o_Get;
        public event Action<Interface.Command, Action<Interface.Response>> o_GoTo;
        public event Action<Interface.Command, Action<Interface.Response>> o_PtMeas;
        public event Action<Interface.Command, Action<Interface.Response>> o_SetTool;
        public event Action<Interface.Command, Action<Interface.Response>> o_AlignTool;
        public event Action<Interface.Command, Action<Interface.Response>> o_Calibrate;
        public event Action<Interface.Command, Action<Interface.Response>> o_Qualify;
        public event Action<Interface.Command, Action<Interface.Response>> o_CsyTransform;
        public event Action<Interface.Command, Action<Interface.Response>> o_Prop;

        public event Action<Interface.Response> o_GoToEvt;
        public event Action<Interface.Response> o_PtMeasEvt;

        #endregion

        #region Methods

        /// <summary>
        /// Maps an acquisition name to an absolute path inside acqUrl, or null when the name would
        /// escape it. Example: "run1" gives acqUrl + "run1", while "..\..\x" normalizes above the
        /// directory and gives null. A rooted name such as a full path makes Path.Combine return
        /// that name alone, which also fails the prefix test.
        /// </summary>
        private string GetAcqPath(string acqName)
        {
            // Both paths go through GetFullPath, so ".." segments and separator forms are resolved
            // before they are compared.
            string baseDir = Path.GetFullPath(acqUrl);
            string full = Path.GetFullPath(Path.Combine(acqUrl, acqName));
            // The prefix test ignores case, matching the case-insensitive file system the
            // backslash paths imply.
            if (!full.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase))
                return null;
            return full;
        }

        /// <summary>
        /// Handles one queued sub-transaction t of the top-level transaction ti. Dispatch is on
        /// ti's command name, and each case first checks that t carries the sub-command its handler
        /// queued. A mismatch enqueues ErrorProcessingMethod and Complete on t.Responses. Otherwise
        /// t is forwarded to the matching subscriber with base.i_Response as callback. If that
        /// subscriber is absent, nothing is enqueued.
        /// </summary>
        protected override void Execute(Interface.TransactionInternal ti, Interface.Transaction t)
        {

            Interface.commandNameType cname = ti.Cmd.getCommandName();
            Interface.Command cmd = ti.Cmd;

            switch (cname)
            {
                case Interface.commandNameType.Get:
                    // The Get handler queues a rebuilt GetCommand whose name is also Get, so this
                    // check holds for that path.
                    if (t.Cmd.getCommandName() != Interface.commandNameType.Get)
                    {
                        t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Get"));
                        t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                        return;
                    }
                    if (o_Get != null)
                    {
                        // Replies from the subscriber reach the manager through base.i_Response,
                        // which is where Acquire comes in for each of them.
                        o_Get(t.Cmd, new Action<Interface.Response>(base.i_Response));
                    }
                    break;


                case Interface.commandNameType.GoTo:
                    if (t.Cmd.getCommandName() != Interface.commandNameType.GoTo)
                    {
                        t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.GoTo"));
                        t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                        return;
                    }
                    if (o_GoTo != null)
                    {
                        o_GoTo(t.Cmd, new Action<Interface.Response>(base.i_Response));
                    }
                    break;

                case Interface.commandNameType.PtMeas:
                    if (t.Cmd.getCommandName() != Interface.commandNameType.PtMeas)
                    {
                        t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.PtMeas"));
                        t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                        return;
                    }
                    if (o_PtMeas != null)
                    {
                        o_PtMeas(t.Cmd, new Action<Interface.Response>(base.i_Response));
                    }
                    break;


                // A DataAcquire is carried out as the PtMeas sub-command that i_DataAcquire built,
                // so the sub-command's name must be PtMeas here, not DataAcquire.
                case Interface.commandNameType.DataAcquire:
                    if (t.Cmd.getCommandName() != Interface.commandNameType.PtMeas)
                    {
                        t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.DataAcquire"));
                        t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                        return;
                    }
                    if (o_PtMeas != null)
                    {
                        o_PtMeas(t.Cmd, new Action<Interface.Response>(base.i_Response));
                    }
                    break;

                case Interface.commandNameType.GetRawDataFile:
                    // The acquisition name is read from the top-level command, which is the
                    // GetRawDataFile command itself.
                    Interface.GetRawDataFileCommand cmdGetRawDataFile = cmd as Interface.GetRawDataFileCommand;
                    if (cmdGetRawDataFile == null)
                    {
                        t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.GetRawDataFile"));
                        t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                        return;
                    }

                    Interface.commandNameType cmdName = t.Cmd.getCommandName();
                    // The path is resolved again here, so a name that escapes acqUrl is refused at
                    // execution as well.
                    string rawPath = GetAcqPath(cmdGetRawDataFile.getAcqName());
                    if (cmdName == Interface.commandNameType.GetRawDataFile && rawPath != null)
                    {
                        // Copies the stored values into an array for the writer together with the
                        // sub-command's tag number and the path without extension. The writer
                        // reports through base.i_Response.
                        Interface.WriteRawDataFileCommand cmdut = new Interface.WriteRawDataFileCommand(t.Cmd.getTag().getTagNumber(), rawPath, acqQ[cmdGetRawDataFile.getAcqName()].ToArray());
                        rdwAscii.i_WriteRawDataFile(cmdut, new Action<Interface.Response>(base.i_Response));
                    }
                    else
                    {
                        t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.GetRawDataFile"));
                        t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                        return;
                    }
                    break;


                case Interface.commandNameType.Calibrate:
                    if (t.Cmd.getCommandName() != Interface.commandNameType.Calibrate)
                    {
                        t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Calibrate"));
                        t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                        return;
                    }

                    if (o_Calibrate != null)
                    {
                        o_Calibrate(t.Cmd, new Action<Interface.Response>(base.i_Response));
                    }
                    break;



                case Interface.commandNameType.Qualify:
                    if (t.Cmd.getCommandName() != Interface.commandNameType.Qualify)
                    {
                        t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Qualify"));
                        t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                        return;
                    }

                    if (o_Qualify != null)
                    {
                        o_Qualify(t.Cmd, new Action<Interface.Response>(base.i_Response));
                    }

                    break;
                // SetTool transactions carry several kinds of sub-command: each CsyTransform goes
                // to o_CsyTransform, the SetTool itself to o_SetTool, and a SetProp to o_Prop. Any
                // other kind is an error.
                case Interface.commandNameType.SetTool:
                    switch (t.Cmd.getCommandName())
                    {
                        case Interface.commandNameType.SetTool:
                            if (o_SetTool != null)
                            {
                                o_SetTool(t.Cmd, new Action<Interface.Response>(base.i_Response));
                            }
                            break;
                        case Interface.commandNameType.SetProp:
                            if (o_Prop != null)
                            {
                                o_Prop(t.Cmd, new Action<Interface.Response>(base.i_Response));
                            }
                            break;
                        case Interface.commandNameType.CsyTransform:
                            if (o_CsyTransform != null)
                            {
                                o_CsyTransform(t.Cmd, new Action<Interface.Response>(base.i_Response));
                            }
                            break;
                        default:
                            t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.SetTool"));
                            t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                            break;
                    }
                    break;
                // Top-level commands that are never queued, such as the property and delete
                // commands, end up here if they ever appear.
                default:
                    t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Execute"));
                    t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                    break;
            }
        }
        /// <summary>
        /// Handles each response r that comes back for sub-transaction t of ti. It returns the
        /// response to pass on, possibly with adjusted flags, or null when the response is stored
        /// or dropped. Unexpected responses enqueue ErrorProcessingMethod and Complete on
        /// t.Responses. It is also where acqQ is filled and where actTool changes.
        /// </summary>
        protected override Interface.Response Acquire(Interface.TransactionInternal ti, Interface.Transaction t, Interface.Response r)
        {

            Interface.commandNameType cname = ti.Cmd.getCommandName();
            Interface.Command cmd = ti.Cmd;
            Interface.Response res = null;

            switch (cname)
            {
                case Interface.commandNameType.Get:
                    if (t.Cmd.getCommandName() == Interface.commandNameType.Get)
                    {
                        Interface.GetCommand getCmd = cmd as Interface.GetCommand;
                        if (getCmd == null)
                        {
                            t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Get"));
                            t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                            break;
                        }
                        // Only a point response is accepted for Get. Any other response name is an
                        // error.
                        if (r.getResponseName() == Interface.responseNameType.DataPtMeasOrGet)
                        {
                            Interface.PtMeasOrGetResponse res1 = r as Interface.PtMeasOrGetResponse;
                            if (res1 != null)
                            {
                                // The sub-command asked only for X, Y and Z. Copying the client's
                                // seven flags makes the response report the client's selection.
                                // Example: a client request for X and R yields a point marked X
                                // and R, with Y and Z off.
                                res1.setHasX(getCmd.getHasX());
                                res1.setHasY(getCmd.getHasY());
                                res1.setHasZ(getCmd.getHasZ());
                                res1.setHasR(getCmd.getHasR());
                                res1.setHasToolA(getCmd.getHasToolA());
                                res1.setHasToolB(getCmd.getHasToolB());
                                res1.setHasToolC(getCmd.getHasToolC());
                            }
                            res = r;
                        }
                        else
                        {
                            t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Get"));
                            t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                        }
                    }
                    else
                    {
                        t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Get"));
                        t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                    }
                    break;

                // GoTo responses are not passed on; res stays null.
                case Interface.commandNameType.GoTo:
                    break;

                // The measured point goes back to the client.
                case Interface.commandNameType.PtMeas:
                    res = r;
                    break;

                // Only responses to the PtMeas sub-command are stored, and res stays null in every
                // branch, so no coordinates reach the client from here.
                case Interface.commandNameType.DataAcquire:
                    if (t.Cmd.getCommandName() != Interface.commandNameType.GoTo && t.Cmd.getCommandName() == Interface.commandNameType.PtMeas)
                    {
                        Interface.DataAcquireCommand acqCmd = cmd as Interface.DataAcquireCommand;

                        if (acqCmd == null)
                        {
                            t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.DataAcquire"));
                            t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                            break;
                        }

                        // Scan data is appended as delivered, creating the entry on first use.
                        if (r.getResponseName() == Interface.responseNameType.DataScan)
                        {
                            if (acqQ.ContainsKey(acqCmd.getAcqName()))
                            {
                                acqQ[acqCmd.getAcqName()].AddRange(((Interface.ScanResponse)r).getData());
                                break;
                            }
                            else
                            {
                                acqQ.Add(acqCmd.getAcqName(), new List<double>(((Interface.ScanResponse)r).getData()));
                                break;
                            }
                        }

                        // A point response appends X, Y and Z in order. Example: (10, 20, 30) then
                        // (11, 21, 31) give [10, 20, 30, 11, 21, 31] under the acquisition name.
                        if (r.getResponseName() == Interface.responseNameType.DataPtMeasOrGet)
                        {
                            if (!acqQ.ContainsKey(acqCmd.getAcqName()))
                            {
                                acqQ.Add(acqCmd.getAcqName(), new List<double>());
                            }
                            acqQ[acqCmd.getAcqName()].Add(((Interface.XYZResponse)(Interface.PtMeasOrGetResponse)r).getX());
                            acqQ[acqCmd.getAcqName()].Add(((Interface.XYZResponse)(Interface.PtMeasOrGetResponse)r).getY());
                            acqQ[acqCmd.getAcqName()].Add(((Interface.XYZResponse)(Interface.PtMeasOrGetResponse)r).getZ());
                            break;
                        }

                        // Any other response kind for the acquisition is an error followed by
                        // Complete.
                        t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.DataAcquire"));
                        t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                    }
                    break;

                // Writer responses are passed back unchanged.
                case Interface.commandNameType.GetRawDataFile:
                    res = r;
                    break;

                // Only a DataCalibrate response to the Calibrate sub-command is passed on.
                // Anything else becomes an error and Complete.
                case Interface.commandNameType.Calibrate:
                    if (t.Cmd.getCommandName() == Interface.commandNameType.Calibrate)
                    {
                        if (r.getResponseName() == Interface.responseNameType.DataCalibrate)
                        {
                            res = r;
                        }
                        else
                        {
                            t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Calibrate"));
                            t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                        }
                    }
                    else
                    {
                        t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Calibrate"));
                        t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                    }


                    break;
                case Interface.commandNameType.Qualify:
                    if (t.Cmd.getCommandName() == Interface.commandNameType.Qualify)
                    {
                        if (r.getResponseName() == Interface.responseNameType.DataQualify)
                        {
                            res = r;
                        }
                        else
                        {
                            t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Qualify"));
                            t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                        }
                    }
                    else
                    {
                        t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Qualify"));
                        t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                    }
                    break;
                // Responses of a SetTool transaction update the tool carried by the command, or
                // the active tool, and are never passed on; res stays null.
                case Interface.commandNameType.SetTool:
                    {
                        Interface.SetToolCommand setToolCommand = cmd as Interface.SetToolCommand;

                        if (setToolCommand == null)
                        {
                            t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.SetTool"));
                            t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                            break;
                        }


                        // Dispatch is on the sub-command that produced the response, since one
                        // SetTool transaction carries transforms and the SetTool itself.
                        switch (t.Cmd.getCommandName())
                        {
                            case Interface.commandNameType.CsyTransform:
                                if (r.getResponseName() == Interface.responseNameType.DataCsyTransform)
                                {
                                    Interface.CsyTransformResponse corkResp = r as Interface.CsyTransformResponse;
                                    if (corkResp != null)
                                    {
                                        if (setToolCommand.getHasTool())
                                        {
                                            Interface.Properties.Catalogue.Ktool.Ref.Tool csToUpdate = setToolCommand.getTool() as Interface.Properties.Catalogue.Ktool.Ref.Tool;
                                            if (csToUpdate != null)
                                            {
                                                Interface.CsyTransformResponse csResp = r as Interface.CsyTransformResponse;
                                                if (csResp != null)
                                                {
                                                    // The context chosen in i_SetTool selects the vector
                                                    // to overwrite. Example: context 2 writes the
                                                    // response's X, Y and Z into Alignment.Secondary. An
                                                    // unknown context changes nothing.
                                                    if (csResp.getContext() == (int)CsyTransformContext.ToolOffset)
                                                    {
                                                        csToUpdate.Offset[0] = corkResp.getX();
                                                        csToUpdate.Offset[1] = corkResp.getY();
                                                        csToUpdate.Offset[2] = corkResp.getZ();
                                                    }
                                                    else if (csResp.getContext() == (int)CsyTransformContext.ToolAlignment1)
                                                    {
                                                        csToUpdate.Alignment.Primary[0] = corkResp.getX();
                                                        csToUpdate.Alignment.Primary[1] = corkResp.getY();
                                                        csToUpdate.Alignment.Primary[2] = corkResp.getZ();
                                                    }
                                                    else if (csResp.getContext() == (int)CsyTransformContext.ToolAlignment2)
                                                    {
                                                        csToUpdate.Alignment.Secondary[0] = corkResp.getX();
                                                        csToUpdate.Alignment.Secondary[1] = corkResp.getY();
                                                        csToUpdate.Alignment.Secondary[2] = corkResp.getZ();
                                                    }
                                                    else if (csResp.getContext() == (int)CsyTransformContext.ToolAlignment3)
                                                    {
                                                        csToUpdate.Alignment.Tertiary[0] = corkResp.getX();
                                                        csToUpdate.Alignment.Tertiary[1] = corkResp.getY();
                                                        csToUpdate.Alignment.Tertiary[2] = corkResp.getZ();
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                                break;

                            case Interface.commandNameType.SetTool:
                                // A Complete activates the command's tool only if no error has
                                // been recorded on the transaction. A failed transform therefore
                                // keeps the previous active tool.
                                if (r.getResponseName() == Interface.responseNameType.Complete)
                                {
                                    if (!ti.HasError)
                                    {
                                        actTool = setToolCommand.getTool();
                                        // Exact, case-sensitive comparison of the tool's Name
                                        // decides whether this tool also becomes the fallback kept
                                        // in unDefTool.
                                        if (actTool.Name == "UnDefTool")
                                        {
                                            unDefTool = actTool;
                                        }
                                    }
                                }
                                else if (r.getResponseName() == Interface.responseNameType.Null)
                                {
                                    // A Null response reverts to the remembered fallback tool,
                                    // which is null if none was ever activated.
                                    actTool = unDefTool;
                                }

                                break;

                            // SetProp responses need no handling here.
                            case Interface.commandNameType.SetProp:
                                break;
                            default:
                                t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.SetTool"));
                                t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                                break;
                        }
                        break;
                    }


                // Top-level commands without a response path here, such as the synchronous
                // property and delete commands, produce an error and Complete.
                default:
                    t.Responses.Enqueue(new Interface.ErrorResponse(t.Tag, Interface.errorNameType.ErrorProcessingMethod, "ServerIpp.Server.Tool.Acquire"));
                    t.Responses.Enqueue(new Interface.Response(t.Tag, Interface.responseNameType.Complete));
                    break;
            }
            // Null unless a case chose a response to pass on.
            return res;
        }
        #endregion
    }
}
