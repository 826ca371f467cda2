/*
 * Checks that the command carries a single number that is either 0 or 1.
 */
using Vallerix.Diagnostics;

namespace Vallerix.Cmm.Server.Interface
{
    public class UseSmallestAngleToAlignToolCommand : Command
    {
        bool enable;
        public bool Enable { get; set; }

        public UseSmallestAngleToAlignToolCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.UseSmallestAngleToAlignTool)
        {
        }
        ~UseSmallestAngleToAlignToolCommand()
        {
        }
        public override int CheckArguments(int argCount, double[] argDoubles, System.Tuple<int, System.Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
        {
            // A wrong item count returns 40. A single item that is not a number, or a number other
            // than 0 or 1, returns 78, and success returns 0.
            if (argCount != 1)
            {
                return 40;
            }
            if (argTypes[0] != argItemType.ARGDOUBLE || (argDoubles[0] != 1.0 && argDoubles[0] != 0.0))
            {
                return 78;
            }
            return 0;
        }
    }
}
