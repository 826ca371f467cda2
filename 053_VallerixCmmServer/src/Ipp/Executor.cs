/*
 * Runs a polling loop on its own thread that moves tagged transactions from pending queues to
 * executing queues and forwards their responses through events. There are two lanes, F and S, and
 * each has a pending queue, an executing queue and a tag table; the loop checks the F lane first.
 * i_DeqF and i_DeqS admit IDLE transactions with an Ack and queue them. The loop offers the head
 * pending item through o_Execute, and i_Execute moves it to the executing queue once its state is
 * ACQUIRING. An AbortE command held in t_abort flushes both pending queues with TransactionAborted
 * errors, and i_Start must run before anything is polled.
 */
using System.Collections.Generic;
using System.Threading;
using Vallerix.Cmm.Server.Interface;
using System;
using Vallerix.Diagnostics;

namespace Vallerix.Cmm.Server.Ipp
{
    /*
     * Design Intent:
     * 
     * The executor class is the heart of the finite state machine. It is able to execute transactions and respond to various qureies at the same time.
     * The executor does not exeucte queries or actually perform effecters but is responsible for sending queries and executed transactions where they need
     * to go in order for them to be performed. Executor also handles errors caused in other parts of the system.
     * 
     * The executor uses the entities in it's queues. Each queue has different rules and can only have certain types of entities within them.
     */
    public class Executor : IExecutor
    {
        public void i_Load(string context) { }
        public void i_Unload() { }

        /// <summary>
        /// Milliseconds the loop sleeps after each pass, including a pass that threw.
        /// </summary>
        private const int SLEEP_LOOP_INTERVAL = 10;
        
        private Thread t;
        /// <summary>
        /// Stop flag read at the top of each loop pass; it is set by t_Stop or by any exception
        /// caught in the loop.
        /// </summary>
        private bool t_stop;

        /// <summary>
        /// AbortE transaction being run. While it is set, no other pending work is offered and both
        /// pending queues are flushed on every pass; it is cleared once it reaches COMPLETE.
        /// </summary>
        private Transaction t_abort;

        /// <summary>
        /// Maps tag number to transaction for the S lane; a tag stays here from admission in i_DeqS
        /// until its transaction is disposed, so a repeated tag is rejected in the meantime.
        /// </summary>
        private Dictionary<int, Transaction> tagsSQ = new Dictionary<int, Transaction>();
        /// <summary>
        /// Same as tagsSQ for the F lane, which also holds the AbortE transaction's tag until the
        /// abort completes.
        /// </summary>
        private Dictionary<int, Transaction> tagsFQ = new Dictionary<int, Transaction>();

        /// <summary>
        /// Acknowledged transactions waiting to be offered to o_Execute; only the head is offered,
        /// and it leaves the queue in i_Execute, not in the loop.
        /// </summary>
        private Queue<Transaction> pendSQ = new Queue<Transaction>();
        private Queue<Transaction> pendFQ = new Queue<Transaction>();

        /// <summary>
        /// Transactions handed over for execution. Each pass drains the head's responses and
        /// removes the head once it is COMPLETE, so later entries wait behind an unfinished head.
        /// </summary>
        private Queue<Transaction> execSQ = new Queue<Transaction>();
        private Queue<Transaction> execFQ = new Queue<Transaction>();
        
