/*
 * Wraps a COM scanning-probe calibration library in two independent roles. Optimize builds a fresh
 * calibration object on each call and loads it with the nominal sphere, home deflection, tool
 * direction and fixed convergence settings. It passes the measured points as a 6×N array and
 * copies the fitted polynomial coefficients and sphere into the caller's result.
 * InitTransformPoint instead builds a results object from a stored order, null offset and
 * coefficient matrix and keeps it in scanCompensator, which SetNullOffset and TransformPoint then
 * reuse. Each method reports 0 on success and -2 when the library raises a COMException, which is
 * traced rather than rethrown.
 */
namespace Vallerix.Cmm.Server.Calibration
{
    using System;
    using System.Runtime.InteropServices;
    using Vallerix.Math.Geometry;
    using Vallerix.Cmm.Driver.Interface.v400;
    using Vallerix.Diagnostics;
    using Vallerix.Cmm.Server.Calibration;
    using Vallerix.Cmm.Server;
    using COSCANNING_PROBE_CALIBRATIONLib;

    public class MeltazoDLL : IMeltazoDll
    {
        /// <summary>
        /// Optimize fills these three fields during a call and sets them back to null only on its
        /// success path; after a COMException they keep referring to the failed objects until the
        /// next call replaces them.
        /// </summary>
        private Scanning_probe_calibration scanningDll;
        private IScanning_probe_calibration_parameters scanningParameters;
        private IScanning_probe_calibration_results scanningResults;

        /// <summary>
        /// State shared between InitTransformPoint, which creates it, and SetNullOffset and
        /// TransformPoint, which both need it and return -1 while it is null.
        /// </summary>
        private Scanning_probe_calibration_results scanCompensator;


        /// <summary>
        /// Returns 0 on success and -2 on a COMException. result is written only after Optimise
        /// succeeds, so on failure it keeps what the caller passed in. Exceptions other than
        /// COMException propagate and skip the GC.Collect below.
        /// </summary>
        public int Optimize(TOffset HomeDeflection, double initialSphereRadius, TLocation initialSphereCenter, TDirection toolDirection, byte order, TMeasuredPointArray points, ref TScanningTipCalibrationResult result)
        {
            int nDims;
            Array array;
            int errCode = 0;

            try
            {
                scanningDll = new Scanning_probe_calibration();

                // The parameters interface is a cast of the same COM object, so every value set
                // through it configures the Optimise call later made on scanningDll.
                scanningParameters = (IScanning_probe_calibration_parameters)scanningDll;
                //Set the Parameters

                scanningParameters.set_NullOffset(0, (int)HomeDeflection.x);
                // Each home deflection component is narrowed to int by truncation toward zero,
                // e.g. x = 12.7 becomes 12 and y = -3.9 becomes -3; index 0, 1, 2 selects the x,
                // y, z axis.
                scanningParameters.set_NullOffset(1, (int)HomeDeflection.y);
                scanningParameters.set_NullOffset(2, (int)HomeDeflection.z);

                //Set the Initial Sphere Value (Radius and x,y,z center)
                scanningParameters.InitialRadius = initialSphereRadius;
                // The parameters indexer takes the initial sphere centre one axis at a time, index
                // 0..2 for x, y, z; the results object later exposes the fitted centre the same
                // way.
                scanningParameters[0] = initialSphereCenter.x;
                scanningParameters[1] = initialSphereCenter.y;
                scanningParameters[2] = initialSphereCenter.z;

                scanningParameters.set_InitialDirection(0, toolDirection.i);
                scanningParameters.set_InitialDirection(1, toolDirection.j);
                scanningParameters.set_InitialDirection(2, toolDirection.k);

                // Probe and shape type are fixed, so every call fits a sphere with a 3D probe
                // whatever the caller supplies.
                scanningParameters.ProbeType = ESPCProbeType.E_SPCPT_3D;
                scanningParameters.ShapeType = ESPCShapeType.E_SPCST_SPHERE;

                scanningParameters.Order = order;
                // The convergence limits and the 20-iteration cap are constants; order is the only
                // fitting setting taken from the caller.
                scanningParameters.ConvergenceDetectionMethod = ESPCConvergenceDetectionMethod.E_SPCCDM_BOTH_CRITERIA;
                scanningParameters.GradientLimit = 0.001;
                scanningParameters.PolynomialStepLimit = 0.000005;
                scanningParameters.ShapeStepLimit = 0.000001;
                scanningParameters.MaximumNumberOfIterations = 20;

                // Points are packed one column per point: rows 0..2 hold the probe direction i, j,
                // k and rows 3..5 the location x, y, z, so 10 measured points give a 6×10 array.
                // An empty point list still produces a 6×0 array that is passed to Optimise.
                array = Array.CreateInstance(typeof(double), 6, points.Count);

                for(int i = 0; i < points.Count; i++)
                {
                    array.SetValue(points[i].Direction.i, 0, i);
                    array.SetValue(points[i].Direction.j, 1, i);
                    array.SetValue(points[i].Direction.k, 2, i);
                    array.SetValue(points[i].Location.x, 3, i);
                    array.SetValue(points[i].Location.y, 4, i);
                    array.SetValue(points[i].Location.z, 5, i);
                }

                //Do the Optimization
                scanningResults = scanningDll.Optimise(ref array);

                int order2 = scanningResults.Order;
                int numberOfCoefficients = scanningResults.NumberOfCoefficientsPerAxis;

                // The point array is replaced by a coefficient array sized from the result, 3 rows
                // (one per axis) by the coefficients per axis, which GetAllCoefficients then
                // fills.
                nDims = 3;
                array = Array.CreateInstance(typeof(double), nDims, numberOfCoefficients);
                scanningResults.GetAllCoefficients(ref array);

                result.PolynomialCoefficients = SpaceUtils.ConvertArrayToTPolynomialCoefficients(array);

                // The fitted sphere comes from the results object: the centre through its indexer,
                // the radius from FitRadius, and the mean and RMS errors stored as form error and
                // sigma.
                result.Sphere.GeometricResult.Center = new TLocation(scanningResults[0], scanningResults[1], scanningResults[2]);
                result.Sphere.GeometricResult.Radius = scanningResults.FitRadius;
                result.Sphere.FormError = scanningResults.MeanError;
                result.Sphere.SigmaValue = scanningResults.RMSError;
                double standardDeviation = scanningResults.StandardDeviation;
                double minError = scanningResults.MinimumError;
                double pointIndexOfMinError = scanningResults.MinimumErrorPosition;
                double maxError = scanningResults.MaximumError;
                double pointIndexOfMaxError = scanningResults.MaximumErrorPosition;
                double numberOfIterations = scanningResults.NumberOfIterations;

                scanningDll = null;
                scanningParameters = null;
                scanningResults = null;
                Calibration.trace(true, "TMeltazoScanningTipCalibration", "Completed successfully.");
                errCode = 0;
            }
            catch (COMException e)
            {
                Calibration.trace(true, "TMeltazoScanningTipCalibration", "Error: " + e.ToString());
                errCode = -2;
            }
            // Runs on both the success path and the COMException path; on success the COM
            // references have already been dropped just before.
            GC.Collect();

            return errCode;
        }


