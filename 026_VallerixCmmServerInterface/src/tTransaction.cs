using System;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// Entry on outgoing queue waiting to be sent to the
    /// controller for execution or has been sent and waiting a response.
    /// </summary>
    public class Transaction : IDisposable
    {
        // Private Data
        private TransactionState state = TransactionState.IDLE;
        private Command  cmd;
        private Q<Response> resps = new Q<Response>();
        /// <summary>
        /// Starts at 1.
        /// </summary>
        private int invks = 1;

        //
        // Constructor(s)
        // Parameters:
        // c (in) command of the transaction
        // Returns:
        //   Nothing.
        //
        public Transaction(Command c)
        {
            cmd = c;
        }

        // Public Mutators
        public TransactionState State
        {
            get { return state; }
            set { state = value; }
        }
        public Tag Tag
        {
            get { return cmd.getTag(); }
        }

        // Public Acceessors
        public Command Cmd
        {
            get { return cmd; }
        }
        public int Invks
        {
            get { return invks; }
            set { invks = value; }
        }
        public Q<Response> Responses
        {
            get { return resps; }
        }
        /// <summary>
        /// Equality compares tag, state and command, but the hash uses only the tag, so equal
        /// objects still hash alike.
        /// </summary>
        public static bool operator ==(Transaction a, Transaction b)
        {
            // If both are null, or both are same instance, return true.
            if (System.Object.ReferenceEquals(a, b))
            {
                return true;
            }
            // If one is null, but not both, return false.
            if (((object)a == null) || ((object)b == null))
            {
                return false;
            }
            // Return true if the fields match:
            if (a.Tag == b.Tag && a.State == b.State && a.Cmd == b.Cmd)
            {
                return true;
            }
            return false;
        }
        public static bool operator !=(Transaction a, Transaction b)
        {
            return !(a == b);
        }
        public override bool Equals(object obj)
        {
            // If parameter is null return false.
            if (obj == null)
            {
                return false;
            }
            // If parameter cannot be cast to Transaction return false.
            Transaction p = obj as Transaction;
            if ((object)p == null)
            {
                return false;
            }
            // Return true if the fields match:
            if (this.Tag == p.Tag && State == p.State && Cmd == p.Cmd)
            {
                return true;
            }
            return false;
        }
        public bool Equals(Transaction b)
        {
            // If parameter is null return false:
            if ((object)b == null)
            {
                return false;
            }
            // Return true if the fields match:
            if (this.Tag == b.Tag && State == b.State && Cmd == b.Cmd)
            {
                return true;
            }
            return false;
        }
        public override int GetHashCode()
        {
            // Throws if cmd is null, because Tag reads cmd.getTag().
            return this.Tag.GetHashCode();
        }

        //////////////////////////////////////////////
        //
        // Function:    Dispose
        // Description:
        //      Called to Dispose of the Q container.
        //
        // Note - must call "base.Dispose()" in classes that override.
        //////////////////////////////////////////////

        public virtual void Dispose()
        {
            // The state is set first, so anything holding the transaction can see it is gone.
            // After this, Responses returns null.
            State = TransactionState.DISPOSED;
            if (cmd != null)
            {
                cmd.Dispose();
            }
            if (resps != null)
            {
                resps.Clear();
                resps = null;
            }
        }
    }
    /// <summary>
    /// A parent transaction that owns child transactions, both the keyed ones in Tags and the
    /// waiting ones in PendQ, and sends responses through Rd.
    /// </summary>
    public class TransactionInternal : Transaction
    {
        // Private Data
        private System.Collections.Generic.Dictionary<int, Transaction> tags = new System.Collections.Generic.Dictionary<int, Transaction>();
        private System.Collections.Generic.Queue<Transaction> pendQ = new System.Collections.Generic.Queue<Transaction>();
        private Action<Response> rd;
        private bool hasError = false;

        //
        // Constructor(s)
        // Parameters:
        // c (in) command of the transaction
        // r (in) response delegate
        // Returns:
        //   Nothing.
        //
        public TransactionInternal(Command c, Action<Response> r)
            : base(c)
        {
            rd = r;
        }

        // Public Acceessors
        public Action<Response> Rd
        {
            get { return rd; }
        }
        public System.Collections.Generic.Dictionary<int, Transaction> Tags
        {
            get { return tags; }
        }
        public System.Collections.Generic.Queue<Transaction> PendQ
        {
            get { return pendQ; }
        }
        public bool HasError
        {
            get { return hasError; }
            set { hasError = value; }
        }

        //////////////////////////////////////////////
        //
        // Function:    Dispose
        // Description:
        //      Called to Dispose of the Q container.
        //
        //////////////////////////////////////////////

        public override void Dispose()
        {
            if (rd != null)
            {
                rd = null;
            }
            if (tags != null)
            {
                // Child transactions are disposed together with the parent.
                foreach (Transaction t in tags.Values)
                {
                    t.Dispose();
                }
                tags.Clear();
                tags = null;
            }
            if (pendQ != null)
            {
                // Dequeuing one at a time disposes each pending child exactly once.
                while (pendQ.Count > 0)
                {
                    pendQ.Dequeue().Dispose();
                }
                pendQ.Clear();
                pendQ = null;
            }
            // The base runs last, so the parent's command is disposed after its children.
            base.Dispose();
        }
    }
}
