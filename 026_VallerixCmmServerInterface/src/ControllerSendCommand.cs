/*
 * Holds the property list of a ControllerSend command. getCommandStringT writes that list as text
 * and CheckArguments fills it from parsed tokens. Both work on the same props list, so
 * CheckArguments appends to whatever the constructor or the Props setter put there.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

using Vallerix.Types;

namespace Vallerix.Cmm.Server.Interface {

	//#########################################################################
	//#########################################################################
	/// <summary>
	/// ControllerSendCommand - is a derived class from Command.  This command
	/// sends a list of properties to the controller.
	/// </summary>
	//#########################################################################
	//#########################################################################
	public class ControllerSendCommand : Command {

			private List<OneProperty> props;

		    /// <summary>
		    /// Sets no props list: props stays null until the Props setter assigns one.
		    /// </summary>
		    public ControllerSendCommand() {}

		    public ControllerSendCommand(int tgNum) : 
				    base(tgNum, tagIdType.CommandTag, commandNameType.ControllerSend) {
				    this.props = new List<OneProperty>();
		    }

            /// <summary>
            /// Stores the caller's list reference, so changes made through either reference are
            /// seen by both.
            /// </summary>
            public ControllerSendCommand(int tgNum, List<OneProperty> inProps) : 
				    base(tgNum, tagIdType.CommandTag, commandNameType.ControllerSend) {
				    this.props = inProps;
		    }

		    ~ControllerSendCommand() { this.props = null; }

		    public List<OneProperty> Props { get { return this.props; } set { this.props = value; } }

		    /// <summary>
		    /// Writes the tag, the name and each property by KeysToString, separated by ", ". With
		    /// an empty list and tag E1 the result is E1 ControllerSend().
		    /// </summary>
		    public String getCommandStringT(String tagString) {
			        bool needComma = false;
                    String s;
                    s = String.Format(NumberFormatInfo.InvariantInfo, "{0} ControllerSend(", tagString);
                    foreach (OneProperty prop in this.props) {
                            if (needComma) s += ", ";
                            s += prop.KeysToString();
                            needComma = true;
                    }
                    s += ")";
                    return s;
		    }

		/// <summary>
		/// Reads what getCommandStringT writes: keys joined by dots, properties by commas.
		/// </summary>
		public override int CheckArguments(int argCount, double[] argDoubles,
		                                   Tuple<int,Type>[] argKeywords, int argSize,
				 						   String[] argStrings,
										   argItemType[] argTypes) {
				OneProperty prop = new OneProperty(new List<String>());
				// Keyword tokens collect into the current property's Keys, a comma closes that
				// property and starts a new one, and dots are passed over. Tokens A . B , C give
				// two properties, with keys [A, B] and [C].
				for (int i = 0; i < argCount; i++) {
						if (argTypes[i] == argItemType.ARGKEYWORD) {
								prop.Keys.Add(argStrings[i]);
						} else if (argTypes[i] == argItemType.ARGCOMMA) {
								this.props.Add(prop);
								prop = new OneProperty(new List<String>());
						} else if (argTypes[i] != argItemType.ARGDOT) {
								return (int)parserCmdErrorId.BAD_ARGUMENTS;
						}
				}
				// The last property has no closing comma, so it is added here. With argCount zero
				// this still adds one property with no keys.
				this.props.Add(prop);
				return 0;
		}

    } // END ControllerSendCommand

} // end Vallerix.Cmm.Server.Interface namespace
