/*
 * Publishes the WPC requests that s raises as public events, and answers s through private s_o_Wpc
 * handlers that the constructor subscribes to s. Each handler invokes the matching o_Wpc event
 * with its arguments unchanged and returns the subscriber's result. With no subscriber, the
 * RETURN_CODE handlers return REQ_NOT_IMPLEMENTED, s_o_WpcStartSession returns false and the two
 * Action relays do nothing. If a Func event has several subscribers, all of them run, but only the
 * last one's return value reaches s.
 */
using System;

using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Driver.Interface.v400;

namespace Vallerix.Cmm.Server.Ipp
{
    public partial class ServerIpp : IServerIpp
    {
        // wps
        public event Action o_WpcStart;
        public event Action o_WpcStop;
        public event Func<bool> o_WpcStartSession;      // lets the client know the WPC is intialized and ready for commands
        public event Func<RETURN_CODE> o_WpcEndSession;
        public event Func<RETURN_CODE> o_WpcHome;
        public event Func<CMM_MODES, RETURN_CODE> o_WpcSetMode;
        public event Func<RETURN_CODE> o_WpcAbort;
        public event Func<int, tCmcPosition, RETURN_CODE> o_WpcGoTo;
        public event Func<int, tCmcPosition, RETURN_CODE> o_WpcPtMeas;
        public event Func<string, string, RETURN_CODE> o_WpcSetProp;
        /// <summary>
        /// FuncRefStr and FuncRefProp are invoked with (string, ref string) and (string, ref
        /// tProperty[]) and return a RETURN_CODE, so a subscriber can hand data back through the
        /// ref argument.
        /// </summary>
        public event FuncRefStr o_WpcGetProp;
        public event FuncRefProp o_WpcEnumProp;
        public event FuncRefProp o_WpcEnumAllProp;
        public event Func<tTool, RETURN_CODE> o_WpcSetTool;
        public event Func<tCalibrationConfig, RETURN_CODE> o_WpcCalibrate;
        public event Func<tCalibrationConfig, RETURN_CODE> o_WpcQualify;
        public event Func<tAlignment, RETURN_CODE> o_WpcAlignTool;
        public event FuncRefStr o_WpcControllerSend;



        /// <summary>
        /// Start and stop carry no result, so s gets no sign of whether anyone handled them.
        /// </summary>
        void s_o_WpcStart()
        {
            if (o_WpcStart != null)
            {
                o_WpcStart();
            }
        }

        void s_o_WpcStop()
        {
            if (o_WpcStop != null)
            {
                o_WpcStop();
            }
        }


        RETURN_CODE s_o_WpcQualify(tCalibrationConfig config)
        {
            // The null check is the only guard, so an exception thrown by a subscriber propagates
            // back to s.
            if (o_WpcQualify != null)
            {
                return o_WpcQualify(config);
            }
            else
            {
                // REQ_NOT_IMPLEMENTED here means no handler is attached, not that a handler turned
                // the request down.
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        RETURN_CODE s_o_WpcCalibrate(tCalibrationConfig config)
        {
            if (o_WpcCalibrate != null)
            {
                return o_WpcCalibrate(config);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        /// <summary>
        /// PtMeas and GoTo share a signature but are separate events, so a host must subscribe to
        /// each one it supports.
        /// </summary>
        RETURN_CODE s_o_WpcPtMeas(int tag, tCmcPosition pt)
        {
            if (o_WpcPtMeas != null)
            {
                return o_WpcPtMeas(tag, pt);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        RETURN_CODE s_o_WpcGoTo(int tag, tCmcPosition pt)
        {
            if (o_WpcGoTo != null)
            {
                return o_WpcGoTo(tag, pt);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        RETURN_CODE s_o_WpcHome()
        {
            if (o_WpcHome != null)
            {
                return o_WpcHome();
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        /// <summary>
        /// modeID is passed as it is, with no range check, so an enum value outside CMM_MODES
        /// reaches the subscriber unchanged.
        /// </summary>
        RETURN_CODE s_o_WpcSetMode(CMM_MODES modeID)
        {
            if (o_WpcSetMode != null)
            {
                return o_WpcSetMode(modeID);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        RETURN_CODE s_o_WpcAbort()
        {
            if (o_WpcAbort != null)
            {
                return o_WpcAbort();
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        RETURN_CODE s_o_WpcEndSession()
        {
            if (o_WpcEndSession != null)
            {
                return o_WpcEndSession();
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        /// <summary>
        /// Unlike the others, this reports with a bool, and the false from a missing subscriber
        /// cannot be told apart from a subscriber that returns false.
        /// </summary>
        bool s_o_WpcStartSession()
        {
            if (o_WpcStartSession != null)
            {
                return o_WpcStartSession();
            }
            else
            {
                return false;
            }

        }

        RETURN_CODE s_o_WpcAlignTool(tAlignment alignment)
        {
            if (o_WpcAlignTool != null)
            {
                return o_WpcAlignTool(alignment);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        RETURN_CODE s_o_WpcSetTool(tTool tool)
        {
            if (o_WpcSetTool != null)
            {
                return o_WpcSetTool(tool);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        /// <summary>
        /// The ref is passed on unchanged, so whatever the subscriber writes reaches the server's
        /// caller; with no subscriber value keeps what it came in with.
        /// </summary>
        RETURN_CODE s_o_WpcGetProp(string name, ref string value)
        {
            if (o_WpcGetProp != null)
            {
                return o_WpcGetProp(name, ref value);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        /// <summary>
        /// With several subscribers the ref is shared, so each one sees the array the previous one
        /// left, and s receives whatever the last one assigned; with none, props keeps its incoming
        /// value.
        /// </summary>
        RETURN_CODE s_o_WpcEnumAllProp(string name, ref tProperty[] props)
        {
            if (o_WpcEnumAllProp != null)
            {
                return o_WpcEnumAllProp(name, ref props);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        /// <summary>
        /// Same ref handling as s_o_WpcEnumAllProp; the two are separate events, so answering one
        /// does not answer the other.
        /// </summary>
        RETURN_CODE s_o_WpcEnumProp(string name, ref tProperty[] props)
        {
            if (o_WpcEnumProp != null)
            {
                return o_WpcEnumProp(name, ref props);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        /// <summary>
        /// value is passed by value, so only the return code flows back to s.
        /// </summary>
        RETURN_CODE s_o_WpcSetProp(string name, string value)
        {
            if (o_WpcSetProp != null)
            {
                return o_WpcSetProp(name, value);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        /// <summary>
        /// Works like s_o_WpcGetProp: response is whatever the subscriber assigns, or the caller's
        /// own value when no subscriber is attached.
        /// </summary>
        RETURN_CODE s_o_WpcControllerSend(string request, ref string response)
        {
            if (o_WpcControllerSend != null)
            {
                return o_WpcControllerSend(request, ref response);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }
    }
}
