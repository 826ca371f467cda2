/*
 * Holds the coordinate-system selection of a SetCoordSystem command, as a value of
 * Command.coordSysType. CheckArguments accepts exactly one keyword entry naming one of four
 * systems and stores it, leaving the field unchanged on failure. getCommandStringT turns the
 * stored value back into keyword text after a caller-supplied tag.
 */
using System;
using Vallerix.Cmm.Server.Devices.Interface;
using System.Globalization;
using Vallerix.Diagnostics;
using Vallerix.Diagnostics.Reporting;


namespace Vallerix.Cmm.Server.Interface
{
	public class SetCoordSystemCommand : Command
	{
		#region Internal data (members)
		/// <summary>
		/// Keeps the enum's default value until the constructor, setCsyType or CheckArguments sets
		/// it.
		/// </summary>
		private Command.coordSysType coordSys;
		#endregion

		#region public members
		#region Constructor(s)
		public SetCoordSystemCommand(int tgNum)
			: base(tgNum, tagIdType.CommandTag, commandNameType.SetCoordSystem)
		{
		}
		public SetCoordSystemCommand(int tgNum, Command.coordSysType inCoordSys)
			: base(tgNum, tagIdType.CommandTag, commandNameType.SetCoordSystem)
		{
			coordSys = inCoordSys;
		}
		#endregion

		#region Destructor(s)
		~SetCoordSystemCommand() { }
		#endregion

		public void setCsyType(Command.coordSysType cst)
		{
			coordSys = cst;
		}
		public Command.coordSysType getCsyType()
		{
			return coordSys;
		}
		#region Base class overrides
		/// <summary>
		/// The system is written as the text returned by Command.getKeyString, not as its integer
		/// value.
		/// </summary>
		public string getCommandStringT(string tagString)
		{
			NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
			return String.Format(nfi,
				"{0} SetCoordSystem({1})",
				tagString, Command.getKeyString(getCsyType()));
		}
		#endregion

		/**
		SetCoordSystem(enumerateType)
		*/
		#region Check for correctness of arguments
		public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
		{
			// Any other entry count is reported as a wrong number of arguments rather than as a
			// parse error.
			if (argCount != 1)
				return ReportNode.ERR_COMMAND_WRONG_NUMBER_OF_ARGUMENTS;
			// The single entry must be a keyword. Item1 holds the enum value as an int and Item2
			// holds the enum's type, the coordinate-system type of the keyword table. The listed
			// systems are stage, workpiece, sheet and basis.
			if (argTypes[0] != argItemType.ARGKEYWORD || (argKeywords[0].Item1 != (int)Command.coordSysType.cdStageCsy &&
				argKeywords[0].Item1 != (int)Command.coordSysType.cdWorkpieceCsy && argKeywords[0].Item1 != (int)Command.coordSysType.cdSheetCsy &&
				argKeywords[0].Item1 != (int)Command.coordSysType.cdBasisCsy) || argKeywords[0].Item2 != typeof(global::Vallerix.Cmm.Server.Interface.coordSysType))
			{
				return ReportNode.ERR_COMMAND_COULD_NOT_BE_PARSED;
			}
			// Item1 is cast back to the enum; the checks above have already limited it to one of
			// the four listed members.
			coordSys = (coordSysType)argKeywords[0].Item1;

			return ReportNode.NO_ERROR;
		}
		#endregion

		#endregion
	}
}
