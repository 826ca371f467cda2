/*
 * Accepts motion and machine-state commands, checks each one, and turns most of them into a
 * TransactionInternal placed on pendQ. Its PendQ holds an ordered chain of inner Transactions: an
 * optional DisableUser step, an optional Get step, an optional CsyTransform step, and last the
 * command itself. IsUserEnabled and IsHomed are answered at once from the matching query events
 * and never reach pendQ. Execute forwards each inner step to the o_ event named after that step,
 * with i_Response as the reply callback. Acquire reads each reply, updates lastX, lastY and lastZ
 * or the outer command's coordinates, and returns only the reply to the command's own step. Every
 * rejection sends an ErrorResponse and then a Complete with the same tag, and the canBeQueued flag
 * recorded on acceptance decides whether the next command may join a non-empty execQ.
 */
using System;
using System.Runtime.CompilerServices;
using Vallerix.Cmm.Server.Interface;
namespace Vallerix.Cmm.Server.Ipp
{
   /// <summary>
   /// Uses execQ, pendQ, canBeQueued and i_Response, none of which are declared in this class, and
   /// overrides the Execute and Acquire hooks. The i_ entry points fill pendQ, and the two hooks
   /// work through the queued steps and their replies.
   /// </summary>
   public class Mover : BaseManager,IMover
   {
      /// <summary>
      /// Its single value is sent as the integer context of every CsyTransformCommand built here.
      /// Acquire's Qualify branch keeps a CsyTransformResponse only when its context equals this
      /// value, so a reply carrying any other context never reaches the sphere center.
      /// </summary>
      private enum CsyTransformContext
      {
         SphereCenter=0
      }
      //Local references of the mobile components (Transtar1 and Raster1) move in the Machine Coordinate System (called Mmm).
      //These components are moved up and down by the Transtar1. That means that the Raster1 moves up
      //and down as the Transtar1 moves up and down. Both components are aligned to axis paralell to Mmm, ie, they move only in one axis.
      //So, to keep simple, the programmer just need to get the last coordinate known of Transtar1 and merge that with the
      //Raster1 Coordinate, in order to make a complete known coordinate.
      //These lastX, lastY and lastZ store the Transtar1 last coordinate known and mannage the coordinate merge.

      double lastX, lastY, lastZ;

       #region IEvents
      public event Action<string> o_Error;

      /// <summary>
      /// With no handler attached the session check is skipped and the command goes on as if a
      /// session were open. With a handler, a false result rejects the command with BadContext
      /// before the queue gate is reached.
      /// </summary>
      public event Func<bool> IsInSession;

      /// <summary>
      /// Only EnableUser, DisableUser, Home, IsUserEnabled and IsHomed consult this, and a true
      /// result rejects them with UseClearAllErrorsToCont. GoTo, PtMeas, Calibrate and Qualify
      /// never ask it.
      /// </summary>
      public event Func<bool> IsClearAllErrorsNeeded;

      /// <summary>
      /// Read as an integer state. Any nonzero value makes GoTo, PtMeas, Home, Calibrate and
      /// Qualify put a DisableUser step first. EnableUser treats exactly 1 as already enabled and
      /// DisableUser treats exactly 0 as already disabled. The IsUserEnabled reply is true only for
      /// 1, so a value of 2 adds a DisableUser step but is reported as not enabled.
      /// </summary>
      public event Func<int> IsUserEnabled;

