/*
 * Splits property commands (GetProp, GetPropE, SetProp, EnumAllProp, EnumProp) into separate
 * requests by the first key of each property: Tool, FoundTool, Configuration or Catalogue. i_Prop
 * checks that the command may run, sorts its properties into those four groups and uses
 * separateProperties to queue one sub-transaction per non-empty group on the internal transaction.
 * It then puts that transaction on pendQ. Execute later passes each sub-command to the event
 * handler for its group, with i_Response as the reply callback. Acquire merges the DataGetProp
 * replies of all sub-transactions into one GetPropResponse on the internal transaction and returns
 * every other response for forwarding.
 */
using System;
using System.Collections.Generic;

using Vallerix.Cmm.Server.Interface;

namespace Vallerix.Cmm.Server.Ipp
{
    /// <summary>
    /// Uses execQ, pendQ, canBeQueued and i_Response without declaring them, so they come from
    /// BaseManager. This class fills the queues in i_Prop, and the Execute and Acquire overrides
    /// work on the transactions it queued.
    /// </summary>
    public class PropertiesManager : BaseManager, IPropertiesManager
    {
        public event Action<string> o_Error;
        /// <summary>
        /// Handles every sub-command whose properties start with the key Tool. It receives the
        /// sub-command and a callback for its responses. i_Prop rejects every command while this
        /// event or any of the other three group events has no subscriber.
        /// </summary>
        public event Action<Command, Action<Response>> o_ToolProp;
        /// <summary>
        /// Same contract as o_ToolProp, for properties whose first key is FoundTool.
        /// </summary>
        public event Action<Command, Action<Response>> o_FoundToolProp;
        /// <summary>
        /// Same contract as o_ToolProp, for properties whose first key is Configuration.
        /// </summary>
        public event Action<Command, Action<Response>> o_ConfigurationProp;
        /// <summary>
        /// Same contract as o_ToolProp, for properties whose first key is Catalogue.
        /// </summary>
        public event Action<Command, Action<Response>> o_CatalogueProp;

