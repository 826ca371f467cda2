/*
 * Validates the argument list of an alignment command and, on success, copies one direction
 * vector, and optionally a second, into fields exposed as I1–K1 and I2–K2. CheckArguments returns
 * 0 when the list is accepted and 14 when its length or item types do not match, so callers should
 * read the properties only after a 0 result.
 */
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
        public double I1 { get { return i1; } set { i1 = value; } }
        public double J1 { get { return j1; } set { j1 = value; } }
        public double K1 { get { return k1; } set { k1 = value; } }
        public bool HasOrientationVector { get { return hasOrientationVector; } set { hasOrientationVector = value; } }
        public double I2 { get { return i2; } set { i2 = value; } }
        public double J2 { get { return j2; } set { j2 = value; } }
        public double K2 { get { return k2; } set { k2 = value; } }

        public AlignmentCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.Alignment)
        {
        }
        ~AlignmentCommand()
        {
        }
        /// <summary>
        /// Only 7 or 13 items are accepted. Values come from the odd positions: 7 items yield the
        /// triple at 1, 3 and 5, and 13 items add the triple at 7, 9 and 11.
        /// </summary>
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
                    // Cleared on each accepted call. i2, j2 and k2 are written only in the 13-item
                    // case, so they hold meaning only while this flag is true.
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
