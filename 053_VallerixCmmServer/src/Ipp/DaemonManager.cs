using System;

using Vallerix.Cmm.Server.Interface;

namespace Vallerix.Cmm.Server.Ipp
{
    //DesignDocSync - Interface Type: CLASS

    /// <summary>
    /// This manager handles the daemon commands.
    /// </summary>
    public class DaemonManager : IDaemonManger
    {
        #region Vars - Methods and members

        //DesignDocSync START - COMBINE_LINE_AND_METHOD_CALLS - i_Start
        public void i_Start()
        {
        }
        //DesignDocSync END - COMBINE_LINE_AND_METHOD_CALLS - i_Start

        //DesignDocSync START - COMBINE_LINE_AND_METHOD_CALLS - i_Stop
        public void i_Stop()
        {
        }
        //DesignDocSync END - COMBINE_LINE_AND_METHOD_CALLS - i_Stop

        //DesignDocSync START - COMBINE_LINE_AND_EVENT_HANDLERS - o_Error
        public event Action<string> o_Error;
        //DesignDocSync END - COMBINE_LINE_AND_EVENT_HANDLERS - o_Error

        //DesignDocSync START - COMBINE_LINE_AND_EVENT_HANDLERS - IsInSession
        public event Func<bool> IsInSession;
        //DesignDocSync END - COMBINE_LINE_AND_EVENT_HANDLERS - IsInSession

        //DesignDocSync START - COMBINE_LINE_AND_EVENT_HANDLERS - IsClearAllErrorsNeeded
        public event Func<bool> IsClearAllErrorsNeeded;
        //DesignDocSync END - COMBINE_LINE_AND_EVENT_HANDLERS - IsClearAllErrorsNeeded

        //DesignDocSync START - COMBINE_LINE_AND_METHOD_CALLS - i_StopAllDaemons
        public void i_StopAllDaemons(Command cmd, Action<Response> rd)
        {
            // A null callback means the caller wants no reply, so the request is dropped silently;
            // no daemon state is kept here.
            if (rd != null)
            {
                // The reply reuses the incoming command's tag so the client can match the
                // acknowledgement to its request.
                rd(new Response(cmd.getTag(), Interface.responseNameType.Complete));
            }
        }
        //DesignDocSync END - COMBINE_LINE_AND_METHOD_CALLS - i_StopAllDaemons

        //DesignDocSync START - COMBINE_LINE_AND_METHOD_CALLS - i_StopDaemon
        public void i_StopDaemon(Command cmd, Action<Response> rd)
        {
            // Same as stopping all daemons: a bare acknowledgement with the caller's tag, or
            // nothing when there is no callback.
            if (rd != null)
            {
                rd(new Response(cmd.getTag(), Interface.responseNameType.Complete));
            }
        }
        //DesignDocSync END - COMBINE_LINE_AND_METHOD_CALLS - i_StopDaemon

        //DesignDocSync START - COMBINE_LINE_AND_METHOD_CALLS - i_OnMoveReport
        public void i_OnMoveReport(Command cmd, Action<Response> rd)
        {
            // The move report request is acknowledged only; o_OnMoveReport is never raised in this
            // class, and position events passed to i_ActualPositionEvt are ignored.
            if (rd != null)
            {
                rd(new Response(cmd.getTag(), Interface.responseNameType.Complete));
            }
        }
        //DesignDocSync END - COMBINE_LINE_AND_METHOD_CALLS - i_OnMoveReport

        //DesignDocSync START - COMBINE_LINE_AND_METHOD_CALLS - i_ActualPositionEvt
        public void i_ActualPositionEvt(Response r)
        {
        }
        //DesignDocSync END - COMBINE_LINE_AND_METHOD_CALLS - i_ActualPositionEvt

        //DesignDocSync START - COMBINE_LINE_AND_EVENT_HANDLERS - o_OnMoveReport
        public event Action<Response> o_OnMoveReport;
        //DesignDocSync END - COMBINE_LINE_AND_EVENT_HANDLERS - o_OnMoveReport


        #endregion
    }

}