        public event Action<string, string> o_Unloaded; public void i_Start()
        {
            // Stops any previous loop thread first, so a repeated call does not leave two loops
            // polling the same queues.
            t_Stop();
            t_stop = false;
            t = new Thread(t_Start);
            t.Name = "Vallerix.Cmm.Server.Ipp.Executor";
            t.Start();
        }
        private void t_Start()
        {
            // Each pass raises the dequeue events, then offers one pending item or the abort, then
            // flushes for the abort if one is set, then services one executing head.
            while (!t_stop)
            {
                try
                {
                    if (t_abort == null)
                    {
                        if(o_DeqF != null)
                            o_DeqF();
                        if(o_DeqS != null)
                            o_DeqS();
                        if(o_DeqE != null)
                            o_DeqE();
                        // Pending F work takes priority, so an S transaction is offered only when
                        // pendFQ is empty. Peek leaves the head in place, so the same head is
                        // offered on each pass until i_Execute dequeues it.
                        if (this.pendFQ.Count > 0)
                        {
                            if (this.o_Execute != null)
                                this.o_Execute(this.pendFQ.Peek());
                        }
                        else if (this.pendSQ.Count > 0)
                        {
                            if (this.o_Execute != null)
                                this.o_Execute(this.pendSQ.Peek());
                        }
                    }
                    else
                    {
                        // Once i_Execute has marked the abort EXECUTING it is not offered again;
                        // before that it is re-offered on every pass.
                        if (this.t_abort.State != TransactionState.EXECUTING)
                        {
                            if (this.o_Execute != null)
                                this.o_Execute(this.t_abort);
                        }
                    }

                    if (this.t_abort != null)
                    {
                        Transaction c;
                        // Example: with tags 5 and 6 pending in F and tag 9 in S when an AbortE
                        // arrives, all three get a TransactionAborted error carrying their own
                        // tag, leave their tag tables and are disposed. The executing queues are
                        // not touched.
                        while (this.pendFQ.Count > 0)
                        {
                            c = this.pendFQ.Dequeue();
                            if (this.o_EnqR != null)
                            {
                                ErrorResponse er = new ErrorResponse(c.Tag.getTagNumber(), c.Tag.getTagType(), errorNameType.TransactionAborted, c.Cmd.getCommandNameString());
                                this.o_EnqR(er);
                            }
                            c.State = TransactionState.COMPLETE;
                            if (c.State == TransactionState.COMPLETE)
                            {
                                this.tagsFQ.Remove(c.Tag.getTagNumber());
                                c.Dispose();
                            }
                        }

                        while (this.pendSQ.Count > 0)
                        {
                            c = this.pendSQ.Dequeue();
                            if (this.o_EnqR != null)
                            {
                                ErrorResponse er = new ErrorResponse(c.Tag.getTagNumber(), c.Tag.getTagType(), errorNameType.TransactionAborted, c.Cmd.getCommandNameString());
                                this.o_EnqR(er);
                            }
                            c.State = TransactionState.COMPLETE;
                            if (c.State == TransactionState.COMPLETE)
                            {
                                this.tagsSQ.Remove(c.Tag.getTagNumber());
                                c.Dispose();
                            }
                        }

                        while (this.t_abort.Responses.Count > 0)
                        {
                            Response r = this.t_abort.Responses.Dequeue();
                            if (this.o_EnqR != null)
                                this.o_EnqR(r);
                        }
                        // The abort's tag was registered in tagsFQ by i_DeqF, so it is released
                        // here.
                        if (this.t_abort.State == TransactionState.COMPLETE)
                        {
                            this.tagsFQ.Remove(this.t_abort.Tag.getTagNumber());
                            this.t_abort.Dispose();
                            this.t_abort = null;
                        }

                    }
                    
                    // Only one executing head is serviced per pass, and the S head only when
                    // execFQ is empty; while an F head is unfinished, S responses wait.
                    if (this.execFQ.Count > 0)
                    {
                        Transaction t = this.execFQ.Peek();

                        while (t.Responses.Count > 0)
                        {
                            Response r = t.Responses.Dequeue();
                            if (this.o_EnqR != null)
                                this.o_EnqR(r);
                        }

                        if (t.State == TransactionState.COMPLETE)
                        {
                            t = this.execFQ.Dequeue();
                            this.tagsFQ.Remove(t.Tag.getTagNumber());
                            t.Dispose();
                        }
                    }
                    else if(this.execSQ.Count > 0)
                    {
                        Transaction t = this.execSQ.Peek();

                        while (t.Responses.Count > 0)
                        {
                            Response r = t.Responses.Dequeue();
                            if (this.o_EnqR != null)
                                this.o_EnqR(r);
                        }

                        if (t.State == TransactionState.COMPLETE)
                        {
                            t = this.execSQ.Dequeue();
                            this.tagsSQ.Remove(t.Tag.getTagNumber());

                            // Drains the responses once more before Dispose, so none queued since
                            // the first drain are lost.
                            while (t.Responses.Count > 0)
                            {
                                Response s = t.Responses.Dequeue();
                                if (this.o_EnqR != null)
                                    this.o_EnqR(s);
                            }

                            t.Dispose();
                        }
                    }

                    
                }
                 
                catch (Exception)
                { 
                    // Any exception from a handler or a queue operation ends the loop after this
                    // pass's sleep; no error event is raised and the thread exits.
                    t_stop = true;
                }
                
                Thread.Sleep(SLEEP_LOOP_INTERVAL);
            }
        }
        private void t_Stop()
        {
            if (t != null)
            {
                t_stop = true;
                // Waits up to one second for the loop to notice t_stop, then aborts the thread.
                if (!t.Join(1000))
                    t.Abort();
            }
        }
        public void i_Stop()
        {
            t_Stop();
        }

        public event Action o_DeqF;
        public event Action o_DeqS;
        public event Action o_DeqE; // Dequeue Error based response

        public event Action<Response> o_EnqR;

        public event Action<Transaction> o_Execute; // When any item is able to be presented to MOC

        public event Action<string> o_Error;

