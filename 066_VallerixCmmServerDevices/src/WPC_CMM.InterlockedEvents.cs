/*
 * Gives WPC_CMM its public events, each stored in a private delegate field of the class and named
 * in its accessors. Status, alignment, abort and test-result events carry notifications out. The
 * Func events and the d_Cmc_ events hand a request to a subscriber and take back its answer. Every
 * add and remove runs the same lock-free loop: read the field, build a new longer or shorter
 * delegate from that snapshot, and store it with Interlocked.CompareExchange only if the field
 * still holds the snapshot, otherwise try again. A list is never edited in place, so any copy of a
 * field read earlier stays a complete, fixed handler list while others subscribe.
 */
using System;
using System.Collections.Generic;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Diagnostics;
using System.Threading;
using Vallerix.Cmm.Driver.Interface.v400;

namespace Vallerix.Cmm.Server.Devices
{
    public partial class WPC_CMM : IWPC_CMM
    {
        #region " Event Handling "

        /// <summary>
        /// Event with explicit accessors so that subscribing and unsubscribing from several threads
        /// needs no lock. The handler list lives in field onAlignStatus, and the field is replaced as a whole,
        /// never changed in place.
        /// </summary>
        public event Action<CMM_ALIGN_STATUS, PH_ERROR> o_AlignStatus
        {
            // Runs on each += and is a compare-and-swap retry loop. It takes a snapshot of the
            // field, builds the longer list from it, and publishes that list only if no other
            // thread replaced the field in the meantime.
            add
            {
                Action<CMM_ALIGN_STATUS, PH_ERROR> x;
                // The field is read once, before the loop. On a retry, y already holds the newer
                // value returned by CompareExchange, so the loop starts again from that value
                // without a second read.
                Action<CMM_ALIGN_STATUS, PH_ERROR> y = this.onAlignStatus;

                do
                {
                    // x serves two purposes: it is the list the new delegate is built from, and it
                    // is the expected value handed to CompareExchange.
                    x = y;
                    // Delegate.Combine never alters x. It returns a new delegate whose invocation
                    // list is x's followed by value's. With x null the result is value itself, and
                    // with value null it is x, so the first subscriber starts the list and
                    // attaching null changes nothing. The cast is needed because Combine returns
                    // the base Delegate type.
                    Action<CMM_ALIGN_STATUS, PH_ERROR> z = (Action<CMM_ALIGN_STATUS, PH_ERROR>) Delegate.Combine(x, value);
                    // CompareExchange stores z only if the field still refers to x, and it always
                    // returns what the field held. Example: threads A and B both snapshot [h1]. A
                    // stores [h1,h2] first, so B's exchange fails and returns [h1,h2]. B then
                    // loops and builds [h1,h2,h3] from that list rather than overwriting A's
                    // handler.
                    y = Interlocked.CompareExchange<Action<CMM_ALIGN_STATUS, PH_ERROR>>(ref this.onAlignStatus, z, x);
                }
                while (y != x);
            }

            // Runs on each -= with the same retry loop, building a shorter list instead of a
            // longer one.
            remove
            {
                Action<CMM_ALIGN_STATUS, PH_ERROR> x;
                Action<CMM_ALIGN_STATUS, PH_ERROR> y = this.onAlignStatus;

                do
                {
                    x = y;
                    // Delegate.Remove drops the last occurrence of value from x and returns a new
                    // delegate. If value is not subscribed, x comes back unchanged. If it was the
                    // only handler, the result is null and the event is empty again. A handler
                    // added twice loses one occurrence per -=, so [h1,h1] minus h1 gives [h1].
                    Action<CMM_ALIGN_STATUS, PH_ERROR> z = (Action<CMM_ALIGN_STATUS, PH_ERROR>)Delegate.Remove(x, value);
                    // After a successful store the field holds the shorter list. A thread that
                    // read the old list before this point still runs the removed handler from its
                    // own copy.
                    y = Interlocked.CompareExchange<Action<CMM_ALIGN_STATUS, PH_ERROR>>(ref this.onAlignStatus, z, x);
                }
                while (y != x);
            }
        }

