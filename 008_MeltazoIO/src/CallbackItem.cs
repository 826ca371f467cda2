using System;
using System.Threading;

namespace Meltazo.IO
{
    /// <summary>
    /// Represents a callback and state for a callback to be executed synchronously in another thread.
    /// </summary>
    public class CallbackItem
    {
        #region constructors

        /// <summary>
        /// Initializes a new instance of the Meltazo.IO.CallbackItem class.
        /// </summary>
        /// <param name="callback">
        /// The callback that should be executed in another thread.
        /// </param>
        /// <param name="state">
        /// The state that should be passed to the callback.
        /// </param>
        public CallbackItem(SendOrPostCallback callback, Object state)
        {
            m_method = callback;
            m_state = state;
        }
		#endregion
		#region methods

		/// <summary>
		/// Executes the callback synchronously on another thread.
		/// </summary>
		/// <remarks>
		/// This method is expected to be called by another thread.
		/// </remarks>
        public virtual void Execute()
        {
            // Runs on the calling thread; a null callback throws here, not in the constructor.
            m_method(m_state);
        }

        /// <summary>
        /// Cancels the execution of the callback.
        /// </summary>
        /// <remarks>
        /// This method is expected to be called by another thread.
        /// </remarks>
        public virtual void Cancel()
        { }

        #endregion
        #region fields

        Object m_state;
        SendOrPostCallback m_method;

        #endregion
    }
}
