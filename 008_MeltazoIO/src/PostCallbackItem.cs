using System;
using System.Threading;

namespace Meltazo.IO
{
    /// <summary>
    /// Represents a callback and state for a callback to be posted to another thread.
    /// </summary>
    public class PostCallbackItem : CallbackItem
    {
        #region constructors

        /// <summary>
        /// Initializes a new instance of the Meltazo.IO.PostCallbackItem class.
        /// </summary>
        /// <param name="callback">
        /// The callback that should be executed in another thread.
        /// </param>
        /// <param name="state">
        /// The state that should be passed to the callback.
        /// </param>
        public PostCallbackItem(SendOrPostCallback callback, Object state)
            : base(callback, state)
        {}

        #endregion
    }
}