        /// <summary>
        /// Takes one property command and its response callback rd, which may be null. The command
        /// is either refused at once with an error and Complete, or checked, split and queued on
        /// pendQ for Execute. Rejections and validation errors go straight to rd. EnumProp with no
        /// properties also answers straight through rd. Every other result comes later, through the
        /// transaction machinery.
        /// </summary>
        public void i_Prop(Command cmd, Action<Response> rd)
        {
            // Accepts the command when execQ is empty, or when both the last accepted command and
            // this one allow queueing. Example: the last command had the flag true and this one
            // has it false, with execQ non-empty; the test fails and the else branch answers
            // CustErrBadConditions.
            if ((execQ.Count == 0) ||
                (canBeQueued && cmd.getCommandCanBeQueued()))
            {
                // Saves this command's flag, so the next command may join a busy execQ only if
                // this command allows it.
                canBeQueued = cmd.getCommandCanBeQueued();
                // The internal transaction wraps the client's command and callback. Its tag number
                // is given to every sub-command, so replies can be matched to it.
                TransactionInternal ti = new TransactionInternal(cmd, rd);
                int ti_tag = ti.Tag.getTagNumber();
                // All four handlers must be subscribed before anything is queued. A command here
                // could contain properties of any group, and Execute has nowhere to send a group
                // without a handler.
                if (
                    (o_ToolProp == null) ||
                    (o_FoundToolProp == null) ||
                    (o_ConfigurationProp == null) ||
                    (o_CatalogueProp == null)
                    )
                {
                    if (rd != null)
                    {
                        // The error goes first and Complete second, so the client always sees a
                        // finished exchange even when the command is refused.
                        rd(new ErrorResponse(ti.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.Prop"));
                        rd(new Response(ti.Tag, responseNameType.Complete));
                    }
                    // The transaction never reaches a queue on this path, so it is disposed right
                    // away.
                    ti.Dispose();
                }
                else
                {
                    // Holds the validation error for the whole command. Several bad properties
                    // overwrite it, and only the last one is sent.
                    ErrorResponse er = null;
                    // Always null here. separateProperties takes it by value and uses its own
                    // copy, so this variable stays null.
                    Transaction t = null;

                    // One bucket per group. separateProperties turns each non-empty bucket into
                    // exactly one sub-transaction.
                    List<OneProperty> tool = new List<OneProperty>();
                    List<OneProperty> foundtool = new List<OneProperty>();
                    List<OneProperty> configuration = new List<OneProperty>();
                    List<OneProperty> catalogue = new List<OneProperty>();

                    // Each known command validates its properties, fills the buckets and hands
                    // them to separateProperties with a builder for that command type. Any other
                    // command name falls to the default and gets BadArgument.
                    switch (cmd.getCommandName())
                    {
                        case commandNameType.GetProp:
                        case commandNameType.GetPropE:
                            // GetProp and GetPropE are both read through the common
                            // PropertyListCommand type. A command of another class in this case
                            // fails the cast and gets CustErrGenericError.
                            PropertyListCommand getProp = cmd as PropertyListCommand;
                            if (getProp == null)
                            {
                                er = new ErrorResponse(cmd.getTag(), errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.GetProp");
                            }
                            else
                            {
                                // An empty GetProp or GetPropE has nothing to read and is refused
                                // with BadArgument. The break leaves the case before
                                // separateProperties, so nothing is queued.
                                if (getProp.Props.Count == 0)
                                {
                                    er = new ErrorResponse(cmd.getTag(), errorNameType.BadArgument, "ServerIpp.Server.PropertiesManager.GetProp");
                                    break;
                                }
                                // Groups properties by their first key and keeps input order
                                // inside each group. Example: Tool.A, Catalogue.X, Tool.B gives
                                // tool = [Tool.A, Tool.B] and catalogue = [Catalogue.X].
                                foreach (OneProperty p in getProp.Props)
                                {
                                    if (p.Keys.Count > 0)
                                    {
                                        switch (p.Keys[0])
                                        {
                                            case "Tool":
                                                tool.Add(p);
                                                break;
                                            case "FoundTool":
                                                foundtool.Add(p);
                                                break;
                                            case "Configuration":
                                                configuration.Add(p);
                                                break;
                                            case "Catalogue":
                                                catalogue.Add(p);
                                                break;
                                            // An unknown first key sets er, but the loop still
                                            // runs and separateProperties still queues the valid
                                            // groups. The er check after the switch then disposes
                                            // the whole internal transaction, together with those
                                            // sub-transactions.
                                            default:
                                                er = new ErrorResponse(cmd.getTag(), errorNameType.BadArgument, "ServerIpp.Server.PropertiesManager.GetProp");
                                                break;
                                        }
                                    }
                                    else
                                    {
                                        // A property with no keys has no group, so it counts as a
                                        // bad argument in the same way as an unknown key.
                                        er = new ErrorResponse(cmd.getTag(), errorNameType.BadArgument, "ServerIpp.Server.PropertiesManager.GetProp");
                                    }
                                }
                                // The parts read under the client's tag, so GetPropE's errors carry its E tag.
                                separateProperties(cmd, ti, t, ti_tag, tool, foundtool, configuration, catalogue,
                                    (tag, props) => new GetPropCommand(tag, props) { Tag = cmd.getTag() });
                            }
                            break;
                        case commandNameType.SetProp:
                            SetPropCommand setProp = cmd as SetPropCommand;
                            if (setProp == null)
                            {
                                er = new ErrorResponse(cmd.getTag(), errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.SetProp");
                            }
                            else
                            {
                                if (setProp.Props.Count == 0)
                                {
                                    er = new ErrorResponse(cmd.getTag(), errorNameType.BadArgument, "ServerIpp.Server.PropertiesManager.SetProp");
                                    break;
                                }
                                foreach (OneProperty p in setProp.Props)
                                {
                                    if (p.Keys.Count > 0)
                                    {
                                        switch (p.Keys[0])
                                        {
                                            case "Tool":
                                                tool.Add(p);
                                                break;
                                            case "FoundTool":
                                                foundtool.Add(p);
                                                break;
                                            case "Configuration":
                                                configuration.Add(p);
                                                break;
                                            case "Catalogue":
                                                catalogue.Add(p);
                                                break;
                                            default:
                                                er = new ErrorResponse(cmd.getTag(), errorNameType.BadArgument, "ServerIpp.Server.PropertiesManager.GetProp");
                                                break;
                                        }
                                    }
                                    else
                                    {
                                        er = new ErrorResponse(cmd.getTag(), errorNameType.BadArgument, "ServerIpp.Server.PropertiesManager.GetProp");
                                    }
                                }
                                // Same split as GetProp, but each group becomes a SetPropCommand.
                                // The tag is not replaced, so these sub-commands keep the tag the
                                // constructor gives them.
                                separateProperties(cmd, ti, t, ti_tag, tool, foundtool, configuration, catalogue,
                                    (tag, props) => new SetPropCommand(tag, props));
                            }
                            break;
                        case commandNameType.EnumAllProp:
                            EnumAllPropCommand enumAllProp = cmd as EnumAllPropCommand;
                            if (enumAllProp == null)
                            {
                                er = new ErrorResponse(cmd.getTag(), errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.EnumAllProp");
                            }
                            else
                            {
                                if (enumAllProp.Props.Count == 0)
                                {
                                    // An EnumAllProp with no properties is widened to one key-only
                                    // root property per group. That queues four sub-transactions,
                                    // one for each handler. The loop below then finds nothing to
                                    // add.
                                    tool.Add(new OneProperty(new List<string> { "Tool" }));
                                    foundtool.Add(new OneProperty(new List<string> { "FoundTool" }));
                                    configuration.Add(new OneProperty(new List<string> { "Configuration" }));
                                    catalogue.Add(new OneProperty(new List<string> { "Catalogue" }));
                                }
                                foreach (OneProperty p in enumAllProp.Props)
                                {
                                    if (p.Keys.Count > 0)
                                    {
                                        switch (p.Keys[0])
                                        {
                                            case "Tool":
                                                tool.Add(p);
                                                break;
                                            case "FoundTool":
                                                foundtool.Add(p);
                                                break;
                                            case "Configuration":
                                                configuration.Add(p);
                                                break;
                                            case "Catalogue":
                                                catalogue.Add(p);
                                                break;
                                            default:
                                                er = new ErrorResponse(cmd.getTag(), errorNameType.BadArgument, "ServerIpp.Server.PropertiesManager.EnumAllProp");
                                                break;
                                        }
                                    }
                                    else
                                    {
                                        er = new ErrorResponse(cmd.getTag(), errorNameType.BadArgument, "ServerIpp.Server.PropertiesManager.EnumAllProp");
                                    }
                                }
                                // Each group becomes an EnumAllPropCommand under the internal tag
                                // number. With no properties this gives four sub-commands, in the
                                // order Tool, FoundTool, Configuration, Catalogue.
                                separateProperties(cmd, ti, t, ti_tag, tool, foundtool, configuration, catalogue,
                                    (tag, props) => new EnumAllPropCommand(tag, props));
                            }
                            break;
                        case commandNameType.EnumProp:
                            EnumPropCommand enumProp = cmd as EnumPropCommand;
                            if (enumProp == null)
                            {
                                er = new ErrorResponse(cmd.getTag(), errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.EnumProp");
                            }
                            else
                            {
                                // An EnumProp with no properties is answered here and not by the
                                // handlers. The four group names are sent at once as
                                // EnumPropResponse entries of type Property. With rd null nothing
                                // is sent, and the empty command still goes on.
                                if ((enumProp.Props.Count == 0) && (rd != null))
                                {
                                    // Uses the internal transaction's tag number, so these replies
                                    // share the numbering of the rest of the exchange.
                                    rd(new EnumPropResponse(ti_tag, "Tool", "Property"));
                                    rd(new EnumPropResponse(ti_tag, "FoundTool", "Property"));
                                    rd(new EnumPropResponse(ti_tag, "Configuration", "Property"));
                                    rd(new EnumPropResponse(ti_tag, "Catalogue", "Property"));
                                }
                                // Non-empty EnumProp properties are grouped in the same way as the
                                // other commands. Each group is later asked separately for its
                                // entries.
                                foreach (OneProperty p in enumProp.Props)
                                {
                                    if (p.Keys.Count > 0)
                                    {
                                        switch (p.Keys[0])
                                        {
                                            case "Tool":
                                                tool.Add(p);
                                                break;
                                            case "FoundTool":
                                                foundtool.Add(p);
                                                break;
                                            case "Configuration":
                                                configuration.Add(p);
                                                break;
                                            case "Catalogue":
                                                catalogue.Add(p);
                                                break;
                                            default:
                                                er = new ErrorResponse(cmd.getTag(), errorNameType.BadArgument, "ServerIpp.Server.PropertiesManager.EnumProp");
                                                break;
                                        }
                                    }
                                    else
                                    {
                                        er = new ErrorResponse(cmd.getTag(), errorNameType.BadArgument, "ServerIpp.Server.PropertiesManager.EnumProp");
                                    }
                                }
                                // With no properties all four buckets are empty, so no
                                // sub-transaction is queued, and the transaction still goes to
                                // pendQ below.
                                separateProperties(cmd, ti, t, ti_tag, tool, foundtool, configuration, catalogue,
                                    (tag, props) => new EnumPropCommand(tag, props));
                            }
                            break;
                        // Only the five property commands are valid. Any other name is a bad
                        // argument and is refused without queueing.
                        default:
                            er = new ErrorResponse(cmd.getTag(), errorNameType.BadArgument, "ServerIpp.Server.PropertiesManager.Prop");
                            break;
                    }
                    // Any validation error ends the command. The client gets the error and
                    // Complete, and the internal transaction is dropped before it reaches pendQ.
                    if (er != null)
                    {
                        if (rd != null)
                        {
                            rd(er);
                            // Complete carries the internal transaction's tag, while the error
                            // above carries the command's tag.
                            rd(new Response(ti.Tag, responseNameType.Complete));
                        }
                        // Disposes the transaction together with any sub-transactions
                        // separateProperties had already put on its PendQ.
                        ti.Dispose();
                        return;
                    }
                    // Only a command that passed validation reaches pendQ, with its
                    // sub-transactions already on ti.PendQ for Execute.
                    pendQ.Enqueue(ti);
                }
            }
            else
            {
                // The command was refused because of the queueing rule. Nothing was created, so
                // the reply uses the command's own tag.
                if (rd != null)
                {
                    // CustErrBadConditions tells the client the command was refused because of the
                    // queueing state, not because its arguments were bad.
                    rd(new ErrorResponse(cmd.getTag(), errorNameType.CustErrBadConditions, "ServerIpp.Server.PropertiesManager.Prop"));
                    rd(new Response(cmd.getTag(), responseNameType.Complete));
                }
            }
        }

        /// <summary>
        /// Runs one sub-transaction t of the internal transaction ti. The sub-command goes to the
        /// handler for its group, which replies through i_Response. Each failure instead puts an
        /// error and Complete on t.Responses, so t still finishes. Every case has the same shape:
        /// it checks the sub-command type, the non-empty property list and the first key, and then
        /// dispatches.
        /// </summary>
        protected override void Execute(
            TransactionInternal ti,
            Transaction t)
        {
            commandNameType ti_cmdn = ti.Cmd.getCommandName();
            Command ti_cmd = ti.Cmd;
            // The outer switch is the client's command. The inner switch checks that the queued
            // sub-command has the type i_Prop builds for that command.
            switch (ti_cmdn)
            {
                case commandNameType.GetProp:
                case commandNameType.GetPropE:
                    // GetPropE is split into GetPropCommand sub-commands, so GetProp is the only
                    // sub-command name accepted under either outer case.
                    switch (t.Cmd.getCommandName())
                    {
                        case commandNameType.GetProp:
                            // A sub-command that reports the name GetProp but is not a
                            // GetPropCommand gets CustErrGenericError and does not reach a
                            // handler.
                            GetPropCommand getProp = t.Cmd as GetPropCommand;
                            if (getProp == null)
                            {
                                t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.GetProp"));
                                t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                            }
                            else
                            {
                                // separateProperties never queues an empty group, so an empty list
                                // here means the sub-command did not come from i_Prop.
                                if (getProp.Props.Count > 0)
                                {
                                    if (getProp.Props[0].Keys.Count > 0)
                                    {
                                        // Every property in a sub-command shares its first key,
                                        // because i_Prop grouped them that way. So the first
                                        // property's first key picks the handler for the whole
                                        // list.
                                        switch (getProp.Props[0].Keys[0])
                                        {
                                            case "Tool":
                                                // Calls the handler with the sub-command and
                                                // i_Response. Whatever the handler reports comes
                                                // back through i_Response. The null check covers a
                                                // handler that unsubscribed after i_Prop checked all
                                                // four.
                                                if (o_ToolProp != null)
                                                    o_ToolProp(t.Cmd, i_Response);
                                                else
                                                {
                                                    // The error text names the group, here Tool, so the
                                                    // log shows which handler was missing.
                                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.GetProp.Tool"));
                                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                }
                                                break;
                                            case "FoundTool":
                                                if (o_FoundToolProp != null)
                                                    o_FoundToolProp(t.Cmd, i_Response);
                                                else
                                                {
                                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.GetProp.FoundTool"));
                                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                }
                                                break;
                                            case "Configuration":
                                                if (o_ConfigurationProp != null)
                                                    o_ConfigurationProp(t.Cmd, i_Response);
                                                else
                                                {
                                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.GetProp.Configuration"));
                                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                }
                                                break;
                                            case "Catalogue":
                                                if (o_CatalogueProp != null)
                                                    o_CatalogueProp(t.Cmd, i_Response);
                                                else
                                                {
                                                    // Appends the first key to the text. In this branch
                                                    // that key is always Catalogue, so the message has
                                                    // the same form as the other groups.
                                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.GetProp." + getProp.Props[0].Keys[0]));
                                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                }
                                                break;
                                            default:
                                                // A first key outside the four groups cannot come
                                                // from i_Prop's grouping. It is reported as a bad
                                                // argument and the sub-transaction is closed.
                                                t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.BadArgument, "ServerIpp.Server.PropertiesManager.GetProp"));
                                                t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                break;
                                        }
                                    }
                                    else
                                    {
                                        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.GetProp"));
                                        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                    }
                                }
                                else
                                {
                                    // Covers a sub-command with no properties. It gets a generic
                                    // error and Complete, so t does not wait for an answer that
                                    // never comes.
                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.GetProp"));
                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                }
                            }
                            break;
                        default:
                            // The sub-command's type does not match the client's GetProp or
                            // GetPropE command, so it is refused and closed.
                            t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.GetProp"));
                            t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                            break;
                    }
                    break;
                // SetProp sub-commands follow the GetProp pattern. The first key of the first
                // property picks o_ToolProp, o_FoundToolProp, o_ConfigurationProp or
                // o_CatalogueProp, and each failure closes t with an error and Complete.
                case commandNameType.SetProp:
                    switch (t.Cmd.getCommandName())
                    {
                        case commandNameType.SetProp:
                            SetPropCommand setProp = t.Cmd as SetPropCommand;
                            if (setProp == null)
                            {
                                t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.SetProp"));
                                t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                            }
                            else
                            {
                                if (setProp.Props.Count > 0)
                                {
                                    if (setProp.Props[0].Keys.Count > 0)
                                    {
                                        // Same dispatch as GetProp. The handler gets the whole
                                        // SetPropCommand and must apply every property in it.
                                        switch (setProp.Props[0].Keys[0])
                                        {
                                            case "Tool":
                                                if (o_ToolProp != null)
                                                    o_ToolProp(t.Cmd, i_Response);
                                                else
                                                {
                                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.SetProp.Tool"));
                                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                }
                                                break;
                                            case "FoundTool":
                                                if (o_FoundToolProp != null)
                                                    o_FoundToolProp(t.Cmd, i_Response);
                                                else
                                                {
                                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.SetProp.FoundTool"));
                                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                }
                                                break;
                                            case "Configuration":
                                                if (o_ConfigurationProp != null)
                                                    o_ConfigurationProp(t.Cmd, i_Response);
                                                else
                                                {
                                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.SetProp.Configuration"));
                                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                }
                                                break;
                                            case "Catalogue":
                                                if (o_CatalogueProp != null)
                                                    o_CatalogueProp(t.Cmd, i_Response);
                                                else
                                                {
                                                    // The appended key is always Catalogue in this
                                                    // branch, so the text ends in SetProp.Catalogue.
                                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.SetProp." + setProp.Props[0].Keys[0]));
                                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                }
                                                break;
                                            default:
                                                t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.BadArgument, "ServerIpp.Server.PropertiesManager.SetProp"));
                                                t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                break;
                                        }
                                    }
                                    else
                                    {
                                        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.SetProp"));
                                        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                    }
                                }
                                else
                                {
                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.SetProp"));
                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                }
                            }
                            break;
                        default:
                            // The SetProp outer case accepts only a SetProp sub-command. Any other
                            // name is refused here.
                            t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.SetProp"));
                            t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                            break;
                    }
                    break;
                // EnumAllProp sub-commands follow the same pattern. A sub-command built from a
                // key-only root property asks that handler for its whole group.
                case commandNameType.EnumAllProp:
                    switch (t.Cmd.getCommandName())
                    {
                        case commandNameType.EnumAllProp:
                            EnumAllPropCommand enumAllProp = t.Cmd as EnumAllPropCommand;
                            if (enumAllProp == null)
                            {
                                t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.EnumAllProp"));
                                t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                            }
                            else
                            {
                                if (enumAllProp.Props.Count > 0)
                                {
                                    if (enumAllProp.Props[0].Keys.Count > 0)
                                    {
                                        // When the client sent no properties, this key is the bare
                                        // group name added by i_Prop, such as Configuration.
                                        switch (enumAllProp.Props[0].Keys[0])
                                        {
                                            case "Tool":
                                                if (o_ToolProp != null)
                                                    o_ToolProp(t.Cmd, i_Response);
                                                else
                                                {
                                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.EnumAllProp.Tool"));
                                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                }
                                                break;
                                            case "FoundTool":
                                                if (o_FoundToolProp != null)
                                                    o_FoundToolProp(t.Cmd, i_Response);
                                                else
                                                {
                                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.EnumAllProp.FoundTool"));
                                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                }
                                                break;
                                            case "Configuration":
                                                if (o_ConfigurationProp != null)
                                                    o_ConfigurationProp(t.Cmd, i_Response);
                                                else
                                                {
                                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.EnumAllProp.Configuration"));
                                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                }
                                                break;
                                            case "Catalogue":
                                                if (o_CatalogueProp != null)
                                                    o_CatalogueProp(t.Cmd, i_Response);
                                                else
                                                {
                                                    // The appended key is always Catalogue in this
                                                    // branch.
                                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.EnumAllProp." + enumAllProp.Props[0].Keys[0]));
                                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                }
                                                break;
                                            default:
                                                t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.BadArgument, "ServerIpp.Server.PropertiesManager.EnumAllProp"));
                                                t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                break;
                                        }
                                    }
                                    else
                                    {
                                        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.EnumAllProp"));
                                        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                    }
                                }
                                else
                                {
                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.EnumAllProp"));
                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                }
                            }
                            break;
                        default:
                            t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.EnumAllProp"));
                            t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                            break;
                    }
                    break;
                // EnumProp sub-commands exist only when the client named properties. An empty
                // EnumProp was answered in i_Prop and has no sub-transactions to run.
                case commandNameType.EnumProp:
                    switch (t.Cmd.getCommandName())
                    {
                        case commandNameType.EnumProp:
                            EnumPropCommand enumProp = t.Cmd as EnumPropCommand;
                            if (enumProp == null)
                            {
                                t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.EnumProp"));
                                t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                            }
                            else
                            {
                                if (enumProp.Props.Count > 0)
                                {
                                    if (enumProp.Props[0].Keys.Count > 0)
                                    {
                                        // The first key picks the group handler. That handler
                                        // lists entries below the properties in this sub-command.
                                        switch (enumProp.Props[0].Keys[0])
                                        {
                                            case "Tool":
                                                if (o_ToolProp != null)
                                                    o_ToolProp(t.Cmd, i_Response);
                                                else
                                                {
                                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.EnumProp.Tool"));
                                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                }
                                                break;
                                            case "FoundTool":
                                                if (o_FoundToolProp != null)
                                                    o_FoundToolProp(t.Cmd, i_Response);
                                                else
                                                {
                                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.EnumProp.FoundTool"));
                                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                }
                                                break;
                                            case "Configuration":
                                                if (o_ConfigurationProp != null)
                                                    o_ConfigurationProp(t.Cmd, i_Response);
                                                else
                                                {
                                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.EnumProp.Configuration"));
                                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                }
                                                break;
                                            case "Catalogue":
                                                if (o_CatalogueProp != null)
                                                    o_CatalogueProp(t.Cmd, i_Response);
                                                else
                                                {
                                                    // The appended key is always Catalogue in this
                                                    // branch.
                                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.EnumProp." + enumProp.Props[0].Keys[0]));
                                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                }
                                                break;
                                            default:
                                                t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.BadArgument, "ServerIpp.Server.PropertiesManager.EnumProp"));
                                                t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                                break;
                                        }
                                    }
                                    else
                                    {
                                        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.EnumProp"));
                                        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                    }
                                }
                                else
                                {
                                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.EnumProp"));
                                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                }
                            }
                            break;
                        default:
                            t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.EnumProp"));
                            t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                            break;
                    }
                    break;
                // A client command that is not a property command has no sub-command type to
                // check. The sub-transaction is closed with an error naming Execute.
                default:
                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.Execute"));
                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                    break;
            }
        }

        /// <summary>
        /// Takes one response r from sub-transaction t. DataGetProp replies are merged into a
        /// single GetPropResponse kept at the head of ti.Responses, and null is returned for them.
        /// Any other response is returned unchanged for forwarding. Example: a Tool reply with
        /// [Tool.A] and a Catalogue reply with [Catalogue.X] leave one response holding [Tool.A,
        /// Catalogue.X], in order of arrival.
        /// </summary>
        protected override Response Acquire(
            TransactionInternal ti,
            Transaction t,
            Response r)
        {
            commandNameType ti_cmdn = ti.Cmd.getCommandName();
            Command ti_cmd = ti.Cmd;
            Response nr = null;
            switch (ti_cmdn)
            {
                case commandNameType.GetProp:
                case commandNameType.GetPropE:
                case commandNameType.SetProp:
                case commandNameType.EnumAllProp:
                case commandNameType.EnumProp:
                    // Only property data is merged. The response name must be DataGetProp and the
                    // object must be a GetPropResponse, or the sub-transaction is closed with an
                    // error.
                    if (r.getResponseName() == responseNameType.DataGetProp)
                    {
                        GetPropResponse gpr = r as GetPropResponse;
                        GetPropResponse tigpr = null;
                        if (gpr != null)
                        {
                            // The first data reply for ti creates the combined response. Later
                            // replies add to it, so the client gets one property list and not one
                            // per group.
                            if (ti.Responses.Count == 0)
                            {
                                // Copies both the tag number and the tag type of ti, so the
                                // combined reply carries ti's full tag, including an E tag type
                                // for GetPropE.
                                tigpr = new GetPropResponse(ti.Tag.getTagNumber(), ti.Tag.getTagType(), new List<OneProperty>());
                                ti.Responses.Enqueue(tigpr);
                            }
                            else
                            {
                                // Peek leaves the combined response on the queue so later replies
                                // can add to it. It reads only the head, so a different head
                                // response makes tigpr null.
                                tigpr = ti.Responses.Peek() as GetPropResponse;                                
                            }
                            if (tigpr != null)
                            {
                                // Properties are appended in the order the sub-transactions reply,
                                // not in the order the client listed them.
                                foreach (OneProperty p in gpr.Props)
                                {
                                    tigpr.Props.Add(p);
                                }
                            }
                            else
                            {
                                // The head of ti.Responses is not a GetPropResponse, so the data
                                // cannot be merged. This sub-transaction is closed with an error,
                                // and the data in r is not kept.
                                t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.Acquire.DataGetProp"));
                                t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                            }
                        }
                        else
                        {
                            // The response is named DataGetProp but is not a GetPropResponse, so
                            // its properties cannot be read.
                            t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.Acquire.DataGetProp"));
                            t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                        }
                        break;
                    }
                    else
                    {
                        // Forward the response
                        nr = r;
                    }
                    // nr is still null on every merge and error path, so only non-DataGetProp
                    // responses leave this method.
                    break;
                default:
                    // A response for a command this manager does not queue is never forwarded. It
                    // closes the sub-transaction with an error instead.
                    t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server.PropertiesManager.Acquire"));
                    t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                    break;
            }
            return nr;
        }

        /// <summary>
        /// Builds one sub-transaction per non-empty group, in the fixed order Tool, FoundTool,
        /// Configuration, Catalogue. Each sub-command is built by createCommand from ti_tag and
        /// that group's list, then put on ti.PendQ. Example: tool = [Tool.A], catalogue =
        /// [Catalogue.X] and the rest empty gives two sub-transactions, Tool first. With all four
        /// lists empty nothing is queued.
        /// </summary>
        private void separateProperties(
            Command cmd,
            TransactionInternal ti,
            Transaction t,
            int ti_tag,
            List<OneProperty> tool,
            List<OneProperty> foundtool,
            List<OneProperty> configuration,
            List<OneProperty> catalogue,
            Func<int, List<OneProperty>, Command> createCommand)
        {
            if (tool.Count > 0)
            {
                // Assigns only this method's parameter, so each new Transaction is reachable only
                // through ti.PendQ.
                t = new Transaction(createCommand(ti_tag, tool));
                ti.PendQ.Enqueue(t);
            }
            if (foundtool.Count > 0)
            {
                t = new Transaction(createCommand(ti_tag, foundtool));
                ti.PendQ.Enqueue(t);
            }
            if (configuration.Count > 0)
            {
                t = new Transaction(createCommand(ti_tag, configuration));
                ti.PendQ.Enqueue(t);
            }
            if (catalogue.Count > 0)
            {
                t = new Transaction(createCommand(ti_tag, catalogue));
                ti.PendQ.Enqueue(t);
            }
        }
    }
}
