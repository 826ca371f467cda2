/*
 * Holds a ScanOnCircle command made of two points, one direction triple and three further scalars,
 * ending with a step width. The fields are filled by the full constructor, the setters, or
 * CheckArguments, which accepts the parser's alternating value/separator arrays. getCommandStringT
 * writes all twelve values back out after a caller-supplied tag.
 */
using System;
using Vallerix.Cmm.Server.Devices.Interface;
using System.Globalization;
using Vallerix.Diagnostics;
using Vallerix.Diagnostics.Reporting;


namespace Vallerix.Cmm.Server.Interface
{
	public class ScanOnCircleCommand : Command
	{
		#region Internal data (members)
		private double cx;
		private double cy;
		private double cz;
		private double sx;
		private double sy;
		private double sz;
		/// <summary>
		/// Created with the object so that setIJK can call setValues after the tag-only
		/// constructor.
		/// </summary>
		private TargetVector theIJK = new TargetVector();
		private double delta;
		private double sfa;
		private double stepW;
		#endregion

		#region public members
		#region Constructor(s)
		public ScanOnCircleCommand(int tgNum)
			: base(tgNum, tagIdType.CommandTag, commandNameType.ScanOnCircle)
		{
		}
		/// <summary>
		/// Parameter k after tgNum is read from argument index 2k in CheckArguments; for example,
		/// inStepW is value 11 at index 22.
		/// </summary>
		public ScanOnCircleCommand(
			int tgNum,
			double inCx, double inCy, double inCz,
			double inSx, double inSy, double inSz,
			double inI, double inJ, double inK,
			double inDelta,
			double inSfa,
			double inStepW
		)
			: base(tgNum, tagIdType.CommandTag, commandNameType.ScanOnCircle)
		{
			cx = inCx;
			cy = inCy;
			cz = inCz;
			sx = inSx;
			sy = inSy;
			sz = inSz;
			theIJK.setValues(inI, inJ, inK);
			delta = inDelta;
			sfa = inSfa;
			stepW = inStepW;
		}
		#endregion

		#region Destructor(s)
		~ScanOnCircleCommand() { }
		#endregion

		public void setCx(double inCx)
		{
			cx = inCx;
		}
		public void setCy(double inCy)
		{
			cy = inCy;
		}
		public void setCz(double inCz)
		{
			cz = inCz;
		}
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
		public void setIJK(double inI, double inJ, double inK)
		{
			theIJK.setValues(inI, inJ, inK);
		}
		public void setDelta(double inDelta)
		{
			delta = inDelta;
		}
		public void setSfa(double inSfa)
		{
			sfa = inSfa;
		}
		public void setStepW(double inStepW)
		{
			stepW = inStepW;
		}
		public double getCx()
		{
			return cx;
		}
		public double getCy()
		{
			return cy;
		}
		public double getCz()
		{
			return cz;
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
		public double getDelta()
		{
			return delta;
		}
		public double getSfa()
		{
			return sfa;
		}
		public double getStepW()
		{
			return stepW;
		}
		#region Base class overrides
		/// <summary>
		/// All twelve values are printed with five decimals under the invariant culture, so the
		/// separator is always a period.
		/// </summary>
		public string getCommandStringT(string tagString)
		{
			NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
			return String.Format(nfi,
				"{0} ScanOnCircle({1:f5},{2:f5},{3:f5},{4:f5},{5:f5},{6:f5},{7:f5},{8:f5},{9:f5},{10:f5},{11:f5},{12:f5})",
				tagString,
				cx, cy, cz,
				sx, sy, sz,
				theIJK.getI(), theIJK.getJ(), theIJK.getK(),
				delta,
				sfa,
				stepW);
		}
		#endregion

		/**
		ScanOnCircleCommand(double, double, double, double, double, double, double, double, double, double, double, double)
		*/
		#region Check for correctness of arguments
		public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
		{
			// 23 entries hold 12 values separated by 11 separators.
			if (argCount != 23)
				return ReportNode.ERR_COMMAND_COULD_NOT_BE_PARSED;

			// The last value, at index 22, has no separator after it, so it is tested apart from
			// the loop. The loop covers values 0 to 10 and the separators at indices 1 to 21.
			if(argTypes[22] != argItemType.ARGDOUBLE)
				return ReportNode.ERR_COMMAND_COULD_NOT_BE_PARSED;

			for (int argCountIndex = 0; argCountIndex < 11; argCountIndex++)
			{
				if (argTypes[2 * argCountIndex] != argItemType.ARGDOUBLE || argTypes[2 * argCountIndex + 1] == argItemType.ARGDOUBLE)
					return ReportNode.ERR_COMMAND_COULD_NOT_BE_PARSED;
			}

			// Assignment happens only after every check passes, so a rejected command keeps its
			// earlier values.
			cx = argDoubles[0];
			cy = argDoubles[2];
			cz = argDoubles[4];
			sx = argDoubles[6];
			sy = argDoubles[8];
			sz = argDoubles[10];
			// Replaces the vector with a new instance, whereas setIJK changes the existing one in
			// place.
			theIJK = new TargetVector(argDoubles[12], argDoubles[14], argDoubles[16]);
			delta = argDoubles[18];
			sfa = argDoubles[20];
			stepW = argDoubles[22];

			return ReportNode.NO_ERROR;
		}
		#endregion
		#endregion
	}
}
