/*
 * Validates the argument tokens of a LockPosition request, which names one or more axes, and
 * records which axes were named in five flags. CheckArguments walks the tokens four at a time,
 * checking each axis entry and the comma after it. It sets the flag for each axis as it goes, so a
 * rejected call can leave some flags set.
 */
using System;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// The Lock Position Command
    /// </summary>
    public class LockPositionCommand : Command
    {
        #region Private Fields

        /// <summary>
        /// Each flag starts false at construction and is set only by CheckArguments; naming an axis
        /// a second time is refused with 72 instead of being ignored.
        /// </summary>
        private bool hasXFR;
        private bool hasYFR;
        private bool hasZFR;
        private bool hasRFR;
        private bool hasPFR;

        #endregion
        #region Public Properties

        public bool HasXFR { get { return hasXFR; } set { hasXFR = value; } }

        public bool HasYFR { get { return hasYFR; } set { hasYFR = value; } }

        public bool HasZFR { get { return hasZFR; } set { hasZFR = value; } }

        public bool HasRFR { get { return hasRFR; } set { hasRFR = value; } }

        public bool HasPFR { get { return hasPFR; } set { hasPFR = value; } }
        #endregion
        #region Public Methods

        /// <summary>
        /// LockPosition Command constructor
        /// </summary>
        /// <param name="tgNum">the tag number</param>
        public LockPositionCommand(int tgNum)
            : base(tgNum, tagIdType.CommandTag, commandNameType.LockPosition)
        {
            return;
        }

        /// <summary>
        /// LockPosition destructor
        /// </summary>
        ~LockPositionCommand()
        {
            return;
        }

        /// <summary>
        /// Check the LockPosition arguments
        /// </summary>
        /// <param name="argCount">the number os arguments</param>
        /// <param name="argDoubles">the array of doubles</param>
        /// <param name="argKeywords">the array of keywords</param>
        /// <param name="argSize">the array size</param>
        /// <param name="argStrings">the arrat of strings</param>
        /// <param name="argTypes">the array of types</param>
        public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize,
                                           string[] argStrings, argItemType[] argTypes)
        {
            // An empty argument list returns 75, so at least one axis must be named.
            if (argCount == 0)
            {
                return 75;
            }
            // Each entry is an axis keyword, open paren and close paren, then a comma unless it is
            // the last. Two axes such as XFR and ZFR make 3 + 1 + 3 = 7 tokens.
            for (int i = 0; i < argCount; i += 4)
            {
                if (argTypes[i] != argItemType.ARGKEYWORD || argKeywords[i].Item2 != typeof(lockAxesType))
                {
                    return 14;
                }
                // Any lockAxesType value other than the five listed returns 14.
                switch ((lockAxesType)(argKeywords[i]).Item1)
                {
                    case lockAxesType.XFR:
                    {
                        if (hasXFR)
                            return 72;
                        hasXFR = true;
                        break;
                    }
                    case lockAxesType.YFR:
                    {
                        if (hasYFR)
                            return 72;
                        hasYFR = true;
                        break;
                    }
                    case lockAxesType.ZFR:
                    {

                        if (hasZFR)
                            return 72;
                        hasZFR = true;
                        break;
                    }
                    case lockAxesType.RFR:
                    {
                        if (hasRFR)
                            return 72;
                        hasRFR = true;
                        break;
                    }
                    case lockAxesType.PFR:
                    {
                        if (hasPFR)
                            return 72;
                        hasPFR = true;
                        break;
                    }
                    default:
                    {
                        return 14;
                    }
                }
                // The axis keyword must be followed by an empty pair of parens; anything else
                // returns 9.
                if (argTypes[i + 1] != argItemType.ARGPARENOPN || argTypes[i + 2] != argItemType.ARGPARENCLS)
                {
                    return 9;
                }
                // The comma is needed only when more tokens follow. For 7 tokens, i = 0 needs a
                // comma at index 3, while i = 4 gives i + 3 = 7 and needs none.
                if (i + 3 != argCount && argTypes[i + 3] != argItemType.ARGCOMMA)
                {
                    return 16;
                }

            }
            return 0;
        }
        #endregion
    }
}
