/*
 * Answers point-measurement reports and forwards unsolicited errors. A report is acknowledged at
 * once with a Complete response carrying the command's tag. An error reaches o_EnqE subscribers
 * only while the IsInSession handler returns true. Each event stores its handlers in a private
 * delegate field.
 */
using Vallerix.Cmm.Server.Interface;
using System;
using System.Collections.Generic;
namespace Vallerix.Cmm.Server.Ipp
{
    public class EventsManager : IEventsManager
    {
        public void i_Start()
        {
        }

        public void i_Stop()
        {
        }

        private Action<string> err;
        public event Action<string> o_Error
        {
            add
            {
                err = (Action<string>)Delegate.Combine(err, value);
            }
            remove
            {
                err = (Action<string>)Delegate.Remove(err, value);
            }
        }

        /// <summary>
        /// When several handlers are attached, invoking this Func returns only the last one's
        /// result.
        /// </summary>
        private Func<bool> ffInSess;
        public event Func<bool> IsInSession
        {
            add
            {
                ffInSess = (Func<bool>)Delegate.Combine(ffInSess, value);
            }
            remove
            {
                ffInSess = (Func<bool>)Delegate.Remove(ffInSess, value);
            }
        }

        /// <summary>
        /// Acknowledges through rd with a Complete response that reuses the command's tag. A null
        /// rd sends nothing.
        /// </summary>
        public void i_OnPtMeasReport(Command cmd, Action<Response> rd)
        {
            if (rd != null)
            {
                rd(new Response(cmd.getTag(), responseNameType.Complete));
            }
        }

        public void i_KeyPressed(Response r)
        {
            throw new NotImplementedException();
        }

        public void i_UnsolicitedError(Response r)
        {
            // The error is dropped when no session handler is attached or the handler returns
            // false.
            if (ffInSess != null && ffInSess())
            {
                if (respFunc != null)
                {
                    respFunc(r);
                }
            }
        }

        /// <summary>
        /// Stays null until a handler is added.
        /// </summary>
        private Action<Response> respFunc;
        public event Action<Response> o_EnqE
        {
            add
            {
                respFunc = (Action<Response>)Delegate.Combine(respFunc, value);
            }
            remove
            {
                respFunc = (Action<Response>)Delegate.Remove(respFunc, value);
            }
        }

        public void i_PtMeas(Response r)
        {
            throw new NotImplementedException();
        }

        public void i_GoTo(Response r)
        {
            throw new NotImplementedException();
        }
    }
}
