/*
 * Holds the acquisition name for a raw-data-file request, renders it as tag
 * GetRawDataFile("name"), and fills it from a parsed list that must be exactly one string item.
 */
using System;
using System.Globalization;
using Vallerix.Cmm.Server.Devices;
using Vallerix.Cmm.Driver.Interface;

namespace Vallerix.Cmm.Server.Interface
{
    public class GetRawDataFileCommand : Command
    {
        private string acqName;
        public GetRawDataFileCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.GetRawDataFile)
        {

        }

        public GetRawDataFileCommand(int tgNum, string inAcqName) : base(tgNum, tagIdType.CommandTag, commandNameType.GetRawDataFile)
        {
            acqName = inAcqName;
        }

        ~GetRawDataFileCommand()
        {

        } //destructor

        public void setAcqName(string inAcqName)
        {
            acqName = inAcqName;
        }

        public string getAcqName()
        {
            return acqName;
        }

        /// <summary>
        /// For tag "5" and name "scan1" this gives 5 GetRawDataFile("scan1"); a null name leaves
        /// the quotes empty.
        /// </summary>
        public string getCommandStringT(string tagString)
        {
            string commandString;
            commandString = string.Format(NumberFormatInfo.InvariantInfo,
                "{0} GetRawDataFile(", tagString);
            commandString += string.Format(NumberFormatInfo.InvariantInfo,
                "\"{0}\"", acqName);
            if (commandString != null)
            {
                commandString += ")";
            }
            return commandString;
        }

        public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords,
            int argSize, String[] argStrings, argItemType[] argTypes)
        {
            // Exactly one item is allowed, so both an empty list and extra items return 14. The
            // name is stored only after the type check passes.
            if (argCount != 1)
            {
                return (2 + 12); //too few or many variables
            }
            if (argTypes[0] != argItemType.ARGSTRING) //Make sure that the type is string.
            {
                return (2 + 12); //Wrong Argument Type
            }
            acqName = argStrings[0];
            return 0; //Successful Return
        }
    }
}