      /// <summary>
      /// Only IsHomed reads this, and its reply carries the result directly. Without a handler,
      /// IsHomed answers UnsupportedCommand.
      /// </summary>
      public event Func<bool> IsHomed;
      #endregion
      /// <summary>
      /// Runs its checks in a fixed order: name, type, session, queue gate, then handler. Each
      /// failure answers with an error plus Complete and returns without touching pendQ. On success
      /// it builds the chain DisableUser, Get, CsyTransform, GoTo, leaving out each optional step
      /// whose condition or handler is missing.
      /// </summary>
      public void i_GoTo(Command cmd, Action<Response> rd)
      {
         // The name is checked before the cast, so a command named anything other than GoTo is
         // refused here even if its object type would cast.
         if (!cmd.getCommandName().Equals(commandNameType.GoTo))
         {
            // Both replies are sent only when rd is given; with a null rd the command is refused
            // without any answer.
            if (rd != null)
            {
               //The error log for use by the developer.
               rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.GoTo"));
               //A response, with the same tag informed the criptic log.
               rd(new Response(cmd.getTag(), responseNameType.Complete));
            }
            return;
         }
         GoToCommand c = cmd as GoToCommand;
         // A command named GoTo that is not a GoToCommand has no per-axis flags to read, so it is
         // turned away before any chain is built.
         if (c == null)
         {
            if (rd != null)
               rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.GoTo"));
            if (rd != null)
               rd(new Response(cmd.getTag(), responseNameType.Complete));
            return;
         }
         if (IsInSession != null)
         {
            if (!IsInSession())
            {
               if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.Mover.GoTo"));
               if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
               return;
            }
         }
         // Accepts a new command when nothing is executing, or when both the last accepted command
         // and this one allow queuing. Example: with one GoTo in execQ that left canBeQueued true,
         // a second queueable GoTo is accepted. If that first GoTo was not queueable, the second
         // one gets ProtocolError.
         if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
         {
            // The flag is recorded before the handler check below, so a command refused for
            // lacking o_GoTo still sets the value that gates the next command.
            canBeQueued = cmd.getCommandCanBeQueued();
            TransactionInternal ti = new TransactionInternal(cmd, rd);
            // o_GoTo is the one handler this command cannot do without. A missing o_DisableUser,
            // o_Get or o_CsyTransform only drops that step from the chain.
            if (o_GoTo == null)
            {
               //Wrong here. Answer the commands.
               if (rd != null) rd(new ErrorResponse(ti.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.GoTo"));
               if (rd != null) rd(new Response(ti.Tag, responseNameType.Complete));
               // The TransactionInternal is disposed here because it never reaches pendQ.
               ti.Dispose();
               return;
            }
            // Every inner command in the chain is built with this same tag number as the client's
            // GoTo.
            int tagNumber = ti.Tag.getTagNumber();
            //Disable user command is formed, if needed.
            if ((IsUserEnabled != null) && IsUserEnabled() != 0)
            {
               // Without an o_DisableUser handler the DisableUser step is left out and the move is
               // still queued.
               if (o_DisableUser != null)
               {
                  Command cDisableUser = new Command(tagNumber, commandNameType.DisableUser);
                  Transaction tDisableUser = new Transaction(cDisableUser);
                  ti.PendQ.Enqueue(tDisableUser);
               }
            }
            //Get command is formed, if needed.
            if ((!c.getHasX()) || (!c.getHasY()) || (!c.getHasZ()))
            {
               // A Get is added only when nothing is executing. With a busy execQ, missing axes
               // are filled later from lastX, lastY and lastZ as earlier transactions left them.
               if (execQ.Count == 0)
               {
                  if (o_Get != null)
                  {
                     // Passes one flag per axis that is true where that axis is absent. For a GoTo
                     // giving only X, the X flag is false and the Y and Z flags are true.
                     Command cGet = new GetCommand(tagNumber, false, !c.getHasX(), !c.getHasY(), !c.getHasZ(), false, false, false);
                     Transaction tGet = new Transaction(cGet);
                     ti.PendQ.Enqueue(tGet);
                  }
               }
            }
            //Csy Transform command is formed, if needed.
            if (o_CsyTransform != null)
            {
               // Built with zero coordinates. When this step runs, Execute overwrites all three
               // with the completed target point, taken from the command's own axes and from
               // lastX, lastY and lastZ, before forwarding it.
               CsyTransformCommand c1 = (new CsyTransformCommand(tagNumber, (int)CsyTransformContext.SphereCenter,
                  coordSysType.Mmm, true, true, true, 0, 0, 0) as CsyTransformCommand);
               Transaction t = new Transaction(c1);
               ti.PendQ.Enqueue(t);
            }
            //Normal command is queued.
            ti.PendQ.Enqueue(new Transaction(cmd));
            // The whole chain is queued as one TransactionInternal, with the command's own step
            // last. That last step's reply is the one Acquire returns.
            pendQ.Enqueue(ti);
         }
         else
         {
            // Reached when execQ is busy and queuing is not allowed. ProtocolError goes out with
            // the client's tag, no TransactionInternal is created, and canBeQueued is left as it
            // was.
            if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.ProtocolError, "ServerIpp.Server.Mover.GoTo"));
            if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
         }
      }
 
      /// <summary>
      /// Uses the same check order and step chain as GoTo, but with PtMeasCommand and o_PtMeas.
      /// Execute writes the completed coordinates into this very command object, and that object is
      /// the one later passed to o_PtMeas.
      /// </summary>
      public void i_PtMeas(Command cmd, Action<Response> rd)
      {
         if (!cmd.getCommandName().Equals(commandNameType.PtMeas))
         {
            if (rd != null)
            {
               //The error log for use by the developer.
               rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.PtMeas"));
               //A response, with the same tag informed the criptic log.
               rd(new Response(cmd.getTag(), responseNameType.Complete));
            }
            return;
         }
         // The cast is needed so the per-axis flags of the point can be read here and filled in
         // Execute and Acquire.
         PtMeasCommand c = cmd as PtMeasCommand;
         if (c == null)
         {
            if (rd != null)
               rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.PtMeas"));
            if (rd != null)
               rd(new Response(cmd.getTag(), responseNameType.Complete));
            return;
         }
         // As with GoTo, a missing IsInSession handler lets the command through without any
         // session check.
         if (IsInSession != null)
         {
            if (!IsInSession())
            {
               if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.Mover.PtMeas"));
               if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
               return;
            }
         }
         // Uses the same gate as GoTo. A PtMeas accepted behind a running GoTo needs both commands
         // to allow queuing.
         if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
         {
            canBeQueued = cmd.getCommandCanBeQueued();
            TransactionInternal ti = new TransactionInternal(cmd, rd);
            // A PtMeas without an o_PtMeas handler is refused even if every helper handler exists,
            // because the chain would have no final step.
            if (o_PtMeas == null)
            {
               //Wrong here. Answer the commands.
               if (rd != null) rd(new ErrorResponse(ti.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.PtMeas"));
               if (rd != null) rd(new Response(ti.Tag, responseNameType.Complete));
               ti.Dispose();
               return;
            }
            int tagNumber = ti.Tag.getTagNumber();
            //Disable user command is formed, if needed.
            if ((IsUserEnabled != null) && IsUserEnabled() != 0)
            {
               if (o_DisableUser != null)
               {
                  Command cDisableUser = new Command(tagNumber, commandNameType.DisableUser);
                  Transaction tDisableUser = new Transaction(cDisableUser);
                  ti.PendQ.Enqueue(tDisableUser);
               }
            }
            //Get command is formed, if needed.
            if ((!c.getHasX()) || (!c.getHasY()) || (!c.getHasZ()))
            {
               // As in GoTo, the Get step exists only when execQ is empty. Example: a PtMeas with
               // X and Z but no Y, sent while idle, gets a Get whose only true axis flag is Y.
               if (execQ.Count == 0)
               {
                  if (o_Get != null)
                  {
                     Command cGet = new GetCommand(tagNumber, false, !c.getHasX(), !c.getHasY(), !c.getHasZ(), false, false, false);
                     Transaction tGet = new Transaction(cGet);
                     ti.PendQ.Enqueue(tGet);
                  }
               }
            }
            //Csy Transform command is formed, if needed.
            if (o_CsyTransform != null)
            {
               // These zero coordinates are overwritten in Execute with the merged point before
               // the step is forwarded.
               CsyTransformCommand c1 = (new CsyTransformCommand(tagNumber, (int)CsyTransformContext.SphereCenter,
                  coordSysType.Mmm, true, true, true, 0, 0, 0) as CsyTransformCommand);
               Transaction t = new Transaction(c1);
               ti.PendQ.Enqueue(t);
            }
            //Normal command is queued.
            ti.PendQ.Enqueue(new Transaction(cmd));
            // The measurement chain goes onto pendQ as a single entry ending with the PtMeas step
            // itself.
            pendQ.Enqueue(ti);
         }
         else
         {
            if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.ProtocolError, "ServerIpp.Server.Mover.PtMeas"));
            if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
         }
      }
      
