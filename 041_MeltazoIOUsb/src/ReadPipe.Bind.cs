namespace Meltazo.IO.Usb
{
    public partial class ReadPipe
    {
        /// <summary>
        /// Binds this pipe's handle to its IN endpoint.
        /// </summary>
        public virtual void Bind()
        {
            UsbIORequests.BindEndpoint(m_stream.SafeFileHandle, m_endpointAddress);
        }
    }
}
