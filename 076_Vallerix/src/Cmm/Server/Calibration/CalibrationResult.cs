/*
 * Pairs the calibration tool used with its measured calibre result, which holds the calibre's
 * position, dimension, sigma value and form error.
 */
using Vallerix.Math.Geometry;
using Vallerix.LaserScanner.Client;

namespace Vallerix.Cmm.Server.Calibration
{
    public struct CalibrationResult
    {
        public TCalibrationTool Tool;
        public TCalibreResult Calibre;
    }

    public struct TCalibreResult
    {
        public TLocation Position;
        public double Dimension;
        public double SigmaValue;
        public double FormError;
    }
}
