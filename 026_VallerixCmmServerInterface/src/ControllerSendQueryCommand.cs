/*
 * Holds the property list of a ControllerSendQuery command and writes it as text through each
 * property's ToString. Checking of parsed tokens is handed to GetPropCommand.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

using Vallerix.Types;

namespace Vallerix.Cmm.Server.Interface {

	//#########################################################################
	//#########################################################################
	/// <summary>
	/// ControllerSendQueryCommand - is a derived class from Command.  This command
	/// sends a query made of a list of properties to the controller.
	/// </summary>
	//#########################################################################
	//#########################################################################
	public class ControllerSendQueryCommand : Command {

			private List<OneProperty> props;

		    /// <summary>
		    /// Sets no props list: props stays null until the Props setter assigns one.
		    /// </summary>
		    public ControllerSendQueryCommand() {}

		    public ControllerSendQueryCommand(int tgNum) : 
				    base(tgNum, tagIdType.CommandTag, commandNameType.ControllerSendQuery) {
				    this.props = new List<OneProperty>();
		    }

            /// <summary>
            /// Stores the caller's list reference, so changes made through either reference are
            /// seen by both.
            /// </summary>
            public ControllerSendQueryCommand(int tgNum, List<OneProperty> inProps) : 
				    base(tgNum, tagIdType.CommandTag, commandNameType.ControllerSendQuery) {
				    this.props = inProps;
		    }

		    ~ControllerSendQueryCommand() { this.props = null; }

		    public List<OneProperty> Props { get { return this.props; } set { this.props = value; } }

		    /// <summary>
		    /// Unlike ControllerSendCommand, which uses KeysToString, each property is written by
		    /// ToString and separated by ", ". An empty list with tag E1 gives E1
		    /// ControllerSendQuery().
		    /// </summary>
		    public String getCommandStringT(String tagString) {
			        bool needComma = false;
                    String s;
                    s = String.Format(NumberFormatInfo.InvariantInfo, "{0} ControllerSendQuery(", tagString);
                    foreach (OneProperty prop in this.props) {
                            if (needComma) s += ", ";
                            s += prop.ToString();
                            needComma = true;
                    }
                    s += ")";
                    return s;
		    }

		/// <summary>
		/// Reads what getCommandStringT writes for properties without data, GetProp's form "P100()".
		/// </summary>
		public override int CheckArguments(int argCount, double[] argDoubles,
		                                   Tuple<int,Type>[] argKeywords, int argSize,
				 						   String[] argStrings,
										   argItemType[] argTypes) {
				// A temporary GetPropCommand with tag number 0 is given this command's props list
				// and all token arrays. Its result code is returned unchanged and the temporary is
				// then dropped.
				return new GetPropCommand(0, this.props).CheckArguments(argCount, argDoubles, argKeywords, argSize, argStrings, argTypes);
		}

    } // END ControllerSendQueryCommand

} // end Vallerix.Cmm.Server.Interface namespace
