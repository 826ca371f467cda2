using System;

using Vallerix.Types;

namespace Vallerix.Cmm.Server.Interface {

	//#########################################################################
	//#########################################################################
	/// <summary>
	/// CalculateModuleCommand - is a derived class from Command.  This command
	/// asks for the calculation of the current module and takes no arguments.
	/// </summary>
	//#########################################################################
	//#########################################################################
	public class CalculateModuleCommand : Command {

		public CalculateModuleCommand(int tgNum) : 
				base(tgNum, tagIdType.CommandTag, commandNameType.CalculateModule) {
		}

		~CalculateModuleCommand() { }

		/// <summary>
		/// Any argument at all returns 39. The command works on the current module, so there is
		/// nothing to parse and no state is changed.
		/// </summary>
		public override int CheckArguments(int argCount, double[] argDoubles,
		                                   Tuple<int,Type>[] argKeywords, int argSize,
										   String[] argStrings,
										   argItemType[] argTypes) {
				if (argCount != 0) return 39;
				return 0;
		}
    } // END CalculateModuleCommand

} // end Vallerix.Cmm.Server.Interface namespace
