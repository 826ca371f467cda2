using System;

using Vallerix.Cmm.Server.Interface;

namespace Vallerix.Cmm.Server.Ipp
{
    //DesignDocSync - Interface Type: CLASS

    /// <summary>
    /// This manager handles the coordinate system commands.
    /// </summary>
    public class CoordSystemManager : ICoordSystemManager
    {
        #region Props

        /// <summary>
        /// Last probe coordinates reported through i_ActualPositionEvt. They start at zero, so a
        /// Get before any position event reports the origin.
        /// </summary>
        private Double lastX;
        private Double lastY;
        private Double lastZ;

        #endregion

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

        //DesignDocSync START - COMBINE_LINE_AND_EVENT_HANDLERS - getOffsetX
        public event Func<double> getOffsetX;
        //DesignDocSync END - COMBINE_LINE_AND_EVENT_HANDLERS - getOffsetX

        //DesignDocSync START - COMBINE_LINE_AND_EVENT_HANDLERS - getOffsetY
        public event Func<double> getOffsetY;
        //DesignDocSync END - COMBINE_LINE_AND_EVENT_HANDLERS - getOffsetY

        //DesignDocSync START - COMBINE_LINE_AND_EVENT_HANDLERS - getOffsetZ
        public event Func<double> getOffsetZ;
        //DesignDocSync END - COMBINE_LINE_AND_EVENT_HANDLERS - getOffsetZ

        //DesignDocSync START - COMBINE_LINE_AND_EVENT_HANDLERS - getER
        public event Func<double> getER;
        //DesignDocSync END - COMBINE_LINE_AND_EVENT_HANDLERS - getER

        //DesignDocSync START - COMBINE_LINE_AND_EVENT_HANDLERS - getI
        public event Func<double> getI;
        //DesignDocSync END - COMBINE_LINE_AND_EVENT_HANDLERS - getI

        //DesignDocSync START - COMBINE_LINE_AND_EVENT_HANDLERS - getJ
        public event Func<double> getJ;
        //DesignDocSync END - COMBINE_LINE_AND_EVENT_HANDLERS - getJ

        //DesignDocSync START - COMBINE_LINE_AND_EVENT_HANDLERS - getK
        public event Func<double> getK;
        //DesignDocSync END - COMBINE_LINE_AND_EVENT_HANDLERS - getK

        //DesignDocSync START - COMBINE_LINE_AND_METHOD_CALLS - i_StartSession
        public void i_StartSession(Command cmd, Action<Response> rd)
        {
            if (rd != null)
            {
                rd(new Response(cmd.getTag(), Interface.responseNameType.Complete));
            }
        }
        //DesignDocSync END - COMBINE_LINE_AND_METHOD_CALLS - i_StartSession

        //DesignDocSync START - COMBINE_LINE_AND_METHOD_CALLS - i_EndSession
        public void i_EndSession(Command cmd, Action<Response> rd)
        {
            if (rd != null)
            {
                rd(new Response(cmd.getTag(), Interface.responseNameType.Complete));
            }
        }
        //DesignDocSync END - COMBINE_LINE_AND_METHOD_CALLS - i_EndSession

        //DesignDocSync START - COMBINE_LINE_AND_METHOD_CALLS - i_Get
        public void i_Get(Command cmd, Action<Response> rd)
        {
            if (rd != null)
            {
                // The position data line goes out before the end-of-communication line; the client
                // treats the end line as the close of this tag, so the order matters. Only the
                // three coordinate flags are set, and the other numeric fields are zero.
                rd(new PtMeasOrGetResponse(cmd.getTag().getTagNumber(), false, false, false, false,
                    false, false, true, true, true, 0, 0, 0, 0, 0, 0,
                    0, 0, this.lastX, this.lastY, this.lastZ));
                rd(new Response(cmd.getTag(), Interface.responseNameType.Complete));
            }
        }
        //DesignDocSync END - COMBINE_LINE_AND_METHOD_CALLS - i_Get

        //DesignDocSync START - COMBINE_LINE_AND_METHOD_CALLS - i_CsyTransform
        public void i_CsyTransform(Command cmd, Action<Response> rd)
        {
            // Only a CsyTransformCommand carries the coordinates to echo; any other command type
            // is answered with an error.
            CsyTransformCommand c = cmd as CsyTransformCommand;
            if (c == null)
            {
                if (rd != null)
                {
                    // The error is still followed by the end line, so the tag is always closed
                    // even when the request is rejected.
                    rd(new ErrorResponse(cmd.getTag(), Interface.errorNameType.TargetPosOutOfMachVol, "ServerIpp.Server.SessionManager.CoordSystemManager"));
                    rd(new Response(cmd.getTag(), Interface.responseNameType.Complete));
                }
                return;
            }

            if (rd != null)
            {
                // The reply echoes the requested context and X, Y, Z unchanged, with no offset or
                // rotation applied. For example, a request for (10, 20, 5) is answered with (10,
                // 20, 5).
                rd(new CsyTransformResponse(cmd.getTag().getTagNumber(), c.getContext(), false, false, false, false, true, true, true, 0, 0, 0, 0, c.getX(), c.getY(), c.getZ()));
                rd(new Response(cmd.getTag(), Interface.responseNameType.Complete));
            }
        }
        //DesignDocSync END - COMBINE_LINE_AND_METHOD_CALLS - i_CsyTransform


        //DesignDocSync START - COMBINE_LINE_AND_METHOD_CALLS - i_ActualPositionEvt
        public void i_ActualPositionEvt(Response r)
        {
            // Only PtMeasEResponse carries axis values; other response types are neither stored
            // nor forwarded.
            PtMeasEResponse e = r as PtMeasEResponse;
            if (e != null)
            {
                // Each axis is updated only when the event has that axis. An event with only X
                // leaves the stored Y and Z as they were.
                if (e.getHasX()) this.lastX = e.getX();
                if (e.getHasY()) this.lastY = e.getY();
                if (e.getHasZ()) this.lastZ = e.getZ();

                // The event is forwarded after the stored position is updated, so a subscriber
                // that calls i_Get sees the new values.
                if (o_ActualPosition != null) o_ActualPosition(r);
            }
        }

        public event Action<Response> o_ActualPosition;
        //DesignDocSync END - COMBINE_LINE_AND_METHOD_CALLS - i_ActualPositionEvt

        #endregion
    }

}
