using System;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// The Enable Rotary Table Var Csy Command
    /// </summary>
    public class EnableRotaryTableVarCsyCommand : Command
    {
        #region Private Fields

        private bool ena;
        #endregion
        #region Public Properties

        public bool Ena { get { return ena; } set { ena = value; } }
        #endregion
        #region Public Methods

        /// <summary>
        /// EnableRotaryTableVarCsy Command constructor
        /// </summary>
        /// <param name="tgNum">the tag number</param>
        public EnableRotaryTableVarCsyCommand(int tgNum)
            : base(tgNum, tagIdType.CommandTag, commandNameType.EnableRotaryTableVarCsy)
        {
            return;
        }

        /// <summary>
        /// EnableRotaryTableVarCsy destructor
        /// </summary>
        ~EnableRotaryTableVarCsyCommand()
        {
            return;
        }

        /// <summary>
        /// Check the EnableRotaryTableVarCsy arguments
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
            // Needs exactly one argument, otherwise code 40.
            if (argCount != 1)
            {
                return 40;
            }
            // Only the exact doubles 0 and 1 are accepted; 0.5 or a non-double gives code 78.
            if (argTypes[0] != argItemType.ARGDOUBLE || (argDoubles[0] != 0.0 && argDoubles[0] != 1.0))
            {
                return 78;
            }

            // 0 disables and 1 enables.
            ena = (argDoubles[0] == 0.0 ? false : true);
            return 0;
        }
        #endregion
    }
}
