using System;

namespace Vallerix.Math.Geometry.PathPlanning
{
    /// @ingroup GrpGeom
    public enum TPathKind
    {
        /// <summary>
        /// Komplettweg = Vormessungsweg  +  Klarfahrweg  +  Nachmessungsweg
        /// </summary>
        pkComplete,

        /// <summary>
        /// Nur Klarfahrweg
        /// </summary>
        pkOnlyClearance,

        /// <summary>
        /// Vormessungsweg  +  Nachmessungsweg
        /// </summary>
        pkOnlyMeasures
    }
}
