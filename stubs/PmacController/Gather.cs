// Data gathering of the controller stand-in: the commands that the driver's gather on a Turbo
// board sends (030 DataGathering: DELETE GATHER, DEFINE GATHER, GATHER, ENDG, LIST GATHER) and
// polls (RX:$2, the global status ???). Each sample records the memory words of the defined
// addresses as the stand-in holds them at the sample's time, laid out as the driver's memory map
// places the variables (P n at L:$6000+n, Q n at L:$8000+n, M n at Y:$4000+n, the servo counter
// at X:$0); so the positions P175-P178 are recorded along the moves that run while it gathers.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace PmacController
{
    public partial class PmacController
    {
        // The gather buffer holds at most this many words; a full buffer ends the gather.
        const int GatherWords = 1 << 20;
        readonly DateTime booted = DateTime.UtcNow;
        readonly List<int> gatherAddresses = new List<int>();
        readonly List<long> gathered = new List<long>();
        int samples;       // X:$2, the samples gathered so far
        bool gathering;    // bit 19 of the global status's first word
        DateTime gatherStart;

        /// <summary>The gather commands and queries at s[i]; false leaves the text to the other
        /// commands.</summary>
        bool GatherCommand(string s, ref int i, StringBuilder answer)
        {
            string rest = s.Substring(i).ToUpperInvariant();
            foreach (string phrase in new[] { "DELETE GATHER", "DEFINE GATHER", "LIST GATHER", "GATHER", "ENDGATHER", "ENDG", "???", "RX:$2" })
            {
                if (!rest.StartsWith(phrase) || rest.Length > phrase.Length && !char.IsWhiteSpace(rest[phrase.Length]) && rest[phrase.Length] != '\0')
                    continue;
                i += phrase.Length;
                switch (phrase)
                {
                    case "DELETE GATHER":
                    case "DEFINE GATHER":
                        gathering = false;
                        samples = 0;
                        gathered.Clear();
                        gatherAddresses.Clear();
                        if (phrase == "DELETE GATHER") break;
                        // I5001..I5048 hold the addresses, I5050 and I5051 select them, one bit each
                        long mask = (long)Get("I5050") | (long)Get("I5051") << 24;
                        for (int k = 0; k < 48; k++)
                            if ((mask >> k & 1) != 0) gatherAddresses.Add((int)Get("I" + (5001 + k)) & 0x3FFFFF);
                        break;
                    case "GATHER":
                        gathering = true;
                        samples = 0;
                        gathered.Clear();
                        gatherStart = DateTime.UtcNow;
                        Sample();
                        break;
                    case "ENDGATHER":
                    case "ENDG":
                        gathering = false;
                        break;
                    case "LIST GATHER":
                        // one line a sample, one 12-digit hex word an item
                        for (int k = 0; k < gathered.Count; k++)
                            answer.Append(gathered[k].ToString("X12")).Append((k + 1) % gatherAddresses.Count == 0 ? '\r' : ' ');
                        break;
                    case "???":
                        answer.Append(((gathering ? 1L : 0L) << 43).ToString("X12")).Append('\r');
                        break;
                    case "RX:$2":
                        answer.Append(samples.ToString(CultureInfo.InvariantCulture)).Append('\r');
                        break;
                }
                return true;
            }
            return false;
        }

        /// <summary>Takes the samples that fall due until now, from the state as it has stood since
        /// the last request; I5049 servo cycles (I10/8388608 ms each) apart, or one sample only
        /// when I5049 is 0.</summary>
        void Sample()
        {
            double cycle = Get("I10") / 8388608, every = Get("I5049") * cycle;
            double now = (DateTime.UtcNow - gatherStart).TotalMilliseconds;
            while (gathering && (samples == 0 || every > 0 && samples * every <= now))
            {
                if (gathered.Count + gatherAddresses.Count > GatherWords) { gathering = false; break; }
                DateTime at = gatherStart.AddMilliseconds(samples * every);
                foreach (int a in gatherAddresses) gathered.Add(Word(a, at, cycle));
                samples++;
                if (every == 0) gathering = false;
            }
        }

        /// <summary>The 48-bit memory word (X half first) at the address; other memory reads 0.</summary>
        long Word(int address, DateTime at, double cycle)
        {
            if (address == 0) return ((long)((at - booted).TotalMilliseconds / cycle) & 0xFFFFFF) << 24;
            if (address >= 0x4000 && address < 0x6000) return (long)Query("M" + (address - 0x4000)) & 0xFFFFFF;
            if (address >= 0x6000 && address < 0x8000) return Float(Query("P" + (address - 0x6000)));
            if (address >= 0x8000 && address < 0xA000) return Float(Query("Q" + (address - 0x8000)));
            return 0;
        }

        /// <summary>An L word: a 36-bit two's-complement mantissa (a fraction of 2^35) and a 12-bit
        /// exponent biased by 2047.</summary>
        static long Float(double v)
        {
            if (v == 0 || double.IsNaN(v)) return 0;
            int e = (int)Math.Ceiling(Math.Log(Math.Abs(v), 2));
            while (Math.Abs(v) / Math.Pow(2, e) >= 1) e++;
            while (Math.Abs(v) / Math.Pow(2, e) < 0.5) e--;
            long m = (long)Math.Round(v / Math.Pow(2, e) * (1L << 35));
            if (m == 1L << 35) { m >>= 1; e++; }
            return (m & 0xFFFFFFFFFL) << 12 | (long)(e + 2047) & 0xFFF;
        }
    }
}
