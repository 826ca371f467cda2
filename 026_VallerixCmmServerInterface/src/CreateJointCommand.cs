/*
 * Holds the properties of a CreateJoint command. CheckArguments parses tokens of the form keys
 * followed by a parenthesised data list into OneProperty objects and appends them to Props.
 * getCommandStringT writes the properties back as text, taking the command name from
 * commandNameType through getCommandName, so the text follows the value given to the base
 * constructor.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

using Vallerix.Types;

namespace Vallerix.Cmm.Server.Interface {

	//#########################################################################
	//#########################################################################
	/// <summary>
	/// CreateJointCommand - is a derived class from Command.  This command
	/// creates a joint from a list of properties.
	/// </summary>
	//#########################################################################
	//#########################################################################
	public class CreateJointCommand : Command {

			private List<OneProperty> props;

		public CreateJointCommand(int tgNum) : 
				base(tgNum, tagIdType.CommandTag, commandNameType.CreateJoint) {
				this.props = new List<OneProperty>();
		}

        /// <summary>
        /// Stores the caller's list reference, and CheckArguments appends to that same list.
        /// </summary>
        public CreateJointCommand(int tgNum, List<OneProperty> inProps) : 
				base(tgNum, tagIdType.CommandTag, commandNameType.CreateJoint) {
				this.props = inProps;
		}

		~CreateJointCommand() { this.props = null; }

		public List<OneProperty> Props { get { return this.props; } set { this.props = value; } }

		/// <summary>
		/// Writes the tag, the name and each property by KeysToString, separated by ", ". An empty
		/// list with tag E1 gives E1 CreateJoint().
		/// </summary>
		public String getCommandStringT(String tagString) {
			    bool needComma = false;
                String s;
                s = String.Format(NumberFormatInfo.InvariantInfo, "{0} {1}(", tagString, Enum.GetName(typeof(commandNameType), getCommandName()));
                foreach (OneProperty prop in props) {
                        if (needComma) s += ", ";
                        s += prop.KeysToString();
                        needComma = true;
                }
                s += ")";
                return s;
		}

		public override int CheckArguments(int argCount, double[] argDoubles,
		                                   Tuple<int,Type>[] argKeywords, int argSize,
				 						   String[] argStrings,
										   argItemType[] argTypes) {
			int i;
			// Each pass reads one property and leaves i on the comma after it, which the loop's
			// i++ then skips. Tokens P . Q ( 1.5 , "x" ) , R ( 2 ) give keys [P, Q] with data
			// [1.5, "x"], then keys [R] with data [2].
			for (i = 0; i < argCount; i++) {
				OneProperty theProp = new OneProperty(new List<String>());
				// In the key phase, keywords of the Properties kind become keys, dots between them
				// are passed over, and an opening parenthesis moves on to the data phase. Any
				// other keyword returns 23.
				while (i < argCount) {
					if (argTypes[i] == argItemType.ARGKEYWORD && argKeywords[i].Item1 != (int)keywordType.Properties) {
						return 23;
					}
					if (argTypes[i] == argItemType.ARGDOT && argTypes[i-1] != argItemType.ARGKEYWORD && argKeywords[i-1].Item1 != (int)keywordType.Properties) {
						return 19;
					}
					if (argTypes[i] == argItemType.ARGPARENOPN) {
						i++;
						break;
					}
					if (argTypes[i] == argItemType.ARGKEYWORD && argKeywords[i].Item1 == (int)keywordType.Properties) {
					        theProp.Keys.Add(argStrings[i]);                
					} else if (!(argTypes[i] == argItemType.ARGDOT && argTypes[i-1] == argItemType.ARGKEYWORD && argKeywords[i-1].Item1 == (int)keywordType.Properties)) {
						return 14;
					}
					i++;
				}
				// In the data phase, numbers, strings and keywords of any kind become data, a
				// comma must follow one of them, and a closing parenthesis ends the list. Anything
				// else returns 14.
				while (i < argCount) {
					if (argTypes[i] == argItemType.ARGDOUBLE) {
						theProp.Data.Add(argDoubles[i]);
					} else if (argTypes[i] == argItemType.ARGSTRING) {
						theProp.Data.Add(argStrings[i]);
					} else if (argTypes[i] == argItemType.ARGKEYWORD) {
						theProp.Data.Add(argStrings[i]);
					} else if (argTypes[i] == argItemType.ARGCOMMA && !(argTypes[i-1] == argItemType.ARGDOUBLE || argTypes[i-1] == argItemType.ARGSTRING || argTypes[i-1] == argItemType.ARGKEYWORD)) {
						return 14;
					} else if (argTypes[i] == argItemType.ARGPARENCLS) {
						i++;
						break;
					} else if (!(argTypes[i] == argItemType.ARGCOMMA && (argTypes[i-1] == argItemType.ARGDOUBLE || argTypes[i-1] == argItemType.ARGSTRING || argTypes[i-1] == argItemType.ARGKEYWORD))) {
						return 14;
					}
					i++;
				}
				// A property with no data, such as P(), returns 10. After the data, only the end
				// of the tokens or a comma may follow.
				if (theProp.Data.Count == 0) {
					return 10;
				}
				if (!(i == argCount || argTypes[i] == argItemType.ARGCOMMA)) {
					return 14;
				}
				this.Props.Add(theProp);
			}
			return 0;
		}
    } // END CreateJointCommand

} // end Vallerix.Cmm.Server.Interface namespace
