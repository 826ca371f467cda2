/*
 * Holds the two non-negative numbers of a ScanOnLineHint command, filled by the constructor, the
 * setters or CheckArguments, and formats them as command text after a tag.
 */
using System;
using Vallerix.Cmm.Server.Devices.Interface;
using System.Globalization;
using Vallerix.Diagnostics;
using Vallerix.Diagnostics.Reporting;


namespace Vallerix.Cmm.Server.Interface
{
	public class ScanOnLineHintCommand : Command
	{
		#region Internal data (members)
		private double angle;
		private double form;
		#endregion

		#region public members
		#region Constructor(s)
		public ScanOnLineHintCommand(int tgNum)
			: base(tgNum, tagIdType.CommandTag, commandNameType.ScanOnLineHint)
		{
		}
		public ScanOnLineHintCommand(int tgNum, double inAngle, double inForm)
			: base(tgNum, tagIdType.CommandTag, commandNameType.ScanOnLineHint)
		{
			angle = inAngle;
			form = inForm;
		}
		#endregion

		#region Destructor(s)
		~ScanOnLineHintCommand() { }
		#endregion

		public void setAngle(double inAngle)
		{
			angle = inAngle;
		}
		public void setForm(double inForm)
		{
			form = inForm;
		}
		public double getAngle()
		{
			return angle;
		}
		public double getForm()
		{
			return form;
		}
		#region Base class overrides
		/// <summary>
		/// This format puts a space after the comma, unlike the other scan commands here; for
		/// example, tag "T" gives "T ScanOnLineHint(10.00000, 0.50000)".
		/// </summary>
		public string getCommandStringT(string tagString)
		{
			NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
			return String.Format(nfi,
				"{0} ScanOnLineHint({1:f5}, {2:f5})",
				tagString,
				angle, form);
		}
		#endregion

		/**
		ScanOnLineHintCommand (double, double)
		*/
		#region Check for correctness of arguments
		public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
		{
			// Expects value, separator, value. Zero is allowed for both numbers but negatives are
			// not, and every failure returns the same parse-error code.
			if(argCount != 3 ||
				argTypes[0] != argItemType.ARGDOUBLE || argTypes[1] == argItemType.ARGDOUBLE || 
				argTypes[2] != argItemType.ARGDOUBLE ||
				argDoubles[0] < 0.0 || argDoubles[2] < 0.0)
			{
				return ReportNode.ERR_COMMAND_COULD_NOT_BE_PARSED;
			}
			// The fields change only when all conditions above hold.
			angle = argDoubles[0];
			form = argDoubles[2];

			return ReportNode.NO_ERROR;
		}
		#endregion

		#endregion
	}
}
