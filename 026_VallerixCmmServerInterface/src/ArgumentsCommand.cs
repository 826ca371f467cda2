/*
 * Gives commands a way to keep their parsed arguments as text and write them back. CheckArguments
 * walks the parser's parallel arrays item by item and rebuilds one argument string, and
 * getCommandStringT puts it after the tag and command name. The subclasses only choose the tag
 * type and command name passed to the base constructor.
 */
using System;
using System.Globalization;
using System.Text;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// A command whose arguments the server passes on as they came: the argument items are kept
    /// and written back in the same order.
    /// </summary>
    public abstract class ArgumentsCommand : Command
    {
        /// <summary>
        /// Empty until CheckArguments runs; each call replaces it entirely.
        /// </summary>
        private string arguments = "";

        protected ArgumentsCommand(int tgNum, tagIdType tagType, commandNameType name) : base(tgNum, tagType, name) { }

        public string getArguments() { return arguments; }

        public string getCommandStringT(string tagString)
        {
            // Gives the tag string, a space, the command name text and the arguments in
            // parentheses; before CheckArguments runs the parentheses are empty.
            return string.Format(NumberFormatInfo.InvariantInfo, "{0} {1}({2})", tagString, getCommandNameString(), arguments);
        }

        /// <summary>
        /// Each index i below argCount reads its kind from argTypes[i] and its value from the same
        /// index of argDoubles, argKeywords or argStrings. For example DOUBLE 1.5, COMMA and STRING
        /// abc rebuild as 1.5, "abc".
        /// </summary>
        public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords,
            int argSize, string[] argStrings, argItemType[] argTypes)
        {
            NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < argCount; i++)
            {
                switch (argTypes[i])
                {
                    case argItemType.ARGCOMMA: sb.Append(", "); break;
                    case argItemType.ARGDOT: sb.Append('.'); break;
                    // The round-trip format with invariant digits writes a double that parses back
                    // to the same value, e.g. 0.1 as "0.1" and 1E-07 as "1E-07".
                    case argItemType.ARGDOUBLE: sb.Append(argDoubles[i].ToString("R", nfi)); break;
                    // The number is cast to int, dropping any fraction, and rewritten as an event
                    // tag.
                    case argItemType.ARGETAG: sb.Append(new Tag((int)argDoubles[i], tagIdType.EventTag).getTagString()); break;
                    case argItemType.ARGKEYWORD:
                        // Keyword text given by the parser wins; otherwise the name is looked up
                        // from the enum type and value in the tuple, and a value with no name
                        // appends nothing.
                        sb.Append(argStrings != null && argStrings[i] != null ? argStrings[i] : Enum.GetName(argKeywords[i].Item2, argKeywords[i].Item1));
                        break;
                    case argItemType.ARGPARENOPN: sb.Append('('); break;
                    case argItemType.ARGPARENCLS: sb.Append(')'); break;
                    case argItemType.ARGSTRING: sb.Append('"').Append(argStrings[i]).Append('"'); break;
                    case argItemType.ARGDOLLAR: sb.Append('$'); break;
                    // Any item kind not listed becomes a single space.
                    default: sb.Append(' '); break;
                }
            }
            arguments = sb.ToString();
            // Every argument list is accepted.
            return (int)parserCmdErrorId.OK;
        }
    }

    public class CenterPartCommand : ArgumentsCommand
    {
        /// <summary>
        /// The subclasses differ only in command name and tag type; OnMoveReportECommand is the one
        /// that uses an event tag.
        /// </summary>
        public CenterPartCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.CenterPart) { }
    }

    public class GetCsyTransformationCommand : ArgumentsCommand
    {
        public GetCsyTransformationCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.GetCsyTransformation) { }
    }

    public class LockAxisCommand : ArgumentsCommand
    {
        public LockAxisCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.LockAxis) { }
    }

    public class OnMoveReportECommand : ArgumentsCommand
    {
        public OnMoveReportECommand(int tgNum) : base(tgNum, tagIdType.EventTag, commandNameType.OnMoveReportE) { }
    }

    public class ScanInCylEndIsPlaneCommand : ArgumentsCommand
    {
        public ScanInCylEndIsPlaneCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.ScanInCylEndIsPlane) { }
    }

    public class ScanInCylEndIsSphereCommand : ArgumentsCommand
    {
        public ScanInCylEndIsSphereCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.ScanInCylEndIsSphere) { }
    }

    public class ScanInPlaneEndIsCylCommand : ArgumentsCommand
    {
        public ScanInPlaneEndIsCylCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.ScanInPlaneEndIsCyl) { }
    }
}
