// Stand-in for the HT400 hand terminal on its Ethernet link (030 HT400Ethernet): listens on
// 127.0.0.1 and answers each ":$" command (one per write, or ended by CR) in the terminal's
// message format: the version query ":$?V" with ":$V01.00", any other ":$" command with the
// acknowledge ":$AA00" and anything else with ":$AE00". Start: HT400Device.exe [port], default 1032.
using System;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace HT400Device
{
    public class HT400Device : IDisposable
    {
        private readonly TcpListener listener;
        private volatile bool stop;

        public HT400Device(int port)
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

        private static string Answer(string cmd)
        {
            if (cmd == ":$?V") return ":$V01.00";
            return cmd.StartsWith(":$") ? ":$AA00" : ":$AE00";
        }

        private void Serve(TcpClient c)
        {
            using (c)
            using (NetworkStream s = c.GetStream())
            {
                byte[] buf = new byte[256];
                int n;
                try
                {
                    while (!stop && (n = s.Read(buf, 0, buf.Length)) > 0)
                    {
                        foreach (string cmd in Encoding.ASCII.GetString(buf, 0, n).Split('\r', '\n'))
                        {
                            if (cmd.Length == 0) continue;
                            byte[] reply = Encoding.ASCII.GetBytes(Answer(cmd));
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
            using (HT400Device d = new HT400Device(args.Length > 0 ? int.Parse(args[0]) : 1032))
            {
                Console.WriteLine("HT400 stand-in on 127.0.0.1:" + d.Port + ", Enter ends");
                Console.ReadLine();
            }
        }
    }
}
