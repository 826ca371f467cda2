/*
 * Handles tool-changer commands for the server. Each client command is checked against session and
 * error state, then turned into a chain of GetTool, SetTool and AlignTool sub-commands. The i_
 * methods queue a TransactionInternal whose own PendQ holds the first sub-transaction. Execute
 * forwards each sub-command to the o_GetTool, o_SetTool or o_AlignTool handler with i_Response as
 * the reply callback, and Acquire reads each reply and queues follow-up sub-transactions on the
 * same PendQ. The fields actTool, fndTool and unDefTool carry tools between these calls, while
 * config holds the active and found tool names that OnLoad and OnUnload read from and write to
 * XML. Property commands on FoundTool are answered at once, with nothing queued.
 */
#region using

using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Xml;
using System.Xml.Serialization;

using Vallerix.Cmm.Server.Interface;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue;
using Vallerix.Cmm.Server.Interface.Properties.ToolChanger;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Base;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Indexable;

using Vallerix.Cmm.Driver.Interface.v400;

using pToolChanger = Vallerix.Cmm.Server.Interface.Properties.ToolChanger.ToolChanger;

#endregion

namespace Vallerix.Cmm.Server.Ipp
{
	public class ToolChanger : BaseManager, IToolChanger
	{
        #region tags

        /// <summary>
        /// Hold the name and version string of the assembly that contains this class; both are read
        /// once, when the class is first used.
        /// </summary>
        private static String source = Assembly.GetExecutingAssembly().GetName().Name;
		private static String version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
		private static Int32 baseId = 3000;

		#endregion

		/// <summary>
		/// Persisted state: the names of the active and found tools. OnLoad and OnUnload move it to
		/// and from XML. StartSession reads it to reload both tools, and a completed SetTool in
		/// ChangeTool or SetTool writes the new active name back into it.
		/// </summary>
		private pToolChanger config = new pToolChanger(); 

        /// <summary>
        /// The tool that is currently active. StartSession and ChangeTool resolve it from GetTool
        /// replies, and the SetTool completion handlers copy its Name into config.ActiveTool.
        /// </summary>
        private IKtool actTool = null;
        /// <summary>
        /// The tool picked by FindTool, or restored at session start. Every GetProp, SetProp,
        /// EnumProp and EnumAllProp on the "FoundTool" key goes to this object, and an entry is
        /// skipped when it is null.
        /// </summary>
        private IKtool fndTool = null;
        /// <summary>
        /// The tool returned for the name "UnDefTool" at session start. It is the fallback when
        /// ChangeTool ends without a tool, and its Name is compared with the stored names to decide
        /// which other tools need a GetTool.
        /// </summary>
        private IKtool unDefTool = null;

        public ToolChanger() : base() { }
        ~ToolChanger() { }

        public event Action<String> o_Error;

        /// <summary>
        /// Restores config from the XML string in context. A null context leaves config as it is. A
        /// document whose root element is not "toolchanger" returns early and keeps the current
        /// config. On any other path the missing names are filled with "UnDefTool".
        /// </summary>
        protected override void OnLoad(String context)
        {
            #region log
            
            #endregion

            // The root element name must match the one OnUnload writes, so that saved state loads
            // back into this class.
            String root = "toolchanger";

            if (context != null)
            {
                // The first pass only parses the document to check the root name. A parse failure
                // is swallowed, so the deserializing pass below still runs.
                using (StringReader sr = new StringReader(context))
                {
                    try
                    {
                        XmlDocument doc = new XmlDocument();
                        doc.Load(sr);

                        XmlElement elem = doc.DocumentElement;
                        // A foreign root means the context belongs to another manager, so config
                        // is left untouched and no defaults are applied.
                        if (elem.Name != root) return;
                    }
                    catch { }
                }

                // The second pass needs a new reader because the first StringReader has already
                // been read to the end and disposed.
                using (StringReader sr = new StringReader(context))
                {
                    XmlSerializer xml = new XmlSerializer(config.GetType(), new XmlRootAttribute(root));

                    try
                    {
                        // If deserialization throws, the assignment never happens and the previous
                        // config object is kept.
                        config = (pToolChanger)xml.Deserialize(sr);
                    }
                    catch { }
                }

                // Fills the defaults so that StartSession always has a name to compare and
                // request. For example, a document without an ActiveTool element leaves ActiveTool
                // null, and it becomes "UnDefTool" here.
                if (config == null) config = new pToolChanger();
                if (config.ActiveTool == null) config.ActiveTool = "UnDefTool";
                if (config.FoundTool == null) config.FoundTool = "UnDefTool";
            }
        }

        /// <summary>
        /// Saves config as XML under the root "toolchanger". The name is always set. context is
        /// only replaced when serialization succeeds; any exception leaves it unchanged.
        /// </summary>
        protected override void OnUnload(ref String name, ref String context)
        {
            #region log
            #endregion

            name = "toolchanger";

            if (config != null)
            {
                try
                {
                    using (StringWriter sw = new StringWriter())
                    {
                        // The explicit root attribute matches the root name OnLoad checks, so the
                        // document written here passes that check when it is loaded again.
                        XmlSerializer xml = new XmlSerializer(config.GetType(), new XmlRootAttribute(name));

                        try
                        {
                            xml.Serialize(sw, config);
                            context = sw.ToString();
                        }
                        catch
                        {
                        }
                    }
                }
                catch
                {
                }
            }
        }

        //-------------------------------------------
        #region i_

