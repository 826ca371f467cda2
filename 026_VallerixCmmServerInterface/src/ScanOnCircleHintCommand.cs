/*
 * Holds the two non-negative numbers of a ScanOnCircleHint command, set by the constructor, the
 * setters or CheckArguments, and formats them as command text after a tag.
 */
using System;
using Vallerix.Cmm.Server.Devices.Interface;
using System.Globalization;
using Vallerix.Diagnostics;
using Vallerix.Diagnostics.Reporting;


namespace Vallerix.Cmm.Server.Interface
{
	public class ScanOnCircleHintCommand : Command
	{
		#region Internal data (members)
		private double displacement;
		private double form;
		#endregion

		#region public members
		#region Constructor(s)
		public ScanOnCircleHintCommand(int tgNum)
			: base(tgNum, tagIdType.CommandTag, commandNameType.ScanOnCircleHint)
		{
		}
		public ScanOnCircleHintCommand(int tgNum, double inDisplacement, double inForm)
			: base(tgNum, tagIdType.CommandTag, commandNameType.ScanOnCircleHint)
		{
			displacement = inDisplacement;
			form = inForm;
		}
		#endregion

		#region Destructor(s)
		~ScanOnCircleHintCommand() { }
		#endregion

		public void setDisplacement(double inDisplacement)
		{
			displacement = inDisplacement;
		}
		public void setForm(double inForm)
		{
			form = inForm;
		}
		public double getDisplacement()
		{
			return displacement;
		}
		public double getForm()
		{
			return form;
		}
		#region Base class overrides
		/// <summary>
		/// Both values print with five decimals and a period separator, for example "T
		/// ScanOnCircleHint(0.10000,0.02000)" for tag "T".
		/// </summary>
		public string getCommandStringT(string tagString)
		{
			NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
			return String.Format(nfi,
				"{0} ScanOnCircleHint({1:f5},{2:f5})",
				tagString,
				displacement, form);
		}
		#endregion

		/**
		ScanOnCircleHintCommand (double, double)
		*/
		#region Check for correctness of arguments
		public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
		{
			// Expects value, separator, value. Both numbers may be zero but not negative, so (0,
			// 0.01) passes and (-0.1, 0.01) fails. Every failure, whether of count, type or sign,
			// returns the same parse-error code.
			if (argCount != 3 ||
				argTypes[0] != argItemType.ARGDOUBLE || argTypes[1] == argItemType.ARGDOUBLE ||
				argTypes[2] != argItemType.ARGDOUBLE ||
				argDoubles[0] < 0.0 || argDoubles[2] < 0.0)
			{
				return ReportNode.ERR_COMMAND_COULD_NOT_BE_PARSED;
			}
			// The fields change only when all conditions above hold.
			displacement = argDoubles[0];
			form = argDoubles[2];

			return ReportNode.NO_ERROR;
		}
		#endregion

		#endregion
	}
}