        /// <summary>
        /// Admits an F-lane transaction. An IDLE one with an unused tag number is registered,
        /// acknowledged, then either becomes the pending abort (AbortE) or joins pendFQ, and it
        /// moves to ACK. A transaction in any other state is not queued: its responses are
        /// forwarded and it is disposed.
        /// </summary>
        public void i_DeqF(Transaction t)
        {
            if (t.State == TransactionState.IDLE)
            {
                if (this.tagsFQ.ContainsKey(t.Tag.getTagNumber()))
                {
                    if (this.o_EnqR != null)
                    {
                        // Duplicate example: with tag 12 still in tagsFQ, a new IDLE transaction
                        // tagged 12 gets IllegalTag reported under tag number 0 and is disposed,
                        // and the existing tag 12 transaction is left alone.
                        ErrorResponse er = new ErrorResponse(0, tagIdType.CommandTag, errorNameType.IllegalTag, t.Cmd.getCommandNameString());
                        this.o_EnqR(er);
                    }
                    t.Dispose();
                    return;
                }
                else
                {
                    this.tagsFQ.Add(t.Tag.getTagNumber(), t);
                }
                if (this.o_EnqR != null)
                {
                    Response r = new Response(t.Tag.getTagNumber(), t.Tag.getTagType(), responseNameType.Ack);
                    this.o_EnqR(r);
                }
                if (t.Cmd.getCommandName() == commandNameType.AbortE)
                {
                    // An AbortE skips pendFQ; the loop switches to abort handling on its next
                    // pass.
                    this.t_abort = t;
                }
                else
                {
                    this.pendFQ.Enqueue(t);
                }
                t.State = TransactionState.ACK;
            }
            else
            {
                if (this.o_EnqR != null)
                {
                    // With no o_EnqR subscriber, these responses are dropped along with the
                    // disposed transaction.
                    while (t.Responses.Count > 0)
                    {
                        Response r = t.Responses.Dequeue();
                        this.o_EnqR(r);
                    }
                }
                t.Dispose();
            }
        }
        /// <summary>
        /// Applies the same admission rules as i_DeqF to the S lane against tagsSQ, without abort
        /// handling: every admitted transaction goes to pendSQ.
        /// </summary>
        public void i_DeqS(Transaction t)
        {
            if (t.State == TransactionState.IDLE)
            {
                if (this.tagsSQ.ContainsKey(t.Tag.getTagNumber()))
                {
                    if (this.o_EnqR != null)
                    {
                        ErrorResponse er = new ErrorResponse(0, tagIdType.CommandTag, errorNameType.IllegalTag, t.Cmd.getCommandNameString());
                        this.o_EnqR(er);
                    }
                    t.Dispose();
                    return;
                }
                else
                {
                    this.tagsSQ.Add(t.Tag.getTagNumber(), t);
                }
                if (this.o_EnqR != null)
                {
                    Response r = new Response(t.Tag.getTagNumber(), t.Tag.getTagType(), responseNameType.Ack);
                    this.o_EnqR(r);
                }
                this.pendSQ.Enqueue(t);
                t.State = TransactionState.ACK;
            }
            else
            {
                if (this.o_EnqR != null)
                {
                    while (t.Responses.Count > 0)
                    {
                        Response r = t.Responses.Dequeue();
                        this.o_EnqR(r);
                    }
                }
                t.Dispose();
            }
        }
        /// <summary>
        /// Passes an error response straight to o_EnqR; nothing is queued or tracked.
        /// </summary>
        public void i_DeqE(Response r)
        {
            if (this.o_EnqR != null)
            {
                this.o_EnqR(r);
            }
        }

        /// <summary>
        /// Accepts a transaction the loop offered, and acts only in the ACQUIRING state. It
        /// dequeues the head of the matching pending queue rather than searching for t, so t must
        /// be the head that was offered. CommandTag selects the F lane and any other tag type
        /// selects the S lane.
        /// </summary>
        public void i_Execute(Transaction t)
        {
            if (t.State == TransactionState.ACQUIRING)
            {
                if (t.Tag.getTagType() == tagIdType.CommandTag)
                {
                    // An AbortE is held in t_abort, not in pendFQ, so it only changes state here.
                    if (t.Cmd.getCommandName() != commandNameType.AbortE)
                    {
                        this.pendFQ.Dequeue();
                        this.execFQ.Enqueue(t);
                    }
                }
                else
                {
                    this.pendSQ.Dequeue();
                    this.execSQ.Enqueue(t);
                }
                // EXECUTING stops the loop from offering the abort again, and marks a queued
                // transaction as handed over.
                t.State = TransactionState.EXECUTING;
            }
        }

        
    }
}
