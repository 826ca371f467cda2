/*
 * Holds the parameters of a ScanInPlaneEndIsPlane command: a start point with two direction
 * triples, a direction triple with a step width, an end point with its own triple, a point count
 * and an entry triple. Values come in through the full constructor, through the setters, or
 * through CheckArguments. CheckArguments validates the parser's flat argument arrays and copies
 * them into the fields only when every check passes. getCommandStringT writes the current fields
 * back out as command text after a caller-supplied tag, in the same order CheckArguments reads
 * them.
 */
using System;
using Vallerix.Cmm.Server.Devices.Interface;
using System.Globalization;
using Vallerix.Diagnostics;
using Vallerix.Diagnostics.Reporting;

namespace Vallerix.Cmm.Server.Interface
{
	public class ScanInPlaneEndIsPlaneCommand : Command
	{
		#region Internal data (members)
		private double sx;
		private double sy;
		private double sz;
		/// <summary>
		/// The four TargetVector fields are created with the object, so the setters can call
		/// setValues on them even after the tag-only constructor.
		/// </summary>
		private TargetVector sIJK = new TargetVector();
		private TargetVector nIJK = new TargetVector();
		private double dx;
		private double dy;
		private double dz;
		private double stepW;
		private double px;
		private double py;
		private double pz;
		private TargetVector pIJK = new TargetVector();
		/// <summary>
		/// Kept as an int, so the {20:d} item in getCommandStringT can format it directly.
		/// CheckArguments truncates the parsed double only after proving it has no fractional part.
		/// </summary>
		private int num;
		private TargetVector eIJK = new TargetVector();
		#endregion

		#region public members
		#region Constructor(s)
		/// <summary>
		/// Leaves every scalar at zero and every vector at its initial instance until the setters
		/// or CheckArguments fill them.
		/// </summary>
		public ScanInPlaneEndIsPlaneCommand(int tgNum)
			: base(tgNum, tagIdType.CommandTag, commandNameType.ScanInPlaneEndIsPlane)
		{
		}
		/// <summary>
		/// Parameters follow the order of the command text. Parameter k after tgNum is therefore
		/// read from argument index 2k in CheckArguments; for example, inStepW is value 12 at index
		/// 24.
		/// </summary>
		public ScanInPlaneEndIsPlaneCommand(
			int tgNum,
			double inSx, double inSy, double inSz,
			double inSI, double inSJ, double inSK,
			double inNI, double inNJ, double inNK,
			double inDx, double inDy, double inDz, double inStepW,
			double inPx, double inPy, double inPz,
			double inPI, double inPJ, double inPK,
			int inNum, double inEI, double inEJ, double inEK
		)
			: base(tgNum, tagIdType.CommandTag, commandNameType.ScanInPlaneEndIsPlane)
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
			px = inPx;
			py = inPy;
			pz = inPz;
			pIJK.setValues(inPI, inPJ, inPK);
			num = inNum;
			eIJK.setValues(inEI, inEJ, inEK);
		}
		#endregion

		#region Destructor(s)
		~ScanInPlaneEndIsPlaneCommand() { }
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
		public void setPx(double inPx)
		{
			px = inPx;
		}
		public void setPy(double inPy)
		{
			py = inPy;
		}
		public void setPz(double inPz)
		{
			pz = inPz;
		}
		public void setPIJK(double inPI, double inPJ, double inPK)
		{
			pIJK.setValues(inPI, inPJ, inPK);
		}
		public void setNum(int inNum)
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
		public double getPx()
		{
			return px;
		}
		public double getPy()
		{
			return py;
		}
		public double getPz()
		{
			return pz;
		}
		public double getPI()
		{
			return pIJK.getI();
		}
		public double getPJ()
		{
			return pIJK.getJ();
		}
		public double getPK()
		{
			return pIJK.getK();
		}
		public int getNum()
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
		/// Uses the invariant culture, so the decimal separator is always a period whatever the
		/// server locale. Each double gets five decimals, so 12.5 prints as 12.50000, and num
		/// prints as a plain integer. The tag is followed by one space and then the command name.
		/// </summary>
		public string getCommandStringT(string tagString)
		{
			NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
			return String.Format(nfi,
				"{0} ScanInPlaneEndIsPlane("
				+ "{1:f5},{2:f5},{3:f5},"			// Start
				+ "{4:f5},{5:f5},{6:f5},"			// Surface normal
				+ "{7:f5},{8:f5},{9:f5},"			// Probe normal
				+ "{10:f5},{11:f5},{12:f5},{13:f5},"	// Control parameters staying
				+ "{14:f5},{15:f5},{16:f5},"		// End points
				+ "{17:f5},{18:f5},{19:f5},"		// End normal
				+ "{20:d},"							// Number of points
				+ "{21:f5},{22:f5},{23:f5})",		// Entry normal
				tagString,
				sx, sy, sz,
				sIJK.getI(), sIJK.getJ(), sIJK.getK(),
				nIJK.getI(), nIJK.getJ(), nIJK.getK(),
				dx, dy, dz,
				stepW,
				px, py, pz,
				pIJK.getI(), pIJK.getJ(), pIJK.getK(),
				num,
				eIJK.getI(), eIJK.getJ(), eIJK.getK());
		}
		#endregion

