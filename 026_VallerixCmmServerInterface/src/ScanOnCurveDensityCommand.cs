/*
 * Validates a scan-on-curve density command of exactly four keyword groups in fixed order. Their
 * values are stored as distance, angle, angle base length and an at-nominals flag. CheckArguments
 * returns 0 on success, 14 for any layout mismatch and 78 when the last value is neither 0 nor 1.
 */
using Vallerix.Diagnostics;

namespace Vallerix.Cmm.Server.Interface
{
    public class ScanOnCurveDensityCommand : Command
    {
        double distance;
        double angle;
        double angleBaseLength;
        bool atNominals;
        public double Distance { get { return distance; } set { distance = value; } }
        public double Angle { get { return angle; } set { angle = value; } }
        public double AngleBaseLength { get { return angleBaseLength; } set { angleBaseLength = value; } }
        public bool AtNominals { get { return atNominals; } set { atNominals = value; } }

        public ScanOnCurveDensityCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.ScanOnCurveDensity)
        {
        }
        ~ScanOnCurveDensityCommand()
        {
        }
        public override int CheckArguments(int argCount, double[] argDoubles, System.Tuple<int, System.Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
        {
            // otherKeyType values the four groups must carry, in this order.
            int[] expectedQualities = { 11, 69, 70, 71 };
            // Four groups of keyword, opening parenthesis, number and closing parenthesis,
            // separated by blanks, give 4 × 5 − 1 = 19 items.
            if (argCount != 19)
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
                // The last group, at i = 15, needs no trailing blank because 18 is not below 18.
                if (i + 3 < argCount - 1 && argTypes[i + 4] != argItemType.ARGBLANK)
                {
                    return 14;
                }
                index++;
            }

            // Each group's number is two items after its keyword, at indices 2, 7, 12 and 17.
            distance = argDoubles[2];
            angle = argDoubles[7];
            angleBaseLength = argDoubles[12];
            if (!(argDoubles[17] == 1.0 || argDoubles[17] == 0.0))
            {
                return 78;
            }
            if (argDoubles[17] == 1.0)
            {
                atNominals = true;
            }
            else
            {
                atNominals = false;
            }
            return 0;
        }
    }
}
