namespace Meltazo.IO.Usb
{
    public partial class UsbTmcStreamInterface
    {
        /// <summary>
        /// Appends each completed stream transfer to the receive stream; reading goes on until
        /// streaming is cancelled.
        /// </summary>
        private bool ReadTransferComplete(byte[] buffer, int count)
        {
            m_receiveStream.Write(buffer, 0, count);
            return false;
        }
    }
}
