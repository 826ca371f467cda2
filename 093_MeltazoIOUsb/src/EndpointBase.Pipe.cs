namespace Meltazo.IO.Usb
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Binding the handle to its endpoint and the endpoint's halt feature.
    /// </summary>
    public partial class EndpointBase
    {
        private void Bind(int endpointAddress)
        {
            // USBIO_BIND_PIPE: the endpoint address in one byte.
            IntPtr request = Marshal.AllocHGlobal(1);
            try
            {
                Marshal.WriteByte(request, (byte)endpointAddress);
                this.Control((int)Driver.CommandCode.BindPipe, request, 1);
            }
            finally
            {
                Marshal.FreeHGlobal(request);
            }
        }

        /// <summary>True while the endpoint's status word has its halt bit set.</summary>
        public bool IsHaltSet()
        {
            // USBIO_STATUS_REQUEST: recipient (endpoint) and index (endpoint address); the answer
            // is the 16-bit status word.
            IntPtr request = Marshal.AllocHGlobal(8);
            IntPtr status = Marshal.AllocHGlobal(2);
            try
            {
                Marshal.WriteInt32(request, 0, (int)UsbIORequestRecipient.Endpoint);
                Marshal.WriteInt32(request, 4, m_address);
                Marshal.WriteInt16(status, 0);
                this.Control((int)Driver.CommandCode.GetStatus, request, 8, status, 2);
                return (Marshal.ReadInt16(status) & HALT_IS_SET) != 0;
            }
            finally
            {
                Marshal.FreeHGlobal(request);
                Marshal.FreeHGlobal(status);
            }
        }

        /// <summary>Clears the endpoint's halt feature so that transfers can go on.</summary>
        public void ClearHalt()
        {
            // USBIO_FEATURE_REQUEST: recipient, feature selector, index.
            IntPtr request = Marshal.AllocHGlobal(8);
            try
            {
                Marshal.WriteInt32(request, 0, (int)UsbIORequestRecipient.Endpoint);
                Marshal.WriteInt16(request, 4, ENDPOINT_HALT);
                Marshal.WriteInt16(request, 6, m_address);
                this.Control((int)Driver.CommandCode.ClearFeature, request, 8);
            }
            finally
            {
                Marshal.FreeHGlobal(request);
            }
        }
    }
}
