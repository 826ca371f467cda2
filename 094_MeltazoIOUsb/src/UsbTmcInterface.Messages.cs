namespace Meltazo.IO.Usb
{
    using System;
    using System.IO;

    /// <summary>
    /// The USBTMC bulk messages: DEV_DEP_MSG_OUT headers and the REQUEST_DEV_DEP_MSG_IN /
    /// DEV_DEP_MSG_IN exchange, and the choice of endpoint for each pipe.
    /// </summary>
    public partial class UsbTmcInterface
    {
        private const byte DevDepMsgOut = 1;
        private const byte RequestDevDepMsgIn = 2;
        private const int HeaderSize = 12;

        /// <summary>
        /// Takes an interface's pipe as its interrupt-IN, bulk-IN or bulk-OUT endpoint.
        /// </summary>
        protected virtual void PrepareEndpoint(UsbIOPipeConfigurationInfo pipeInfo)
        {
            if (pipeInfo.PipeType == UsbIOPipeType.Interrupt)
            {
                PrepareIntINEndpoint(pipeInfo);
            }
            else if (0 != (pipeInfo.EndpointAddress & 0x80))
            {
                PrepareBulkINEndpoint(pipeInfo);
            }
            else
            {
                PrepareBulkOUTEndpoint(pipeInfo);
            }
        }

        /// <summary>
        /// Writes a DEV_DEP_MSG_OUT header for <paramref name="transferSize"/> bytes to the start
        /// of the write buffer; returns the header's length.
        /// </summary>
        private int InsertDevDepMsgOUTHeader(int transferSize, int endOfMessage)
        {
            InsertHeader(DevDepMsgOut, transferSize, (byte)(endOfMessage & 1), 0);
            return HeaderSize;
        }

        /// <summary>
        /// Asks for at most <paramref name="count"/> bytes with REQUEST_DEV_DEP_MSG_IN and reads
        /// the DEV_DEP_MSG_IN answers until the device marks the end of the message.
        /// </summary>
        private int RecvDevDepMsgCore(byte[] buffer, int offset, int count)
        {
            int received = 0;
            bool endOfMessage = false;
            while (!endOfMessage && received < count)
            {
                int requested = Math.Min(count - received, m_readBuffer.Length - HeaderSize);
                byte tag = InsertHeader(RequestDevDepMsgIn, requested, (byte)(m_termCharEnabled ? 2 : 0), m_termChar);
                this.m_bulkOUT.Write(m_writeBuffer, 0, HeaderSize);

                int read = this.m_bulkIN.Read(m_readBuffer, 0, m_readBuffer.Length);
                if (read < HeaderSize || m_readBuffer[0] != RequestDevDepMsgIn || m_readBuffer[1] != tag || m_readBuffer[2] != (byte)~tag)
                {
                    throw new InvalidDataException();
                }

                int size = Math.Min(Math.Min(BitConverter.ToInt32(m_readBuffer, 4), read - HeaderSize), count - received);
                Buffer.BlockCopy(m_readBuffer, HeaderSize, buffer, offset + received, size);
                received += size;
                endOfMessage = (m_readBuffer[8] & 1) != 0;
            }

            return received;
        }

        private byte InsertHeader(byte msgId, int transferSize, byte attributes, byte termChar)
        {
            byte tag = GetNextTag();
            Array.Clear(m_writeBuffer, 0, HeaderSize);
            m_writeBuffer[0] = msgId;
            m_writeBuffer[1] = tag;
            m_writeBuffer[2] = (byte)~tag;
            BitConverter.GetBytes(transferSize).CopyTo(m_writeBuffer, 4);
            m_writeBuffer[8] = attributes;
            m_writeBuffer[9] = termChar;
            return tag;
        }
    }
}
