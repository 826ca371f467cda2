/*
 * Validates the argument tokens of a CalcToolAlignment request and keeps the tool keyword and up
 * to three A, B and C values, which other code reads through the properties. CheckArguments walks
 * parallel arrays indexed by token position. argTypes says what kind each token is, and
 * argKeywords and argDoubles hold its value at that same index. It returns 0 on success or a
 * nonzero code for the first rule broken. Fields are written as the walk goes, so a rejected call
 * can leave some of them set.
 */
using System;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// The Calc Tool Alignment Command
    /// </summary>
    public class CalcToolAlignmentCommand : Command
    {
        #region Private Fields

        /// <summary>
        /// Set from the keyword that opens the first group; every later group must repeat it.
        /// </summary>
        private otherKeyType toolType;
        /// <summary>
        /// Each has flag starts false at construction and turns true when its letter is read; a
        /// second group with the same letter is refused rather than overwriting the matching val
        /// field.
        /// </summary>
        private bool hasA;
        private bool hasB;
        private bool hasC;
        private double valA;
        private double valB;
        private double valC;

        #endregion

        #region Public Properties

        public otherKeyType ToolType { get { return toolType; } set { toolType = value; } }

        public bool HasA { get { return hasA; } set { hasA = value; } }

        public bool HasB { get { return hasB; } set { hasB = value; } }

        public bool HasC { get { return hasC; } set { hasC = value; } }

        public double ValA { get { return valA; } set { valA = value; } }

        public double ValB { get { return valB; } set { valB = value; } }

        public double ValC { get { return valC; } set { valC = value; } }
        #endregion
        #region Public Methods

        /// <summary>
        /// CalcToolAlignment Command constructor
        /// </summary>
        /// <param name="tgNum">the tag number</param>
        public CalcToolAlignmentCommand(int tgNum)
            : base(tgNum, tagIdType.CommandTag, commandNameType.CalcToolAlignment)
        {
            return;
        }

        /// <summary>
        /// CalcToolAlignment destructor
        /// </summary>
        ~CalcToolAlignmentCommand()
        {
            return;
        }

        /// <summary>
        /// Check the CalcToolAlignment arguments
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
            // The tokens come as one to three groups of six, with a comma before each later group.
            // That makes 6, 13 (6+1+6) and 20 (6+1+6+1+6) the only counts accepted.
            switch (argCount)
            {
                case 6:
                case 13:
                case 20:
                {
                    // The first token must be one of the two alignment keywords of type
                    // otherKeyType; anything else yields 23 before any group is read.
                    if ((argTypes[0] != argItemType.ARGKEYWORD ||
                         ((argKeywords[0].Item1 != (int)otherKeyType.CALC_STYLUS_ALIGNMENT &&
                           argKeywords[0].Item1 != (int)otherKeyType.CALC_TOOL_ALIGNMENT) ||
                          argKeywords[0].Item2 != typeof (otherKeyType))))
                    {
                        return 23;
                    }
                    toolType = (otherKeyType) (argKeywords[0]).Item1;
                    // Group layout at offset i is keyword, dot, letter keyword, open paren,
                    // number, close paren; the number's value is read from argDoubles at i + 4.
                    for (int i = 0; i < argCount; i += 7)
                    {
                        // Every group must repeat the first group's keyword, so mixing the two
                        // alignment keywords in one request returns 14.
                        if (argTypes[i] != argItemType.ARGKEYWORD || argKeywords[i].Item1 != (int)toolType ||
                            argKeywords[i].Item2 != typeof (otherKeyType) || argTypes[i + 1] != argItemType.ARGDOT ||
                            argTypes[i + 2] != argItemType.ARGKEYWORD ||
                            argKeywords[i + 2].Item2 != typeof (targetPosType) ||
                            argTypes[i + 3] != argItemType.ARGPARENOPN || argTypes[i + 4] != argItemType.ARGDOUBLE ||
                            argTypes[i + 5] != argItemType.ARGPARENCLS)
                        {
                            return 14;
                        }
                        // A repeated letter gives its own code (76 for A, 77 for B, 30 for C); any
                        // other targetPosType value gives 23.
                        switch ((targetPosType) (argKeywords[i + 2]).Item1)
                        {
                            case targetPosType.A:
                            {
                                if (hasA)
                                    return 76;
                                hasA = true;
                                valA = argDoubles[i + 4];
                                break;
                            }
                            case targetPosType.B:
                            {
                                if (hasB)
                                    return 77;
                                hasB = true;
                                valB = argDoubles[i + 4];
                                break;
                            }
                            case targetPosType.C:
                            {
                                if (hasC)
                                    return 30;
                                hasC = true;
                                valC = argDoubles[i + 4];
                                break;
                            }
                            default:
                            {
                                return 23;
                            }
                        }
                        // Stops once the group just read ends on the last token. With 13 tokens, i
                        // = 0 gives 5 < 12, so a comma is required at index 6; then i = 7 gives 12
                        // >= 12 and the loop ends.
                        if (i + 5 >= argCount - 1)
                        {
                            break;
                        }
                        if (argTypes[i + 6] != argItemType.ARGCOMMA)
                        {
                            return 14;
                        }
                    }
                    return 0;
                }
                default:
                {
                    return 14;
                }
            }
        }
        #endregion
    }
}