        /// <summary>
        /// Same lock-free add and remove scheme as o_AlignStatus, on field onAlignment.
        /// </summary>
        public event Action<tAlignment> o_ActualAlignment
        {
            // Same steps as the o_AlignStatus accessor, here for a single tAlignment argument.
            // Each attempt allocates a fresh delegate, and a failed exchange simply discards z.
            add
            {
                Action<tAlignment> x;
                Action<tAlignment> y = this.onAlignment;

                do
                {
                    x = y;
                    Action<tAlignment> z = (Action<tAlignment>)Delegate.Combine(x, value);
                    // Only another accessor of o_ActualAlignment can force a retry here. The other
                    // events exchange on their own fields, so they never conflict with
                    // onAlignment.
                    y = Interlocked.CompareExchange<Action<tAlignment>>(ref this.onAlignment, z, x);
                }
                while (y != x);
            }

            remove
            {
                Action<tAlignment> x;
                Action<tAlignment> y = this.onAlignment;

                do
                {
                    x = y;
                    // Removing from an empty event passes a null x. Delegate.Remove then returns
                    // null, the exchange stores null over null, and the loop ends after one pass.
                    Action<tAlignment> z = (Action<tAlignment>)Delegate.Remove(x, value);
                    y = Interlocked.CompareExchange<Action<tAlignment>>(ref this.onAlignment, z, x);
                }
                while (y != x);
            }
        }

        /// <summary>
        /// Same scheme on field onAbortStatus. Subscribers run in the order they were added, whenever the field
        /// is invoked.
        /// </summary>
        public event Action<CMM_ABORT_STATUS> o_Aborted
        {
            add
            {
                Action<CMM_ABORT_STATUS> x;
                Action<CMM_ABORT_STATUS> y = this.onAbortStatus;

                do
                {
                    x = y;
                    Action<CMM_ABORT_STATUS> z = (Action<CMM_ABORT_STATUS>)Delegate.Combine(x, value);
                    // Success is judged only by whether the field still held x. Once the store
                    // goes through, the returned value equals the snapshot and the loop stops.
                    y = Interlocked.CompareExchange<Action<CMM_ABORT_STATUS>>(ref this.onAbortStatus, z, x);
                }
                while (y != x);
            }

            remove
            {
                Action<CMM_ABORT_STATUS> x;
                Action<CMM_ABORT_STATUS> y = this.onAbortStatus;

                do
                {
                    x = y;
                    // Delegate.Remove matches by delegate equality, not by reference. A new
                    // delegate built from the same method and target therefore removes the handler
                    // that was attached earlier.
                    Action<CMM_ABORT_STATUS> z = (Action<CMM_ABORT_STATUS>)Delegate.Remove(x, value);
                    y = Interlocked.CompareExchange<Action<CMM_ABORT_STATUS>>(ref this.onAbortStatus, z, x);
                }
                while (y != x);
            }
        }

        /// <summary>
        /// Same scheme on field onIso10360Result. The return code and the result travel together in a single
        /// invocation.
        /// </summary>
        public event Action<ISO10360_RETURN_CODE, tISO10360Result> o_ExecutedISO10360Test
        {
            add
            {
                Action<ISO10360_RETURN_CODE, tISO10360Result> x;
                Action<ISO10360_RETURN_CODE, tISO10360Result> y = this.onIso10360Result;

                do
                {
                    x = y;
                    // The combined list keeps one entry per subscription. A handler attached twice
                    // is therefore called twice for each result and return code.
                    Action<ISO10360_RETURN_CODE, tISO10360Result> z = (Action<ISO10360_RETURN_CODE, tISO10360Result>)Delegate.Combine(x, value);
                    y = Interlocked.CompareExchange<Action<ISO10360_RETURN_CODE, tISO10360Result>>(ref this.onIso10360Result, z, x);
                }
                while (y != x);
            }

            remove
            {
                Action<ISO10360_RETURN_CODE, tISO10360Result> x;
                Action<ISO10360_RETURN_CODE, tISO10360Result> y = this.onIso10360Result;

                do
                {
                    x = y;
                    Action<ISO10360_RETURN_CODE, tISO10360Result> z = (Action<ISO10360_RETURN_CODE, tISO10360Result>)Delegate.Remove(x, value);
                    y = Interlocked.CompareExchange<Action<ISO10360_RETURN_CODE, tISO10360Result>>(ref this.onIso10360Result, z, x);
                }
                while (y != x);
            }
        }