        /// <summary>
        /// Creates a new compensator on every call, replacing any earlier one. The order is
        /// narrowed to byte and the home offset P, Q, R goes to axes 0, 1, 2 before the coefficient
        /// matrix is loaded. If a later step throws, scanCompensator already holds the new, partly
        /// set object, so later calls use it rather than returning -1.
        /// </summary>
        public int InitTransformPoint(tDeflection homeOffset, CALIB_MATRIX matrix)
        {
            try
            {
                scanCompensator = new Scanning_probe_calibration_results();

                scanCompensator.Order = (byte)matrix.order;
                scanCompensator.set_NullOffset(0, homeOffset.P);
                scanCompensator.set_NullOffset(1, homeOffset.Q);
                scanCompensator.set_NullOffset(2, homeOffset.R);
                scanCompensator.PutAllCoefficients(matrix.calibMatrix);
            }
            catch (COMException e)
            {
                Calibration.trace(true, "MeltazoDLL", "Error: " + e.ToString());
                return -2;
            }

            return 0;
        }

        /// <summary>
        /// Changes only the null offset of the existing compensator; the order and coefficients
        /// loaded by InitTransformPoint stay as they were.
        /// </summary>
        public int SetNullOffset(tDeflection homeOffset)
        {
            if (scanCompensator == null)
            {
                Calibration.trace(true, "MeltazoDLL", "Error: scanCompensator not initialized");
                return -1;
            }
            try
            {
                scanCompensator.set_NullOffset(0, homeOffset.P);
                scanCompensator.set_NullOffset(1, homeOffset.Q);
                scanCompensator.set_NullOffset(2, homeOffset.R);
            }
            catch (COMException e)
            {
                Calibration.trace(true, "MeltazoDLL", "Error: " + e.ToString());
                return -2;
            }
            return 0;
        }

        /// <summary>
        /// Converts raw P, Q, R deflection readings to x, y, z through the compensator. The outputs
        /// are zeroed first, so a -1 return for a missing compensator leaves them at 0.0.
        /// </summary>
        public int TransformPoint(int p, int q, int r, out double x, out double y, out double z)
        {
            x = 0.0;
            y = 0.0;
            z = 0.0;
            if (scanCompensator == null)
            {
                Calibration.trace(true, "MeltazoDLL", "Error: scanCompensator not initialized");
                return -1;
            }
            try
            {
                scanCompensator.TransformPoint(p, q, r, out x, out y, out z);
            }
            catch (COMException e)
            {
                Calibration.trace(true, "MeltazoDLL", "Error: " + e.ToString());
                return -2;
            }

            return 0;
        }
    }
}
