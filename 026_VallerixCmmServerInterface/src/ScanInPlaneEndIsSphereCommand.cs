/*
 * Holds the parameters of a ScanInPlaneEndIsSphere command: a start point with two direction
 * triples, a direction triple with a step width, an end point, a diameter, a point count and an
 * entry triple. The constructor, the setters or CheckArguments fill the fields. CheckArguments
 * copies values from the parser's alternating value/separator arrays only after all type and range
 * checks pass. getCommandStringT emits the fields in that same order after a caller-supplied tag.
 */
using System;
using Vallerix.Cmm.Server.Devices.Interface;
using System.Globalization;
using Vallerix.Diagnostics;
using Vallerix.Diagnostics.Reporting;


namespace Vallerix.Cmm.Server.Interface
{
	public class ScanInPlaneEndIsSphereCommand : Command
	{
		#region Internal data (members)
		private double sx;
		private double sy;
		private double sz;
		/// <summary>
		/// Created with the object, so setSIJK and the other vector setters work after the tag-only
		/// constructor.
		/// </summary>
		private TargetVector sIJK = new TargetVector();
		private TargetVector nIJK = new TargetVector();
		private double dx;
		private double dy;
		private double dz;
		private double stepW;
		private double ex;
		private double ey;
		private double ez;
		private double dia;
		/// <summary>
		/// Stored as a double, unlike the plane variant. getCommandStringT casts it to int because
		/// the d format specifier accepts only integral types and throws a FormatException for a
		/// double.
		/// </summary>
		private double num;
		private TargetVector eIJK = new TargetVector();
		#endregion

		#region public members
		#region Constructor(s)
		public ScanInPlaneEndIsSphereCommand(int tgNum)
			: base(tgNum, tagIdType.CommandTag, commandNameType.ScanInPlaneEndIsSphere)
		{
		}
		/// <summary>
		/// Parameter order matches the command text. Parameter k after tgNum is read from argument
		/// index 2k, so inDia is value 16 at index 32 and inNum is value 17 at index 34.
		/// </summary>
		public ScanInPlaneEndIsSphereCommand(
			int tgNum,
			double inSx, double inSy, double inSz,
			double inSI, double inSJ, double inSK,
			double inNI, double inNJ, double inNK,
			double inDx, double inDy, double inDz, double inStepW,
			double inEx, double inEy, double inEz,
			double inDia, double inNum,
			double inEI, double inEJ, double inEK
		)
			: base(tgNum, tagIdType.CommandTag, commandNameType.ScanInPlaneEndIsSphere)
		{
			sx = inSx;
			sy = inSy;
			sz = inSz;
			sIJK.setValues(inSI, inSJ, inSK);
			nIJK.setValues(inNI, inNJ, inNK);
			dx = inDx;
			dy = inDy;
			dz = inDz;
			stepW = inStepW;
			ex = inEx;
			ey = inEy;
			ez = inEz;
			dia = inDia;
			num = inNum;
			eIJK.setValues(inEI, inEJ, inEK);
		}
		#endregion

