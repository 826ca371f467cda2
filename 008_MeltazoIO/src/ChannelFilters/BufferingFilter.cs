using System;
using System.Collections.Generic;
using System.Diagnostics;
using Meltazo.IO.Properties;

namespace Meltazo.IO.ChannelFilters
{
    /// <summary>
    /// Class BufferingFilter
    /// </summary>
    public class BufferingFilter : ChannelFilter
    {
        private volatile List<double> m_buffer;
        private volatile AsyncResult m_asyncResult;
        private volatile int m_recordLength;
        private volatile bool m_canceled;
        private volatile bool m_isValid;

        /// <summary>
        /// Initializes a new instance of the <see cref="BufferingFilter" /> class.
        /// </summary>
        public BufferingFilter ()
        {
        }

        /// <summary>
        /// Runs only while a session is open and not yet completed; once the start trigger returns
        /// true, every value in that call is stored. The value is always passed through unchanged,
        /// so the filter can sit in a chain without altering the reading.
        /// </summary>
        public override double Process (double value)
        {
            var asyncResult = this.m_asyncResult;

            if (asyncResult != null && !asyncResult.IsCompleted && this.StartOfCaptureTriggered(value))
            {
                // A single NaN anywhere in the record clears IsValid for the rest of the session,
                // because the flag is only ever ANDed here.
                this.m_isValid &= !double.IsNaN(value);

                this.m_buffer.Add(value);

                this.AddedValue(value);

                // The default end check completes once Count reaches recordLength. With
                // recordLength 0, the first stored value already completes, so the buffer holds
                // one value.
                if (this.EndOfCaptureTriggered(value))
                {
                    // Completing makes IsBuffering false, so values arriving after this point are
                    // not stored.
                    asyncResult.Complete();
                }
            }

            return value;
        }

        /// <summary>
        /// Begins the buffering.
        /// </summary>
        /// <param name="recordLength">Length of the record.</param>
        /// <param name="userCallback">The user callback.</param>
        /// <param name="userState">State of the user.</param>
        /// <returns>IAsyncResult.</returns>
        /// <exception cref="System.InvalidOperationException"></exception>
        /// <exception cref="System.ArgumentOutOfRangeException"></exception>
        public IAsyncResult BeginBuffering (int recordLength, AsyncCallback userCallback, object userState)
        {
            // Throw an exception if a buffering session is already in progress
            //
            if (this.m_asyncResult != null)
            {
                // Only one session at a time. The slot is freed only by EndBuffering, not by
                // completion or Cancel.
                throw new InvalidOperationException();
            }

            // Throw an exception if the record length parameter is invalid
            //
            if (recordLength < 0)
            {
                throw new ArgumentOutOfRangeException("recordLength", Resources.ArgumentOutOfRange_NeedNonNegNum);
            }

            // Resize the buffer if necessary
            //
            if (this.m_buffer == null || this.m_buffer.Capacity < recordLength)
            {
                // The list is only reallocated when it must grow, so a smaller record reuses the
                // larger capacity left by an earlier session.
                this.m_buffer = new List<double>(recordLength);
            }

            // Store additional state
            //
            this.m_recordLength = recordLength;

            // Prepare the filter to start buffering
            //
            this.m_buffer.Clear();
            this.m_isValid = true;
            this.m_canceled = false;

            // Runs before the async result is published. A derived class's state is therefore
            // ready before Process can see IsBuffering as true.
            this.StartingToProcess();

            // Create the async. result object
            //
            this.m_asyncResult = new AsyncResult(userCallback, userState);

            return this.m_asyncResult;
        }

        /// <summary>
        /// Ends the buffering operation without specifying a timeout.
        /// </summary>
        /// <param name="result">The async. result object.</param>
        /// <exception cref="System.InvalidOperationException"></exception>
        /// <exception cref="System.ArgumentException"></exception>
        /// <exception cref="System.ArgumentOutOfRangeException"></exception>
        /// <exception cref="System.TimeoutException"></exception>
        public void EndBuffering (IAsyncResult result)
        {
            // -1 is the infinite timeout accepted by WaitHandle.WaitOne.
            this.EndBuffering(result, -1);
        }

