/*
 * Carries the tool name of a GetTool command and writes it as text. CheckArguments only validates
 * the token list and does not fill the name.
 */
using System;
using System.Globalization;

using Vallerix.Types;

namespace Vallerix.Cmm.Server.Interface {

	//#########################################################################
	//#########################################################################
	/// <summary>
	/// GetToolCommand - is a derived class from Command.  This command
	/// requests the named tool.
	/// </summary>
	//#########################################################################
	//#########################################################################
	public class GetToolCommand : Command {

			String toolName;

		public GetToolCommand(int tgNum) : 
				base(tgNum, tagIdType.CommandTag, commandNameType.GetTool) {
				this.toolName = null;
		}

        public GetToolCommand(int tgNum, String inToolName) : 
				base(tgNum, tagIdType.CommandTag, commandNameType.GetTool) {
				this.toolName = inToolName;
		}

		~GetToolCommand() { }

		public void   setToolName(String inToolName) { this.toolName = inToolName; }
		public String getToolName()                  { return this.toolName; }

		/// <summary>
		/// Returns null rather than a string while toolName is null, so callers must check the
		/// result before using it. With name P1 and tag E1 the result is E1 GetTool("P1").
		/// </summary>
		public String getCommandStringT(String tagString) {
				String s;
				if (this.toolName != null) {
						s = String.Format(NumberFormatInfo.InvariantInfo, 
										  "{0} GetTool(\"{1}\")", tagString, this.toolName);
						return s;
				} else {
                    return null;
                }
		}

		public override int CheckArguments(int argCount, double[] argDoubles,
		                                   Tuple<int,Type>[] argKeywords, int argSize,
										   String[] argStrings,
										   argItemType[] argTypes) {
				// Requires exactly one token (otherwise 40) of string type (otherwise 8) but does
				// not store it. toolName keeps what the constructor or setToolName gave it.
				if (argCount != 1) return 40;
						if (argTypes[0] != argItemType.ARGSTRING) return 8;
				return 0;
		}
    } // END GetToolCommand

} // end Vallerix.Cmm.Server.Interface namespace
