/*
 * StringArgumentCommand is the base for commands that carry one quoted string. Each subclass only
 * picks the command name and gives the string a getter under its own name. CheckArguments accepts
 * exactly one string token and stores it in argument, and getCommandStringT writes it back in
 * quotes. WriteRawDataFileCommand adds a data array. GetErrorInfoCommand is a separate command
 * whose one integer argument is parsed in the same way.
 */
using System;
using System.Globalization;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// A command whose only argument is one string, such as a tool or acquisition name.
    /// </summary>
    public abstract class StringArgumentCommand : Command
    {
        /// <summary>
        /// Protected so the subclass getters can return it. It is set by the constructor and
        /// overwritten by a successful CheckArguments.
        /// </summary>
        protected string argument;

        protected StringArgumentCommand(int tgNum, commandNameType name, string inArgument)
            : base(tgNum, tagIdType.CommandTag, name)
        {
            argument = inArgument;
        }

        public string getCommandStringT(string tagString)
        {
            // A null argument is written as empty quotes.
            return string.Format(NumberFormatInfo.InvariantInfo, "{0} {1}(\"{2}\")", tagString, getCommandNameString(), argument);
        }

        public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords,
            int argSize, String[] argStrings, argItemType[] argTypes)
        {
            // Zero or several tokens give MUST_HAVE_ONE_ARGUMENT before any type is checked, so
            // argTypes is only read when there is exactly one token.
            if (argCount != 1)
            {
                return (int)parserCmdErrorId.MUST_HAVE_ONE_ARGUMENT;
            }
            if (argTypes[0] != argItemType.ARGSTRING)
            {
                return (int)parserCmdErrorId.ARGUMENT_MUST_BE_STRING;
            }
            // argument changes only on success; a failed check leaves the earlier value in place.
            argument = argStrings[0];
            return (int)parserCmdErrorId.OK;
        }
    }

    public class ChangeToolCommand : StringArgumentCommand
    {
        public ChangeToolCommand(int tgNum) : this(tgNum, null) { }
        public ChangeToolCommand(int tgNum, string inToolName) : base(tgNum, commandNameType.ChangeTool, inToolName) { }
        public string getToolName() { return argument; }
    }

    public class FindToolCommand : StringArgumentCommand
    {
        public FindToolCommand(int tgNum) : this(tgNum, null) { }
        public FindToolCommand(int tgNum, string inToolName) : base(tgNum, commandNameType.FindTool, inToolName) { }
        public string getToolName() { return argument; }
    }

    public class GetChangeToolActionCommand : StringArgumentCommand
    {
        public GetChangeToolActionCommand(int tgNum) : this(tgNum, null) { }
        public GetChangeToolActionCommand(int tgNum, string inToolName) : base(tgNum, commandNameType.GetChangeToolAction, inToolName) { }
        public string getToolName() { return argument; }
    }

    public class DelRawDataFileCommand : StringArgumentCommand
    {
        public DelRawDataFileCommand(int tgNum) : this(tgNum, null) { }
        public DelRawDataFileCommand(int tgNum, string inAcqName) : base(tgNum, commandNameType.DelRawDataFile, inAcqName) { }
        public string getAcqName() { return argument; }
    }

    public class DeleteAcquisitionCommand : StringArgumentCommand
    {
        public DeleteAcquisitionCommand(int tgNum) : this(tgNum, null) { }
        public DeleteAcquisitionCommand(int tgNum, string inAcqName) : base(tgNum, commandNameType.DeleteAcquisition, inAcqName) { }
        public string getAcqName() { return argument; }
    }

    /// <summary>
    /// Written by the server itself: the points of an acquisition go to the file at the url.
    /// </summary>
    public class WriteRawDataFileCommand : StringArgumentCommand
    {
        private double[] data;

        /// <summary>
        /// The tag-only constructor supplies an empty array rather than null for data.
        /// </summary>
        public WriteRawDataFileCommand(int tgNum) : this(tgNum, null, new double[0]) { }
        public WriteRawDataFileCommand(int tgNum, string inAcqUrl, double[] inData) : base(tgNum, commandNameType.WriteRawDataFile, inAcqUrl)
        {
            // The array is kept as given, not copied.
            data = inData;
        }
        public string getAcqUrl() { return argument; }
        public double[] getData() { return data; }
    }

    public class GetErrorInfoCommand : Command
    {
        private int errorNumber;

        public GetErrorInfoCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.GetErrorInfo) { }
        public GetErrorInfoCommand(int tgNum, int inErrorNumber) : this(tgNum)
        {
            errorNumber = inErrorNumber;
        }

        public int getErrorNumber() { return errorNumber; }

        public string getCommandStringT(string tagString)
        {
            // Written as a plain integer in invariant culture; error number 5 with tag t gives "t
            // GetErrorInfo(5)".
            return string.Format(NumberFormatInfo.InvariantInfo, "{0} GetErrorInfo({1})", tagString, errorNumber);
        }

        public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords,
            int argSize, String[] argStrings, argItemType[] argTypes)
        {
            if (argCount != 1)
            {
                return (int)parserCmdErrorId.MUST_HAVE_ONE_ARGUMENT;
            }
            // A number with a fraction is refused. 3.0 equals Floor(3.0) and passes, while 3.5
            // differs from Floor(3.5), which is 3.0, and fails. A token that is not a number fails
            // the same way.
            if (argTypes[0] != argItemType.ARGDOUBLE || argDoubles[0] != System.Math.Floor(argDoubles[0]))
            {
                return (int)parserCmdErrorId.ARGUMENT_MUST_BE_INTEGER;
            }
            errorNumber = (int)argDoubles[0];
            return (int)parserCmdErrorId.OK;
        }
    }
}