        /// <summary>
        /// Same scheme on field onIso10360Status, for test progress updates.
        /// </summary>
        public event Action<ISO10360_STATUS> o_ISO10360TestStatus
        {
            add
            {
                Action<ISO10360_STATUS> x;
                Action<ISO10360_STATUS> y = this.onIso10360Status;

                do
                {
                    x = y;
                    Action<ISO10360_STATUS> z = (Action<ISO10360_STATUS>)Delegate.Combine(x, value);
                    // Under heavy concurrent subscribing, one thread may loop several times. Each
                    // failed attempt means another thread's store went through, so the threads as
                    // a whole keep making progress without blocking.
                    y = Interlocked.CompareExchange<Action<ISO10360_STATUS>>(ref this.onIso10360Status, z, x);
                }

                while (y != x);
            }

            remove
            {
                Action<ISO10360_STATUS> x;
                Action<ISO10360_STATUS> y = this.onIso10360Status;

                do
                {
                    x = y;
                    Action<ISO10360_STATUS> z = (Action<ISO10360_STATUS>)Delegate.Remove(x, value);
                    y = Interlocked.CompareExchange<Action<ISO10360_STATUS>>(ref this.onIso10360Status, z, x);
                }

                while (y != x);
            }
        }

        /// <summary>
        /// Same scheme on field onZrzResult.
        /// </summary>
        public event Action<ZRZ_RETURN_CODE, tZRZResult> o_ExecutedZRZTest
        {
            add
            {
                Action<ZRZ_RETURN_CODE, tZRZResult> x;
                Action<ZRZ_RETURN_CODE, tZRZResult> y = this.onZrzResult;

                do
                {
                    x = y;
                    Action<ZRZ_RETURN_CODE, tZRZResult> z = (Action<ZRZ_RETURN_CODE, tZRZResult>)Delegate.Combine(x, value);
                    // The field is passed by ref, so the type argument of CompareExchange has to
                    // be exactly the field's delegate type.
                    y = Interlocked.CompareExchange<Action<ZRZ_RETURN_CODE, tZRZResult>>(ref this.onZrzResult, z, x);
                }
                while (y != x);
            }

            remove
            {
                Action<ZRZ_RETURN_CODE, tZRZResult> x;
                Action<ZRZ_RETURN_CODE, tZRZResult> y = this.onZrzResult;

                do
                {
                    x = y;
                    Action<ZRZ_RETURN_CODE, tZRZResult> z = (Action<ZRZ_RETURN_CODE, tZRZResult>)Delegate.Remove(x, value);
                    y = Interlocked.CompareExchange<Action<ZRZ_RETURN_CODE, tZRZResult>>(ref this.onZrzResult, z, x);
                }
                while (y != x);
            }
        }

        /// <summary>
        /// Same scheme on field onZrzStatus.
        /// </summary>
        public event Action<ZRZ_STATUS> o_ZRZTestStatus
        {
            add
            {
                Action<ZRZ_STATUS> x;
                Action<ZRZ_STATUS> y = this.onZrzStatus;

                do
                {
                    x = y;
                    // A handler added now affects only later invocations of onZrzStatus. An
                    // invocation already running keeps the list it started with.
                    Action<ZRZ_STATUS> z = (Action<ZRZ_STATUS>)Delegate.Combine(x, value);
                    y = Interlocked.CompareExchange<Action<ZRZ_STATUS>>(ref this.onZrzStatus, z, x);
                }
                while (y != x);
            }

            remove
            {
                Action<ZRZ_STATUS> x;
                Action<ZRZ_STATUS> y = this.onZrzStatus;

                do
                {
                    x = y;
                    Action<ZRZ_STATUS> z = (Action<ZRZ_STATUS>)Delegate.Remove(x, value);
                    y = Interlocked.CompareExchange<Action<ZRZ_STATUS>>(ref this.onZrzStatus, z, x);
                }
                while (y != x);
            }
        }

