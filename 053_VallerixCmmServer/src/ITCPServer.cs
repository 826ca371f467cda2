/*
 * Contract for a TCP server built from i_ inputs and o_ events. It hands accepted clients out
 * through o_Start and relays received and outgoing bytes through paired events.
 */
using System;
using System.Net.Sockets;

namespace Vallerix.Cmm.Server
{
    public interface ITCPServer
    {
        void i_Start();
        void i_Stop();
        void i_Load(String context);
        void i_Unload();
        event Action<String, String> o_Unloaded;

        void i_DeqTx(byte[] data);
        event Action o_DeqTx;

        event Action<byte[]> o_EnqRx;

        event Action<string> o_Error;
        event Action<string> o_Status;
        event Action<TcpClient> o_Start;
        event Action o_Stop;
        event Func<Boolean> o_IsConnected;

        void i_Rx(byte[] data);
        event Action<byte[]> o_Tx;

        void i_Error(string err);
        void i_Status(string sts);
    }
}