        public void i_Command(Command cmd, Action<Response> rd)
        {
            #region log
            #endregion
            	
			// Routes each client command by its name. The four property commands share i_Prop, and
			// each tool command has its own validator. Any other name gets an UnsupportedCommand
			// error followed by Complete.
			switch (cmd.getCommandName())
			{
				case commandNameType.StartSession:
					i_StartSession(cmd, rd);
					return;

				case commandNameType.EndSession:
					i_EndSession(cmd, rd);
					return;

                case commandNameType.GetProp:
                case commandNameType.EnumProp:
                case commandNameType.EnumAllProp:
                case commandNameType.SetProp:
                    i_Prop(cmd, rd);
                    return;

                case commandNameType.ChangeTool:
                    i_ChangeTool(cmd, rd);
                    return;

                case commandNameType.SetTool:
                    i_SetTool(cmd, rd);
                    return;

                case commandNameType.FindTool:
                    i_FindTool(cmd, rd);
                    return;

                case commandNameType.GetChangeToolAction:
                    i_GetChangeToolAction(cmd, rd);
                    return;

                default:
                    {
                        #region log
                        #endregion

                        // Every rejection in this class sends an error followed by a Complete with
                        // the same tag, so the client sees the command finish.
                        if (rd != null) 
                        {
                            rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger"));
                            rd(new Response(cmd.getTag(), responseNameType.Complete));
                        }
                    }
                    return;
            }
        }

