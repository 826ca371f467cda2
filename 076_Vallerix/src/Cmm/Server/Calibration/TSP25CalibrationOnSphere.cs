/*
 * Sets up scanning calibration on a sphere with fixed deflection limits and supplies default
 * compensation rotations per probe type. The constructor hands the given coefficient matrix to the
 * base class, then sets the minimum, maximum, maximum-allowed and nominal deflection.
 * GetDefaultMatrix is static and does not depend on any instance.
 */
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Math.Geometry;
using Vallerix.Diagnostics;

namespace Vallerix.Cmm.Server.Calibration
{
	public class TSP25CalibrationOnSphere : TScanningCalibrationOnSphere
	{

        public TSP25CalibrationOnSphere(tPolynomialCoefficients matrix)
            : base(matrix)
		{
			MinDeflection = 0.2;
			MaxDeflection = 0.5;
			MaxDeflectionAllowed = 1.2;
			NominalDeflection = 0.3;
		}

 
        /// <summary>
        /// Returns a fixed rotation for TIP60, TIP80, TIP80_LONG and TLC.
        /// </summary>
        public static TRotation GetDefaultMatrix(CMM_PROBE_TYPE module)
		{
			switch( module )
			{
				case CMM_PROBE_TYPE.TIP60: // SP25x+60	
					return new TRotation {
						X = new TDirection { j = -1.062e-05, i = 6.141e-05, k = 6.6e-05 },
						Y = new TDirection { j = -5.314e-05, i = 3.188e-05, k = -6.6e-05 },
						Z = new TDirection { j = 4.133e-05, i = 3.262e-05, k = -0.00013 } };
					
				case CMM_PROBE_TYPE.TIP80: // SP25x+80		
					return new TRotation {
						X = new TDirection { j = 2.29e-05, i = 3.96e-05, k = 1.73e-05 },
						Y = new TDirection { j = -3.39e-05, i = -6.1e-06, k = 2.88e-05 },
						Z = new TDirection { j = -5.43e-05, i = 5.32e-05, k = -0.0001072 } };
					
				case CMM_PROBE_TYPE.TIP80_LONG: // SP25M		
					return new TRotation {
						X = new TDirection { j = -1.365e-05, i = 7.887e-05, k = 6.6e-05 },
						Y = new TDirection { j = -6.825e-05, i = 4.095e-05, k = -6.6e-05 },
						Z = new TDirection { j = 5.309e-05, i = 3.033e-05, k = -0.00013 } };
					
				case CMM_PROBE_TYPE.TLC: // SP25M		
					return new TRotation {
						X = new TDirection { j = -2.593e-05, i = 0.00014982, k = 6.6e-05 },
						Y = new TDirection { j = -0.00012965, i = 7.779e-05, k = -6.6e-05 },
						Z = new TDirection { j = 0.00010084, i = 5.762e-05, k = -0.00013 } };
			}
			// Any other probe type gets a TRotation built by its default constructor.
			return new TRotation();
		}

	}
}
