/*
 * Validates a scan-unknown density command of three keyword groups and stores their values in
 * Distance, Angle and AngleBaseLength. CheckArguments returns 0 on success and 14 on any mismatch.
 */
using Vallerix.Diagnostics;

namespace Vallerix.Cmm.Server.Interface
{
    public class ScanUnknownDensityCommand : Command
    {
        double distance;
        double angle;
        double angleBaseLength;
        public double Distance { get; set; }
        public double Angle { get; set; }
        public double AngleBaseLength { get; set; }

        public ScanUnknownDensityCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.ScanUnknownDensity)
        {
        }
        ~ScanUnknownDensityCommand()
        {
        }
        public override int CheckArguments(int argCount, double[] argDoubles, System.Tuple<int, System.Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
        {
            int[] expectedQualities = { 11, 69, 70 };
            // Three groups of keyword, parentheses and number joined by blanks give 3 × 5 − 1 = 14
            // items, keyed in the order of expectedQualities.
            if (argCount != 14)
            {
                return 14;
            }
            int index = 0;
            for (int i = 0; i < argCount; i += 5)
            {
                if (argTypes[i] != argItemType.ARGKEYWORD || argKeywords[i].Item2 != typeof(otherKeyType) || argKeywords[i].Item1 != expectedQualities[index] || argTypes[i + 1] != (argItemType.ARGPARENOPN) || argTypes[i + 2] != (argItemType.ARGDOUBLE) || argTypes[i + 3] != argItemType.ARGPARENCLS)
                {
                    return 14;
                }
                // At i = 10, 13 is not below 13, so the last group needs no trailing blank.
                if (i + 3 < argCount - 1 && argTypes[i + 4] != argItemType.ARGBLANK)
                {
                    return 14;
                }
                index++;
            }
            // The numbers sit at indices 2, 7 and 12.
            Distance = argDoubles[2];
            Angle = argDoubles[7];
            AngleBaseLength = argDoubles[12];
            return 0;
        }
    }
}
