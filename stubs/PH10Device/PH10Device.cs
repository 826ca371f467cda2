// Stand-in for the PH10 motorised probe head on its Ethernet link (030 PH10Ethernet): listens on
// 127.0.0.1, sends XON when a client connects and answers each command line (ended by CR, an LF
// after it is skipped) with "OK" and a CR. The commands that the head does not answer (selftest,
// latch, display and mode commands) get no reply. Start: PH10Device.exe [port], default 1031.
using System;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace PH10Device
{
    public class PH10Device : IDisposable
    {
        private static readonly string[] Silent = { "TT0", "TT250", "LL", "LU", "IE", "II", "P2004", "P" };
        private readonly TcpListener listener;
        private volatile bool stop;

        public PH10Device(int port)
        {
            listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            new Thread(Run) { IsBackground = true }.Start();
        }

        public int Port
        {
            get { return ((IPEndPoint)listener.LocalEndpoint).Port; }
        }

        private void Run()
        {
            while (!stop)
            {
                try
                {
                    TcpClient c = listener.AcceptTcpClient();
                    new Thread(() => Serve(c)) { IsBackground = true }.Start();
                }
                catch (SocketException)
                {
                    return;
                }
            }
        }

        private void Serve(TcpClient c)
        {
            using (c)
            using (NetworkStream s = c.GetStream())
            {
                s.WriteByte(0x11);
                StringBuilder line = new StringBuilder();
                byte[] buf = new byte[256];
                int n;
                try
                {
                    while (!stop && (n = s.Read(buf, 0, buf.Length)) > 0)
                    {
                        for (int i = 0; i < n; i++)
                        {
                            char ch = (char)buf[i];
                            if (ch == '\n') continue;
                            if (ch != '\r') { line.Append(ch); continue; }
                            string cmd = line.ToString();
                            line.Clear();
                            if (cmd.Length == 0 || Array.IndexOf(Silent, cmd) >= 0) continue;
                            byte[] reply = Encoding.ASCII.GetBytes("OK\r");
                            s.Write(reply, 0, reply.Length);
                        }
                    }
                }
                catch (System.IO.IOException)
                {
                }
            }
        }

        public void Dispose()
        {
            stop = true;
            listener.Stop();
        }

        public static void Main(string[] args)
        {
            using (PH10Device d = new PH10Device(args.Length > 0 ? int.Parse(args[0]) : 1031))
            {
                Console.WriteLine("PH10 stand-in on 127.0.0.1:" + d.Port + ", Enter ends");
                Console.ReadLine();
            }
        }
    }
}
