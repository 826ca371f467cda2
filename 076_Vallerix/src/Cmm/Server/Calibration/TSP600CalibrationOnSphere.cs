/*
 * Uses the same deflection limits as TSP25CalibrationOnSphere and supplies a diagonal default
 * rotation: the same small value on i of X, j of Y and k of Z, and zeros elsewhere.
 */
using Vallerix.Math.Geometry;
using Vallerix.Diagnostics;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Calibration
{
	public class TSP600CalibrationOnSphere : TScanningCalibrationOnSphere
	{
        public TSP600CalibrationOnSphere(tPolynomialCoefficients matrix)
            : base(matrix)
		{
			MinDeflection = 0.2;
			MaxDeflection = 0.5;
			MaxDeflectionAllowed = 1.2;
			NominalDeflection = 0.3;
		}

 
        public static TRotation GetDefaultMatrix()
		{
			return new TRotation {
				X = new TDirection { j = 0, i = 6e-05, k = 0 },
				Y = new TDirection { j = 6e-05, i = 0, k = 0 },
				Z = new TDirection { j = 0, i = 0, k = 6e-05 } };
		}

	}
}
