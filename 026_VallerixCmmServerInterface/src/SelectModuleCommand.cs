/*
 * Carries the module name of a SelectModule command. CheckArguments stores the single string token
 * as that name and getCommandStringT writes it back in quotes, so a parsed command formats to the
 * same name.
 */
using System;
using System.Globalization;

using Vallerix.Types;

namespace Vallerix.Cmm.Server.Interface {

	//#########################################################################
	//#########################################################################
	/// <summary>
	/// SelectModuleCommand - is a derived class from Command.  This command
	/// is a 'SELECT' command that selects the named module.
	/// </summary>
	//#########################################################################
	//#########################################################################
	public class SelectModuleCommand : Command {

			String name;

		public SelectModuleCommand(int tgNum) : 
				base(tgNum, tagIdType.CommandTag, commandNameType.SelectModule) {
		}

        /// <summary>
        /// Chains to the one-argument constructor, so the tag and command name are set before the
        /// name.
        /// </summary>
        public SelectModuleCommand(int tgNum, String inName) : 
				this(tgNum) {
				this.name = inName;
		}

		~SelectModuleCommand() { }

		public String getName() { return this.name; }

		/// <summary>
		/// The name goes between double quotes as it stands. For tag string E1 and name M1 the
		/// result is E1 SelectModule("M1").
		/// </summary>
		public String getCommandStringT(String tagString) {
                String s = String.Format(NumberFormatInfo.InvariantInfo, 
				                         "{0} {1}(\"{2}\")", tagString, 
				                         Enum.GetName(typeof(commandNameType), getCommandName()),
				                         this.name);
				return s;
		}

		public override int CheckArguments(int argCount, double[] argDoubles,
		                                   Tuple<int,Type>[] argKeywords, int argSize,
										   String[] argStrings,
										   argItemType[] argTypes) {
				// Exactly one token is accepted: any other count returns 40 and a non-string token
				// returns 8. The name is stored only when both checks pass.
				if (argCount != 1) return 40;
						if (argTypes[0] != argItemType.ARGSTRING) return 8;
						this.name = argStrings[0];
				return 0;
		}
    } // END SelectModuleCommand

} // end Vallerix.Cmm.Server.Interface namespace
