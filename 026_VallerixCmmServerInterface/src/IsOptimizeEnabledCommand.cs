using System;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// The Is Optimize Enabled Command
    /// </summary>
    public class IsOptimizeEnabledCommand : Command
    {
        #region Public Methods

        /// <summary>
        /// IsOptimizeEnabled Command constructor
        /// </summary>
        /// <param name="tgNum">the tag number</param>
        public IsOptimizeEnabledCommand(int tgNum)
            : base(tgNum, tagIdType.CommandTag, commandNameType.IsOptimizeEnabled)
        {
            return;
        }

        /// <summary>
        /// IsOptimizeEnabled destructor
        /// </summary>
        ~IsOptimizeEnabledCommand()
        {
            return;
        }

        /// <summary>
        /// Check the IsOptimizeEnabled arguments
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
            // Takes no arguments. Any argument gives code 39, otherwise 0, and the arrays are not
            // read.
            if (argCount != 0)
                return 39;
            return 0;
        }
        #endregion
    }
}
