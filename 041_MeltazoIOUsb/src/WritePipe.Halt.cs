namespace Meltazo.IO.Usb
{
    public partial class WritePipe
    {
        public virtual int EndpointAddress
        {
            get { return m_endpointAddress; }
        }

        /// <summary>
        /// Binds this pipe's handle to its OUT endpoint.
        /// </summary>
        public virtual void Bind()
        {
            UsbIORequests.BindEndpoint(m_stream.SafeFileHandle, m_endpointAddress);
        }

        /// <summary>
        /// True while the endpoint's status reports it halted (stalled).
        /// </summary>
        public virtual bool IsHalted()
        {
            return UsbIORequests.IsEndpointHalted(m_stream.SafeFileHandle, m_endpointAddress);
        }

        /// <summary>
        /// Clears the endpoint's halt feature so that transfers can go on.
        /// </summary>
        public virtual void ClearHalt()
        {
            UsbIORequests.ClearEndpointHalt(m_stream.SafeFileHandle, m_endpointAddress);
        }
    }
}