        /// <summary>
        /// Same scheme on field cmcRequestUserInput, but as a request rather than a notification:
        /// each handler takes a string and returns an int. Invoking a multicast list runs every
        /// handler in order yet yields only the last handler's int. With no handler attached, the
        /// field is null.
        /// </summary>
        public event Func<string, int> o_RequestUserInput
        {
            add
            {
                Func<string, int> x;
                Func<string, int> y = this.cmcRequestUserInput;

                do
                {
                    x = y;
                    Func<string, int> z = (Func<string, int>)Delegate.Combine(x, value);
                    y = Interlocked.CompareExchange<Func<string, int>>(ref this.cmcRequestUserInput, z, x);
                }
                while (y != x);
            }

            remove
            {
                Func<string, int> x;
                Func<string, int> y = this.cmcRequestUserInput;

                do
                {
                    x = y;
                    Func<string, int> z = (Func<string, int>)Delegate.Remove(x, value);
                    y = Interlocked.CompareExchange<Func<string, int>>(ref this.cmcRequestUserInput, z, x);
                }
                while (y != x);
            }
        }

        /// <summary>
        /// Same scheme on field cmcStartSession. Handlers take no argument and answer with a
        /// tResponse, and a multicast invocation returns only the final handler's response.
        /// </summary>
        public event Func<tResponse> o_StartSession
        {
            add
            {
                Func<tResponse> x;
                Func<tResponse> y = this.cmcStartSession;

                do
                {
                    x = y;
                    Func<tResponse> z = (Func<tResponse>)Delegate.Combine(x, value);
                    y = Interlocked.CompareExchange<Func<tResponse>>(ref this.cmcStartSession, z, x);
                }
                while (y != x);
            }

            remove
            {
                Func<tResponse> x;
                Func<tResponse> y = this.cmcStartSession;

                do
                {
                    x = y;
                    Func<tResponse> z = (Func<tResponse>)Delegate.Remove(x, value);
                    y = Interlocked.CompareExchange<Func<tResponse>>(ref this.cmcStartSession, z, x);
                }
                while (y != x);
            }
        }

        /// <summary>
        /// Same scheme on field cmcEndSession. Only the last subscriber's tResponse is seen.
        /// </summary>
        public event Func<tResponse> o_EndSession
        {
            add
            {
                Func<tResponse> x;
                Func<tResponse> y = this.cmcEndSession;

                do
                {
                    x = y;
                    Func<tResponse> z = (Func<tResponse>)Delegate.Combine(x, value);
                    y = Interlocked.CompareExchange<Func<tResponse>>(ref this.cmcEndSession, z, x);
                }
                while (y != x);
            }

            remove
            {
                Func<tResponse> x;
                Func<tResponse> y = this.cmcEndSession;

                do
                {
                    x = y;
                    // When the last handler leaves, cmcEndSession becomes null again. Calling a
                    // null delegate throws NullReferenceException, so any call on this field needs
                    // a null check first.
                    Func<tResponse> z = (Func<tResponse>)Delegate.Remove(x, value);
                    y = Interlocked.CompareExchange<Func<tResponse>>(ref this.cmcEndSession, z, x);
                }
                while (y != x);
            }
        }

        /// <summary>
        /// Same scheme on field cmcSetProp. Handlers receive two strings and return a tResponse,
        /// and with several attached, the caller sees only the response of the last one.
        /// </summary>
        public event Func<string, string, tResponse> o_SetProp
        {
            add
            {
                Func<string, string, tResponse> x;
                Func<string, string, tResponse> y = this.cmcSetProp;

                do
                {
                    x = y;
                    Func<string, string, tResponse> z = (Func<string, string, tResponse>)Delegate.Combine(x, value);
                    y = Interlocked.CompareExchange<Func<string, string, tResponse>>(ref this.cmcSetProp, z, x);
                }
                while (y != x);
            }

            remove
            {
                Func<string, string, tResponse> x;
                Func<string, string, tResponse> y = this.cmcSetProp;

                do
                {
                    x = y;
                    Func<string, string, tResponse> z = (Func<string, string, tResponse>)Delegate.Remove(x, value);
                    y = Interlocked.CompareExchange<Func<string, string, tResponse>>(ref this.cmcSetProp, z, x);
                }
                while (y != x);
            }
        }

