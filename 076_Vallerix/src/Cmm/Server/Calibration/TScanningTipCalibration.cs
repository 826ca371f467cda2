using System;
using Vallerix.Math.Geometry;

namespace Vallerix.Cmm.Server.Calibration
{
	/// <summary>
	/// Base of the scanning tip fits: the measured points, the start sphere, the tool and the home
	/// deflection they are fitted from.
	/// </summary>
	public abstract class TScanningTipCalibration
	{
		protected TMeasuredPointArray FPoints = new TMeasuredPointArray();

		public TOffset HomeDeflection;
		public TGeometricSphere Sphere;
		public TCalibrationTool Tool;

		public TMeasuredPointArray Points
		{
			get { return FPoints; }
			set { FPoints = value; }
		}

		public abstract int Execute(ref TScanningTipCalibrationResult result);
	}

	/// <summary>
	/// Fits the polynomial of the given order through the scanning calibration library.
	/// </summary>
	public class TMeltazoScanningTipCalibration : TScanningTipCalibration
	{
		private d_Meltazo_Optimize o_Optimize;

		public byte Order;

		public TMeltazoScanningTipCalibration(d_Meltazo_Optimize o_Meltazo_Optimize)
		{
			this.o_Optimize = o_Meltazo_Optimize;
		}

		public override int Execute(ref TScanningTipCalibrationResult result)
		{
			if (o_Optimize == null)
			{
				Calibration.trace(true, "TMeltazoScanningTipCalibration.Execute", "Problem with event setup");
				return -1;
			}
			return o_Optimize(HomeDeflection, Sphere.Radius, Sphere.Center, Tool.PrimaryDirection, Order, FPoints, ref result);
		}
	}
}
