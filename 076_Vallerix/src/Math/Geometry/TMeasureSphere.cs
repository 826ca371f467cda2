using System;

namespace Vallerix.Math.Geometry
{
    /// @ingroup GrpGeom
    public struct TMeasureSphere
    {
        /// <summary>
        /// Gefundene Kugel
        /// </summary>
        public TGeometricSphere Sphere;

        /// <summary>
        /// Seite mit der die Kugel gemessen wurde
        /// </summary>
        public TTouchSide Side;
    }
}