        /// <summary>
        /// Same scheme on field cmcGetProp, which has the delegate type d_Cmc_GetProp. Only
        /// handlers of that exact delegate type can be attached.
        /// </summary>
        public event d_Cmc_GetProp o_GetProp
        {
            add
            {
                d_Cmc_GetProp x;
                d_Cmc_GetProp y = this.cmcGetProp;

                do
                {
                    x = y;
                    // Both operands are d_Cmc_GetProp, so Combine never sees mismatched delegate
                    // types and the cast back to d_Cmc_GetProp always holds.
                    d_Cmc_GetProp z = (d_Cmc_GetProp)Delegate.Combine(x, value);
                    y = Interlocked.CompareExchange<d_Cmc_GetProp>(ref this.cmcGetProp, z, x);
                }
                while (y != x);
            }

            remove
            {
                d_Cmc_GetProp x;
                d_Cmc_GetProp y = this.cmcGetProp;

                do
                {
                    x = y;
                    d_Cmc_GetProp z = (d_Cmc_GetProp)Delegate.Remove(x, value);
                    y = Interlocked.CompareExchange<d_Cmc_GetProp>(ref this.cmcGetProp, z, x);
                }
                while (y != x);
            }
        }

        /// <summary>
        /// Same scheme on field cmcEnumProp.
        /// </summary>
        public event d_Cmc_EnumProp o_EnumProp
        {
            add
            {
                d_Cmc_EnumProp x;
                // A plain read is enough here. A stale value only makes the first exchange fail,
                // and the loop then retries with the current list that CompareExchange returns.
                d_Cmc_EnumProp y = this.cmcEnumProp;

                do
                {
                    x = y;
                    d_Cmc_EnumProp z = (d_Cmc_EnumProp)Delegate.Combine(x, value);
                    y = Interlocked.CompareExchange<d_Cmc_EnumProp>(ref this.cmcEnumProp, z, x);
                }
                while (y != x);
            }

            remove
            {
                d_Cmc_EnumProp x;
                d_Cmc_EnumProp y = this.cmcEnumProp;

                do
                {
                    x = y;
                    d_Cmc_EnumProp z = (d_Cmc_EnumProp)Delegate.Remove(x, value);
                    y = Interlocked.CompareExchange<d_Cmc_EnumProp>(ref this.cmcEnumProp, z, x);
                }
                while (y != x);
            }
        }

        /// <summary>
        /// Same scheme on field cmcEnumAllProp.
        /// </summary>
        public event d_Cmc_EnumAllProp o_EnumAllProp
        {
            add
            {
                d_Cmc_EnumAllProp x;
                d_Cmc_EnumAllProp y = this.cmcEnumAllProp;

                do
                {
                    x = y;
                    d_Cmc_EnumAllProp z = (d_Cmc_EnumAllProp)Delegate.Combine(x, value);
                    y = Interlocked.CompareExchange<d_Cmc_EnumAllProp>(ref this.cmcEnumAllProp, z, x);
                }
                while (y != x);
            }
            remove
            {
                d_Cmc_EnumAllProp x;
                d_Cmc_EnumAllProp y = this.cmcEnumAllProp;

                do
                {
                    x = y;
                    // When value is itself a multicast delegate, Remove looks for its whole
                    // invocation list as one contiguous run in x. For example, [h1,h2,h3] minus
                    // [h1,h2] gives [h3], but [h1,h3] minus [h1,h2] is left unchanged.
                    d_Cmc_EnumAllProp z = (d_Cmc_EnumAllProp)Delegate.Remove(x, value);
                    y = Interlocked.CompareExchange<d_Cmc_EnumAllProp>(ref this.cmcEnumAllProp, z, x);
                }
                while (y != x);
            }
        }

        /// <summary>
        /// Same scheme on field cmcGetXtdStatus.
        /// </summary>
        public event d_Cmc_GetXtdStatus o_GetXtdStatus
        {
            add
            {
                d_Cmc_GetXtdStatus x;
                d_Cmc_GetXtdStatus y = this.cmcGetXtdStatus;

                do
                {
                    x = y;
                    d_Cmc_GetXtdStatus z = (d_Cmc_GetXtdStatus)Delegate.Combine(x, value);
                    // Same publish step as the other add accessors: the list is stored into
                    // cmcGetXtdStatus only if that field still holds x.
                    y = Interlocked.CompareExchange<d_Cmc_GetXtdStatus>(ref this.cmcGetXtdStatus, z, x);
                }
                while (y != x);
            }

            remove
            {
                d_Cmc_GetXtdStatus x;
                d_Cmc_GetXtdStatus y = this.cmcGetXtdStatus;

                do
                {
                    x = y;
                    d_Cmc_GetXtdStatus z = (d_Cmc_GetXtdStatus)Delegate.Remove(x, value);
                    y = Interlocked.CompareExchange<d_Cmc_GetXtdStatus>(ref this.cmcGetXtdStatus, z, x);
                }
                while (y != x);
            }
        }

