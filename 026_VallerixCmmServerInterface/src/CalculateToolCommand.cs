using System;

using Vallerix.Types;

namespace Vallerix.Cmm.Server.Interface {

	//#########################################################################
	//#########################################################################
	/// <summary>
	/// CalculateToolCommand - is a derived class from Command.  This command
	/// asks for the calculation of the current tool and takes no arguments.
	/// </summary>
	//#########################################################################
	//#########################################################################
	public class CalculateToolCommand : Command {

		public CalculateToolCommand(int tgNum) : 
				base(tgNum, tagIdType.CommandTag, commandNameType.CalculateTool) {
		}

		~CalculateToolCommand() { }

		/// <summary>
		/// Any argument at all returns 39. The command works on the current tool, so there is
		/// nothing to parse and no state is changed.
		/// </summary>
		public override int CheckArguments(int argCount, double[] argDoubles,
		                                   Tuple<int,Type>[] argKeywords, int argSize,
										   String[] argStrings,
										   argItemType[] argTypes) {
				if (argCount != 0) return 39;
				return 0;
		}
    } // END CalculateToolCommand

} // end Vallerix.Cmm.Server.Interface namespace
