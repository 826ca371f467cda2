/*
 * Sets a wider deflection range than the SP25 and SP600 variants (0.2 to 0.8, up to 1.5 allowed,
 * 0.5 nominal) and supplies a diagonal default rotation, with one value on i of X, j of Y and k of
 * Z.
 */
using Vallerix.Math.Geometry;
using Vallerix.Diagnostics;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Calibration
{
	public class TSP80CalibrationOnSphere : TScanningCalibrationOnSphere
	{
        public TSP80CalibrationOnSphere(tPolynomialCoefficients matrix)
            : base(matrix)
		{
			MinDeflection = 0.2;
			MaxDeflection = 0.8;
			MaxDeflectionAllowed = 1.5;
			NominalDeflection = 0.5;
		}

 
        public static TRotation GetDefaultMatrix()
		{
			return new TRotation {
				X = new TDirection { j = 0, i = 2.3E-05, k = 0 },
				Y = new TDirection { j = 2.3E-05, i = 0, k = 0 },
				Z = new TDirection { j = 0, i = 0, k = 2.3E-05 } };
		}

	}
}
