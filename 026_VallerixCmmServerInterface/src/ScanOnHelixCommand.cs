/*
 * Validates a scan-on-helix command with a fixed list of thirteen numbers and stores them, in
 * order, as Cx–Cz, Sx–Sz, I–K, Delta, Sfa, StepW and Pitch. CheckArguments returns 0 on success
 * and 14 when the item count or the item pattern does not match.
 */
using Vallerix.Diagnostics;

namespace Vallerix.Cmm.Server.Interface
{
    public class ScanOnHelixCommand : Command
    {
        double cx;
        double cy;
        double cz;
        double sx;
        double sy;
        double sz;
        double i;
        double j;
        double k;
        double delta;
        double sfa;
        double stepW;
        double pitch;
        public double Cx { get { return cx; } set { cx = value; } }
        public double Cy { get { return cy; } set { cy = value; } }
        public double Cz { get { return cz; } set { cz = value; } }
        public double Sx { get { return sx; } set { sx = value; } }
        public double Sy { get { return sy; } set { sy = value; } }
        public double Sz { get { return sz; } set { sz = value; } }
        public double I { get { return i; } set { i = value; } }
        public double J { get { return j; } set { j = value; } }
        public double K { get { return k; } set { k = value; } }
        public double Delta { get { return delta; } set { delta = value; } }
        public double Sfa { get { return sfa; } set { sfa = value; } }
        public double StepW { get { return stepW; } set { stepW = value; } }
        public double Pitch { get { return pitch; } set { pitch = value; } }

        public ScanOnHelixCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.ScanOnHelix)
        {
        }
        ~ScanOnHelixCommand()
        {
        }
        public override int CheckArguments(int argCount, double[] argDoubles, System.Tuple<int, System.Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
        {
            // Thirteen values at the odd indices 1 to 25, with the other items around them, make
            // 27 items. Any other count is refused before the pattern is checked.
            if (argCount != 27)
            {
                return 14;
            }
            bool keyDoubleSeq = CheckSimplePattern(argTypes, 0, argCount - 1, true, argItemType.ARGDOUBLE);
            if (!keyDoubleSeq)
            {
                return 14;
            }
            // Each value is read two items after the previous one, so the n-th value, counting
            // from 0, is at index 2n + 1; pitch, the last, is at 25.
            cx = argDoubles[1];
            cy = argDoubles[3];
            cz = argDoubles[5];
            sx = argDoubles[7];
            sy = argDoubles[9];
            sz = argDoubles[11];
            i = argDoubles[13];
            j = argDoubles[15];
            k = argDoubles[17];
            delta = argDoubles[19];
            sfa = argDoubles[21];
            stepW = argDoubles[23];
            pitch = argDoubles[25];
            return 0;
        }
    }
}