        /// <summary>
        /// Starts a session by rebuilding the three tool references from scratch. Only the first
        /// GetTool, for "UnDefTool", is queued here; Acquire chains the SetTool and the reloads of
        /// the stored active and found tools from its replies.
        /// </summary>
        private void i_StartSession(Command cmd, Action<Response> rd)
        {
            #region log
            #endregion

            // from new
            if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                // Admission rule used by every queued command here. A command is taken when execQ
                // is empty, or when both the previously admitted command and this one may be
                // queued. For example, with one command executing and canBeQueued true, a
                // queueable command is admitted and sets the flag to its own value, while a
                // non-queueable one gets the busy error below.
                canBeQueued = cmd.getCommandCanBeQueued();

                TransactionInternal ti = new TransactionInternal(cmd, rd);

                // Both handlers are needed, because the start-up chain sends GetTool and SetTool
                // sub-commands.
                if ((o_GetTool == null) || (o_SetTool == null))
                {
                    if (rd != null)
                    {
                        rd(new ErrorResponse(ti.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.StartSession"));
                        rd(new Response(ti.Tag, responseNameType.Complete));
                    }

                    // The transaction was never put on pendQ, so it is disposed here.
                    ti.Dispose();
                    return;
                }

				Int32 tag = ti.Tag.getTagNumber();

                // Repeats the OnLoad defaults because OnLoad does not run when its context is
                // null.
                if (config == null) config = new pToolChanger();
                if (config.ActiveTool == null) config.ActiveTool = "UnDefTool";
                if (config.FoundTool == null) config.FoundTool = "UnDefTool";

                // Acquire tells the GetTool replies of the start-up chain apart by which of these
                // is still null. Clearing them first makes the first DataTool reply land in
                // unDefTool.
                actTool = null;
                fndTool = null;
                unDefTool = null;

                // Starts the chain with the "UnDefTool" lookup. Its reply is handled in Acquire
                // under StartSession/GetTool.
                Command cc = new GetToolCommand(ti.Tag.getTagNumber(), "UnDefTool");
				Transaction t = new Transaction(cc);

				ti.PendQ.Enqueue(t);

                // The transaction goes on pendQ with one sub-transaction already in its own PendQ;
                // further sub-transactions are added by Acquire.
                pendQ.Enqueue(ti);

                return;
            }

            // return busy
            if (rd != null) 
            {
                // Busy reply: the command was not admitted under the rule above, so the client
                // gets CustErrBadConditions and Complete.
                rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.ToolChanger.StartSession"));
                rd(new Response(cmd.getTag(), responseNameType.Complete));
            }
        }

        /// <summary>
        /// Ends the session by dropping the three tool references. It is answered at once, without
        /// the admission rule or any queuing. config is kept, so the next StartSession reloads the
        /// same tool names.
        /// </summary>
        private void i_EndSession(Command cmd, Action<Response> rd)
        {
            #region log
            #endregion
  
            actTool = null;
            fndTool = null;
            unDefTool = null;

            if (rd != null)
            {
                rd( new Response(cmd.getTag(), responseNameType.Complete));
            }
        }

        /// <summary>
        /// Changes the active tool. After the guards it queues a GetTool for the requested name,
        /// and Acquire under ChangeTool follows it with an optional AlignTool and then a SetTool.
        /// </summary>
        private void i_ChangeTool(Command cmd, Action<Response> rd)
        {
            #region log
            #endregion
            
            // With no IsInSession handler attached the check is skipped. With several handlers,
            // the result of the last one decides.
            if ((IsInSession != null) && !IsInSession())
            {
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.ToolChanger.ChangeTool"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }

                return;
            }
            
            // Refuses tool work while the machine is flagged as needing its errors cleared. No
            // handler means no error state.
            if ((IsClearAllErrorsNeeded != null) && IsClearAllErrorsNeeded())
            {
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.MachineInErrorState, "ServerIpp.Server.ToolChanger.ChangeTool"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }

                return;
            }

            // check command
            ChangeToolCommand changeTool = cmd as ChangeToolCommand;
           
            // The name matched ChangeTool but the object is not a ChangeToolCommand, so its
            // parameters cannot be read.
            if (changeTool == null)
            {
                // return error
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.ChangeTool"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }

                return;
            }

            if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();

                TransactionInternal ti = new TransactionInternal(cmd, rd);

                // Only o_GetTool is checked here, because this method itself sends only a GetTool.
                if (o_GetTool == null)
                {
                    if (rd != null)
                    {
                        rd(new ErrorResponse(ti.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.ChangeTool"));
                        rd(new Response(ti.Tag, responseNameType.Complete));
                    }

                    ti.Dispose();
                    return;
                }

                // check parameter
                String toolName = changeTool.getToolName();

                // Empty names and the two reserved names are rejected. For example, "UnDefTool" is
                // refused even though StartSession requests it internally.
                if ((toolName == null) || (toolName == "") || (toolName == "UnDefTool") || (toolName == "BaseTool"))
                {
                    if (rd != null)
                    {
                        rd(new ErrorResponse(ti.Tag, errorNameType.IncorrectArguments, "ServerIpp.Server.ToolChanger.ChangeTool: " + toolName));
                        rd(new Response(ti.Tag, responseNameType.Complete));
                    }

                    ti.Dispose();
                    return;
                }

                Int32 tag = ti.Tag.getTagNumber();

                // actTool is not cleared before this lookup. If the reply carries no DataTool,
                // Acquire works with whatever tool actTool already held.
                Command cc = new GetToolCommand(ti.Tag.getTagNumber(), toolName);
                Transaction t = new Transaction(cc);

                ti.PendQ.Enqueue(t);

                pendQ.Enqueue(ti);

                return;
            }

            // return busy
            if (rd != null)
            {
                rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.ToolChanger.ChangeTool"));
                rd(new Response(cmd.getTag(), responseNameType.Complete));
            }
        }

        /// <summary>
        /// Selects a tool as the found tool. Only a GetTool is queued, and its DataTool reply is
        /// stored in fndTool, which the FoundTool property commands then use. config.FoundTool is
        /// not changed here.
        /// </summary>
        private void i_FindTool(Command cmd, Action<Response> rd)
        {
            #region log
            #endregion

            if ((IsInSession != null) && !IsInSession())
            {
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.ToolChanger.FindTool"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }

                return;
            }

            if ((IsClearAllErrorsNeeded != null) && IsClearAllErrorsNeeded())
            {
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.MachineInErrorState, "ServerIpp.Server.ToolChanger.FindTool"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }

                return;
            }

            // check command
            FindToolCommand findTool = cmd as FindToolCommand;

            if (findTool == null)
            {
                // return error
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.FindTool"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }

                return;
            }

            if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();

                TransactionInternal ti = new TransactionInternal(cmd, rd);

                // The command is accepted only when an o_SetTool handler is attached, even though
                // the sub-command it queues is a GetTool.
                if (o_SetTool == null)
                {
                    if (rd != null)
                    {
                        rd(new ErrorResponse(ti.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.FindTool"));
                        rd(new Response(ti.Tag, responseNameType.Complete));
                    }

                    ti.Dispose();
                    return;
                }

                // check parameter
                String toolName = findTool.getToolName();

                if ((toolName == null) || (toolName == "") || (toolName == "UnDefTool") || (toolName == "BaseTool"))
                {
                    if (rd != null)
                    {
                        rd(new ErrorResponse(ti.Tag, errorNameType.IncorrectArguments, "ServerIpp.Server.ToolChanger.FindTool: " + toolName));
                        rd(new Response(ti.Tag, responseNameType.Complete));
                    }

                    ti.Dispose();
                    return;
                }

                Int32 tag = ti.Tag.getTagNumber();

                // Acquire under FindTool/GetTool stores the returned tool in fndTool. No SetTool
                // follows.
                Command cc = new GetToolCommand(ti.Tag.getTagNumber(), toolName);
                Transaction t = new Transaction(cc);

                ti.PendQ.Enqueue(t);

                pendQ.Enqueue(ti);

                return;
            }

            // return busy
            if (rd != null)
            {
                rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.ToolChanger.FindTool"));
                rd(new Response(cmd.getTag(), responseNameType.Complete));
            }
        }

        /// <summary>
        /// Sets the active tool by name. It queues a GetTool, and Acquire under SetTool follows it
        /// with a SetTool and stores the name in config.ActiveTool once that SetTool completes.
        /// </summary>
        private void i_SetTool(Command cmd, Action<Response> rd)
        {
            #region log
            #endregion
            
            if ((IsInSession != null) && !IsInSession())
            {
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.ToolChanger.SetTool"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }

                return;
            }
            
            if ((IsClearAllErrorsNeeded != null) && IsClearAllErrorsNeeded())
            {
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.MachineInErrorState, "ServerIpp.Server.ToolChanger.SetTool"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }

                return;
            }

            // check command
            SetToolCommand setTool = cmd as SetToolCommand;

            if (setTool == null)
            {
                // return error
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.SetTool"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }

                return;
            }

            if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();

                TransactionInternal ti = new TransactionInternal(cmd, rd);

                if (o_SetTool == null)
                {
                    if (rd != null)
                    {
                        rd(new ErrorResponse(ti.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.SetTool"));
                        rd(new Response(ti.Tag, responseNameType.Complete));
                    }

                    ti.Dispose();
                    return;
                }

                // check parameter
                String toolName = setTool.getName();

                if ((toolName == null) || (toolName == "") || (toolName == "UnDefTool") || (toolName == "BaseTool"))
                {
                    if (rd != null)
                    {
                        rd(new ErrorResponse(ti.Tag, errorNameType.IncorrectArguments, "ServerIpp.Server.ToolChanger.SetTool: " + toolName));
                        rd(new Response(ti.Tag, responseNameType.Complete));
                    }

                    ti.Dispose();
                    return;
                }

                Int32 tag = ti.Tag.getTagNumber();

                // The reply to this lookup sets actTool in Acquire; its Complete then queues the
                // SetTool that makes the tool active.
                Command cc = new GetToolCommand(ti.Tag.getTagNumber(), toolName);
                Transaction t = new Transaction(cc);

                ti.PendQ.Enqueue(t);

                pendQ.Enqueue(ti);

                return;
            }

            // return busy
            if (rd != null)
            {
                rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.ToolChanger.SetTool"));
                rd(new Response(cmd.getTag(), responseNameType.Complete));
            }
        }

        /// <summary>
        /// Asks what a change to the named tool would involve. It queues a GetTool, and Acquire
        /// answers a DataTool reply with a fixed Switch action.
        /// </summary>
        private void i_GetChangeToolAction(Command cmd, Action<Response> rd)
        {
            #region log
            #endregion
            
            if ((IsInSession != null) && !IsInSession())
            {
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.ToolChanger.GetChangeToolAction"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }

                return;
            }
            
            if ((IsClearAllErrorsNeeded != null) && IsClearAllErrorsNeeded())
            {
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.MachineInErrorState, "ServerIpp.Server.ToolChanger.GetChangeToolAction"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }

                return;
            }

            // check command
            GetChangeToolActionCommand GetChangeToolAction = cmd as GetChangeToolActionCommand;

            if (GetChangeToolAction == null)
            {
                // return error
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.GetChangeToolAction"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }

                return;
            }

            if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();

                TransactionInternal ti = new TransactionInternal(cmd, rd);

                if (o_SetTool == null)
                {
                    if (rd != null)
                    {
                        rd(new ErrorResponse(ti.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.GetChangeToolAction"));
                        rd(new Response(ti.Tag, responseNameType.Complete));
                    }

                    ti.Dispose();
                    return;
                }

                // check parameter
                String toolName = GetChangeToolAction.getToolName();

                if ((toolName == null) || (toolName == "") || (toolName == "UnDefTool") || (toolName == "BaseTool"))
                {
                    if (rd != null)
                    {
                        rd(new ErrorResponse(ti.Tag, errorNameType.IncorrectArguments, "ServerIpp.Server.ToolChanger.GetChangeToolAction: " + toolName));
                        rd(new Response(ti.Tag, responseNameType.Complete));
                    }

                    ti.Dispose();
                    return;
                }

                Int32 tag = ti.Tag.getTagNumber();

                // No SetTool or AlignTool follows this lookup; the tool is only used to confirm
                // that the name resolves.
                Command cc = new GetToolCommand(ti.Tag.getTagNumber(), toolName);
                Transaction t = new Transaction(cc);

                ti.PendQ.Enqueue(t);

                pendQ.Enqueue(ti);

                return;
            }

            // return busy
            if (rd != null)
            {
                rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.ToolChanger.GetChangeToolAction"));
                rd(new Response(cmd.getTag(), responseNameType.Complete));
            }
        }

        /// <summary>
        /// Answers GetProp, SetProp, EnumProp and EnumAllProp on the found tool synchronously. The
        /// admission rule still applies, but the transaction is never queued; every reply goes
        /// straight to rd, and a Complete always ends it.
        /// </summary>
        private void i_Prop(Command cmd, Action<Response> rd)
        {
            #region log
            #endregion
            
            if ((IsInSession != null) && !IsInSession())
            {
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.ToolChanger.Prop"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }

                return;
            }
            
            if ((IsClearAllErrorsNeeded != null) && IsClearAllErrorsNeeded())
            {
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.MachineInErrorState, "ServerIpp.Server.ToolChanger.Prop"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }

                return;
            }

            // The TransactionInternal built below is used only for its tag number. It is not put
            // on pendQ or disposed here.
            if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                canBeQueued = cmd.getCommandCanBeQueued();

                TransactionInternal ti = new TransactionInternal(cmd, rd);
                Int32 tag = ti.Tag.getTagNumber();

                switch (cmd.getCommandName())
                {
                    case commandNameType.GetProp:
                        {
                            // A null cast produces an UnsupportedCommand error; the Complete still
                            // follows below.
                            GetPropCommand getProp = cmd as GetPropCommand;
                            if (getProp == null)
                            {
                                if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.GetProp"));
                                break;
                            }

                            GetPropResponse getPropResponse = new GetPropResponse(tag, tagIdType.CommandTag);
                            ErrorResponse error = null;

                            // Handles the entries in order and stops at the first error. In that
                            // case only the error is sent, and any properties already collected
                            // are dropped.
                            foreach (var p in getProp.Props)
                            {
                                IKtool t = null;

                                // Only keys whose first part is "FoundTool" are accepted. For
                                // example, "ActiveTool.Name" gives BadProperty. A "FoundTool" key
                                // while fndTool is null adds nothing and raises no error.
                                if ((p.Keys.Count > 0) && (p.Keys[0] == "FoundTool"))
                                {
                                    t = fndTool;
                                }
                                else
                                {
                                    error = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.ToolChanger.GetProp");
                                }

                                if (t != null)
                                {
                                    Object o = null;

                                    // The tool's own properties are rooted at "Tool", so the first
                                    // key is renamed for the call and restored afterwards. The
                                    // restored keys are reused in the reply.
                                    p.Keys[0] = "Tool";
                                    tResponse r = t.GetProp(null, p.KeysToString(), ref o);
                                    p.Keys[0] = "FoundTool";

                                    if (r.Code < 0)
                                    {
                                        error = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.ToolChanger.FoundTool.GetProp return(" + r.Code + ", " + r.ErrorResponse.Text + ")");
                                    }
                                    else
                                    {
                                        List<Object> l = new List<Object>();

                                        // Converts the value into the flat list OneProperty takes.
                                        // Scalars add one item; Double[] and Int32[] are copied
                                        // element by element because value-type arrays cannot be
                                        // cast to IEnumerable<Object>. For example, a Double[]
                                        // {1.5, 2.0} becomes two list items.
                                        switch (o.GetType().Name)
                                        {
                                            case "String":
                                            case "Double":
                                            case "Int32":
                                            case "Boolean":
                                                l.Add(o);
                                                break;

                                            case "Double[]":
                                                {
                                                    Double[] d = (Double[])o;

                                                    for (Int32 i = 0; i < d.Length; i++)
                                                    {
                                                        Double dd = (Double)d[i];
                                                        l.Add(dd);
                                                    }

                                                    break;
                                                }

                                            case "Int32[]":
                                                {
                                                    Int32[] d = (Int32[])o;

                                                    for (Int32 i = 0; i < d.Length; i++)
                                                    {
                                                        Int32 dd = (Int32)d[i];
                                                        l.Add(dd);
                                                    }

                                                    break;
                                                }

                                            // Reference-type arrays can be cast to
                                            // IEnumerable<Object> through array covariance, so
                                            // these are added in one call.
                                            case "String[]":
                                            case "Box[]":
                                                l.AddRange((IEnumerable<Object>)o);
                                                break;

                                            default:
                                                // An unlisted type marks an error. The property is
                                                // still added below, but the loop then stops and
                                                // only the error is sent.
                                                error = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.ToolChanger.GetProp");
                                                break;
                                        }

                                        // The reply carries the restored "FoundTool" keys, so the
                                        // client sees the names it asked for.
                                        OneProperty pp = new OneProperty(p.Keys, l);
                                        getPropResponse.Props.Add(pp);
                                    }
                                }

                                if (error != null) break;
                            }

                            if (rd != null)
                            {
                                if (error != null) rd(error);
                                else rd(getPropResponse);
                            }
                        }
                        break;

                    case commandNameType.SetProp:
                        {
                            // Writes values into the found tool. On success no data reply is sent,
                            // only the shared Complete at the end.
                            SetPropCommand setProp = cmd as SetPropCommand;
                            if (setProp == null)
                            {
                                if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.SetProp"));
                                break;
                            }

                            ErrorResponse error = null;

                            foreach (var p in setProp.Props)
                            {
                                IKtool t = null;

                                if ((p.Keys.Count > 0) && (p.Keys[0] == "FoundTool"))
                                {
                                    t = fndTool;
                                }
                                else
                                {
                                    error = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.ToolChanger.SetProp");
                                }

                                if (t != null)
                                {
                                    Object value = null;

                                    // One data item is passed as is, and several are passed as an
                                    // Object[]. For example, Data {1.0, 2.0, 3.0} becomes a
                                    // three-element array. An entry with no data is a BadProperty
                                    // error.
                                    if (p.Data.Count == 1) value = (Object)p.Data[0];
                                    else if (p.Data.Count > 1) value = (Object)(p.Data.ToArray());
                                    else error = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.ToolChanger.FoundTool.SetProp");

                                    if (error == null)
                                    {
                                        // Same rename as in GetProp: the tool is addressed under
                                        // "Tool", and the key is set back afterwards because p
                                        // belongs to the command.
                                        p.Keys[0] = "Tool";
                                        tResponse r = t.SetProp(null, p.KeysToString(), value);
                                        p.Keys[0] = "FoundTool";

                                        if (r.Code < 0)
                                        {
                                            error = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.ToolChanger.FoundTool.SetProp return(" + r.Code + ", " + r.ErrorResponse.Text + ")");
                                        }
                                    }
                                }

                                if (error != null) break;
                            }

                            // Only an error is sent from here; success is shown by the Complete
                            // alone.
                            if ((error != null) && (rd != null)) rd(error);
                        }
                        break;

                    case commandNameType.EnumAllProp:
                        {
                            // Lists every property under the given key. Each one is sent as its
                            // own EnumPropResponse before any error and the final Complete.
                            EnumAllPropCommand enumProp = cmd as EnumAllPropCommand;
                            if (enumProp == null)
                            {
                                if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.EnumAllProp"));
                                break;
                            }

                            Response error = null;

                            foreach (var p in enumProp.Props)
                            {
                                IKtool t = null;

                                if ((p.Keys.Count > 0) && (p.Keys[0] == "FoundTool"))
                                {
                                    t = fndTool;
                                }
                                else
                                {
                                    error = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.ToolChanger.EnumAllProp");
                                }

                                if (t != null)
                                {
                                    List<tProperty> pl = new List<tProperty>();

                                    // The rename lets the tool enumerate under its own "Tool"
                                    // root.
                                    p.Keys[0] = "Tool";
                                    tResponse r = t.EnumAllProp(null, p.KeysToString(), pl);
                                    p.Keys[0] = "FoundTool";

                                    if (r.Code < 0)
                                    {
                                        error = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.ToolChanger.FoundTool.EnumAllProp return(" + r.Code + ", " + r.ErrorResponse.Text + ")");
                                    }
                                    else
                                    {
                                        foreach (var pt in pl)
                                        {
                                            // Maps names back to the client's view. For example,
                                            // "Tool.Name" becomes "FoundTool.Name". Replace
                                            // changes every "Tool." in the name, not only the
                                            // leading one.
                                            EnumPropResponse p1 = new EnumPropResponse(tag, pt.Name.Replace("Tool.", "FoundTool."), pt.Type);
                                            if (rd != null) rd(p1);
                                        }
                                    }
                                }

                                if (error != null) break;
                            }

                            if ((rd != null) && (error != null)) rd(error);
                        }
                        break;

                    case commandNameType.EnumProp:
                        {
                            // Works like EnumAllProp but calls EnumProp on the tool; the renaming
                            // rules are the same.
                            EnumPropCommand enumProp = cmd as EnumPropCommand;
                            if (enumProp == null)
                            {
                                if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.EnumProp"));
                                break;
                            }

                            Response error = null;

                            foreach (var p in enumProp.Props)
                            {
                                IKtool t = null;

                                if ((p.Keys.Count > 0) && (p.Keys[0] == "FoundTool"))
                                {
                                    t = fndTool;
                                }
                                else
                                {
                                    error = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.ToolChanger.EnumProp");
                                }

                                if (t != null)
                                {
                                    List<tProperty> pl = new List<tProperty>();

                                    p.Keys[0] = "Tool";
                                    tResponse r = t.EnumProp(null, p.KeysToString(), pl);
                                    p.Keys[0] = "FoundTool";

                                    if (r.Code < 0)
                                    {
                                        error = new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.ToolChanger.FoundTool.EnumProp return(" + r.Code + ", " + r.ErrorResponse.Text + ")");
                                    }
                                    else
                                    {
                                        foreach (var pt in pl)
                                        {
                                            EnumPropResponse p1 = new EnumPropResponse(tag, pt.Name.Replace("Tool.", "FoundTool."), pt.Type);
                                            if (rd != null) rd(p1);
                                        }
                                    }
                                }

                                if (error != null) break;
                            }

                            if ((rd != null) && (error != null)) rd(error);
                        }
                        break;

                    default:
                        {
                            // Not reached through i_Command, which sends only the four property
                            // names here, but any other name gets BadProperty.
                            if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.BadProperty, "ServerIpp.Server.ToolChanger.Prop"));
                        }
                        break;
                }

