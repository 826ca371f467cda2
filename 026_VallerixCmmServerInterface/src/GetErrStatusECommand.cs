using System;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// The Get Err Status E Command
    /// </summary>
    public class GetErrStatusECommand : Command
    {
        #region Public Methods

        /// <summary>
        /// GetErrStatusE Command constructor
        /// </summary>
        /// <param name="tgNum">the tag number</param>
        public GetErrStatusECommand(int tgNum)
            : base(tgNum, tagIdType.EventTag, commandNameType.GetErrStatusE)
        {
            return;
        }

        /// <summary>
        /// GetErrStatusE destructor
        /// </summary>
        ~GetErrStatusECommand()
        {
            return;
        }

        /// <summary>
        /// Check the GetErrStatusE arguments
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
            // Takes no arguments. Any argument gives code 39, otherwise 0; the event tag is set by
            // the constructor.
            if (argCount != 0)
                return 39;
            return 0;
        }
        #endregion
    }
}