        /// <summary>
        /// Ends the buffering operation.
        /// </summary>
        /// <param name="result">The result.</param>
        /// <param name="timeout">The timeout.</param>
        /// <exception cref="System.InvalidOperationException"></exception>
        /// <exception cref="System.ArgumentException"></exception>
        /// <exception cref="System.ArgumentOutOfRangeException"></exception>
        /// <exception cref="System.TimeoutException"></exception>
        /// <exception cref="Exception"></exception>
        public void EndBuffering (IAsyncResult result, int timeout)
        {
            // Throw an exception if no buffering session is in progress
            //
            if (this.m_asyncResult == null)
            {
                throw new InvalidOperationException();
            }

            // Throw an exception if the result object paramter is invalid
            //
            if (this.m_asyncResult != result)
            {
                throw new ArgumentException(Resources.Arg_UnmatchedAsyncResult, "result");
            }

            // Throw an exception if the timeout is invalid
            if (timeout != -1 && timeout < 0)
            {
                throw new ArgumentOutOfRangeException ("timeout", Resources.ArgumentOutOfRange_NeedNonNegNum);
            }

            // Always clear the async. object to be ready
            // for the next call
            //
            try
            {
                // The wait is skipped if the result has already completed, so ending a finished or
                // canceled session returns at once.
                this.m_asyncResult.SetEndInvokeCalled();

                // Wait for the async. object to signal
                //
                if (!this.m_asyncResult.IsCompleted && !this.m_asyncResult.AsyncWaitHandle.WaitOne(timeout, false))
                {
                    throw new TimeoutException();
                }

                // Retrieve any stored exception
                //
                var innerException = this.m_asyncResult.Exception;
                // Cleared before rethrowing so that the finally block and the throw both leave the
                // filter ready for a new BeginBuffering.
                this.m_asyncResult = null;

                if (innerException != null)
                {
                    throw innerException;
                }
            }
            finally
            {
                // Also runs on timeout. A timed-out session is therefore abandoned, and its values
                // are no longer guarded against a new session.
                this.m_asyncResult = null;
            }
        }

        /// <summary>
        /// Cancels the specified asynchronous result.
        /// </summary>
        /// <param name="result">The result.</param>
        public void Cancel (IAsyncResult result)
        {
            // Ignored when the result is not the current one or has already completed. Values
            // already buffered are kept and can still be read.
            if ((this.IsBuffering) && (this.m_asyncResult == result))
            {
                this.m_canceled = true;

                ((AsyncResult)result).Complete();
            }
        }

        /// <summary>
        /// Copies the buffer from the derived class to an array. 
        /// </summary>
        /// <param name="index">The index into the source buffer.</param>
        /// <param name="array">The array to copy the values to.</param>
        /// <param name="arrayIndex">Index into the target array to which should store the first
        /// copied element.</param>
        /// <param name="count">The number of elements to copy to the array.</param>
        /// <exception cref="System.ArgumentOutOfRangeException">index
        /// or
        /// arrayIndex
        /// or
        /// count</exception>
        /// <exception cref="System.ArgumentNullException">array</exception>
        /// <exception cref="System.ArgumentException">The array does not have sufficient capacity for the requested
        /// values, given the start index and count parameters.</exception>
        public int ReadBuffer (int index, double[] array, int arrayIndex, int count)
        {
            // The count is taken once, so the clamping below works on a single snapshot even if
            // values are added during the copy.
            var bufferCount = this.Count;
            
            if (index < 0)
            {
                throw new ArgumentOutOfRangeException("index", Resources.ArgumentOutOfRange_NeedNonNegNum);
            }

            if (array == null)
            {
                throw new ArgumentNullException("array");
            }

            if (arrayIndex < 0)
            {
                throw new ArgumentOutOfRangeException("arrayIndex", Resources.ArgumentOutOfRange_NeedNonNegNum);
            }
            
            if (count < 0)
            {
                throw new ArgumentOutOfRangeException("count", Resources.ArgumentOutOfRange_NeedNonNegNum);
            }
            
            // The target array must have room for the requested count even when fewer values are
            // actually copied. For example, count 10 into a length-5 array throws even if the
            // buffer holds 3 values.
            if ((array.Length - arrayIndex) < count)
            {
                throw new ArgumentException(Resources.Argument_InvalidOffLen);
            }

            // Calculate the maximum number of remaining elements that could be copied
            //
            var maxCopy = bufferCount - index;
            
            // Remove any possibility of negative values due to the start index being larger than
            // the actual number of elements in the buffer.
            maxCopy = maxCopy < 0 ? 0 : maxCopy;

            // Limit the number of elements to copy to the maximum possible value
            count = count > maxCopy ? maxCopy : count;
            
            // Use the fast CopyTo method if possible
            if (count > 0)
            {
                this.m_buffer.CopyTo (index, array, arrayIndex, count);
            }

            // Returns the number actually copied: 0 when index is at or past the end. For example,
            // a buffer of 8 with index 5 and count 10 copies 3 values.
            return count;
        }

