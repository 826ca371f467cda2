/*
 * Contract for one client connection: it is started with an accepted socket, sends queued bytes
 * and raises received bytes.
 */
using System;
using System.Net.Sockets;

namespace Vallerix.Cmm.Server
{
    public interface ITCPSocketListener
    {
        void i_Start(TcpClient clientSocket);
        void i_Stop();
        Boolean ro_IsConnected();
        void i_Tx(byte[] data);
        event Action<byte[]> o_Rx;
        event Action<string> o_Error;
        event Action<string> o_Status;
    }
}
