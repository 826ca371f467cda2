// Motors, coordinate systems and PLCs of the controller stand-in: the on-line commands that the
// support tools send around their moves (082 report pages, 091 wizard): control characters,
// &n (coordinate system), #n (motor) with -> (axis definition), ? (status), K (kill) and J/
// (closed loop), a motor list's V/F reports (velocity, following error), UNDEFINE, A (abort),
// %n (feed rate), ENABLE/DISABLE PLC n (ENAPLC/DISPLC).
// Motion programs are not kept: B of a program that was never sent is an error, as on the board.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace PmacController
{
    public partial class PmacController
    {
        int cs = 1; // the addressed coordinate system
        readonly Dictionary<string, string> axisDefinitions = new Dictionary<string, string>(); // "&cs#motor" -> "10000X"
        readonly Dictionary<int, double> feedRate = new Dictionary<int, double>();
        readonly HashSet<int> killed = new HashSet<int>(), plcsEnabled = new HashSet<int>();

        /// <summary>The on-line command at s[i], if it is one of these; false leaves the text to
        /// the other commands.</summary>
        bool MotorCommand(string s, ref int i, StringBuilder answer)
        {
            char c = s[i];
            if (c < ' ' && !char.IsWhiteSpace(c) && c != '\0')
            {
                // ^A aborts every program and move; moves here end at once, so nothing is left
                i++;
                return true;
            }
            string rest = s.Substring(i).ToUpperInvariant();
            int n;
            if ((c == '&' || c == '#') && Digits(s, i + 1, out n))
            {
                i += 1 + n.ToString(CultureInfo.InvariantCulture).Length;
                if (c == '&')
                {
                    cs = n;
                    // &nA aborts the coordinate system's program and move, which ended already
                    if (i < s.Length && char.ToUpperInvariant(s[i]) == 'A' && (i + 1 == s.Length || !char.IsLetter(s[i + 1]) || char.ToUpperInvariant(s[i + 1]) == 'B')) i++;
                    return true;
                }
                // a motor list (#1..4,6,9..12) reports each listed motor's velocity (V) or following
                // error (F), one line in the list's order; the motors stand where their last move
                // ended at once, so both are 0
                var motors = new List<int> { n };
                int to;
                while (i + 1 < s.Length && (s[i] == ',' || s[i] == '.' && s[i + 1] == '.') && Digits(s, i + (s[i] == ',' ? 1 : 2), out to))
                {
                    for (int m = s[i] == ',' ? to : n + 1; m <= to; m++) motors.Add(m);
                    i += (s[i] == ',' ? 1 : 2) + to.ToString(CultureInfo.InvariantCulture).Length;
                    n = to;
                }
                if (i < s.Length && "VvFf".IndexOf(s[i]) >= 0)
                {
                    i++;
                    answer.Append(string.Join(" ", motors.ConvertAll(m => "0"))).Append('\r');
                    return true;
                }
                n = motors[0];
                string key = "&" + cs + "#" + n;
                if (s.Substring(i).StartsWith("->"))
                {
                    int from = i += 2;
                    while (i < s.Length && !char.IsWhiteSpace(s[i]) && s[i] != '#' && s[i] != '&') i++;
                    string d;
                    if (i > from) axisDefinitions[key] = s.Substring(from, i - from).ToUpperInvariant();
                    else answer.Append(axisDefinitions.TryGetValue(key, out d) ? d : "0").Append('\r');
                }
                else if (i < s.Length && s[i] == '?')
                {
                    // X word bit 23: motor activated (Ixx00), bit 19: amplifier enabled; the
                    // following error, amplifier fault and phasing bits of the Y word stay 0
                    i++;
                    bool active = Get("I" + n + "00") == 1;
                    long status = (active ? 1L << 47 : 0) | (active && !killed.Contains(n) ? 1L << 43 : 0);
                    answer.Append(status.ToString("X12")).Append('\r');
                }
                else if (i < s.Length && char.ToUpperInvariant(s[i]) == 'K') { i++; killed.Add(n); }
                else if (s.Substring(i).StartsWith("J/", StringComparison.OrdinalIgnoreCase)) { i += 2; killed.Remove(n); }
                return true;
            }
            if (rest.StartsWith("UNDEFINE"))
            {
                i += 8;
                foreach (string key in new List<string>(axisDefinitions.Keys))
                    if (key.StartsWith("&" + cs + "#")) axisDefinitions.Remove(key);
                return true;
            }
            if (c == '%' && Digits(s, i + 1, out n))
            {
                i += 1 + n.ToString(CultureInfo.InvariantCulture).Length;
                feedRate[cs] = n;
                return true;
            }
            foreach (string on in new[] { "ENABLE PLC", "DISABLE PLC", "ENAPLC", "DISPLC" })
            {
                int p = on.Length;
                while (i + p < s.Length && s[i + p] == ' ') p++;
                if (rest.StartsWith(on) && Digits(s, i + p, out n))
                {
                    i += p + n.ToString(CultureInfo.InvariantCulture).Length;
                    if (on[0] == 'E') plcsEnabled.Add(n); else plcsEnabled.Remove(n);
                    return true;
                }
            }
            return false;
        }

        static bool Digits(string s, int at, out int n)
        {
            int end = at;
            while (end < s.Length && char.IsDigit(s[end])) end++;
            n = end > at ? int.Parse(s.Substring(at, end - at), CultureInfo.InvariantCulture) : 0;
            return end > at;
        }
    }
}
