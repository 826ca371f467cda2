/*
 * Validates the argument list of a self-centering point measurement: one to four targetPosType
 * keywords, each written as a keyword followed by an empty pair of parentheses, with a blank
 * between groups. Each keyword found sets a private flag that is mirrored into the public Has
 * properties. CheckArguments returns 0 on success, 14 for a malformed list, 23 for an unsupported
 * keyword and a keyword-specific code for a repeated one.
 */
using Vallerix.Diagnostics;

namespace Vallerix.Cmm.Server.Interface
{
    public class PtMeasSelfCenterCommand : Command
    {
        /// <summary>
        /// Private flags used for duplicate detection. They start false on a new instance and are
        /// not cleared by CheckArguments.
        /// </summary>
        bool hasX;
        bool hasY;
        bool hasZ;
        bool hasIJK;

        public bool HasX { get; set; }
        public bool HasY { get; set; }
        public bool HasZ { get; set; }
        public bool HasIJK { get; set; }

        public PtMeasSelfCenterCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.PtMeasSelfCenter)
        {
        }
        ~PtMeasSelfCenterCommand()
        {
        }
        public override int CheckArguments(int argCount, double[] argDoubles, System.Tuple<int, System.Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
        {
            switch (argCount)
            {
                // Each group takes four items and the last drops its trailing blank, so valid
                // lengths are 4n − 1: 3, 7, 11 or 15 for one to four groups.
                case 3:
                case 7:
                case 11:
                case 15:
                    for (int i = 0; i < argCount; i += 4)
                    {
                        if (argTypes[i] != argItemType.ARGKEYWORD || argKeywords[i].Item2 != typeof(targetPosType) || argTypes[i + 1] != argItemType.ARGPARENOPN || argTypes[i + 2] != (argItemType.ARGPARENCLS))
                        {
                            return 14;
                        }
                        switch ((targetPosType)argKeywords[i].Item1)
                        {
                            case targetPosType.X:
                                if (hasX)
                                {
                                    return 61;
                                }
                                hasX = HasX = true;
                                break;
                            case targetPosType.Y:
                                if (hasY)
                                {
                                    return 64;
                                }
                                hasY = HasY = true;
                                break;
                            case targetPosType.Z:
                                if (hasZ)
                                {
                                    return 66;
                                }
                                hasZ = HasZ = true;
                                break;
                            case targetPosType.IJK:
                                if (hasIJK)
                                {
                                    return 36;
                                }
                                hasIJK = HasIJK = true;
                                break;
                            default:
                                return 23;
                        }
                        // True only on the last group. With 7 items, i = 0 gives 2 ≥ 6, which is
                        // false, and the blank at 3 is checked; then i = 4 gives 6 ≥ 6 and the
                        // loop ends.
                        if (i + 2 >= argCount - 1)
                        {
                            break;
                        }
                        if (argTypes[i + 3] != argItemType.ARGBLANK)
                        {
                            return 14;
                        }
                    }
                    break;
                default:
                    return 14;
            }
            return 0;
        }
    }
}
