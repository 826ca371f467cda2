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
		    /// This constructor leaves props null and does not call the tagged base constructor.
		    /// </summary>
		    public ControllerSendCommand() {}

		    public ControllerSendCommand(int tgNum) : 
				    base(tgNum, tagIdType.CommandTag, commandNameType.ControllerSend) {
				    this.props = new List<OneProperty>();
		    }

            public ControllerSendCommand(int tgNum, List<OneProperty> inProps) : 
				    base(tgNum, tagIdType.CommandTag, commandNameType.ControllerSend) {
				    this.props = inProps;
		    }

		    ~ControllerSendCommand() { this.props = null; }

		    public List<OneProperty> Props { get { return this.props; } set { this.props = value; } }

		    /// <summary>
		    /// Writes only the keys of each property, in list order and separated by commas.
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
		/// Every argument list is accepted. Props is not filled here; it comes from the constructor
		/// or the setter.
		/// </summary>
		public override int CheckArguments(int argCount, double[] argDoubles,
		                                   Tuple<int,Type>[] argKeywords, int argSize,
				 						   String[] argStrings,
										   argItemType[] argTypes) {
				return 0;
		}

    } // END ControllerSendCommand

} // end Vallerix.Cmm.Server.Interface namespace
