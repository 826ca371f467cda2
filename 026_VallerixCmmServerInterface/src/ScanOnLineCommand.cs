/*
 * Holds a ScanOnLine command made of a start point, an end point, one direction triple and a step
 * width. The fields are filled by the full constructor, the setters, or CheckArguments, which
 * reads the parser's alternating value/separator arrays and rejects a non-positive step width.
 * getCommandStringT writes the ten values back out after a caller-supplied tag.
 */
using System;
using Vallerix.Cmm.Server.Devices.Interface;
using System.Globalization;
using Vallerix.Diagnostics;
using Vallerix.Diagnostics.Reporting;


namespace Vallerix.Cmm.Server.Interface
{
	public class ScanOnLineCommand : Command
	{
		#region Internal data (members)
		private double sx;
		private double sy;
		private double sz;
		private double ex;
		private double ey;
		private double ez;
		/// <summary>
		/// Created with the object so that setIJK can call setValues after the tag-only
		/// constructor.
		/// </summary>
		private TargetVector theIJK = new TargetVector();
		private double stepW;
		#endregion

		#region public members
		#region Constructor(s)
		public ScanOnLineCommand(int tgNum)
			: base(tgNum, tagIdType.CommandTag, commandNameType.ScanOnLine)
		{
		}
		/// <summary>
		/// Parameter k after tgNum corresponds to argument index 2k in CheckArguments, so inStepW,
		/// value 9, sits at index 18.
		/// </summary>
		public ScanOnLineCommand(
			int tgNum,
			double inSx, double inSy, double inSz,
			double inEx, double inEy, double inEz,
			double inI, double inJ, double inK,
			double inStepW
		)
			: base(tgNum, tagIdType.CommandTag, commandNameType.ScanOnLine)
		{
			sx = inSx;
			sy = inSy;
			sz = inSz;
			ex = inEx;
			ey = inEy;
			ez = inEz;
			theIJK.setValues(inI, inJ, inK);
			stepW = inStepW;
		}
		#endregion

		#region Destructor(s)
		~ScanOnLineCommand() { }
		#endregion

		public void setSx(double inSx)
		{
			sx = inSx;
		}
		public void setSy(double inSy)
		{
			sy = inSy;
		}
		public void setSz(double inSz)
		{
			sz = inSz;
		}
		public void setEx(double inEx)
		{
			ex = inEx;
		}
		public void setEy(double inEy)
		{
			ey = inEy;
		}
		public void setEz(double inEz)
		{
			ez = inEz;
		}
		public void setIJK(double inI, double inJ, double inK)
		{
			theIJK.setValues(inI, inJ, inK);
		}
		public void setStepW(double inStepW)
		{
			stepW = inStepW;
		}
		public double getSx()
		{
			return sx;
		}
		public double getSy()
		{
			return sy;
		}
		public double getSz()
		{
			return sz;
		}
		public double getEx()
		{
			return ex;
		}
		public double getEy()
		{
			return ey;
		}
		public double getEz()
		{
			return ez;
		}
		public double getI()
		{
			return theIJK.getI();
		}
		public double getJ()
		{
			return theIJK.getJ();
		}
		public double getK()
		{
			return theIJK.getK();
		}
		public double getStepW()
		{
			return stepW;
		}
		#region Base class overrides
		/// <summary>
		/// Uses five decimals and the invariant culture, so 3 prints as 3.00000 in every locale.
		/// </summary>
		public string getCommandStringT(string tagString)
		{
			NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
			return String.Format(nfi,
				"{0} ScanOnLine({1:f5},{2:f5},{3:f5},{4:f5},{5:f5},{6:f5},{7:f5},{8:f5},{9:f5},{10:f5})",
				tagString,
				sx, sy, sz,
				ex, ey, ez,
				theIJK.getI(), theIJK.getJ(), theIJK.getK(),
				stepW);
		}
		#endregion

		/**
		ScanOnLineCommand(double, double, double, double, double, double, double, double, double, double)
		*/
		#region Check for correctness of arguments
		public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
		{
			// 19 entries hold 10 values separated by 9 separators.
			if (argCount != 19)
				return ReportNode.ERR_COMMAND_COULD_NOT_BE_PARSED;

			// The step width is the last value and has no separator after it. It is type-checked
			// first because the next line reads its value.
			if(argTypes[18] != argItemType.ARGDOUBLE)
				return ReportNode.ERR_COMMAND_COULD_NOT_BE_PARSED;

			// Zero is rejected as well as negatives, so 0.0 returns the step-width error while 0.1
			// continues.
			if (argDoubles[18] <= 0.0)
				return ReportNode.ERR_STEP_WIDTH_VALUE_OUT_OF_RANGE;

			// Covers values 0 to 8 and the separators at indices 1 to 17.
			for (int argCountIndex = 0; argCountIndex < 9; argCountIndex++)
			{
				if (argTypes[2 * argCountIndex] != argItemType.ARGDOUBLE || argTypes[2 * argCountIndex + 1] == argItemType.ARGDOUBLE)
					return ReportNode.ERR_COMMAND_COULD_NOT_BE_PARSED;
			}

			// Fields are written only after all checks pass, so a rejected command keeps its
			// previous values.
			sx = argDoubles[0];
			sy = argDoubles[2];
			sz = argDoubles[4];
			ex = argDoubles[6];
			ey = argDoubles[8];
			ez = argDoubles[10];
			// Replaces the vector instance, while setIJK edits the existing one.
			theIJK = new TargetVector(argDoubles[12], argDoubles[14], argDoubles[16]);
			stepW = argDoubles[18];

			return ReportNode.NO_ERROR;
		}
		#endregion
		#endregion
	}
}
