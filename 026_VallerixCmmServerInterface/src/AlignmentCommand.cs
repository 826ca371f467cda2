using Vallerix.Diagnostics;

namespace Vallerix.Cmm.Server.Interface
{
    public class AlignmentCommand : Command
    {
        double i1;
        double j1;
        double k1;
        bool hasOrientationVector;
        double i2;
        double j2;
        double k2;
        public double I1 { get; set; }
        public double J1 { get; set; }
        public double K1 { get; set; }
        public bool HasOrientationVector { get; set; }
        public double I2 { get; set; }
        public double J2 { get; set; }
        public double K2 { get; set; }

        public AlignmentCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.Alignment)
        {
        }
        ~AlignmentCommand()
        {
        }
        public override int CheckArguments(int argCount, double[] argDoubles, System.Tuple<int, System.Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
        {
            switch (argCount)
            {
                case 7:
                case 13:
                    bool typesOK = CheckSimplePattern(argTypes, 0, argCount - 1, true, argItemType.ARGDOUBLE);
                    if (!typesOK)
                    {
                        return 14;
                    }
                    i1 = argDoubles[1];
                    j1 = argDoubles[3];
                    k1 = argDoubles[5];
                    hasOrientationVector = false;
                    if (argCount == 13) 
                    {
                        hasOrientationVector = true;
                        i2 = argDoubles[7];
                        j2 = argDoubles[9];
                        k2 = argDoubles[11];
                    }
                    break;
                default:
                    return 14;
            }
            return 0;
        }
    }
}
