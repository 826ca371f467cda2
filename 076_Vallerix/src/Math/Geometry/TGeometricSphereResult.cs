using System;

namespace Vallerix.Math.Geometry
{
    /// <summary>
    /// Ein Erggebnis einer Kugel-Berechnung mit Aussagen zur Qualität
    /// </summary>
    /// @ingroup GrpGeom
    public struct TGeometricSphereResult
    {
        /// <summary>
        /// Gefundene Kugel
        /// </summary>
        public TGeometricSphere GeometricResult;

        /// <summary>
        /// Standardabweichung des Radiuses
        /// </summary>
        public double SigmaValue;

        /// <summary>
        /// Abweichung der Aufgenommenen Punkt von der Ideale Kugel im Form Error
        /// </summary>
        public double FormError;
    }

}
