// PLC programs of the controller stand-in, as the driver's triggered gather sends and runs them
// (030 DataGathering with its resource gather_trigger_mode.txt): OPEN PLC n, CLEAR, the program
// lines, CLOSE; ";" starts a comment. A kept line "IF (variable comparator number) CMD"command"
// ENDIF" runs while its PLC is enabled (ENABLE/DISABLE PLC n, Motors.cs): the PLCs are scanned
// before each request, and a line whose condition has turned true since the last scan issues its
// command (GATHER, ENDGATHER) as if it had come from the host.
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace PmacController
{
    public partial class PmacController
    {
        static readonly Regex OpenPlc = new Regex(@"^OPEN\s+PLC\s*(\d+)", RegexOptions.IgnoreCase);
        static readonly Regex PlcLine = new Regex(@"^IF\s*\(\s*([IPQM]\d+)\s*(!?[<>=])\s*(-?[\d.]+)\s*\)\s*CMD""([^""]*)""\s*ENDIF$", RegexOptions.IgnoreCase);
        readonly Dictionary<int, List<string>> plcs = new Dictionary<int, List<string>>();
        readonly HashSet<string> plcLinesTrue = new HashSet<string>(); // "n:line" whose condition held at the last scan
        int openPlc = -1;  // the PLC buffer open for entry

        /// <summary>The buffer command or program line at s[i]; false leaves the text to the other
        /// commands.</summary>
        bool PlcCommand(string s, ref int i)
        {
            string rest = s.Substring(i).Trim(' ', '\t', '\0');
            Match open = OpenPlc.Match(rest);
            if (rest.StartsWith(";"))
                i = s.Length;
            else if (open.Success)
            {
                openPlc = int.Parse(open.Groups[1].Value, Inv);
                if (!plcs.ContainsKey(openPlc)) plcs[openPlc] = new List<string>();
                i += open.Length;
            }
            else if (rest.StartsWith("CLOSE", StringComparison.OrdinalIgnoreCase))
            {
                openPlc = -1;
                i += 5;
            }
            else if (openPlc >= 0 && rest.StartsWith("CLEAR", StringComparison.OrdinalIgnoreCase))
            {
                plcs[openPlc].Clear();
                i += 5;
            }
            else if (openPlc >= 0 && PlcLine.IsMatch(rest))
            {
                plcs[openPlc].Add(rest);
                i = s.Length;
            }
            else return false;
            return true;
        }

        /// <summary>One scan of the enabled PLCs.</summary>
        void ScanPlcs()
        {
            foreach (KeyValuePair<int, List<string>> plc in plcs)
                foreach (string line in plc.Value)
                {
                    Match m = PlcLine.Match(line);
                    double a = Query(m.Groups[1].Value.ToUpperInvariant()), b = double.Parse(m.Groups[3].Value, Inv);
                    string op = m.Groups[2].Value;
                    bool holds = plcsEnabled.Contains(plc.Key) && (op.EndsWith("=") ? a == b : op.EndsWith("<") ? a < b : a > b) != op.StartsWith("!");
                    if (!holds) plcLinesTrue.Remove(plc.Key + ":" + line);
                    else if (plcLinesTrue.Add(plc.Key + ":" + line))
                    {
                        if (Verbose) Console.WriteLine("PLC " + plc.Key + ": " + m.Groups[4].Value);
                        Execute(m.Groups[4].Value);
                    }
                }
        }
    }
}