        /// <summary>
        /// Called when a value is added to the buffer. Derived classes should use this to
        /// return or otherwise calculate any required values.
        /// </summary>
        /// <param name="value">The added value.</param>
        protected virtual void AddedValue (double value)
        {
        }

        /// <summary>
        /// Called when the filter is just about to start buffering data. Derived classes should use this to
        /// set up any required state.
        /// </summary>
        protected virtual void StartingToProcess ()
        {
        }

        /// <summary>
        /// Called to test if the start of capture condition has been met.
        /// </summary>
        /// <param name="value">The processed value.</param>
        /// <returns><b>true</b> if the start of capture condition was met, <b>false</b> otherwise.</returns>
        /// <remarks>This method should be overridden to start polling for the specified criteria being met
        /// before the record can begin</remarks>
        protected virtual bool StartOfCaptureTriggered(double value)
        {
            return true;
        }

        /// <summary>
        /// Called to test if the end of capture condition has been met.
        /// </summary>
        /// <param name="value">The processed value.</param>
        /// <returns><b>true</b> if the configured record length has been reached, <b>false</b> otherwise.</returns>
        /// <remarks>This method should be overridden to modify the default end of capture behaviour</remarks>
        protected virtual bool EndOfCaptureTriggered(double value)
        {
            return this.m_buffer.Count >= this.m_recordLength;
        }

        /// <summary>
        /// Gets a value indicating whether this instance is buffering.
        /// </summary>
        /// <value><c>true</c> if this instance is buffering; otherwise, <c>false</c>.</value>
        public bool IsBuffering
        {
            get
            {
                var result = this.m_asyncResult;
                // The result is read once into a local, so a concurrent EndBuffering cannot null
                // it between the check and the use.
                return result != null && (!result.IsCompleted);
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is valid.
        /// </summary>
        /// <value><c>true</c> if this instance is valid; otherwise, <c>false</c>.</value>
        public bool IsValid
        {
            get
            {
                return this.m_isValid;
            }
        }

        /// <summary>
        /// Returns a read-only view of the buffer.
        /// </summary>
        public IList<double> Buffer
        {
            get
            {
                if (this.m_buffer == null)
                {
                    return null;
                }

                // The view wraps the live list, so it reflects values still being added and the
                // list's reuse by the next session.
                return this.m_buffer.AsReadOnly();
            }
        }

        /// <summary>
        /// Gets the number of buffered values available.
        /// </summary>
        public int Count
        {
            get
            {
                if (this.m_buffer == null)
                {
                    return 0;
                }

                return this.m_buffer.Count;
            }
        }

        /// <summary>
        /// Indicates if the current buffering operation was canceled.
        /// </summary>
        public bool Canceled
        {
            get
            {
                return this.m_canceled;
            }
        }
    }
}
