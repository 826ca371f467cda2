/*
 * Runs transactions for a derived driver class on a background worker thread that polls every 10
 * ms. Queued transactions move from pendQ into execQ, keyed by tag number. Each transaction's
 * steps then run one at a time: the next Transaction is taken from its PendQ, recorded in Tags
 * under the parent's tag number, and passed to Execute. Driver replies arrive through i_Response
 * onto the step in flight and are fed to Acquire; Complete replies are counted down and the first
 * Error stops the remaining steps. A finished transaction has its collected responses handed to
 * Rd, then is disposed; i_Start must come after i_Load, and i_Stop before i_Unload.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using System.Xml.Serialization;
using Vallerix.Cmm.Server.Interface;
using Vallerix.Diagnostics;


namespace Vallerix.Cmm.Server.Ipp
{
    /// <summary>
    /// Derived classes supply Execute to start a step and Acquire to turn a driver reply into a
    /// response for the parent; execQ holds the transactions being worked on, keyed by their tag
    /// number.
    /// </summary>
    public abstract class BaseManager
    {

        // INTERNALS

        protected Dictionary<int, TransactionInternal>
            execQ = new Dictionary<int, TransactionInternal>();
        /// <summary>
        /// Incoming transactions wait here; the worker moves at most one per pass into execQ.
        /// </summary>
        protected Queue<TransactionInternal>
            pendQ = new Queue<TransactionInternal>();


        // INTERFACE

        static string source = Assembly.GetExecutingAssembly().GetName().Name;
        static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        /// <summary>
        /// Event id passed with every trace entry written by this class.
        /// </summary>
        static int baseId = 3000;

        System.Threading.Thread th;
        bool th_stop;
        const int SLEEP_LOOP_INTERVAL = 10;
        protected bool canBeQueued;


        public void i_Load(string context) { OnLoad(context); }
        protected virtual void OnLoad(string context) { }

        /// <summary>
        /// Raised by i_Unload only when OnUnload sets a non-null context; it then receives the name
        /// and context OnUnload chose.
        /// </summary>
        Action<string, string> unloaded;
                                                       /// Manager to unload its resources
        public void i_Unload() { var context = default(string); var name = default(string); OnUnload(ref name, ref context); if (context != null && unloaded != null) unloaded(name, context); }
                                                       /// Override this to release any resources held by the manager.
        protected virtual void OnUnload(ref string name, ref string context) { }
                                                       /// Event: Fired when manager has unloaded
        public event Action<string, string> o_Unloaded { add { for (; ; ) { var _o = unloaded; var _n = (Action<string, string>)Delegate.Combine(_o, value); if (System.Threading.Interlocked.CompareExchange(ref unloaded, _n, _o) == _o) return; } } remove { for (; ; ) { var _o = unloaded; var _n = (Action<string, string>)Delegate.Remove(_o, value); if (System.Threading.Interlocked.CompareExchange(ref unloaded, _n, _o) == _o) return; } } }


        /// <summary>
        /// Calling this again replaces any running worker rather than adding a second one.
        /// </summary>
        public void i_Start() // Call Start on the Main processing thread after Load
        {
            OnStart();

            // Stops a worker left from an earlier start before the flag is cleared, so the old
            // loop cannot keep running.
            th_Stop();
            th_stop = false;

            th = new System.Threading.Thread(new System.Threading.ThreadStart(th_Start));
            // source is static, so every manager shares it and the name of the most recently
            // started one is used in all trace entries.
            source = this.GetType().Namespace + "." + this.GetType().Name;
            th.Name = source;
            th.Start();
        }
        protected virtual void OnStart() { }


        /// <summary>
        /// Starts one step on the driver; its replies are expected back through i_Response under
        /// the parent's tag number.
        /// </summary>
        protected abstract void Execute(TransactionInternal ti, Transaction t);
        /// <summary>
        /// Returning null, Complete or Error forwards nothing to the parent; any other response is
        /// queued on the parent's Responses.
        /// </summary>
        protected abstract Response Acquire(TransactionInternal ti, Transaction t, Response r);


        /// <summary>
        /// Worker loop: each pass admits one pending transaction, advances or drains every
        /// unfinished one, and removes at most one finished one.
        /// </summary>
        void th_Start()
        {
            while (!th_stop)
            {
                try
                {
                    if (pendQ.Count > 0)
                    {
                        TransactionInternal ti = pendQ.Dequeue();
                        // Add throws if a transaction with the same tag number is already
                        // executing; the outer catch logs it and the dequeued transaction is
                        // dropped. Each change to execQ and to a transaction's Tags is made
                        // under the lock that i_Response reads them under.
                        lock (execQ)
                            execQ.Add(ti.Tag.getTagNumber(), ti);
                    }
                    // PROCESS
                    if (execQ.Count > 0)
                    {
                        // Only the last finished transaction seen in this pass is recorded, so
                        // several finished ones leave execQ one per pass.
                        int rp = -1;
                        foreach (TransactionInternal ti in execQ.Values)
                        {
                            if (ti.State != TransactionState.COMPLETE)
                            {
                                int ta = ti.Tag.getTagNumber();
                                // No entry in Tags means no step is in flight, so the next step
                                // may start or the transaction may finish.
                                if (ti.Tags.Count == 0)// Exec this Transaction
                                {

                                    // After an error the steps not yet started are disposed
                                    // without running, so the transaction goes straight to
                                    // finishing.
                                    if (ti.HasError) // flush other parallel non-started Transactions
                                    {
                                        while (ti.PendQ.Count > 0)
                                            ti.PendQ.Dequeue().Dispose();
                                    }

                                    if (ti.PendQ.Count > 0)
                                    {    // ADVANCE

                                        // The step is keyed by the parent's tag number, so there
                                        // is never more than one step in flight per transaction.
                                        Transaction t = ti.PendQ.Dequeue(); // serial transactions
                                        lock (execQ)
                                            ti.Tags.Add(ta, t);

                                        // A throwing Execute is turned into an Error followed by a
                                        // Complete on the step's own queue, so the next pass
                                        // treats it like a failed driver reply.
                                        try
                                        {
                                            Execute(ti, t); // DRIVER EXEC
                                        }
                                        catch (Exception e)
                                        {
                                            Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Critical, baseId, "ServerIpp.Server." + this.GetType().Name + ": Exception occurred:" + e.ToString());
                                            t.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server." + this.GetType().Name + ": Exception occurred:" + e.Message));
                                            t.Responses.Enqueue(new Response(t.Tag, responseNameType.Complete));
                                        }
                                    }
                                    else
                                    {
                                        // With no step in flight and none left, the parent gets
                                        // its closing Complete; it is removed on a later pass
                                        // through the else branch below.
                                        if (ti.State != TransactionState.COMPLETE)
                                        {
                                            ti.Responses.Enqueue(new Response(ti.Tag, responseNameType.Complete));
                                            ti.State = TransactionState.COMPLETE;
                                        }
                                    }
                                }
                                else // Process Replies
                                {
                                    if (ti.Tags.ContainsKey(ta))
                                    {
                                        Transaction t = ti.Tags[ta];
                                        while (t.Responses.Count > 0)
                                        {
                                            var r = t.Responses.Dequeue();
                                            // Replies still queued after the step has counted its
                                            // last Complete are dequeued and dropped.
                                            if (t.State != TransactionState.COMPLETE) // YES it is possible
                                            {
                                                // Once the transaction has failed, Acquire is no
                                                // longer called, but replies are still counted so
                                                // the step can end.
                                                if (!ti.HasError)
                                                {
                                                    Response re = null;
                                                    try
                                                    {
                                                        re = Acquire(ti, t, r); // DRIVER RESPONSE
                                                    }
                                                    catch (Exception e)
                                                    {
                                                        Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Critical, baseId, "ServerIpp.Server." + this.GetType().Name + ": Exception occurred:" + e.ToString());
                                                        // The error marks the transaction as failed, so a
                                                        // throwing driver stops the remaining steps; r is
                                                        // still counted below, so a Done still ends the step.
                                                        ti.Responses.Enqueue(new ErrorResponse(t.Tag, errorNameType.CustErrGenericError, "ServerIpp.Server." + this.GetType().Name + ": Exception occurred:" + e.Message));
                                                        ti.HasError = true;
                                                    }
                                                    if (re != null)
                                                    {
                                                        // Complete and Error are kept back because the
                                                        // parent gets its own Complete when it finishes and
                                                        // its Error from the raw reply below.
                                                        switch (re.getResponseName())
                                                        {
                                                            case responseNameType.Complete:
                                                            case responseNameType.Error:
                                                                break;
                                                            default:
                                                                ti.Responses.Enqueue(re);
                                                                break;
                                                        }
                                                    }
                                                }
                                                switch (r.getResponseName())
                                                {
                                                    case responseNameType.Complete:
                                                        {
                                                            // Invks is the number of Complete replies the step
                                                            // still needs; for example, with Invks at 2 the
                                                            // first Complete leaves 1 and the second marks the
                                                            // step complete.
                                                            --t.Invks;
                                                            if (t.Invks == 0)
                                                                t.State = TransactionState.COMPLETE;
                                                        }
                                                        break;
                                                    // Only the first error of a transaction is forwarded
                                                    // to the parent; later ones are only counted out.
                                                    case responseNameType.Error:
                                                        {
                                                            if (!ti.HasError)
                                                            {
                                                                ti.Responses.Enqueue(r);
                                                                ti.HasError = true;
                                                            }
                                                        }
                                                        break;
                                                }
                                            }
                                        }
                                        // A finished step is removed so the next pass sees an
                                        // empty Tags and can start the following step.
                                        if (t.State == TransactionState.COMPLETE)
                                            lock (execQ)
                                            {
                                                ti.Tags.Remove(ta);
                                                t.Dispose();
                                                if (ti.HasError) // Stop Transactions
                                                {
                                                    foreach (Transaction t1 in ti.Tags.Values)
                                                    {
                                                        t1.Dispose();
                                                    }
                                                    // Emptying Tags sends the next pass into the flush
                                                    // path, which leads to the closing Complete.
                                                    ti.Tags.Clear();// Leave Transaction to check Done
                                                }
                                            }
                                    }
                                }
                            }
                            else rp = ti.Tag.getTagNumber(); // once transaction only !!!
                        }
                        // Removal happens after the foreach because changing execQ while
                        // enumerating its values would throw.
                        if (rp != -1)
                        {
                            TransactionInternal ti = execQ[rp];
                            lock (execQ)
                                execQ.Remove(rp);// Clean up
                            {
                                // Hands every collected response to Rd in queue order, ending with
                                // the Complete queued when the transaction finished.
                                while (ti.Responses.Count > 0)
                                    ti.Rd(ti.Responses.Dequeue());
                            }
                            ti.Dispose();
                        }
                    }
                }
                catch (Exception e)
                {
                    // Catching here keeps the loop alive after any failure in a pass; the
                    // transaction being handled may be left as it was.
                    Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Critical, baseId, "ServerIpp.Server." + this.GetType().Name + ": Exception occurred:" + e.ToString());
                }
                // The pause between passes, so the loop does not spin while there is no work.
                System.Threading.Thread.Sleep(SLEEP_LOOP_INTERVAL);
            }
        }

        public void i_Stop() // Call Stop on the Main processing Thread before Unload
        {
            OnStop();

            th_Stop();
        }
        protected virtual void OnStop() { }


        /// <summary>
        /// Waits up to one second for the loop to see the flag and exit before aborting the thread.
        /// </summary>
        void th_Stop()
        {
            if (th != null)
            {
                th_stop = true;
                if (!th.Join(1000))
                    th.Abort();
            }
        }

        public void i_Response(Response r)
        {
            // A reply is matched only if its tag number equals the parent transaction's tag
            // number, since both execQ and Tags are keyed by it.
            int tr = r.getTag().getTagNumber();
            // Replies whose tag has no executing transaction or no step in flight are dropped
            // silently. The driver calls this from its own threads, so it takes the lock under
            // which the worker changes execQ and Tags.
            lock (execQ)
            {
                if (execQ.ContainsKey(tr))
                {
                    TransactionInternal ti = execQ[tr];
                    if (ti.Tags.ContainsKey(tr))
                    {
                        Transaction et = ti.Tags[tr];
                        et.Responses.Enqueue(r);
                    }
                }
            }
        }
    }
}
