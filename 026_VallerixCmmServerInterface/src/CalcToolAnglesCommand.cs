/*
 * Validates the sixteen argument tokens of a CalcToolAngles request and stores the tool keyword
 * and two triples of numbers, which other code reads through the properties. CheckArguments checks
 * the fixed frame of the request first, then the six numbers with their separators. It writes the
 * fields only after every check has passed, so a rejected call leaves earlier values in place.
 */
using System;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// The Calc Tool Angles Command
    /// </summary>
    public class CalcToolAnglesCommand : Command
    {
        #region Private Fields

        /// <summary>
        /// Taken from the first token, whose value is not limited beyond being an otherKeyType
        /// keyword.
        /// </summary>
        private otherKeyType toolType;
        private double i1;
        private double i2;
        private double j1;
        private double j2;
        private double k1;
        private double k2;

        #endregion
        #region Public Properties

        public otherKeyType ToolType { get { return toolType; } set { toolType = value; } }

        public double I1 { get { return i1; } set { i1 = value; } }

        public double I2 { get { return i2; } set { i2 = value; } }

        public double J1 { get { return j1; } set { j1 = value; } }

        public double J2 { get { return j2; } set { j2 = value; } }

        public double K1 { get { return k1; } set { k1 = value; } }

        public double K2 { get { return k2; } set { k2 = value; } }
        #endregion
        #region Public Methods

        /// <summary>
        /// CalcToolAngles Command constructor
        /// </summary>
        /// <param name="tgNum">the tag number</param>
        public CalcToolAnglesCommand(int tgNum)
            : base(tgNum, tagIdType.CommandTag, commandNameType.CalcToolAngles)
        {
            return;
        }

        /// <summary>
        /// CalcToolAngles destructor
        /// </summary>
        ~CalcToolAnglesCommand()
        {
            return;
        }

        /// <summary>
        /// Check the CalcToolAngles arguments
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
            // The layout is keyword, dot, angles keyword, open paren, six numbers split by five
            // commas, and close paren: 4 + 11 + 1 = 16 tokens.
            if (argCount != 16)
                return 14;

            if (argTypes[0] != argItemType.ARGKEYWORD || argKeywords[0].Item2 != typeof (otherKeyType) ||
                argTypes[1] != argItemType.ARGDOT || argTypes[2] != argItemType.ARGKEYWORD ||
                argKeywords[2].Item1 != (int)otherKeyType.CALC_TOOL_ANGLES ||
                argKeywords[2].Item2 != typeof (otherKeyType) || argTypes[3] != argItemType.ARGPARENOPN ||
                argTypes[argCount - 1] != argItemType.ARGPARENCLS)
            {
                return 14;
            }
            // Numbers sit at even indices 4 to 14, with a separator at the odd index after each. A
            // non-number returns 4 and a wrong separator returns 14.
            for (int i = 4; i <= 14; i += 2)
            {
                if (argTypes[i] != argItemType.ARGDOUBLE)
                    return 4;
                if (i < 14 && argTypes[i + 1] != argItemType.ARGCOMMA)
                    return 14;
                if (i == 14 && argTypes[i + 1] != argItemType.ARGPARENCLS)
                    return 14;
            }
            toolType = (otherKeyType)argKeywords[0].Item1;
            // The numbers are read in the order I1, J1, K1, I2, J2, K2, which is not the order in
            // which the fields are declared.
            i1 = argDoubles[4];
            j1 = argDoubles[6];
            k1 = argDoubles[8];
            i2 = argDoubles[10];
            j2 = argDoubles[12];
            k2 = argDoubles[14];
            return 0;
        }
        #endregion
    }
}
