using System;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// The Get Raw Data Sha Mem Command
    /// </summary>
    public class GetRawDataShaMemCommand : Command
    {
        #region Private Fields

        private string acqName;

        #endregion
        #region Public Properties

        public string AcqName { get { return acqName; } set { acqName = value; } }
        #endregion
        #region Public Methods

        /// <summary>
        /// GetRawDataShaMem Command constructor
        /// </summary>
        /// <param name="tgNum">the tag number</param>
        public GetRawDataShaMemCommand(int tgNum)
            : base(tgNum, tagIdType.CommandTag, commandNameType.GetRawDataShaMem)
        {
            return;
        }

        /// <summary>
        /// GetRawDataShaMem destructor
        /// </summary>
        ~GetRawDataShaMemCommand()
        {
            return;
        }

        /// <summary>
        /// Check the GetRawDataShaMem arguments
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
            // Needs exactly one argument (code 40), and it must be a string (code 8).
            if (argCount != 1)
                return 40;
            if (argTypes[0] != argItemType.ARGSTRING)
                return 8;

            // Stored only after both checks pass.
            acqName = argStrings[0];
            return 0;
        }
        #endregion
    }
}
