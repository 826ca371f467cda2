// Stand-in for the PH10 motorised probe head on its Ethernet link (030 PH10Ethernet): listens on
// 127.0.0.1, sends XON when a client connects and answers each command line (ended by CR, with LF
// when the line came with one) from the head's state, as 066 WPC_PH and 069 ProbeHead read it:
//   "A<angle>", "B<angle>"  set the next A/B angle, answered "V"
//   "U"                     rotates the head to the set angles, answered with the status
//   "S"                     status "M" (software mode) + "A<a>B<b>", angles as 0.0, e.g. "MA45.0B-22.5"
// The head starts at A0.0 B0.0. Selftest, latch and display commands (TT0, TT250, LL, LU, IE, II)
// get no answer; "P2004" turns factory mode on, in which each line is echoed before its answer,
// "P" turns it off and is answered "P". Other lines get no answer.
// Start: PH10Device.exe [port], default 1031.
using System;
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace PH10Device
{
    public class PH10Device : IDisposable
    {
        private readonly TcpListener listener;
        private volatile bool stop;
        private readonly object state = new object();
        private double a, b, setA, setB;
        private bool factory;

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

        private static string Angle(double v)
        {
            return v.ToString("0.0", CultureInfo.InvariantCulture);
        }

        // The lines to send back for one command line: its echo in factory mode, then the answer.
        private string[] Answer(string cmd)
        {
            lock (state)
            {
                string echo = factory ? cmd : null, reply = null;
                double v;
                if (cmd == "P2004") factory = true;
                else if (cmd == "P") { factory = false; reply = "P"; echo = null; }
                else if (cmd == "S") reply = "MA" + Angle(a) + "B" + Angle(b);
                else if (cmd == "U") { a = setA; b = setB; reply = "MA" + Angle(a) + "B" + Angle(b); }
                else if (cmd.Length > 1 && (cmd[0] == 'A' || cmd[0] == 'B')
                    && double.TryParse(cmd.Substring(1), NumberStyles.Float, CultureInfo.InvariantCulture, out v))
                {
                    if (cmd[0] == 'A') setA = v; else setB = v;
                    reply = "V";
                }
                return new[] { echo, reply };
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
                            string cmd = line.ToString(), end = i + 1 < n && buf[i + 1] == '\n' ? "\r\n" : "\r";
                            line.Clear();
                            if (cmd.Length == 0) continue;
                            foreach (string r in Answer(cmd))
                            {
                                if (r == null) continue;
                                byte[] reply = Encoding.ASCII.GetBytes(r + end);
                                s.Write(reply, 0, reply.Length);
                            }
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
