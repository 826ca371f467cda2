// Stand-in for the PMAC-type motion controller (a device) on the driver's Ethernet link: listens
// on 127.0.0.1 for the socket library stand-in (stubs/IpSetupBoard/VallerixCmmSocket.c) and keeps
// the controller's state in one place.
// Start: mono PmacController.exe [port=1027] [-v]
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace PmacController
{
    public partial class PmacController : IDisposable
    {
        enum Op { Response = 1, WriteBuffer, Flush, SendMoves, ProbePoints, CaaStatus }

        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        readonly TcpListener listener;
        readonly object state = new object();
        readonly Dictionary<string, double> vars = new Dictionary<string, double>();
        readonly Dictionary<string, string> definitions = new Dictionary<string, string>();
        public bool Verbose;

        public PmacController(int port)
        {
            Reset();
            listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            new Thread(Accept) { IsBackground = true }.Start();
        }

        public int Port
        {
            get { return ((IPEndPoint)listener.LocalEndpoint).Port; }
        }

        public void Dispose()
        {
            listener.Stop();
        }

        static void Main(string[] args)
        {
            using (var c = new PmacController(args.Length > 0 && args[0] != "-v" ? int.Parse(args[0]) : 1027))
            {
                c.Verbose = Array.IndexOf(args, "-v") >= 0;
                Console.WriteLine("controller on 127.0.0.1:" + c.Port);
                Thread.Sleep(Timeout.Infinite);
            }
        }

        void Accept()
        {
            try
            {
                while (true)
                {
                    TcpClient c = listener.AcceptTcpClient();
                    new Thread(() => Serve(c)) { IsBackground = true }.Start();
                }
            }
            catch (SocketException) { }
            catch (ObjectDisposedException) { }
        }

        void Serve(TcpClient c)
        {
            using (c)
            using (var r = new BinaryReader(c.GetStream()))
            using (var w = new BinaryWriter(c.GetStream()))
            {
                c.NoDelay = true;
                try
                {
                    while (true)
                    {
                        var op = (Op)r.ReadInt32();
                        byte[] data = r.ReadBytes(r.ReadInt32());
                        var reply = new MemoryStream();
                        int result;
                        lock (state)
                            result = Handle(op, data, reply);
                        w.Write(result);
                        w.Write((int)reply.Length);
                        reply.WriteTo(w.BaseStream);
                        w.Flush();
                    }
                }
                catch (IOException) { }
            }
        }

        int Handle(Op op, byte[] data, MemoryStream reply)
        {
            Sample(); // the gather samples due before this request
            if (homing <= DateTime.UtcNow)
            {
                // the axes have found their references at the home position, and the moves sent
                // meanwhile run
                homing = null;
                homed = true;
                Run();
            }
            ScanPlcs(); // then a scan of the enabled PLCs (Plc.cs)
            switch (op)
            {
                case Op.Response:
                case Op.WriteBuffer:
                    {
                        string text = Encoding.ASCII.GetString(data);
                        string answer = Execute(text);
                        if (Verbose) Console.WriteLine("> " + text.Replace("\r", "<CR>") + "\n< " + answer.Replace("\r", "<CR>"));
                        if (op == Op.WriteBuffer) return answer.IndexOf('\a') >= 0 ? -1 : 0;
                        byte[] b = Encoding.ASCII.GetBytes(answer + "\x06");
                        reply.Write(b, 0, b.Length);
                        return b.Length;
                    }
                case Op.Flush:
                    return 0;
                case Op.SendMoves:
                    for (int k = 0; k + Record <= data.Length; k += Record)
                        pending.Add(ReadRecord(data, k));
                    Run();
                    return data.Length / Record;
                case Op.ProbePoints:
                    {
                        int n = Math.Min(BitConverter.ToInt32(data, 0), touches.Count);
                        for (int k = 0; k < n; k++) WriteRecord(reply, touches[k]);
                        touches.RemoveRange(0, n);
                        return n;
                    }
                case Op.CaaStatus:
                    return -61; // ENODATA: no compensation table loaded
                default:
                    Console.WriteLine("op " + op + " not served");
                    return -95; // EOPNOTSUPP
            }
        }

        // ---- variables and the command text ----

        // The firmware's identity, memory layout and queue switches (the driver reads them when it
        // connects), as a WPC2040 board with firmware 31.45 has them.
        const string Version = "1.945", Type = "TURBO2, X8", Cpu = "DSP56311";
        static readonly string[] Firmware =
        {
            "P1022=31.45", "P1023=2016.0906", "P1020=4", "P500=1", "I10=698880",
            "P2580=1", "P2480=1", "P133=4096", "P135=2500", "P136=25", "P229=100", "P498=1000",
            "P493=8192", "P495=1000", "P496=25",
            "I100=1", "I200=1", "I300=1", "I400=1", // the X, Y, Z and R motors are activated
        };

        // ---- motion ----

        // tMovePoint and tProbePoint (054): 11 doubles (X, Y, Z, R first), then 3 ints: Par01 and
        // MoveID, Type of a move; MoveID, PointID, TimeStamp of a touch
        const int Record = 100;
        sealed class Point { public double[] V = new double[11]; public int[] N = new int[3]; }
        readonly List<Point> pending = new List<Point>(), touches = new List<Point>();
        int pointId;
        // The machine stands at a move's end point at once, but reports the move as running
        // (bit 0 of M883) for this long, so that a status poll sees each move.
        const int MoveTime = 200;
        DateTime movingUntil;
        // Homing (entered with home mode) runs this long, as a move, whatever the mode meanwhile;
        // the axes reach their references at once, so the position polls see 0 before it ends.
        const int HomeTime = 1000;
        DateTime? homing; // when the running homing ends

        static Point ReadRecord(byte[] b, int at)
        {
            var p = new Point();
            for (int k = 0; k < 11; k++) p.V[k] = BitConverter.ToDouble(b, at + 8 * k);
            for (int k = 0; k < 3; k++) p.N[k] = BitConverter.ToInt32(b, at + 88 + 4 * k);
            return p;
        }

        static void WriteRecord(Stream s, Point p)
        {
            foreach (double v in p.V) s.Write(BitConverter.GetBytes(v), 0, 8);
            foreach (int v in p.N) s.Write(BitConverter.GetBytes(v), 0, 4);
        }

        /// <summary>In CNC mode the motion program takes the buffered moves: each ends at once at
        /// its point. A measuring move (type 1) ends in a touch at the point it aims at, with the
        /// surface normal against the direction of approach.</summary>
        void Run()
        {
            if (mode != 2 || homing != null) return; // the moves wait while the axes are homing
            if (!homed && pending.Count > 0)
            {
                Set("M936", 32); // ErrorInitCmm: the axes have no reference, the moves are dropped
                pending.Clear();
            }
            foreach (Point m in pending)
            {
                var touch = new Point();
                double len = 0;
                for (int k = 0; k < 3; k++) len += (m.V[k] - pos[k]) * (m.V[k] - pos[k]);
                len = Math.Sqrt(len);
                for (int k = 0; k < 3; k++)
                {
                    touch.V[k] = m.V[k];
                    touch.V[6 + k] = len > 0 ? (pos[k] - m.V[k]) / len : 0;
                }
                Array.Copy(m.V, pos, 4);
                touch.V[3] = pos[3];
                Set("M617", m.N[1]);
                if (m.N[2] == 1)
                {
                    touch.N[0] = m.N[1];
                    touch.N[1] = ++pointId;
                    touch.N[2] = Environment.TickCount;
                    touches.Add(touch);
                }
            }
            if (pending.Count > 0) movingUntil = DateTime.UtcNow.AddMilliseconds(MoveTime);
            pending.Clear();
        }

        readonly DateTime started = DateTime.UtcNow; // the firmware application runs from the start
        int mode;          // M892 and bits 8-15 of M883 (CmcModes)
        bool homed;        // bit 5 of M883
        readonly double[] pos = new double[4]; // X, Y, Z, R: P175..P178

        void Reset()
        {
            vars.Clear();
            foreach (string a in Firmware) Execute(a);
            mode = 0;
            homed = false;
            homing = null;
            pending.Clear();
            touches.Clear();
        }

        double Get(string name)
        {
            double v;
            return vars.TryGetValue(name, out v) ? v : 0;
        }

        void Set(string name, double v)
        {
            vars[name] = v;
        }

        static string Format(double v)
        {
            return v.ToString("R", Inv);
        }

        /// <summary>Runs one command line (several commands may follow each other) and returns the
        /// controller's answer: one CR-ended value per query, or BEL and an error number.</summary>
        string Execute(string s)
        {
            var answer = new StringBuilder();
            int i = 0;
            while (i < s.Length)
            {
                char c = char.ToUpperInvariant(s[i]);
                if (char.IsWhiteSpace(c) || c == '\0') { i++; continue; }
                if (PlcCommand(s, ref i)) continue;
                if (MotorCommand(s, ref i, answer)) continue;
                if ("IPQM".IndexOf(c) >= 0 && i + 1 < s.Length && char.IsDigit(s[i + 1]))
                {
                    i++;
                    int from = Number(s, ref i), to = from;
                    if (s.Substring(i).StartsWith("..")) { i += 2; to = Number(s, ref i); }
                    while (i < s.Length && s[i] == ' ') i++;
                    if (i < s.Length && s[i] == '=')
                    {
                        i++;
                        double v = Value(s, ref i);
                        for (int n = from; n <= to; n++) Assign(c + n.ToString(Inv), v);
                    }
                    else if (s.Substring(i).StartsWith("->"))
                    {
                        // a definition (M100->Y:$078005,0,24) is kept; a bare "->" asks for it,
                        // "*" when the variable was never defined
                        int at = i += 2;
                        while (i < s.Length && !char.IsWhiteSpace(s[i])) i++;
                        for (int n = from; n <= to; n++)
                        {
                            string name = c + n.ToString(Inv), d;
                            if (i > at) definitions[name] = s.Substring(at, i - at);
                            else answer.Append(definitions.TryGetValue(name, out d) ? d : "*").Append('\r');
                        }
                    }
                    else
                    {
                        for (int n = from; n <= to; n++) answer.Append(Format(Query(c + n.ToString(Inv)))).Append('\r');
                    }
                    continue;
                }
                if (GatherCommand(s, ref i, answer)) continue;
                int start = i;
                while (i < s.Length && !char.IsWhiteSpace(s[i]) && s[i] != '\0') i++;
                string word = s.Substring(start, i - start);
                if (!Command(word.ToUpperInvariant(), answer))
                {
                    Console.WriteLine("not understood: " + word + " in " + s.Replace("\r", "<CR>"));
                    return "\aERR003\r";
                }
            }
            return answer.ToString();
        }

        static int Number(string s, ref int i)
        {
            int start = i;
            while (i < s.Length && char.IsDigit(s[i])) i++;
            return int.Parse(s.Substring(start, i - start), Inv);
        }

        static double Value(string s, ref int i)
        {
            while (i < s.Length && s[i] == ' ') i++;
            int start = i;
            if (i < s.Length && s[i] == '$')
            {
                i++;
                while (i < s.Length && Uri.IsHexDigit(s[i])) i++;
                return Convert.ToInt64(s.Substring(start + 1, i - start - 1), 16);
            }
            while (i < s.Length && (char.IsDigit(s[i]) || s[i] == '.' || s[i] == '-' || s[i] == '+' || ((s[i] == 'e' || s[i] == 'E') && i > start))) i++;
            return double.Parse(s.Substring(start, i - start), Inv);
        }

        double Query(string name)
        {
            switch (name)
            {
                case "M883":
                    return (Get("M891") == 1 ? 128 : 0) | (homed ? 32 : 0) | (Get("M936") != 0 ? 16 : 0) | 8 | (mode << 8)
                        | (DateTime.UtcNow < movingUntil ? 1 : 0);
                case "M892": return mode;
                case "P1064": return (DateTime.UtcNow - started).Ticks / TimeSpan.TicksPerMillisecond / 10; // the firmware application's cycle counter
                case "P175": return pos[0];
                case "P176": return pos[1];
                case "P177": return pos[2];
                case "P178": return pos[3];
                case "P132": return pending.Count;   // moves waiting in the buffer
                case "P492": return touches.Count;   // touches waiting to be read
            }
            return Get(name);
        }

        // The requests of M949 that select a mode, and the mode (M892) each selects: those whose mode
        // the driver waits for, User Stop, and the modes it leaves with a User Stop first (022
        // Cmc.Mode). Every other request (3, 7, 8, 11, 12, 18, 20, 22, 30, 31, 58, 59, 71, ...) is a
        // command that leaves the mode as it was.
        static readonly int[,] Modes =
        {
            { 1, 0 }, { 2, 1 }, { 5, 2 }, { 6, 3 }, { 14, 4 }, { 15, 5 }, { 9, 9 }, { 10, 10 }, { 16, 16 },
            { 17, 17 }, { 19, 19 }, { 21, 21 }, { 23, 23 }, { 40, 40 }, { 41, 41 }, { 42, 42 }, { 45, 45 },
        };

        void Assign(string name, double v)
        {
            Set(name, v);
            if (name == "M949" && v != 0)
            {
                int request = (int)v, next = -1;
                for (int k = 0; k < Modes.GetLength(0); k++)
                    if (Modes[k, 0] == request) next = Modes[k, 1];
                if (request == 3) Set("M914", 1);
                else if (request == 7 || request == 8) Set("M851", request == 7 ? 1 : 0);
                if (next >= 0) EnterMode(next);
                Set("M949", 0); // the request is taken
            }
        }

        void EnterMode(int m)
        {
            mode = m;
            Set("M914", 0);
            Set("M936", 0); // a new mode clears the controller's error
            Run();
            if (m == 3)
            {
                // homing starts: the axes lose their reference until they have found it again
                homed = false;
                Array.Clear(pos, 0, pos.Length);
                homing = movingUntil = DateTime.UtcNow.AddMilliseconds(HomeTime);
            }
        }

        bool Command(string word, StringBuilder answer)
        {
            switch (word)
            {
                case "VER": case "VERSION": answer.Append(Version).Append('\r'); return true;
                case "TYP": case "TYPE": answer.Append(Type).Append('\r'); return true;
                case "CPU": answer.Append(Cpu).Append('\r'); return true;
            }
            if (word.Length > 2 && word[0] == 'R' && "XYL".IndexOf(word[1]) >= 0)
            {
                // memory read: R{X|Y|L}[:]address[,count], the address in decimal or $hex; nothing
                // is ever written to this memory here, so each word reads 0
                string[] a = word.Substring(2).TrimStart(':').Split(',');
                int count = a.Length > 1 ? int.Parse(a[1], Inv) : 1;
                for (int k = 0; k < count; k++) answer.Append(k > 0 ? " " : "").Append('0');
                answer.Append('\r');
                return true;
            }
            return false;
        }
    }
}