                // Sent on every admitted path, including after errors, so each property command
                // ends with exactly one Complete.
                if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));

                return;
            }

            // return busy
            if (rd != null)
            {
                rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.ToolChanger.Prop"));
                rd(new Response(cmd.getTag(), responseNameType.Complete));
            }
        }

        #endregion

        //-------------------------------------------
        #region Execute

        protected override void Execute(TransactionInternal ti, Transaction t)
		{
			// Runs one sub-transaction t of the client command in ti. The outer switch picks the
			// client command and the inner one the sub-command, which is passed to the matching o_
			// handler with i_Response as its reply callback. A sub-command that the client command
			// never queues gets an error and Complete in t.Responses.
			commandNameType n = ti.Cmd.getCommandName();
			Command cmd = ti.Cmd;
			switch (n)
			{
				case commandNameType.StartSession:
                    switch(t.Cmd.getCommandName())
                    {
                        case commandNameType.SetTool:
                        {
		                    // With no handler attached nothing is sent and no response is queued
		                    // for t.
		                    if (o_SetTool == null) return;

	                        o_SetTool(t.Cmd, i_Response);
		                    return;
                        }

                        case commandNameType.GetTool:
                        {
		                    if (o_GetTool == null) return;

	                        o_GetTool(t.Cmd, i_Response);
		                    return;
                        }
                    }

					// Reached only when StartSession holds a sub-command other than SetTool or
					// GetTool.
					t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.StartSession"));
					t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
					return;
				
				// ChangeTool is the only command whose chain includes AlignTool, so only this
				// branch forwards it.
				case commandNameType.ChangeTool:
                    switch(t.Cmd.getCommandName())
                    {
                        case commandNameType.AlignTool:
                        {
		                    if (o_AlignTool == null) return;

	                        o_AlignTool(t.Cmd, i_Response);
		                    return;
                        }

                        case commandNameType.SetTool:
                        {
		                    if (o_SetTool == null) return;

	                        o_SetTool(t.Cmd, i_Response);
		                    return;
                        }

                        case commandNameType.GetTool:
                        {
		                    if (o_GetTool == null) return;

	                        o_GetTool(t.Cmd, i_Response);
		                    return;
                        }
                    }

					t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.ChangeTool"));
					t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
					return;

                // The SetTool chain is a GetTool followed by a SetTool, so both are forwarded.
                case commandNameType.SetTool:
                    switch (t.Cmd.getCommandName())
                    {
                        case commandNameType.SetTool:
                            {
                                if (o_SetTool == null) return;

                                o_SetTool(t.Cmd, i_Response);
                                return;
                            }

                        case commandNameType.GetTool:
                            {
                                if (o_GetTool == null) return;

                                o_GetTool(t.Cmd, i_Response);
                                return;
                            }
                    }

                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.SetTool"));
                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                    return;

                // FindTool queues only GetTool; every other sub-command falls through to the
                // error.
                case commandNameType.FindTool:
                    switch (t.Cmd.getCommandName())
                    {
                        case commandNameType.GetTool:
                            {
                                if (o_GetTool == null) return;

                                o_GetTool(t.Cmd, i_Response);
                                return;
                            }
                    }

                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.FindTool"));
                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                    return;

                // GetChangeToolAction also queues only GetTool.
                case commandNameType.GetChangeToolAction:
                    switch (t.Cmd.getCommandName())
                    {
                        case commandNameType.GetTool:
                            {
                                if (o_GetTool == null) return;

                                o_GetTool(t.Cmd, i_Response);
                                return;
                            }
                    }

                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.GetChangeToolAction"));
                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                    return;
				
				default :
					// A client command with no tool chain of its own gets an error and Complete in
					// t.Responses.
					t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.Execute"));
                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                    break;
			}
		}

		#endregion

		//-------------------------------------------
		#region Acquire
		
		protected override Response Acquire(TransactionInternal ti, Transaction t, Response r)
		{
			#region log

			#endregion

			// Handles each reply r to sub-transaction t by updating the tool fields and config and
			// queueing follow-up sub-transactions on ti.PendQ. Results for the client go into
			// t.Responses or ti.Responses; rr is never assigned, so the return value is always
			// null.
			commandNameType n = ti.Cmd.getCommandName();
			Command cmd = ti.Cmd;
			Response rr = null;
			Command c = null;

			switch (n)
			{
				case commandNameType.StartSession:
                    switch(t.Cmd.getCommandName())
                    {
                        // Runs for each reply to a start-up SetTool, after unDefTool or actTool
                        // has been made active. It queues lookups for the stored tool names that
                        // are not yet resolved.
                        case commandNameType.SetTool:
                        {
						    #region log
						    #endregion
						
						    if (unDefTool != null)
                            {
                                if (actTool == null)
                                {
                                    // A stored name equal to the undefined tool's Name needs no
                                    // lookup. For example, with ActiveTool "T1" a GetTool("T1") is
                                    // queued; with the default "UnDefTool", actTool becomes
                                    // unDefTool directly, assuming that tool's Name is
                                    // "UnDefTool".
                                    if (config.ActiveTool != unDefTool.Name)
                                    {
                                        c = new GetToolCommand(ti.Tag.getTagNumber(), config.ActiveTool);
                                        Transaction tt = new Transaction(c);
				                        ti.PendQ.Enqueue(tt);
                                    }
                                    else actTool = unDefTool;
                                }

                                if (fndTool == null)
                                {
                                    if (config.FoundTool != unDefTool.Name)
                                    {
                                        // When the found and active names match, no second lookup
                                        // is queued and fndTool takes actTool. That value is still
                                        // null if the active tool's GetTool is still pending.
                                        if (config.FoundTool != config.ActiveTool)
                                        {
                                            c = new GetToolCommand(ti.Tag.getTagNumber(), config.FoundTool);
				                            ti.PendQ.Enqueue(new Transaction(c));
                                        }
                                        else fndTool = actTool;
                                    }
                                    else fndTool = unDefTool;
                                }
                            }

	                        break;
	                    }

                        case commandNameType.GetTool:
                        {
						    #region log
						    #endregion
						
						    // Only DataTool replies carry a tool; Complete and other replies to
						    // the GetTool are ignored here.
						    if (r.getResponseName() != responseNameType.DataTool) break;

	                        ToolResponse resp = r as ToolResponse;

	                        if (resp != null) 
	                        {
	                            #region log
	                            #endregion

                                // The null checks rely on the order of the replies. The first
                                // DataTool fills unDefTool, the next fills actTool, and the next
                                // fills fndTool. For example, with ActiveTool "T1" and FoundTool
                                // "T2", PendQ receives GetTool(UnDefTool), SetTool(UnDefTool),
                                // GetTool(T1), GetTool(T2), then SetTool(T1).
                                if (unDefTool == null)
                                {
                                    unDefTool = resp.getTool();

                                    // Makes the undefined tool active first. Its SetTool reply
                                    // then triggers the lookups of the stored names in the branch
                                    // above.
                                    c = new SetToolCommand(ti.Tag.getTagNumber(), unDefTool);
                                    Transaction tt = new Transaction(c);
				                    ti.PendQ.Enqueue(tt);
                                }
                                else if (actTool == null)
                                {
                                    // The stored active tool is made active with its own SetTool,
                                    // queued behind any pending found-tool lookup.
                                    actTool = resp.getTool();

                                    c = new SetToolCommand(ti.Tag.getTagNumber(), actTool);
                                    Transaction tt = new Transaction(c);
				                    ti.PendQ.Enqueue(tt);
                                }
                                else if (fndTool == null)
                                {
                                    // The found tool is only remembered, with no SetTool, because
                                    // it is never the active tool.
                                    fndTool = resp.getTool();
                                }
	                        }

	                        break;
                        }

                        default:
					        // Any other sub-command under StartSession gets an error and Complete
					        // in t.Responses.
					        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.StartSession"));
					        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
					        break;
                    }
					break;

				case commandNameType.ChangeTool:
                    switch(t.Cmd.getCommandName())
                    {
                        // Replies to the alignment are not inspected; the SetTool that follows is
                        // queued independently by the GetTool branch.
                        case commandNameType.AlignTool:
                        {
						    #region log
						    #endregion

					        break;
                        }
                    
                        case commandNameType.SetTool:
                        {
						    #region log
						    #endregion
				  
					        // Records the new active name only after the SetTool completes, so a
					        // failed change leaves config pointing at the previous tool.
					        if (r.getResponseName() != responseNameType.Complete || actTool == null) break;
					        config.ActiveTool = actTool.Name;

					        break;
                        }
                        
                        case commandNameType.GetTool:
                        {
						    #region log
						    #endregion
						
						    // A DataTool reply sets actTool, and the later Complete of the same
						    // GetTool decides what follows.
						    if (r.getResponseName() == responseNameType.DataTool)
						    {
	                            ToolResponse resp = r as ToolResponse;

	                            if (resp != null) 
	                            {
		                            #region log
		                            #endregion
		                            actTool = resp.getTool();
	                            }
						    }
						    else if (r.getResponseName() == responseNameType.Complete)
						    {
						        // On Complete, a tool with an indexable head gets an AlignTool
						        // before its SetTool; a tool without a head is set directly. When
						        // no tool is held, the undefined tool is set instead.
						        if (actTool != null) 
                                {
						            IKhead head = actTool.getHead() as IKhead;

						            if (head != null)
						            {
						                AlignToolCommand aligntool = new AlignToolCommand(ti.Tag.getTagNumber());

                                        Interface.Properties.Catalogue.Khead.Head k = head.Head;
						                if (k != null)
						                {
						                    // Heads that expose an A axis are aligned with their
						                    // current angles, while other heads get an error and
						                    // Complete in t.Responses. The SetTool below is still
						                    // queued for both.
						                    IKheadA a = k as IKheadA;

						                    if (a != null)
						                    {
						                        // Each cast adds one more axis. For example, an AB
						                        // head sends alpha and beta, and an ABC head sends
						                        // alpha, beta and gamma.
						                        aligntool.setAlpha(a.A.Act);

						                        IKheadAB b = k as Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Indexable.IKheadAB;

						                        if (b != null)
						                        {
						                            aligntool.setBeta(b.B.Act);

						                            IKheadABC c6 = k as Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Indexable.IKheadABC;

						                            if (c6 != null)
						                            {
						                                // The C angle of an ABC head goes with the A and B
						                                // angles set above.
						                                aligntool.setGamma(c6.C.Act);
						                            }
						                        }

                                                // Queued before the SetTool below, so alignment is
                                                // requested ahead of activation.
                                                ti.PendQ.Enqueue(new Transaction(aligntool));
						                    }
						                    else
						                    {
						                        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.ChangeTool", "Probe head not supported " + head.Type  + " '" + head.Name + "'"));
						                        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
						                    }
						                }
						            }

   					                // Activates the tool whether or not an alignment was queued;
   					                // its Complete stores the tool name in config.
   					                SetToolCommand settoolCommand = new SetToolCommand(ti.Tag.getTagNumber(), actTool);
					                ti.PendQ.Enqueue(new Transaction(settoolCommand));
					            }
					            else
					            {
                                    // No tool was resolved, so the undefined tool becomes active
                                    // and its name is stored in config when its SetTool completes.
                                    actTool = unDefTool;

					                SetToolCommand settoolCommand = new SetToolCommand(ti.Tag.getTagNumber(), actTool);
					                ti.PendQ.Enqueue(new Transaction(settoolCommand));
					            }
						    }
						    else
						    {
						        // Replies other than DataTool and Complete also queue a SetTool. A
						        // DataGetChangeToolAction reply switches the target to the
						        // undefined tool first, and other replies keep the current
						        // actTool.
						        if (r.getResponseName() == responseNameType.DataGetChangeToolAction)
						        {
						            actTool = unDefTool;
						        }
						    
					            SetToolCommand settoolCommand = new SetToolCommand(ti.Tag.getTagNumber(), actTool);
					            ti.PendQ.Enqueue(new Transaction(settoolCommand));
					        }

						    break;
						}

                        default:
					        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.ChangeTool"));
					        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
					        break;
                    }
					break;
				
				// The SetTool chain has no alignment step: the GetTool reply sets actTool, its
				// Complete queues the SetTool, and that SetTool's Complete writes the name to
				// config.
				case commandNameType.SetTool:
                    switch(t.Cmd.getCommandName())
                    {
                        case commandNameType.SetTool:
                        {
						    #region log
						    #endregion
						
					        // Same rule as under ChangeTool: the name is stored only after a
					        // completed SetTool with a tool in hand.
					        if (r.getResponseName() != responseNameType.Complete || actTool == null) break;
					        config.ActiveTool = actTool.Name;

						    break;
                        }
                        
                        case commandNameType.GetTool:
                        {
						    #region log
						    #endregion
						
						    // Stores the tool from the DataTool reply; the SetTool is queued when
						    // the same GetTool completes.
						    if (r.getResponseName() == responseNameType.DataTool)
						    {
	                            ToolResponse resp = r as ToolResponse;

	                            if (resp != null) 
	                            {
		                            #region log
		                            #endregion
		                            actTool = resp.getTool();
	                            }
						    }
						    else if (r.getResponseName() == responseNameType.Complete)
						    {
						        if (r.getResponseName() == responseNameType.DataGetChangeToolAction)
						        {
						            actTool = unDefTool;
						        }
						    
					            // The SetTool is queued with whatever actTool holds at this point.
					            SetToolCommand settoolCommand = new SetToolCommand(ti.Tag.getTagNumber(), actTool);
					            ti.PendQ.Enqueue(new Transaction(settoolCommand));
						    }

						    break;
						}

                        default:
					        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.SetTool"));
					        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
					        break;
                    }
					break;
				
				case commandNameType.FindTool:
                    switch(t.Cmd.getCommandName())
                    {
                        case commandNameType.GetTool:
                        {
						    #region log
						    #endregion
						
						    // FindTool keeps the returned tool in fndTool for later property
						    // commands; nothing else is queued.
						    if (r.getResponseName() == responseNameType.DataTool)
						    {
	                            ToolResponse resp = r as ToolResponse;

	                            if (resp != null) 
	                            {
		                            #region log
		                            #endregion
		                            fndTool = resp.getTool();
	                            }
						    }
						    else
						    {
						        // A DataGetChangeToolAction reply resets the found tool to the
						        // undefined tool, and other replies leave fndTool unchanged.
						        if (r.getResponseName() == responseNameType.DataGetChangeToolAction)
						        {
						            fndTool = unDefTool;
						        }
						    }

						    break;
						}

                        default:
					        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.FindTool"));
					        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
					        break;
                    }
					break;

                case commandNameType.GetChangeToolAction:
                    switch(t.Cmd.getCommandName())
                    {
                        case commandNameType.GetTool:
                        {
						    #region log
						    #endregion
						
						    // Any DataTool reply produces the same answer: a Switch action with
						    // three zero values, sent in ti.Responses rather than t.Responses.
						    if (r.getResponseName() == responseNameType.DataTool)
						    {
	                            ToolResponse resp = r as ToolResponse;

	                            if (resp != null) 
	                            {
		                            #region log
		                            #endregion
		                            IKtool k = resp.getTool();
		                            ti.Responses.Enqueue(new GetChangeToolActionResponse(t.Tag.getTagNumber(), Interface.changeToolActionType.Switch, 0.0, 0.0, 0.0));
	                            }
						    }

						    break;
						}

                        default:
					        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.GetChangeToolAction"));
					        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
					        break;
                    }
					break;
				
				default:
					// A client command with no tool chain of its own gets an error and Complete
					// for the reply's sub-transaction.
					t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.ToolChanger.Acquire"));
                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                    break;
            }

			return rr;
		}

		#endregion
		
		//-------------------------------------------
		#region event

		public event Func<Boolean> IsInSession;

        /// <summary>
        /// Asked before every tool or property command. When it returns true the command is
        /// rejected with MachineInErrorState.
        /// </summary>
        public event Func<Boolean> IsClearAllErrorsNeeded;

        /// <summary>
        /// Receives every SetTool sub-command, and also decides whether SetTool, FindTool and
        /// GetChangeToolAction are accepted at all. StartSession needs it as well.
        /// </summary>
        public event Action<Command, Action<Response>> o_SetTool;
        
        /// <summary>
        /// Receives the AlignTool sub-commands queued for indexable heads during ChangeTool. With
        /// no handler, Execute returns without forwarding the command.
        /// </summary>
        public event Action<Command, Action<Response>> o_AlignTool;
        
        /// <summary>
        /// Receives every GetTool sub-command. StartSession and ChangeTool are refused when it is
        /// not attached.
        /// </summary>
        public event Action<Command, Action<Response>> o_GetTool;
        
		#endregion
	}
}
