/*
 * Holds the properties of a SetProp command, each a chain of keys plus one or more data values.
 * CheckArguments parses the flat argument list into OneProperty entries and appends them to props.
 * getCommandStringT joins each entry's KeysToString output with commas inside SetProp( ). Because
 * CheckArguments appends, any properties already in the list, from the list constructor or the
 * Props setter, stay ahead of the parsed ones.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;

    /*********************
    // class: SetPropCommand
     *******************/
    public class SetPropCommand : Command
    {
        /// <summary>
        /// The list constructor and the Props setter store the caller's list reference itself, so
        /// changes made through either reference are seen by both.
        /// </summary>
        List<OneProperty> props;
        public SetPropCommand(Int32 tgNum) :
            base(tgNum, tagIdType.CommandTag, commandNameType.SetProp)
        {
            props = new List<OneProperty>();
        }

        public SetPropCommand(Int32 tgNum, List<OneProperty> inProps) :
            base(tgNum, tagIdType.CommandTag, commandNameType.SetProp)
        {
            props = inProps;
        }

        ~SetPropCommand()
        {
            props = null;
        }

        public List<OneProperty> Props
        {
            get { return props; }
            set { props = value; }
        }

        /// <summary>
        /// The flag first turns true after the first entry, so every later entry is preceded by a
        /// comma and a space. An empty list yields T SetProp().
        /// </summary>
        public String getCommandStringT(String tagString)
        {
            Boolean first = false;
            NumberFormatInfo format = NumberFormatInfo.InvariantInfo;
            String retVal = "{0} SetProp(";

            retVal = String.Format(format, retVal, tagString);

            foreach (OneProperty prop in props)
            {
                if (first)
                {
                    retVal += ", ";
                }
                retVal += prop.KeysToString();
                first = true;
            }
            retVal += ")";
            return retVal;
        }

        /// <summary>
        /// Each pass of the outer loop reads one property. It first takes @-keywords and dots up to
        /// an open parenthesis, then numbers, strings and dollar separators up to the close
        /// parenthesis.
        /// </summary>
        public override int CheckArguments(
            int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, 
            string[] argStrings, argItemType[] argTypes)
        {
                OneProperty oneProperty;
                int i;
                int propCount = 0;

                for (i = 0; i < argCount; i++)
                {
                    // A fresh OneProperty is made for each property, so keys and data from one
                    // entry do not carry into the next.
                    oneProperty = new OneProperty(new List<String>());

                    while (i < argCount)
                    {
                        // Anything but '@keyword' (possible keyword separator ) is illegal here.
                        //
                        if ((argTypes[i] == argItemType.ARGKEYWORD) && 
                            (argKeywords[i].Item1 != (int)otherKeyType.KeywordAt))
                        {
                            return (23);
                        }

                        // A '.' after a non-'@keyword'  in the arguments is illegal.
                        //
                        if ((argTypes[i] == argItemType.ARGDOT) && 
                            (argTypes[i - 1] != argItemType.ARGKEYWORD) && 
                            (argKeywords[i - 1].Item1 != (int)otherKeyType.KeywordAt))
                        {
                            return (19);
                        }

                        // The open parenthesis ends the key part. Moving i past it makes the data
                        // loop start at the first value.
                        if (argTypes[i] == argItemType.ARGPARENOPN)
                        {
                            i++;
                            break;
                        }

                        if ((argTypes[i] == argItemType.ARGKEYWORD) && 
                            (argKeywords[i].Item1 == (int)otherKeyType.KeywordAt))
                        {
                            // The key text is taken from argStrings at the keyword's own index.
                            oneProperty.Keys.Add(argStrings[i]);
                        }
                        else if ((argTypes[i] != argItemType.ARGDOT) || 
                            (argTypes[i - 1] != argItemType.ARGKEYWORD) || 
                            (argKeywords[i - 1].Item1 != (int)otherKeyType.KeywordAt))
                        {
                            return (Error.ERROR_ARGUMENT_EXPECTING_OTHER_ARGUMENT_TYPE);
                        }

                        i++;
                    }

                    while (i < argCount)
                    {
                        if (argTypes[i] == argItemType.ARGDOUBLE)
                        {
                            oneProperty.Data.Add(argDoubles[i]);
                        }
                        else if (argTypes[i] == argItemType.ARGSTRING)
                        {
                            oneProperty.Data.Add(argStrings[i]);
                        }
                        else
                        {
                            // A dollar is accepted only right after a number, as in (1 $ 2). A
                            // dollar after a string returns an error.
                            if ((argTypes[i] == argItemType.ARGDOLLAR) && 
                                (argTypes[i - 1] != argItemType.ARGDOUBLE))
                            {
                                return (Error.ERROR_ARGUMENT_EXPECTING_OTHER_ARGUMENT_TYPE);
                            }

                            // The close parenthesis ends this property, and i steps past it.
                            if (argTypes[i] == argItemType.ARGPARENCLS)
                            {
                                i++;
                                break;
                            }

                            // Any remaining item type inside the parentheses is rejected.
                            if ((argTypes[i] != argItemType.ARGDOLLAR) || 
                                (argTypes[i - 1] != argItemType.ARGDOUBLE))
                            {
                                return (Error.ERROR_ARGUMENT_EXPECTING_OTHER_ARGUMENT_TYPE);
                            }
                        }

                        i++;
                    }

                    // A property with no data, for example keys followed by (), returns code 10,
                    // and the entry is not added.
                    if (oneProperty.Data.Count == 0)
                    {
                        return (10);
                    }
                    else
                    {
                        propCount++;

                        // After a property the list must end or continue with a dollar. The outer
                        // loop's i++ then skips that dollar.
                        if ((i != argCount) && (argTypes[i] != argItemType.ARGDOLLAR))
                        {
                            return Error.ERROR_ARGUMENT_EXPECTING_OTHER_ARGUMENT_TYPE;
                        }
                        // Added only after the separator check, so a failure leaves this property
                        // out while earlier parsed ones remain in props.
                        props.Add(oneProperty);
                    }
                }
                return (Error.ERROR_SUCCESS);
        }
    }
}