        /// <summary>
        /// Same scheme on field cmcGetStatus.
        /// </summary>
        public event d_Cmc_GetStatus o_GetStatus
        {
            add
            {
                d_Cmc_GetStatus x;
                d_Cmc_GetStatus y = this.cmcGetStatus;

                do
                {
                    x = y;
                    d_Cmc_GetStatus z = (d_Cmc_GetStatus)Delegate.Combine(x, value);
                    // On a lost race, y takes the current cmcGetStatus, so the next pass combines
                    // value with the list another thread just stored.
                    y = Interlocked.CompareExchange<d_Cmc_GetStatus>(ref this.cmcGetStatus, z, x);
                }
                while (y != x);
            }

            remove
            {
                d_Cmc_GetStatus x;
                d_Cmc_GetStatus y = this.cmcGetStatus;

                do
                {
                    x = y;
                    d_Cmc_GetStatus z = (d_Cmc_GetStatus)Delegate.Remove(x, value);
                    y = Interlocked.CompareExchange<d_Cmc_GetStatus>(ref this.cmcGetStatus, z, x);
                }
                while (y != x);
            }
        }

        /// <summary>
        /// Same scheme on field cmcSetMode. When several handlers are attached, only the last one's
        /// response to a mode change is returned.
        /// </summary>
        public event Func<CMM_MODES, tResponse> o_SetMode
        {
            add
            {
                Func<CMM_MODES, tResponse> x;
                Func<CMM_MODES, tResponse> y = this.cmcSetMode;

                do
                {
                    x = y;
                    Func<CMM_MODES, tResponse> z = (Func<CMM_MODES, tResponse>)Delegate.Combine(x, value);
                    // If one thread adds a handler while another removes a different one, neither
                    // change is lost. Whichever exchange fails re-reads the field and applies its
                    // own step to the winner's list.
                    y = Interlocked.CompareExchange<Func<CMM_MODES, tResponse>>(ref this.cmcSetMode, z, x);
                }
                while (y != x);
            }

            remove
            {
                Func<CMM_MODES, tResponse> x;
                Func<CMM_MODES, tResponse> y = this.cmcSetMode;

                do
                {
                    x = y;
                    Func<CMM_MODES, tResponse> z = (Func<CMM_MODES, tResponse>)Delegate.Remove(x, value);
                    y = Interlocked.CompareExchange<Func<CMM_MODES, tResponse>>(ref this.cmcSetMode, z, x);
                }
                while (y != x);
            }
        }

        /// <summary>
        /// Same scheme on field cmcProbeSetEnabled. The bool is passed unchanged to every handler.
        /// </summary>
        public event Func<bool, tResponse> o_Probe_SetEnabled
        {
            add
            {
                Func<bool, tResponse> x;
                Func<bool, tResponse> y = this.cmcProbeSetEnabled;

                do
                {
                    x = y;
                    Func<bool, tResponse> z = (Func<bool, tResponse>)Delegate.Combine(x, value);
                    // Each successful pass stores exactly one new delegate, so one += adds exactly
                    // one entry to cmcProbeSetEnabled.
                    y = Interlocked.CompareExchange<Func<bool, tResponse>>(ref this.cmcProbeSetEnabled, z, x);
                }
                while (y != x);
            }

            remove
            {
                Func<bool, tResponse> x;
                Func<bool, tResponse> y = this.cmcProbeSetEnabled;

                do
                {
                    x = y;
                    // A handler that unsubscribes itself during an invocation is removed only for
                    // later calls. The running invocation already holds the full list and finishes
                    // it.
                    Func<bool, tResponse> z = (Func<bool, tResponse>)Delegate.Remove(x, value);
                    y = Interlocked.CompareExchange<Func<bool, tResponse>>(ref this.cmcProbeSetEnabled, z, x);
                }
                while (y != x);
            }
        }
        
        #endregion
    }
}
