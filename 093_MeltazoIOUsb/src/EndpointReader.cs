namespace Meltazo.IO.Usb
{
    using System;
    using System.Diagnostics.CodeAnalysis;


    /// <summary>Provides I/O operations for an in endpoint.</summary>
    /// <seealso cref="EndpointBase"/>
    [
      SuppressMessage(
        "Microsoft.Naming",
        "CA1716:IdentifiersShouldNotMatchKeywords",
        MessageId="End",
        Justification="This is intended")
    ]
    public class EndpointReader : EndpointBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="EndpointReader"/> class.  The path may refer to either a
        /// pipe name or an endpoint number, but not both.
        /// </summary>
        /// <param name="path">The device path name.  This instance shares a reference to this instance data,
        /// so its multiple declarations will not cause major resource implications.
        /// </param>
        /// <param name="address">The 8-bit endpoint address.  Endpoint addresses with direction
        /// bits set to zero represent out endpoints and those with direction bits set to one represent
        /// in endpoints.  The value zero is the special address for a system default control
        /// endpoint (endpoint zero).</param>
        /// <remarks>
        /// For information about the endpoint address and other endpoint descriptor fields, see the
        /// <b>USB Specification version 2.0</b>.
        /// </remarks>
        public EndpointReader(string path, int address) : base(path, address)
        {
        }


        /// <summary>Reads from a synchronous Bulk or Interrupt endpoint.</summary>
        /// <param name="buffer">The buffer of bytes that are to receive the input data read from the endpoint.</param>
        /// <param name="offset">The zero-based position that the read operation is to begin in the <paramref name="buffer"/> parameter.</param>
        /// <param name="count">The number of bytes of data to read from the endpoint and write to the
        /// <paramref name="buffer"/> parameter.</param>
        /// <returns>
        /// The number of bytes read from the endpoint and written to the <paramref name="buffer"/> object.
        /// </returns>
        /// <exception cref="UsbIOException">
        /// An unspecified exception that results in an infrastructure error.</exception>
        public int Read(byte[] buffer, int offset, int count)
        {
            int bytesRead = 0;
            IOException error = null;

            try
            {
                // This function simply advances to the base Stream.Read method.
                bytesRead = EndpointStream.Read(buffer, offset, count);
            }
            catch (IOException caughtError)
            {
                error = caughtError;
                // Errors whose HRESULT has all SystemErrorMask bits are wrapped in UsbIOException,
                // which copies HResult and BytesTransferred. Other IOExceptions are thrown on
                // unchanged. The return below is reached only on success.
                UsbIOException.ThrowUsbIOError(error);
            }

            return bytesRead;
        }


        /// <summary>
        /// Begins an asynchronous read operation on a Bulk or Interrupt endpoint.
        /// </summary>
        /// <param name="buffer">The buffer to read the data into.</param>
        /// <param name="offset">The byte offset in buffer at which to begin reading.</param>
        /// <param name="count">The maximum number of bytes to read.</param>
        /// <param name="userCallback">An optional asynchronous callback, to be called when the read is complete.</param>
        /// <param name="state">A user-provided object that distinguishes this particular asynchronous read request from other requests.</param>
        /// <returns>An IAsyncResult that represents the asynchronous read, which could still be pending.</returns>
        /// <remarks>A <see cref="UsbIOException"/> is thrown in the case of a driver error.</remarks>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Validation of reference argument is performed in the called DeviceStream.BeginRead method and that error message is passed here.")]
        public IAsyncResult BeginRead(byte[] buffer, int offset, int count, AsyncCallback userCallback, object state)
        {
            IOException error = null;
            IAsyncResult asyncResult = null;

            try
            {
                // AsyncEndpointReader passes the buffer itself as state and reads it back from
                // AsyncState when the read completes.
                asyncResult = this.EndpointStream.BeginRead(buffer, offset, count, userCallback, state);
            }
            catch (IOException caughtError)
            {
                error = caughtError;
                // A read that fails to start throws here, before any IAsyncResult exists, so the
                // caller has nothing to end.
                UsbIOException.ThrowUsbIOError(error);
            }

            return asyncResult;
        }


        /// <summary>Waits for the pending asynchronous read operation to complete.</summary>
        /// <param name="asyncResult">The <see cref="IAsyncResult"/> object created by the <see cref="EndpointReader.BeginRead"/> method
        /// when the operation was initiated.</param>
        /// <returns>The number of bytes read from the endpoint data stream into the buffer.</returns>
        /// <exception cref="UsbIOException">
        /// An unspecified exception occurred when executing an endpoint read.
        /// </exception>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Validation of reference argument is performed in the called DeviceStream.EndRead method and that error message is passed here.")]
        public int EndRead(IAsyncResult asyncResult)
        {
            int bytesRead = 0;
            IOException error = null;

            try
            {
                // Each result from BeginRead must be ended once. A UsbIOException thrown here
                // carries BytesTransferred, which AsyncEndpointReader uses to finish a partly
                // filled buffer.
                bytesRead = EndpointStream.EndRead(asyncResult);
            }
            catch (IOException caughtError)
            {
                error = caughtError;
                UsbIOException.ThrowUsbIOError(error);
            }

            return bytesRead;
        }
    }
}