		/**
		ScanInPlaneEndIsPlaneCommand(double, double, double, double, double, double, double, double, double, double, double, double, double,
		double, double, double, double, double, double, int, double, double, double)
		*/
		#region Check for correctness of arguments
		public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
		{
			// The parser produces alternating entries: a value, then a separator. So value
			// k sits at index 2k, and 45 entries hold 23 values.
			if (argCount != 45)
				return ReportNode.ERR_COMMAND_COULD_NOT_BE_PARSED;

			// These are value 9, value 16 and value 19, the last being the point count. They are
			// tested before the full loop, so a non-number there yields the parse error before any
			// range check reads its value.
			if (argTypes[18] != argItemType.ARGDOUBLE || argTypes[32] != argItemType.ARGDOUBLE || argTypes[38] != argItemType.ARGDOUBLE)
				return ReportNode.ERR_COMMAND_COULD_NOT_BE_PARSED;

			// Index 24 is value 12, the step width. Zero or negative is rejected with its own
			// code, which the caller sees ahead of any type error found later in the loop.
			if (argDoubles[24] <= 0.0)//stepW
				return ReportNode.ERR_STEP_WIDTH_VALUE_OUT_OF_RANGE;

			if (argDoubles[38] <= 0.0)//Number
				return ReportNode.ERR_INPLANE_NUMBER_TO_SMALL;

			// Requires a whole count: 5.0 gives 5.0 - 5 = 0 and passes, while 5.5 gives 0.5 and
			// returns the not-integer error.
			if (argDoubles[38] - (int)argDoubles[38] != 0.0)
				return ReportNode.ERR_INPLANE_NUMBER_NOT_INTEGER;

			// Checks that values 0 to 20 are numbers and that the separators after them, at odd
			// indices 1 to 41, are not numbers.
			for (int argCountIndex = 0; argCountIndex < 21; argCountIndex++)
			{
				if (argTypes[2 * argCountIndex] != argItemType.ARGDOUBLE || argTypes[2 * argCountIndex + 1] == argItemType.ARGDOUBLE)
					return ReportNode.ERR_COMMAND_COULD_NOT_BE_PARSED;
			}

			// Fields are assigned only after all checks, so a rejected command leaves earlier
			// values in place.
			sx = argDoubles[0];
			sy = argDoubles[2];
			sz = argDoubles[4];
			// Here the vectors are replaced with new TargetVector instances, whereas the setters
			// update the existing instances in place.
			sIJK = new TargetVector(argDoubles[6], argDoubles[8], argDoubles[10]);
			nIJK = new TargetVector(argDoubles[12], argDoubles[14], argDoubles[16]);
			dx = argDoubles[18];
			dy = argDoubles[20];
			dz = argDoubles[22];
			stepW = argDoubles[24];
			px = argDoubles[26];
			py = argDoubles[28];
			pz = argDoubles[30];
			pIJK = new TargetVector(argDoubles[32], argDoubles[34], argDoubles[36]);
			// The cast loses nothing, because the check above has shown the value is whole.
			num = (int)argDoubles[38];
			eIJK = new TargetVector(argDoubles[40], argDoubles[42], argDoubles[44]);

			return ReportNode.NO_ERROR;
		}
		#endregion
		#endregion
	}
}
