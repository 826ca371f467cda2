namespace Meltazo.IO.Usb
{
    using System;
    using System.Runtime.InteropServices;
    using System.Diagnostics.CodeAnalysis;


    /// <summary>
    /// The base class for layering usb endpoint realizations.  There is a one to one correspondence between base class and endpoint type, i.e.,
    /// every usb endpoint instance is by definition one way.  The derived classes handle the specialized operations of the endpoint types.
    /// </summary>
    /// <seealso cref="EndpointReader"/>
    [SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "End", Justification = "This is intended")]
    [SuppressMessage("Microsoft.Usage", "CA1816:CallGCSuppressFinalizeCorrectly", Justification = "None of the possible derivation cases (EndpointReader|EndpointWriter) inherits a finalizer.  This should have no bearing in any case because the derived classes are sealed.")]
    public partial class EndpointBase : IDisposable
    {
        #region construction/destruction
        /// <summary>
        /// Initializes a new instance of the <see cref="EndpointBase"/> class.  The path may refer to either a
        /// pipe name or an enpoint number, but not both.
        /// </summary>
        /// <param name="devicePath">The device path name.  This instance shares a reference to this instance data,
        /// so its multiple declarations will not cause major resource implications.
        /// </param>
        /// <param name="endpointAddress">The 8-bit endpoint address.  Endpoint addresses with direction
        /// bits set to zero represent out endpoints and those with direction bits set to one represent
        /// in endpoints.  The value zero is the special address for a system default control
        /// endpoint (endpoint zero).</param>
        /// <remarks>
        /// For information about the endpoint address and other endpoint descriptor fields, see the
        /// <b>USB Specification version 2.0</b>.
        /// </remarks>
        public EndpointBase(string devicePath, int endpointAddress)
        {
            // Initialize for safety.
            m_devStream = null;

            // Access for all types of endpoints.
            m_devStream = new DeviceStream(devicePath, true);
            // The pipe is bound before ResetPipe below, which needs the stream just opened.
            this.Bind(endpointAddress);
            // Only the low 8 bits of the address are kept; for example, 0x181 is stored as 0x81.
            m_address = (byte)endpointAddress;

            // Revive pipe.
            // Set the initial pipe state in preparation for normal read or write commands.
            this.ResetPipe();
        }


        /// <summary>
        /// Releases all resource used by the object aside from objects that must not be collected in derived
        /// classes.
        /// </summary>
        private void ReleaseResources()
        {
            // After this, every Control overload and DevicePathName throw
            // InvalidOperationException. Nulling the field also makes a repeated Dispose do
            // nothing.
            if (m_devStream != null)
                m_devStream.Close();

            m_devStream = null;
        }
        #endregion


        #region public interface
        /// <summary>Unbinds (disconnects) the endpoint from its pipe.</summary>
        public void Unbind()
        {
            // Each pipe command is a single control code with no buffers. Driver failures arrive
            // as UsbIOException when the HRESULT carries all SystemErrorMask bits.
            this.Control((int)Driver.CommandCode.UnbindPipe);
        }


        /// <summary>Resets the endpoint (as if it had been recently attached).</summary>
        public void ResetPipe()
        {
            this.Control((int)Driver.CommandCode.ResetPipe);
        }


        /// <summary>
        /// Aborts immediately the current I/O operation (read or write as defined in derived classes) on the
        /// pipe associated with this <see cref="EndpointBase"/> instance.
        /// </summary>
        public void AbortPipe()
        {
            // This cancels every read in flight on the pipe. AsyncEndpointReader relies on it to
            // cancel its whole queue, then ends each read expecting Canceled.
            this.Control((int)Driver.CommandCode.AbortPipe);
        }


        /// <summary>
        /// Gets the endpoint address assigned to the pipe.
        /// </summary>
        public int EndpointAddress
        {
            // Returns the byte stored at construction, so the value is always between 0 and 255.
            get { return m_address; }
        }


        /// <summary>
        /// Gets the device pathname used to locate the pipe.
        /// </summary>
        public string DevicePathName
        {
            get
            {
                // Throws once the endpoint has been disposed.
                if (m_devStream == null)
                    throw new InvalidOperationException();

                return m_devStream.Name;
            }
        }
        #endregion


        #region protected
        /// <summary>Derived classes use this instance to access base functionality for I/O operations.
        /// Stream position, buffers and offsets are not used, though Length property would be.
        /// </summary>
        protected DeviceStream EndpointStream
        {
            get { return m_devStream; }
        }


        /// <summary>
        /// Performs a DeviceIoControl or an emulated DeviceIoControl function.
        /// </summary>
        /// <param name="ioControlCode">The control code for the operation.  This value identifies the device and
        /// the operation to be performed.
        /// </param>
        /// <param name="inBuffer">A pointer to the buffer that contains the data required to perform the operation.
        /// This parameter can be <see cref="IntPtr.Zero"/> if <paramref name="ioControlCode"/> does not require
        /// input data.
        /// </param>
        /// <param name="inBufferSize">The size of the buffer pointed to by <paramref name="inBuffer"/>, in bytes.
        /// </param>
        /// <param name="outBuffer">A pointer to the buffer that receives the output data of the operation.
        /// </param>
        /// <param name="outBufferSize">The size of the buffer pointed to by <paramref name="outBuffer"/>, in bytes.
        /// </param>
        /// <returns>
        /// <para>This method returns the number of bytes returned in the buffer pointed to by the
        /// <paramref name="outBuffer"/> as a signed integer.</para>
        /// </returns>
        /// <exception cref="InvalidOperationException">The internal stream object that
        /// supports this method is null.</exception>
        protected int Control(int ioControlCode, IntPtr inBuffer, int inBufferSize, IntPtr outBuffer, int outBufferSize)
        {
            int bytesReturned = 0;
            IOException error = null;

            // Checked first, so a disposed endpoint reports InvalidOperationException instead of
            // failing inside the stream.
            if (m_devStream == null)
                throw new InvalidOperationException();

            try
            {
                bytesReturned = this.m_devStream.Control(ioControlCode, inBuffer, inBufferSize, outBuffer, outBufferSize);
            }
            catch (IOException caughtError)
            {
                error = caughtError;
                // ThrowUsbIOError always throws for a non-null exception, so the return below is
                // reached only on success.
                UsbIOException.ThrowUsbIOError(error);
            }

            return bytesReturned;
        }


        /// <summary>
        /// Performs a device input / output control.
        /// </summary>
        /// <param name="ioControlCode">The control code for the operation.  This value identifies the device and
        /// the operation to be performed.
        /// </param>
        /// <param name="inBuffer">A pointer to the buffer that contains the data required to perform the operation.
        /// This parameter can be <see cref="IntPtr.Zero"/> if <paramref name="ioControlCode"/> does not require
        /// input data.
        /// </param>
        /// <param name="inBufferSize">The size of the buffer pointed to by <paramref name="inBuffer"/>, in bytes.
        /// </param>
        /// <returns>The number of bytes returned in the output buffer.
        /// </returns>
        /// <exception cref="InvalidOperationException">The internal stream object that
        /// supports the method is null.</exception>
        protected int Control(int ioControlCode, IntPtr inBuffer, int inBufferSize)
        {
            int bytesReturned = 0;
            IOException error = null;

            if (m_devStream == null)
                throw new InvalidOperationException();

            try
            {
                bytesReturned = this.m_devStream.Control(ioControlCode, inBuffer, inBufferSize);
            }
            catch (IOException caughtError)
            {
                error = caughtError;
                UsbIOException.ThrowUsbIOError(error);
            }

            return bytesReturned;
        }


        /// <summary>
        /// Performs a device input / output control.
        /// </summary>
        /// <param name="ioControlCode">The control code for the operation.  This value identifies the device and
        /// the operation to be performed.
        /// </param>
        /// <returns>The number of bytes returned in the output buffer.
        /// </returns>
        /// <exception cref="InvalidOperationException">The internal stream object that
        /// supports the method is null.</exception>
        protected int Control(int ioControlCode)
        {
            int bytesReturned = 0;
            IOException error = null;

            if (m_devStream == null)
                throw new InvalidOperationException();

            try
            {
                bytesReturned = m_devStream.Control(ioControlCode);
            }
            catch (IOException caughtError)
            {
                error = caughtError;
                UsbIOException.ThrowUsbIOError(error);
            }

            return bytesReturned;
        }
        #endregion


        #region overrides
        /// <summary>
        /// Releases unmanaged and - optionally- managed resources
        /// </summary>
        /// <param name="disposing">
        /// <c>true</c> to release both managed and unmanaged resources; <c>false</c>
        /// to release only unmanaged resources.
        /// </param>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // Only the disposing path closes the device stream.
            if (disposing)
            {
                ReleaseResources();
            }
        }
        #endregion


        #region IDisposeable Members
        /// <summary>
        /// Releases all resource used by this object.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion


        #region attributes
        /// <summary>Access to driver functionality.</summary>
        private DeviceStream m_devStream;

        /// <summary>The endpoint address of this endpoint instance.</summary>
        private byte m_address;
        #endregion


        #region constants
        /// <summary>
        /// is halted, e.g., explicitly disabled or is stalled waiting for the host to send or
        /// receive
        /// </summary>
        private const int HALT_IS_SET = 1;

        /// <summary>
        /// is not halted and is operating normally
        /// </summary>
        private const int ENDPOINT_HALT = 0;
        #endregion
    }
}
