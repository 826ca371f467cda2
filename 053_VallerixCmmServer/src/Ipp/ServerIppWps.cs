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
        /// <summary>
        /// If nobody subscribes, the session start is reported as false rather than as a return
        /// code.
        /// </summary>
        public event Func<bool> o_WpcStartSession;      // lets the client know the WPC is intialized and ready for commands
        public event Func<RETURN_CODE> o_WpcEndSession;
        public event Func<RETURN_CODE> o_WpcHome;
        public event Func<CMM_MODES, RETURN_CODE> o_WpcSetMode;
        public event Func<RETURN_CODE> o_WpcAbort;
        public event Func<int, tCmcPosition, RETURN_CODE> o_WpcGoTo;
        public event Func<int, tCmcPosition, RETURN_CODE> o_WpcPtMeas;
        public event Func<string, string, RETURN_CODE> o_WpcSetProp;
        /// <summary>
        /// FuncRefStr and FuncRefProp take a ref argument; the subscriber fills it, and the server
        /// reads it back along with the code.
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
        /// Start and stop return nothing, so with no subscriber they simply do nothing.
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


        RETURN_CODE s_o_WpcQualify(tCalibrationConfig arg)
        {
            if (o_WpcQualify != null)
            {
                return o_WpcQualify(arg);
            }
            else
            {
                // Every RETURN_CODE request with no subscriber answers REQ_NOT_IMPLEMENTED, so the
                // server always gets a code back.
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        RETURN_CODE s_o_WpcCalibrate(tCalibrationConfig arg)
        {
            if (o_WpcCalibrate != null)
            {
                return o_WpcCalibrate(arg);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        RETURN_CODE s_o_WpcPtMeas(int arg1, tCmcPosition arg2)
        {
            if (o_WpcPtMeas != null)
            {
                return o_WpcPtMeas(arg1, arg2);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        RETURN_CODE s_o_WpcGoTo(int arg1, tCmcPosition arg2)
        {
            if (o_WpcGoTo != null)
            {
                return o_WpcGoTo(arg1, arg2);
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

        RETURN_CODE s_o_WpcSetMode(CMM_MODES arg)
        {
            if (o_WpcSetMode != null)
            {
                return o_WpcSetMode(arg);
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
        /// Unlike the other requests this returns bool; with no subscriber the session is reported
        /// as not started.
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

        RETURN_CODE s_o_WpcAlignTool(tAlignment arg)
        {
            if (o_WpcAlignTool != null)
            {
                return o_WpcAlignTool(arg);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        RETURN_CODE s_o_WpcSetTool(tTool arg)
        {
            if (o_WpcSetTool != null)
            {
                return o_WpcSetTool(arg);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        /// <summary>
        /// The ref is passed on unchanged, so whatever the subscriber writes reaches the server's
        /// caller; with no subscriber arg2 keeps the value it came in with.
        /// </summary>
        RETURN_CODE s_o_WpcGetProp(string arg1, ref string arg2)
        {
            if (o_WpcGetProp != null)
            {
                return o_WpcGetProp(arg1, ref arg2);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        /// <summary>
        /// EnumAllProp and EnumProp have the same signature and differ only in which subscriber
        /// answers.
        /// </summary>
        RETURN_CODE s_o_WpcEnumAllProp(string arg1, ref tProperty[] arg2)
        {
            if (o_WpcEnumAllProp != null)
            {
                return o_WpcEnumAllProp(arg1, ref arg2);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        RETURN_CODE s_o_WpcEnumProp(string arg1, ref tProperty[] arg2)
        {
            if (o_WpcEnumProp != null)
            {
                return o_WpcEnumProp(arg1, ref arg2);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        RETURN_CODE s_o_WpcSetProp(string arg1, string arg2)
        {
            if (o_WpcSetProp != null)
            {
                return o_WpcSetProp(arg1, arg2);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }

        RETURN_CODE s_o_WpcControllerSend(string arg1, ref string arg2)
        {
            if (o_WpcControllerSend != null)
            {
                return o_WpcControllerSend(arg1, ref arg2);
            }
            else
            {
                return RETURN_CODE.REQ_NOT_IMPLEMENTED;
            }
        }
    }
}
