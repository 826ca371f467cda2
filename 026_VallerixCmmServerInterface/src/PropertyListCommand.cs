/*
 * PropertyListCommand is the shared base for commands whose arguments are a list of dotted
 * property keys, each ended by empty parens. Its subclasses differ only in command name and tag
 * type. CheckArguments parses the tokens into OneProperty entries and appends them to props.
 * getCommandStringT writes the same list back as text.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// A command that names properties by their dotted keys, each followed by "()", such as
    /// GetProp(Tool.PtMeasPar.Speed(), Tool.GoToPar.Speed()).
    /// </summary>
    public abstract class PropertyListCommand : Command
    {
        private List<OneProperty> props;

        protected PropertyListCommand(int tgNum, tagIdType tagType, commandNameType name, List<OneProperty> inProps)
            : base(tgNum, tagType, name)
        {
            // A null list becomes an empty one; a given list is kept, not copied. The Props setter
            // does no such replacement, so props must not be null when CheckArguments or
            // getCommandStringT runs.
            props = inProps ?? new List<OneProperty>();
        }

        public List<OneProperty> Props
        {
            get { return props; }
            set { props = value; }
        }

        public string getCommandStringT(string tagString)
        {
            // Each property is written as its KeysToString() text plus "()", with ", " between
            // properties. An empty list gives just the name and "()".
            string retVal = string.Format(NumberFormatInfo.InvariantInfo, "{0} {1}(", tagString, getCommandNameString());
            for (int i = 0; i < props.Count; i++)
            {
                retVal += (i > 0 ? ", " : "") + props[i].KeysToString() + "()";
            }
            return retVal + ")";
        }

        public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords,
            int argSize, string[] argStrings, argItemType[] argTypes)
        {
            // Parsed properties are appended to props, so entries already in the list stay. So do
            // those added before a parse fails.
            int i = 0;
            while (i < argCount)
            {
                OneProperty prop = new OneProperty(new List<string>());
                // Keys joined by dots, then "()".
                while (true)
                {
                    // Every key, including the one after each dot, must be a keyword token, so a
                    // trailing dot or an empty group fails here.
                    if (i >= argCount || argTypes[i] != argItemType.ARGKEYWORD)
                    {
                        return (int)parserCmdErrorId.BAD_ARGUMENTS;
                    }
                    // The key text is taken from argStrings at the keyword's position, not from
                    // its keyword id.
                    prop.Keys.Add(argStrings[i]);
                    i++;
                    if (i < argCount && argTypes[i] == argItemType.ARGDOT)
                    {
                        i++;
                        continue;
                    }
                    break;
                }
                // Example: for Tool . Speed ( ), keys Tool and Speed are read at 0 and 2, leaving
                // i at 3. The parens at 3 and 4 then move i to 5.
                if (i + 1 >= argCount || argTypes[i] != argItemType.ARGPARENOPN || argTypes[i + 1] != argItemType.ARGPARENCLS)
                {
                    return (int)parserCmdErrorId.ARGUMENT_MUST_END_WITH_EMPTY_PARENTHESES;
                }
                i += 2;
                props.Add(prop);
                if (i < argCount)
                {
                    if (argTypes[i] != argItemType.ARGCOMMA || i + 1 == argCount)
                    {
                        return (int)parserCmdErrorId.BAD_ARGUMENTS;
                    }
                    i++;
                }
            }
            if (props.Count == 0)
            {
                return (int)parserCmdErrorId.TOO_FEW_ARGUMENTS;
            }
            return (int)parserCmdErrorId.OK;
        }
    }

    public class GetPropCommand : PropertyListCommand
    {
        public GetPropCommand(int tgNum) : this(tgNum, null) { }
        public GetPropCommand(int tgNum, List<OneProperty> inProps) : base(tgNum, tagIdType.CommandTag, commandNameType.GetProp, inProps) { }
    }

    public class GetPropECommand : PropertyListCommand
    {
        public GetPropECommand(int tgNum) : this(tgNum, null) { }
        public GetPropECommand(int tgNum, List<OneProperty> inProps) : base(tgNum, tagIdType.EventTag, commandNameType.GetPropE, inProps) { }
    }

    public class EnumPropCommand : PropertyListCommand
    {
        public EnumPropCommand(int tgNum) : this(tgNum, null) { }
        public EnumPropCommand(int tgNum, List<OneProperty> inProps) : base(tgNum, tagIdType.CommandTag, commandNameType.EnumProp, inProps) { }
    }

    public class EnumAllPropCommand : PropertyListCommand
    {
        public EnumAllPropCommand() : this(0) { }
        public EnumAllPropCommand(int tgNum) : this(tgNum, null) { }
        public EnumAllPropCommand(int tgNum, List<OneProperty> inProps) : base(tgNum, tagIdType.CommandTag, commandNameType.EnumAllProp, inProps) { }
    }
}
