using System;
using System.Runtime.Serialization;

namespace Meltazo.IO
{
    /// <summary>
    /// An I/O failure on an instrument link (a halted pipe, a device that can't be acquired);
    /// HResult carries the driver's code and BytesTransferred what moved before the failure.
    /// </summary>
    [Serializable]
    public class IOException : System.IO.IOException
    {
        public IOException()
        {
        }

        public IOException(string message)
            : base(message)
        {
        }

        public IOException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        public IOException(string message, int hresult)
            : base(message, hresult)
        {
        }

        public int BytesTransferred { get; set; }

        protected IOException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }
}