      /// <summary>
      /// After the session check it also checks IsClearAllErrorsNeeded. It queues only its own
      /// step, with no DisableUser, Get or CsyTransform step before it.
      /// </summary>
      public void i_EnableUser(Command cmd, Action<Response> rd)
      {
         if (!cmd.getCommandName().Equals(commandNameType.EnableUser))
         {
            if (rd != null)
            {
               //The error log for use by the developer.
               rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.EnableUser"));
               //A response, with the same tag informed the criptic log.
               rd(new Response(cmd.getTag(), responseNameType.Complete));
            }
            return;
         }
         if (IsInSession != null)
         {
            if (!IsInSession())
            {
               if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.Mover.EnableUser"));
               if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
               return;
            }
         }
         // Checked before the queue gate, so a command refused here does not change canBeQueued.
         if (IsClearAllErrorsNeeded != null)
            if (IsClearAllErrorsNeeded())
            {
               if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.UseClearAllErrorsToCont, "ServerIpp.Server.Mover.EnableUser"));
               if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
               return;
            }
         if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
         {
            canBeQueued = cmd.getCommandCanBeQueued();
            TransactionInternal ti = new TransactionInternal(cmd, rd);
            // Checked after canBeQueued has already been set from this command.
            if (o_EnableUser == null)
            {
               //Wrong here. Answer the commands.
               if (rd != null) rd(new ErrorResponse(ti.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.EnableUser"));
               if (rd != null) rd(new Response(ti.Tag, responseNameType.Complete));
               ti.Dispose();
               return;
            }
            int tagNumber = ti.Tag.getTagNumber();
            // The state query is required here: without an IsUserEnabled handler the command is
            // refused as unsupported, even when o_EnableUser exists.
            if (IsUserEnabled != null)
            {
               // Exactly 1 means already enabled, so only a Complete is sent, with no error, and
               // nothing is queued. Any other value, including 2, queues the EnableUser step.
               if (IsUserEnabled() == 1)
               {
                  //Already enabled.
                  if (rd != null) rd(new Response(ti.Tag, responseNameType.Complete));
                  ti.Dispose();
                  return;
               }
               //Normal command is queued.
               ti.PendQ.Enqueue(new Transaction(cmd));
               // The chain holds just the EnableUser step, so Execute's EnableUser branch sees a
               // matching inner name.
               pendQ.Enqueue(ti);
            }
            else
            {
               //Wrong here. Answer the command.
               if (rd != null) rd(new ErrorResponse(ti.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.EnableUser"));
               if (rd != null) rd(new Response(ti.Tag, responseNameType.Complete));
               ti.Dispose();
               return;
            }
         }
         else
         {
            // Sends a protocol error when execQ is busy and either side forbids queuing.
            if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.ProtocolError, "ServerIpp.Server.Mover.EnableUser"));
            if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
         }
      }

      /// <summary>
      /// Mirrors EnableUser, with the same ClearAllErrors check and a one-step chain, but its short
      /// cut is the opposite user state.
      /// </summary>
      public void i_DisableUser(Command cmd, Action<Response> rd)
      {
         if (!cmd.getCommandName().Equals(commandNameType.DisableUser))
         {
            if (rd != null)
            {
               //The error log for use by the developer.
               rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.DisableUser"));
               //A response, with the same tag informed the criptic log.
               rd(new Response(cmd.getTag(), responseNameType.Complete));
            }
            return;
         }
         if (IsInSession != null)
         {
            if (!IsInSession())
            {
               if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.Mover.DisableUser"));
               if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
               return;
            }
         }
         // A true result refuses the command before the gate, leaving canBeQueued untouched.
         if (IsClearAllErrorsNeeded != null)
            if (IsClearAllErrorsNeeded())
            {
               if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.UseClearAllErrorsToCont, "ServerIpp.Server.Mover.DisableUser"));
               if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
               return;
            }
         if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
         {
            canBeQueued = cmd.getCommandCanBeQueued();
            TransactionInternal ti = new TransactionInternal(cmd, rd);
            if (o_DisableUser == null)
            {
               //Wrong here. Answer the commands.
               if (rd != null) rd(new ErrorResponse(ti.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.DisableUser"));
               if (rd != null) rd(new Response(ti.Tag, responseNameType.Complete));
               ti.Dispose();
               return;
            }
            int tagNumber = ti.Tag.getTagNumber();
            // Without an IsUserEnabled handler there is no way to tell the current state, and the
            // command is refused as unsupported.
            if (IsUserEnabled != null)
            {
               // Exactly 0 means already disabled, so the client gets only a Complete. Every
               // nonzero value queues the DisableUser step.
               if (IsUserEnabled() == 0)
               {
                  //Already Disabled.
                  if (rd != null) rd(new Response(ti.Tag, responseNameType.Complete));
                  ti.Dispose();
                  return;
               }
               //Normal command is queued.
               ti.PendQ.Enqueue(new Transaction(cmd));
               pendQ.Enqueue(ti);
            }
            else
            {
               //Wrong here. Answer the command.
               if (rd != null) rd(new ErrorResponse(ti.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.DisableUser"));
               if (rd != null) rd(new Response(ti.Tag, responseNameType.Complete));
               ti.Dispose();
               return;
            }
         }
         else
         {
            if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.ProtocolError, "ServerIpp.Server.Mover.DisableUser"));
            if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
         }
      }

      /// <summary>
      /// Home gets the ClearAllErrors check, and a DisableUser step when the user is enabled, but
      /// no Get or CsyTransform step.
      /// </summary>
      public void i_Home(Command cmd, Action<Response> rd)
      {
         if (!cmd.getCommandName().Equals(commandNameType.Home))
         {
            if (rd != null)
            {
               //The error log for use by the developer.
               rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.Home"));
               //A response, with the same tag informed the criptic log.
               rd(new Response(cmd.getTag(), responseNameType.Complete));
            }
            return;
         }
         if (IsInSession != null)
         {
            if (!IsInSession())
            {
               if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.Mover.Home"));
               if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
               return;
            }
         }
         // Unlike GoTo, PtMeas, Calibrate and Qualify, Home is refused while
         // IsClearAllErrorsNeeded returns true.
         if (IsClearAllErrorsNeeded != null)
            if (IsClearAllErrorsNeeded())
            {
               if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.UseClearAllErrorsToCont, "ServerIpp.Server.Mover.Home"));
               if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
               return;
            }
         if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
         {
            canBeQueued = cmd.getCommandCanBeQueued();
            TransactionInternal ti = new TransactionInternal(cmd, rd);
            if (o_Home == null)
            {
               //Wrong here. Answer the commands.
               if (rd != null) rd(new ErrorResponse(ti.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.Home"));
               if (rd != null) rd(new Response(ti.Tag, responseNameType.Complete));
               ti.Dispose();
               return;
            }
            int tagNumber = ti.Tag.getTagNumber();
            //Disable user command is formed, if needed.
            if ((IsUserEnabled != null) && IsUserEnabled() != 0)
            {
               if (o_DisableUser != null)
               {
                  Command cDisableUser = new Command(tagNumber, commandNameType.DisableUser);
                  Transaction tDisableUser = new Transaction(cDisableUser);
                  ti.PendQ.Enqueue(tDisableUser);
               }
            }
            //Normal command is queued.
            ti.PendQ.Enqueue(new Transaction(cmd));
            // The chain is either DisableUser then Home, or Home alone.
            pendQ.Enqueue(ti);
         }
         else
         {
            if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.ProtocolError, "ServerIpp.Server.Mover.Home"));
            if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
         }
      }
      /// <summary>
      /// Answered at once. The TransactionInternal is made only to obtain the tag and is disposed
      /// without going onto pendQ. The queue gate still applies, and canBeQueued is still set from
      /// this command.
      /// </summary>
      public void i_IsUserEnabled(Command cmd, Action<Response> rd)
      {
         if (!cmd.getCommandName().Equals(commandNameType.IsUserEnabled))
         {
            if (rd != null)
            {
               //The error log for use by the developer.
               rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.IsUserEnabled"));
               //A response, with the same tag informed the criptic log.
               rd(new Response(cmd.getTag(), responseNameType.Complete));
            }
            return;
         }
         if (IsInSession != null)
         {
            if (!IsInSession())
            {
               if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.Mover.IsUserEnabled"));
               if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
               return;
            }
         }
         if (IsClearAllErrorsNeeded != null)
            if (IsClearAllErrorsNeeded())
            {
               if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.UseClearAllErrorsToCont, "ServerIpp.Server.Mover.IsUserEnabled"));
               if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
               return;
            }
         // Even though nothing is queued, a busy execQ with queuing forbidden turns this query
         // away with ProtocolError.
         if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
         {
            canBeQueued = cmd.getCommandCanBeQueued();
            TransactionInternal ti = new TransactionInternal(cmd, rd);
            int tagNumber = ti.Tag.getTagNumber();
            if (IsUserEnabled != null)
            {
               // IsUserEnabled() returning 1 is reported as true. A result of 0, 2 or any other
               // value is reported as false.
               if (rd != null) rd(new IsUserEnabledResponse(tagNumber, IsUserEnabled() == 1 ? true : false));
            }
            else
            {
               // Without a handler the error replaces the data reply, but the Complete below is
               // still sent.
               if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.IsUserEnabled"));
            }
            //Final response is used in order to keep the transaction linked to operation.
            if (rd!=null) rd(new Response(ti.Tag, responseNameType.Complete));
            //Dispose the ti.
            ti.Dispose();
         }
         else
         {
            if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.ProtocolError, "ServerIpp.Server.Mover.IsUserEnabled"));
            if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
         }
      }

      /// <summary>
      /// Follows the same pattern as IsUserEnabled. The reply comes straight from the IsHomed
      /// event, and no TransactionInternal stays queued.
      /// </summary>
      public void i_IsHomed(Command cmd, Action<Response> rd)
      {
         if (!cmd.getCommandName().Equals(commandNameType.IsHomed))
         {
            if (rd != null)
            {
               //The error log for use by the developer.
               rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.IsHomed"));
               //A response, with the same tag informed the criptic log.
               rd(new Response(cmd.getTag(), responseNameType.Complete));
            }
            return;
         }
         if (IsInSession != null)
         {
            if (!IsInSession())
            {
               if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.Mover.IsHomed"));
               if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
               return;
            }
         }
         if (IsClearAllErrorsNeeded != null)
            if (IsClearAllErrorsNeeded())
            {
               if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.UseClearAllErrorsToCont, "ServerIpp.Server.Mover.IsHomed"));
               if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
               return;
            }
         if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
         {
            canBeQueued = cmd.getCommandCanBeQueued();
            TransactionInternal ti = new TransactionInternal(cmd, rd);
            int tagNumber = ti.Tag.getTagNumber();
            if (IsHomed != null)
            {
               // The boolean from IsHomed is passed through unchanged.
               if (rd != null) rd(new IsHomedResponse(tagNumber, IsHomed()));
            }
            else
            {
               if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.IsHomed"));
            }
            //Final response is used in order to keep the transaction linked to operation.
            if (rd != null) rd(new Response(ti.Tag, responseNameType.Complete));
            //Dispose the ti.
            ti.Dispose();
         }
         else
         {
            if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.ProtocolError, "ServerIpp.Server.Mover.IsHomed"));
            if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
         }
      }


      /// <summary>
      /// Uses the same checks as GoTo, without the ClearAllErrors check. Its chain is an optional
      /// DisableUser step followed by Calibrate.
      /// </summary>
      public void i_Calibrate(Command cmd, Action<Response> rd)
      {
         if (!cmd.getCommandName().Equals(commandNameType.Calibrate))
         {
            if (rd != null)
            {
               //The error log for use by the developer.
               rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.Calibrate"));
               //A response, with the same tag informed the criptic log.
               rd(new Response(cmd.getTag(), responseNameType.Complete));
            }
            return;
         }
         // Only the cast result is tested here. Execute does not cast again for Calibrate, but
         // Acquire does, and it answers with an error if the cast fails.
         CalibrateCommand c = cmd as CalibrateCommand;
         if (c == null)
         {
            if (rd != null)
               rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.Calibrate"));
            if (rd != null)
               rd(new Response(cmd.getTag(), responseNameType.Complete));
            return;
         }
         if (IsInSession != null)
         {
            if (!IsInSession())
            {
               if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.Mover.Calibrate"));
               if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
               return;
            }
         }
         if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
         {
            canBeQueued = cmd.getCommandCanBeQueued();
            TransactionInternal ti = new TransactionInternal(cmd, rd);
            if (o_Calibrate == null)
            {
               //Wrong here. Answer the commands.
               if (rd != null) rd(new ErrorResponse(ti.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.Calibrate"));
               if (rd != null) rd(new Response(ti.Tag, responseNameType.Complete));
               ti.Dispose();
               return;
            }
            int tagNumber = ti.Tag.getTagNumber();
            //Disable user command is formed, if needed.
            if ((IsUserEnabled != null) && IsUserEnabled() != 0)
            {
               if (o_DisableUser != null)
               {
                  Command cDisableUser = new Command(tagNumber, commandNameType.DisableUser);
                  Transaction tDisableUser = new Transaction(cDisableUser);
                  ti.PendQ.Enqueue(tDisableUser);
               }
            }
            //Normal command is queued.
            ti.PendQ.Enqueue(new Transaction(cmd));
            pendQ.Enqueue(ti);
         }
         else
         {
            if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.ProtocolError, "ServerIpp.Server.Mover.Calibrate"));
            if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
         }
      }


      /// <summary>
      /// Uses the same checks as Calibrate. Its chain can also hold a CsyTransform step carrying
      /// the sphere center held by the Qualify command.
      /// </summary>
      public void i_Qualify(Command cmd, Action<Response> rd)
      {
         if (!cmd.getCommandName().Equals(commandNameType.Qualify))
         {
            if (rd != null)
            {
               //The error log for use by the developer.
               rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.Qualify"));
               //A response, with the same tag informed the criptic log.
               rd(new Response(cmd.getTag(), responseNameType.Complete));
            }
            return;
         }
         QualifyCommand c = cmd as QualifyCommand;
         if (c == null)
         {
            if (rd != null)
               rd(new ErrorResponse(cmd.getTag(), errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.Qualify"));
            if (rd != null)
               rd(new Response(cmd.getTag(), responseNameType.Complete));
            return;
         }
         if (IsInSession != null)
         {
            if (!IsInSession())
            {
               if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.BadContext, "ServerIpp.Server.Mover.Qualify"));
               if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
               return;
            }
         }
         if ((execQ.Count == 0) || (canBeQueued && cmd.getCommandCanBeQueued()))
         {
            canBeQueued = cmd.getCommandCanBeQueued();
            TransactionInternal ti = new TransactionInternal(cmd, rd);
            if (o_Qualify == null)
            {
               //Wrong here. Answer the commands.
               if (rd != null) rd(new ErrorResponse(ti.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.Qualify"));
               if (rd != null) rd(new Response(ti.Tag, responseNameType.Complete));
               ti.Dispose();
               return;
            }
            int tagNumber = ti.Tag.getTagNumber();
            //Disable user command is formed, if needed.
            if ((IsUserEnabled != null) && IsUserEnabled() != 0)
            {
               if (o_DisableUser != null)
               {
                  Command cDisableUser = new Command(tagNumber, commandNameType.DisableUser);
                  Transaction tDisableUser = new Transaction(cDisableUser);
                  ti.PendQ.Enqueue(tDisableUser);
               }
            }
            //Csy Transform command is formed, if needed.
            if (o_CsyTransform != null)
            {
               // The CsyTransform step is added only when the Qualify command holds a sphere
               // center, and it carries that center in Mmm. Execute forwards it unchanged, and
               // Acquire writes the returned center back into the command with setSphereCenter.
               if (c.getHasSphereCenter())
               {
                  Command c1 = new CsyTransformCommand(tagNumber, (int)CsyTransformContext.SphereCenter,
                  coordSysType.Mmm, true, true, true,c.getSphereCenterX(), c.getSphereCenterY(), c.getSphereCenterZ());
                  Transaction t = new Transaction(c1);
                  ti.PendQ.Enqueue(t);
               }
            }
            //Normal command is queued.
            ti.PendQ.Enqueue(new Transaction(cmd));
            // The chain is at most DisableUser, CsyTransform, Qualify, in that order.
            pendQ.Enqueue(ti);
         }
         else
         {
            if (rd != null) rd(new ErrorResponse(cmd.getTag(), errorNameType.ProtocolError, "ServerIpp.Server.Mover.Qualify"));
            if (rd != null) rd(new Response(cmd.getTag(), responseNameType.Complete));
         }
      }
      #region IRelay
      public void i_GoToEvt(Response r)
      {
      }

      public void i_PtMeasEvt(Response r)
      {
      }
      #endregion

      #region IRelaySoftware
      /// <summary>
      /// These are the outgoing calls Execute makes for each step, each given i_Response as the
      /// reply callback. In the i_ methods a missing main handler refuses the command, while a
      /// missing o_Get or o_CsyTransform only removes that step from motion chains.
      /// </summary>
      public event Action<Command, Action<Response>> o_GoTo;

      public event Action<Command, Action<Response>> o_PtMeas;
      
      public event Action<Command, Action<Response>> o_EnableUser;

      public event Action<Command, Action<Response>> o_DisableUser;

      public event Action<Command, Action<Response>> o_Get;

      public event Action<Command, Action<Response>> o_CsyTransform;

      public event Action<Command, Action<Response>> o_Home;

      public event Action<Command, Action<Response>> o_Calibrate;

      public event Action<Command, Action<Response>> o_Qualify;
      #endregion
      #region IRelayHardware
      public event Action<Response> o_GoToEvt;

      public event Action<Response> o_PtMeasEvt;
      #endregion

      /// <summary>
      /// Takes the outer transaction ti and one inner step t. It picks the branch from the outer
      /// command name and then the handler from the step's own name, so a DisableUser step goes to
      /// o_DisableUser whether it belongs to a GoTo or a Home. A step name that does not fit the
      /// outer command gets an ErrorResponse and a Complete on t.Responses instead of a handler
      /// call.
      /// </summary>
      protected override void Execute(TransactionInternal ti, Transaction t)
      {
         commandNameType cName = ti.Cmd.getCommandName();
         Command c = ti.Cmd;
         switch (cName)
         {
            case commandNameType.PtMeas:
                  PtMeasCommand c2 = (c as PtMeasCommand);
                  // The outer PtMeas must be a PtMeasCommand for its axes to be filled. Otherwise
                  // this step is answered with an error and Complete on t.Responses.
                  if (c2 == null)
                  {
                     t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.PtMeas"));
                     t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                     return;
                  }
                  switch (t.Cmd.getCommandName())
                  {
                     case commandNameType.DisableUser:
                        // A missing handler skips the call, and nothing is added to t.Responses
                        // for this step.
                        if (o_DisableUser == null) break;
                        o_DisableUser(t.Cmd, i_Response);
                        break;
                     case commandNameType.Get:
                        if (o_Get == null) break;
                        o_Get(t.Cmd, i_Response);
                        break;
                     case commandNameType.CsyTransform:
                        // Fills each absent axis of the outer PtMeas from lastX, lastY and lastZ
                        // and marks it present. It then copies the full point back into lastX,
                        // lastY and lastZ and into the CsyTransform command. Example: with last
                        // values (1, 2, 3) and a PtMeas giving only Z = 50, the PtMeas becomes (1,
                        // 2, 50), the last values become (1, 2, 50), and the CsyTransform is sent
                        // with (1, 2, 50).
                        if (o_CsyTransform == null) break;
                        //Get the csy transform and update c partial coordinates.
                        if (!c2.getHasX() || !c2.getHasY() || !c2.getHasZ())
                        {
                           if (!c2.getHasX())
                           {
                              c2.setX(lastX);
                              c2.setHasX(true);
                           }
                           if (!c2.getHasY())
                           {
                              c2.setY(lastY);
                              c2.setHasY(true);
                           }
                           if (!c2.getHasZ())
                           {
                              c2.setZ(lastZ);
                              c2.setHasZ(true);
                           }
                        }
                        //Update transtar.
                        lastX = c2.getX();
                        lastY = c2.getY();
                        lastZ = c2.getZ();
                        // t.Cmd here is the CsyTransformCommand built in i_PtMeas. Its zero
                        // coordinates are replaced with the merged point, and all three axes are
                        // marked present.
                        CsyTransformCommand ctc = t.Cmd as CsyTransformCommand;
                        ctc.setHasX(true);
                        ctc.setX(lastX);
                        ctc.setHasY(true);
                        ctc.setY(lastY);
                        ctc.setHasZ(true);
                        ctc.setZ(lastZ);
                        o_CsyTransform(t.Cmd, i_Response);
                        break;
                     case commandNameType.PtMeas:
                        if (o_PtMeas == null) break;
                        // Sends the outer command c2 rather than t.Cmd, so the handler gets the
                        // point with the axes filled above and any values Acquire wrote from the
                        // CsyTransform reply.
                        o_PtMeas(c2, i_Response);
                        break;
                     default:
                        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.PtMeas"));
                        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                        break;
                  }
                  break;
            // Handled the same way as PtMeas, but with GoToCommand: absent target axes are taken
            // from lastX, lastY and lastZ, which then follow the new target.
            case commandNameType.GoTo:
                  GoToCommand c1 = (c as GoToCommand);
                  if (c1 == null)
                  {
                     t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.GoTo"));
                     t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                     return;
                  }
                  switch (t.Cmd.getCommandName())
                  {
                     case commandNameType.DisableUser:
                        if (o_DisableUser == null) break;
                        o_DisableUser(t.Cmd, i_Response);
                        break;
                     case commandNameType.Get:
                        if (o_Get == null) break;
                        o_Get(t.Cmd, i_Response);
                        break;
                     case commandNameType.CsyTransform:
                        // Example: with last values (10, 20, 30) and a GoTo giving X = 5 and Y = 6
                        // only, the GoTo and the CsyTransform both carry (5, 6, 30), and lastX
                        // becomes 5 and lastY becomes 6.
                        if (o_CsyTransform == null) break;
                        //Get the csy transform and update c partial coordinates.
                        if (!c1.getHasX() || !c1.getHasY() || !c1.getHasZ())
                        {
                           if (!c1.getHasX())
                           {
                              c1.setX(lastX);
                              c1.setHasX(true);
                           }
                           if (!c1.getHasY())
                           {
                              c1.setY(lastY);
                              c1.setHasY(true);
                           }
                           if (!c1.getHasZ())
                           {
                              c1.setZ(lastZ);
                              c1.setHasZ(true);
                           }
                        }
                        //Update transtar.
                        lastX = c1.getX();
                        lastY = c1.getY();
                        lastZ = c1.getZ();
                        // The cast relies on i_GoTo having built this step as a
                        // CsyTransformCommand.
                        CsyTransformCommand ctc = t.Cmd as CsyTransformCommand;
                        ctc.setHasX(true);
                        ctc.setX(lastX);
                        ctc.setHasY(true);
                        ctc.setY(lastY);
                        ctc.setHasZ(true);
                        ctc.setZ(lastZ);
                        o_CsyTransform(t.Cmd, i_Response);
                        break;
                     case commandNameType.GoTo:
                        if (o_GoTo == null) break;
                        // As with PtMeas, the outer command object with its completed axes is what
                        // reaches o_GoTo.
                        o_GoTo(c1, i_Response);
                        break;
                     default:
                        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.GoTo"));
                        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                        break;
                  }
                  break;
            // Both outer commands share one branch. As built in i_EnableUser and i_DisableUser,
            // each chain holds only its own step.
            case commandNameType.EnableUser:
            case commandNameType.DisableUser:
                  switch (t.Cmd.getCommandName())
                  {
                     case commandNameType.EnableUser:
                        if (o_EnableUser == null) break;
                        o_EnableUser(t.Cmd, i_Response);
                        break;
                     case commandNameType.DisableUser:
                        if (o_DisableUser == null) break;
                        o_DisableUser(t.Cmd, i_Response);
                        break;
                     default:
                        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.EnableUser/DisableUser"));
                        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                        break;
                  }
                  break;
            // A Home chain can hold a DisableUser step and then Home; any other step name is
            // answered with an error.
            case commandNameType.Home:
                  switch (t.Cmd.getCommandName())
                  {
                     case commandNameType.DisableUser:
                        if (o_DisableUser == null) break;
                        o_DisableUser(t.Cmd, i_Response);
                        break;
                     case commandNameType.Home:
                        if (o_Home == null) break;
                        o_Home(t.Cmd, i_Response);
                        break;
                     default:
                        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.Home"));
                        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                        break;
                  }
                  break;
            // A Calibrate chain can hold a DisableUser step and then Calibrate, matching what
            // i_Calibrate queues.
            case commandNameType.Calibrate:
                  switch (t.Cmd.getCommandName())
                  {
                     case commandNameType.DisableUser:
                        if (o_DisableUser == null) break;
                        o_DisableUser(t.Cmd, i_Response);
                        break;
                     case commandNameType.Calibrate:
                        if (o_Calibrate == null) break;
                        o_Calibrate(t.Cmd, i_Response);
                        break;
                     default:
                        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.Calibrate"));
                        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                        break;
                  }
                  break;
            // Qualify forwards its CsyTransform step unchanged, because i_Qualify already put the
            // sphere center into it.
            case commandNameType.Qualify:
                  switch (t.Cmd.getCommandName())
                  {
                     case commandNameType.DisableUser:
                        if (o_DisableUser == null) break;
                        o_DisableUser(t.Cmd, i_Response);
                        break;
                     case commandNameType.CsyTransform:
                        if (o_CsyTransform == null) break;
                        o_CsyTransform(t.Cmd, i_Response);
                        break;
                     case commandNameType.Qualify:
                        if (o_Qualify == null) break;
                        o_Qualify(t.Cmd, i_Response);
                        break;
                     default:
                        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.Qualify"));
                        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                        break;
                  }
                  break;
            // Any other outer command name gets an error and a Complete on t.Responses.
            default:
               t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.Execute"));
               t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
               break;
         }
      }
      

      //Get data to the transtar
      protected override Response Acquire(TransactionInternal ti, Transaction t, Response r)
      {
         // Called with a reply r to step t of ti. It returns r only when t is the outer command's
         // own step. For replies to DisableUser, Get and CsyTransform steps it returns null, after
         // using them to update state. For outer DisableUser, EnableUser and Home commands it
         // returns null for every reply.
         commandNameType cName = ti.Cmd.getCommandName();
         Command c = ti.Cmd;
         Response ret = null;
         switch (cName)
         {
            //Response token is sent to app commands, according to the matching between commands
            //and responses.
            //CsyTransformResponse needs a special action, because it deserve a specific handling
            //in order to format a Vallerix type command (types of CsyTransform: Standard, SphereCenter),
            //besides this response handling, there is an action to illustrate the transtar manipulation in 
            //acquire method.
            //Methods apply values to the resulting command to update (in software) mobile hardware machine position.
            case commandNameType.PtMeas:
               {
                  //Updates ai transtar. Keep this at the first piece of code.
                  PtMeasCommand c2 = (c as PtMeasCommand);
                  // The outer PtMeas has to be a PtMeasCommand for its coordinates to be updated,
                  // so the cast is checked before any reply is used.
                  if (c2 == null)
                  {
                     t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.PtMeas"));
                     t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                     return ret;
                  }
                  //The PtMeas must be updated to be used in other commands. This is importante because the compkate coordinate
                  //(Transtar and Raster) can't be known by the Raster Response
                  commandNameType cNameCommand = t.Cmd.getCommandName();
                  switch (cNameCommand)
                  {
                     // The reply to the DisableUser step is not used, and null is returned.
                     case commandNameType.DisableUser:
                        break;
                     case commandNameType.Get:
                        {
                           // Only data replies update state; a Complete or other reply to the Get
                           // step changes nothing. Example: a Get reply with only Y = 7 sets lastY
                           // to 7 and leaves lastX and lastZ as they were.
                           if (r.getResponseName() != responseNameType.DataPtMeasOrGet) break;
                           //Mean an updat on the raster position (the inner must be a Command).
                           PtMeasOrGetResponse a = (r as PtMeasOrGetResponse);
                           if (a == null) break;
                           if (a.getHasX()) lastX = a.getX();
                           if (a.getHasY()) lastY = a.getY();
                           if (a.getHasZ()) lastZ = a.getZ();
                        }
                        break;
                     case commandNameType.CsyTransform:
                        {
                           // A data reply to the CsyTransform step writes each present axis back
                           // into the outer PtMeas. c2, which Execute passes to o_PtMeas, then
                           // holds the returned values, while lastX, lastY and lastZ are left
                           // unchanged here.
                           if (r.getResponseName() != responseNameType.DataPtMeasOrGet) break;
                           //Mean an updat on the raster position (the inner must be a Command).
                           PtMeasOrGetResponse b = (r as PtMeasOrGetResponse);
                           if (b == null) break;
                           if (b.getHasX()) c2.setX(b.getX());
                           if (b.getHasY()) c2.setY(b.getY());
                           if (b.getHasZ()) c2.setZ(b.getZ());
                        }
                        break;
                     //Updates the final response.
                     case commandNameType.PtMeas:
                        // Only the reply to the PtMeas step itself is handed back to the caller of
                        // Acquire.
                        ret = r;
                        break;
                     default:
                        // A reply for an unexpected step adds an error and a Complete, once for
                        // each such reply.
                        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.PtMeas"));
                        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                        break;
                  }
               }
               break;
            case commandNameType.Calibrate:
               {
                  CalibrateCommand c3 = (c as CalibrateCommand);
                  // Same guard as PtMeas: a command named Calibrate that is not a CalibrateCommand
                  // is answered with an error.
                  if (c3 == null)
                  {
                     t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.Calibrate"));
                     t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                     return ret;
                  }
                  commandNameType cNameCommand = t.Cmd.getCommandName();
                  switch (cNameCommand)
                  {
                     case commandNameType.DisableUser:
                        break;
                     //Updates the final response (the application project must know this transference).
                     case commandNameType.Calibrate:
                        // Replies to the Calibrate step are passed back unchanged; no state is
                        // updated for Calibrate.
                        ret = r;
                        break;
                     default:
                        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.Calibrate"));
                        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                        break;
                  }
               }
               break;
            case commandNameType.Qualify:
               {
                  QualifyCommand c4 = (c as QualifyCommand);
                  if (c4 == null)
                  {
                     t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.Qualify"));
                     t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                     return ret;
                  }
                  switch (t.Cmd.getCommandName())
                  {
                     case commandNameType.DisableUser:
                        break;
                     case commandNameType.CsyTransform:
                        // Only a CsyTransform data reply whose context equals SphereCenter is
                        // stored; its X, Y and Z become the Qualify command's sphere center.
                        if (r.getResponseName() != responseNameType.DataCsyTransform) break;
                        CsyTransformResponse ctr = r as CsyTransformResponse;
                        if (ctr == null) break;
                        if (ctr.getContext() != (int)CsyTransformContext.SphereCenter) break;
                        c4.setSphereCenter(ctr.getX(), ctr.getY(), ctr.getZ());
                        break;
                     case commandNameType.Qualify:
                        // The Qualify step's own reply is the one returned.
                        ret = r;
                        break;
                     default:
                        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.Qualify"));
                        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                        break;
                  }
               }
               break;
            case commandNameType.GoTo:
               {
                  GoToCommand c1 = (c as GoToCommand);
                  // Same guard as the other motion branches before the outer GoTo's coordinates
                  // are touched.
                  if (c1 == null)
                  {
                     t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.GoTo"));
                     t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                     return ret;
                  }
                  //Updates ai transtar.
                  commandNameType cNameCommand = t.Cmd.getCommandName();
                  switch (cNameCommand)
                  {
                     case commandNameType.DisableUser:
                        break;
                     case commandNameType.Get:
                        {
                           // As for PtMeas, each axis present in a data reply to the Get step
                           // overwrites the matching last value. Replies of any other name leave
                           // them alone.
                           if (r.getResponseName() != responseNameType.DataPtMeasOrGet) break;
                           //Mean an updat on the raster position (the inner must be a Command).
                           PtMeasOrGetResponse a = (r as PtMeasOrGetResponse);
                           if (a == null) break;
                           if (a.getHasX()) lastX = a.getX();
                           if (a.getHasY()) lastY = a.getY();
                           if (a.getHasZ()) lastZ = a.getZ();
                        }
                        break;
                     case commandNameType.CsyTransform:
                        {
                           // The returned coordinates go into the outer GoTo, which Execute passes
                           // to o_GoTo.
                           if (r.getResponseName() != responseNameType.DataPtMeasOrGet) break;
                           //Mean an updat on the raster position (the inner must be a Command).
                           PtMeasOrGetResponse b = (r as PtMeasOrGetResponse);
                           if (b == null) break;
                           if (b.getHasX()) c1.setX(b.getX());
                           if (b.getHasY()) c1.setY(b.getY());
                           if (b.getHasZ()) c1.setZ(b.getZ());
                        }
                        break;
                     case commandNameType.GoTo:
                        // Only the reply to the GoTo step itself is returned.
                        ret = r;
                        break;
                     default:
                        t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.GoTo"));
                        t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                        break;
                  }
               }

               break;
            // These outer commands need no reply processing here, and Acquire returns null for
            // them, including for the reply to their own step.
            case commandNameType.DisableUser:
            case commandNameType.EnableUser:
            case commandNameType.Home:
               break;
            default:
               // Any other outer command name adds an error and a Complete for each reply it
               // receives.
               t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.UnsupportedCommand, "ServerIpp.Server.Mover.Acquire"));
               t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
               break;
         }
         // ret stays null unless a branch above set it to the reply of the command's own step.
         return ret;
      }

   }

}
