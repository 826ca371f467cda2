/*
 * Names the tool for a SetTool command, either from a plain name or from a tool object whose Name
 * is copied in. getCommandStringT writes the enum name of the command followed by the quoted tool
 * name. CheckArguments sets only the name, taking it from a single string argument.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System;
    using System.Globalization;
    using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Base;

    /*******************
    // SetToolCommand
    ******************/
    public class SetToolCommand : Command
    {
        private String toolName;
        /// <summary>
        /// Becomes true only when a non-null tool object is given. Passing null later resets
        /// neither this flag nor toolName.
        /// </summary>
        private Boolean hasTool;
        private IKtool tool;

        public SetToolCommand(Int32 tgNum)  : 
            base(tgNum, tagIdType.CommandTag, commandNameType.SetTool)
        {
        }

        public SetToolCommand(Int32 tgNum, String inToolName) : this(tgNum)
        {
            toolName = inToolName;
        }

        public SetToolCommand(Int32 tgNum, IKtool inTool) : this(tgNum)
        {
            tool = inTool;

            if (tool != null)
            {
                hasTool = true;
                toolName = tool.Name;
            }
        }

        ~SetToolCommand()
        {
        }

        public String getName()
        {
            return toolName;
        }

        public void setTool(IKtool inTool)
        {
            tool = inTool;
            if (tool != null)
            {
                hasTool = true;
                toolName = tool.Name;
            }
        }

        public Boolean getHasTool()
        {
            return hasTool;
        }

        public IKtool getTool()
        {
            return tool;
        }

        public String getCommandStringT(String tagString)
        {
            NumberFormatInfo format = NumberFormatInfo.InvariantInfo;
            // The command name comes from the enum name of getCommandName(), and the closing
            // parenthesis is appended after formatting.
            String retVal = "{0} {1}(\"{2}\"";

            retVal = String.Format(format, retVal, tagString, 
                Enum.GetName(typeof(commandNameType), getCommandName()), toolName);
            return retVal + ")";
        }

        public override int CheckArguments(
            int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, 
            string[] argStrings, argItemType[] argTypes)
        {
            // Exactly one argument is accepted, otherwise code 40 is returned. A non-string
            // argument returns the incompatible-type error.
            if (argCount != 1)
            {
                return (40);
            }
            else if (argTypes[0] != argItemType.ARGSTRING)
            {
                return (Error.ERROR_ARGUMENT_INCOMPATIBLE_ARGUMENT_TYPE);
            }

            // Only toolName changes here. tool and hasTool keep whatever the constructor or
            // setTool gave them.
            toolName = argStrings[0];
            return (Error.ERROR_SUCCESS);
        }
    }
}
