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
        public double Cx { get; set; }
        public double Cy { get; set; }
        public double Cz { get; set; }
        public double Sx { get; set; }
        public double Sy { get; set; }
        public double Sz { get; set; }
        public double I { get; set; }
        public double J { get; set; }
        public double K { get; set; }
        public double Delta { get; set; }
        public double Sfa { get; set; }
        public double StepW { get; set; }
        public double Pitch { get; set; }

        public ScanOnHelixCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.ScanOnHelix)
        {
        }
        ~ScanOnHelixCommand()
        {
        }
        public override int CheckArguments(int argCount, double[] argDoubles, System.Tuple<int, System.Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
        {
            if (argCount != 27)
            {
                return 14;
            }
            bool keyDoubleSeq = CheckSimplePattern(argTypes, 0, argCount - 1, true, argItemType.ARGDOUBLE);
            if (!keyDoubleSeq)
            {
                return 14;
            }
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