		#region Destructor(s)
		~ScanInPlaneEndIsSphereCommand() { }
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
		public void setSIJK(double inSI, double inSJ, double inSK)
		{
			sIJK.setValues(inSI, inSJ, inSK);
		}
		public void setNIJK(double inNI, double inNJ, double inNK)
		{
			nIJK.setValues(inNI, inNJ, inNK);
		}
		public void setDx(double inDx)
		{
			dx = inDx;
		}
		public void setDy(double inDy)
		{
			dy = inDy;
		}
		public void setDz(double inDz)
		{
			dz = inDz;
		}
		public void setStepW(double inStepW)
		{
			stepW = inStepW;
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
		public void setDia(double inDia)
		{
			dia = inDia;
		}
		public void setNum(double inNum)
		{
			num = inNum;
		}
		public void setEIJK(double inEI, double inEJ, double inEK)
		{
			eIJK.setValues(inEI, inEJ, inEK);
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
		public double getSI()
		{
			return sIJK.getI();
		}
		public double getSJ()
		{
			return sIJK.getJ();
		}
		public double getSK()
		{
			return sIJK.getK();
		}
		public double getNI()
		{
			return nIJK.getI();
		}
		public double getNJ()
		{
			return nIJK.getJ();
		}
		public double getNK()
		{
			return nIJK.getK();
		}
		public double getDx()
		{
			return dx;
		}
		public double getDy()
		{
			return dy;
		}
		public double getDz()
		{
			return dz;
		}
		public double getStepW()
		{
			return stepW;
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
		public double getDia()
		{
			return dia;
		}
		public double getNum()
		{
			return num;
		}
		public double getEI()
		{
			return eIJK.getI();
		}
		public double getEJ()
		{
			return eIJK.getJ();
		}
		public double getEK()
		{
			return eIJK.getK();
		}
		#region Base class overrides
		/// <summary>
		/// Invariant culture keeps a period as the decimal separator, and doubles get five
		/// decimals. For example, a num of 8.0 is cast and printed as 8, and a diameter of 2 prints
		/// as 2.00000.
		/// </summary>
		public string getCommandStringT(string tagString)
		{
			NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
			return String.Format(nfi,
				"{0} ScanInPlaneEndIsSphere("
				+ "{1:f5},{2:f5},{3:f5},"			// Start
				+ "{4:f5},{5:f5},{6:f5},"			// Surface normal
				+ "{7:f5},{8:f5},{9:f5},"			// Probe normal
				+ "{10:f5},{11:f5},{12:f5},{13:f5},"	// Control parameters staying
				+ "{14:f5},{15:f5},{16:f5},"		// End points
				+ "{17:f5},"						// End diameter
				+ "{18:d},"							// Number of points
				+ "{19:f5},{20:f5},{21:f5})",		// Entry normal
				tagString,
				sx, sy, sz,
				sIJK.getI(), sIJK.getJ(), sIJK.getK(),
				nIJK.getI(), nIJK.getJ(), nIJK.getK(),
				dx, dy, dz,
				stepW,
				ex, ey, ez,
				dia,
				(int)num,
				eIJK.getI(), eIJK.getJ(), eIJK.getK());
		}
		#endregion

		/**
		ScanInPlaneEndIsSphereCommand(double, double, double, double, double, double, double, double, double, double, double, double, double,
		double, double, double, double, double, double, double, double)
		*/
		#region Check for correctness of arguments
		public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
		{
			int argCountIndex;
			// 41 entries hold 21 values, each followed by a separator except the last.
			if (argCount != 41)
				return ReportNode.ERR_COMMAND_COULD_NOT_BE_PARSED;

			// argCount / 2 is 20, so this loop checks values 0 to 19 and their separators at odd
			// indices 1 to 39. The final value at index 40 has no trailing separator and is tested
			// on its own below. Type failures in this part return the wrong-argument code rather
			// than the parse error.
			for (argCountIndex = 0; argCountIndex < argCount / 2; argCountIndex++)
			{
				if (argTypes[argCountIndex * 2] != argItemType.ARGDOUBLE || argTypes[argCountIndex * 2 + 1] == argItemType.ARGDOUBLE)
					return ReportNode.ERR_COMMAND_WRONG_ARGUMENT;
			}
			if (argTypes[40] != argItemType.ARGDOUBLE)
				return ReportNode.ERR_COMMAND_WRONG_ARGUMENT;

			// Index 24 is value 12, the step width; zero or negative is rejected.
			if (argDoubles[24] <= 0.0)//stepW
				return ReportNode.ERR_STEP_WIDTH_VALUE_OUT_OF_RANGE;

			// Value 16. A diameter of exactly zero is rejected along with negatives.
			if (argDoubles[32] <= 0.0)			// Diameter
				return ReportNode.ERR_INPLANE_DIAMETER_NOT_POSITIVE;

			// Value 17, the point count, must be above zero, so 0.0 returns the too-small error.
			if (argDoubles[34] <= 0.0)
				return ReportNode.ERR_INPLANE_NUMBER_TO_SMALL;

			// 4.0 passes because 4.0 - 4 = 0, while 4.25 leaves 0.25 and returns the not-integer
			// error.
			if (argDoubles[34] - (int)argDoubles[34] != 0.0)
				return ReportNode.ERR_INPLANE_NUMBER_NOT_INTEGER;

			for (argCountIndex = 0; argCountIndex < 16; argCountIndex++)
			{
				if (argTypes[2 * argCountIndex] != argItemType.ARGDOUBLE || argTypes[2 * argCountIndex + 1] == argItemType.ARGDOUBLE)
					return ReportNode.ERR_COMMAND_COULD_NOT_BE_PARSED;
			}

			// All fields are written only after every check has passed, so a rejected command
			// keeps its previous values.
			sx = argDoubles[0];
			sy = argDoubles[2];
			sz = argDoubles[4];
			// New TargetVector instances replace the existing ones here; the setters instead
			// modify the current instances.
			sIJK = new TargetVector(argDoubles[6], argDoubles[8], argDoubles[10]);
			nIJK = new TargetVector(argDoubles[12], argDoubles[14], argDoubles[16]);
			dx = argDoubles[18];
			dy = argDoubles[20];
			dz = argDoubles[22];
			stepW = argDoubles[24];
			ex = argDoubles[26];
			ey = argDoubles[28];
			ez = argDoubles[30];
			dia = argDoubles[32];
			// Kept as the whole-valued double; it is truncated to int only when formatted.
			num = argDoubles[34];
			eIJK = new TargetVector(argDoubles[36], argDoubles[38], argDoubles[40]);

			return ReportNode.NO_ERROR;
		}
		#endregion
		#endregion
	}
}
