/*
 * Validates a two-number scan-on-curve hint, a deviation and a minimum radius of curvature
 * separated by a blank, and stores both; any other shape returns 14.
 */
using Vallerix.Diagnostics;

namespace Vallerix.Cmm.Server.Interface
{
    public class ScanOnCurveHintCommand : Command
    {
        double deviation;
        double minRadiusOfCurvature;
        public double Deviation { get { return deviation; } set { deviation = value; } }
        public double MinRadiusOfCurvature { get { return minRadiusOfCurvature; } set { minRadiusOfCurvature = value; } }

        public ScanOnCurveHintCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.ScanOnCurveHint)
        {
        }
        ~ScanOnCurveHintCommand()
        {
        }
        public override int CheckArguments(int argCount, double[] argDoubles, System.Tuple<int, System.Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
        {
            // Only the radius is range-checked, and a negative value is refused. Any deviation is
            // accepted, and so is a NaN radius, which is not below 0.0.
            if (argCount != 3 || argTypes[0] != argItemType.ARGDOUBLE || argTypes[1] != argItemType.ARGBLANK || argTypes[2] != argItemType.ARGDOUBLE || argDoubles[2] < 0.0)
            {
                return 14;
            }
            deviation = argDoubles[0];
            minRadiusOfCurvature = argDoubles[2];
            return 0;
        }
    }
}
