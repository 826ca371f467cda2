/*
 * Validates the argument list of the locked variant of self-centering point measurement, using the
 * same group layout as the unlocked command: a targetPosType keyword, an empty pair of parentheses
 * and a blank between groups. Here the public Has properties read the private flags directly, so a
 * flag set during checking is visible at once. CheckArguments returns 0 on success, 14 for a
 * malformed list, 23 for an unmatched keyword, and 61, 64, 66 or 36 for a repeated X, Y, Z or IJK.
 */
using Vallerix.Diagnostics;

namespace Vallerix.Cmm.Server.Interface
{
    public class PtMeasSelfCenterLockedCommand : Command
    {

        /// <summary>
        /// Flags start false on a new instance and are not cleared by CheckArguments, so a second
        /// call on the same instance sees the keywords of the first.
        /// </summary>
        bool hasX;
        bool hasY;
        bool hasZ;
        bool hasIJK;
        bool hasLMN;

        public bool HasX { get { return hasX; } set { hasX = value; } }
        public bool HasY { get { return hasY; } set { hasY = value; } }
        public bool HasZ { get { return hasZ; } set { hasZ = value; } }
        public bool HasIJK { get { return hasIJK; } set { hasIJK = value; } }
        public bool HasLMN { get { return hasLMN; } set { hasLMN = value; } }

        public PtMeasSelfCenterLockedCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.PtMeasSelfCenterLocked)
        {
        }
        ~PtMeasSelfCenterLockedCommand()
        {
        }
        public override int CheckArguments(int argCount, double[] argDoubles, System.Tuple<int, System.Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
        {
            switch (argCount)
            {
                // Lengths follow 4n − 1 for one to five groups; 19 is the five-group case.
                case 3:
                case 7:
                case 11:
                case 15:
                case 19:
                    for (int i = 0; i < argCount; i += 4)
                    {
                        if (argTypes[i] != argItemType.ARGKEYWORD || argKeywords[i].Item2 != typeof(targetPosType) || argTypes[i + 1] != argItemType.ARGPARENOPN || argTypes[i + 2] != (argItemType.ARGPARENCLS))
                        {
                            return 14;
                        }
                        // Only X, Y, Z and IJK have a case. Any other targetPosType value falls to
                        // default and returns 23.
                        switch ((targetPosType)argKeywords[i].Item1)
                        {
                            case targetPosType.X:
                                if (hasX)
                                {
                                    return 61;
                                }
                                hasX = true;
                                break;
                            case targetPosType.Y:
                                if (hasY)
                                {
                                    return 64;
                                }
                                hasY = true;
                                break;
                            case targetPosType.Z:
                                if (hasZ)
                                {
                                    return 66;
                                }
                                hasZ = true;
                                break;
                            case targetPosType.IJK:
                                if (hasIJK)
                                {
                                    return 36;
                                }
                                hasIJK = true;
                                break;
                            default:
                                return 23;
                        }
                        // Stops after the last group, whose trailing blank is absent. With 3
                        // items, for example, i = 0 gives 2 ≥ 2 and the loop ends without reading
                        // index 3.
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
