// Stand-in for the HT400 hand terminal on its Ethernet link (030 HT400Ethernet): listens on
// 127.0.0.1 and answers each ":$" command (one per write, or ended by CR) from the terminal's
// state, in the fixed-length messages the driver cuts (030 HT400Ethernet/HT400Rs232) and the
// toolbox reads (086 ToolBoxHT400.ReadHT):
//   ":$?V"  version        ":$V" + 5 characters             e.g. ":$V01.00"
//   ":$?TB" operating time ":$BP" + 8 hex digits, minutes since the terminal started
//   ":$?J"  axis buttons   ":$SH" + 4 hex digits, X/Y/Z/C at bits 3..6
//   ":$?B"  S-axis buttons ":$X" + "FF"/"00" for SX, SY, SZ, SC, at offsets 3, 6, 9, 12
// The reset commands ":$RS00", ":$RSWE" (HT400 EEPROM) and ":$RSPE" (EaglePad EEPROM) release
// the buttons; they and ":$YAA" (swap X/Y), ":$Y01" (reset X/Y) are acknowledged with ":$AA00".
// Other text gets no answer. No key is pressed on the stand-in, so the buttons keep their
// released start state. Start: HT400Device.exe [port], default 1032.
using System;
using System.Diagnostics;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace HT400Device
{
    public class HT400Device : IDisposable
    {
        private readonly TcpListener listener;
        private volatile bool stop;
        private readonly Stopwatch operating = Stopwatch.StartNew();
        private readonly object state = new object();
        private const string Version = "01.00";
        private bool[] axisPressed = new bool[4];   // X, Y, Z, C
        private bool[] sAxisOn = new bool[4];       // SX, SY, SZ, SC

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

        private string Answer(string cmd)
        {
            lock (state)
            {
                switch (cmd)
                {
                    case ":$?V":
                        return ":$V" + Version;
                    case ":$?TB":
                        return ":$BP" + ((int)operating.Elapsed.TotalMinutes).ToString("X8");
                    case ":$?J":
                        int bits = 0;
                        for (int i = 0; i < 4; i++)
                            if (axisPressed[i]) bits |= 1 << (3 + i);
                        return ":$SH" + bits.ToString("X4");
                    case ":$?B":
                        return ":$X" + string.Join(" ", Array.ConvertAll(sAxisOn, on => on ? "FF" : "00"));
                    case ":$RS00":
                    case ":$RSWE":
                    case ":$RSPE":
                        axisPressed = new bool[4];
                        sAxisOn = new bool[4];
                        return ":$AA00";
                    case ":$YAA":
                    case ":$Y01":
                        return ":$AA00";
                }
                return null;
            }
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
                        // Commands start with ':'; two written without a CR may arrive in one read.
                        foreach (string cmd in Regex.Split(Encoding.ASCII.GetString(buf, 0, n), @"[\r\n]+|(?=:)"))
                        {
                            string reply = cmd.Length == 0 ? null : Answer(cmd);
                            if (reply == null) continue;
                            byte[] bytes = Encoding.ASCII.GetBytes(reply);
                            s.Write(bytes, 0, bytes.Length);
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
