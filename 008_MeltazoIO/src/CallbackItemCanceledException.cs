using System;

namespace Meltazo.IO
{
    /// <summary>
    /// Raised to the sender of a callback item that was cancelled before it ran.
    /// </summary>
    [Serializable]
    public class CallbackItemCanceledException : OperationCanceledException
    {
        public CallbackItemCanceledException()
        {
        }
    }
}
