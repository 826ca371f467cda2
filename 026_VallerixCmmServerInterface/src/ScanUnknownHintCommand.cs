/*
 * Holds the single positive radius of a ScanUnknownHint command, filled by the constructor, the
 * setter or CheckArguments, and formats it as command text after a tag.
 */
using System;
using Vallerix.Cmm.Server.Devices.Interface;
using System.Globalization;
using Vallerix.Diagnostics;
using Vallerix.Diagnostics.Reporting;


namespace Vallerix.Cmm.Server.Interface
{
	public class ScanUnknownHintCommand : Command
	{
		#region Internal data (members)
		private double minRadius;
		#endregion

		#region public members
		#region Constructor(s)
		public ScanUnknownHintCommand(int tgNum)
			: base(tgNum, tagIdType.CommandTag, commandNameType.ScanUnknownHint)
		{
		}
		public ScanUnknownHintCommand(int tgNum, double inMinRadius)
			: base(tgNum, tagIdType.CommandTag, commandNameType.ScanUnknownHint)
		{
			minRadius = inMinRadius;
		}
		#endregion

		#region Destructor(s)
		~ScanUnknownHintCommand() { }
		#endregion

		public void setMinRadius(double inMinRadius)
		{
			minRadius = inMinRadius;
		}

		public double getMinRadius()
		{
			return minRadius;
		}
		#region Base class overrides
		/// <summary>
		/// Prints the radius with five decimals under the invariant culture, for example 0.5 as
		/// 0.50000.
		/// </summary>
		public string getCommandStringT(string tagString)
		{
			NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
			return String.Format(nfi,
				"{0} ScanUnknownHint({1:f5})",
				tagString, minRadius);
		}
		#endregion

		/**
		ScanUnknownHintCommand(double)
		*/
		#region Check for correctness of arguments
		public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
		{
			// Only a single entry with no separator is accepted. Count, type and value failures
			// each return a distinct error code, checked in that order.
			if (argCount != 1)
				return ReportNode.ERR_COMMAND_WRONG_NUMBER_OF_ARGUMENTS;
			if (argTypes[0] != argItemType.ARGDOUBLE)
				return ReportNode.ERR_COMMAND_WRONG_ARGUMENT;
			// Zero is rejected as well as negatives, so 0.0 returns the nonpositive-radius error
			// while 0.001 is stored.
			if (argDoubles[0] <= 0.0)
				return ReportNode.ERR_SAMPLE_RADIUS_NONPOSITIVE;

			minRadius = argDoubles[0];

			return ReportNode.NO_ERROR;
		}
		#endregion

		#endregion
	}
}
