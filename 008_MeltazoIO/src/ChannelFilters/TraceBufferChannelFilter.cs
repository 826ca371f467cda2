using System;
using System.Collections.Generic;
using Meltazo.IO.Acquisition;

namespace Meltazo.IO.ChannelFilters
{
    /// <summary>
    /// Class TraceBufferChannelFilter
    /// </summary>
    public class TraceBufferChannelFilter : ChannelFilter
    {
        private AcquisitionStore m_store;
        private volatile bool m_active;
        private bool m_previousActive = false;

        public TraceBufferChannelFilter ()
        {
            this.m_store = new AcquisitionStore();
        }

        public override double Process (double value)
        {
            // Read once so that one sample is not routed using two different states.
            var active = this.m_active;

            if (active)
            {
                this.m_store.AddValueToPreTrigger(value);
            }
            else if (this.m_previousActive)
            {
                this.m_store.AddValueToPostTrigger(value);
            }
            
            this.m_previousActive = active;
            
            return value;
        }

        public override void ResetFilter()
        {

        }

        /// <summary>
        /// Starts this instance.
        /// </summary>
        /// <exception cref="System.InvalidOperationException"></exception>
        public void Start()
        {
            if (this.IsBusy)
            {
                throw new InvalidOperationException();
            }

            this.m_store.Initialize();
            this.m_active = true;
        }

        /// <summary>
        /// Stops this instance.
        /// </summary>
        public void Stop()
        {
            this.m_active = false;

            // Blocks until Process has handled one more sample. If no values arrive, this never
            // returns.
            while (this.IsBusy)
            {
                System.Threading.Thread.Sleep(100);
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is busy.
        /// </summary>
        /// <value><c>true</c> if this instance is busy; otherwise, <c>false</c>.</value>
        public bool IsBusy
        {
            get
            {
                return this.m_active || this.m_previousActive;
            }
        }

        /// <summary>
        /// Gets the values.
        /// </summary>
        /// <value>The values.</value>
        public IEnumerable<double> Values
        {
            get
            {
                return this.m_store.Values;
            }
        }

        /// <summary>
        /// Gets the number of buffered values available.
        /// </summary>
        /// <value>The count.</value>
        public int Count
        {
            get
            {
                return this.m_store.RecordCount;
            }
        }

        /// <summary>
        /// Gets or sets the length of the buffer.
        /// </summary>
        /// <value>The length.</value>
        /// <exception cref="System.ArgumentOutOfRangeException">value</exception>
        public int Length
        {
            get
            {
                return this.m_store.RecordLength;
            }

            set
            {
                if (value <= 0)
                {
                    throw new ArgumentOutOfRangeException("value");
                }

                // All but one slot are pre-trigger, and one slot holds the value seen after Stop.
                // For example, a length of 100 gives 99 and 1.
                this.m_store.PreTriggerLength = value-1;
                this.m_store.PostTriggerLength = 1;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this <see cref="TraceBufferChannelFilter"/> is error.
        /// </summary>
        /// <value><c>true</c> if error; otherwise, <c>false</c>.</value>
        public bool Error
        {
            get
            {
                return this.m_store.Error;
            }
        }
    }
}
