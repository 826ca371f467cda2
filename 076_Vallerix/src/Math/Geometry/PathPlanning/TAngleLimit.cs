using System;

namespace Vallerix.Math.Geometry.PathPlanning
{
    /// @ingroup GrpGeom
    /// @ingroup GrpGeomComplex
    /// <summary>
    /// Struktur für benutzerdefinierte Winkelbegrenzungen bei Vorimpulsbezug zum Fühler
    /// </summary>
    /// <remarks>
    /// .
    /// \image html G501x.jpg "Vorimpulsbezug Fühlereinrichtung Legende"
    /// \image latex Winkelbegrenzungen.eps "Vorimpulsbezug Fühlereinrichtung Legende" width=4cm
    /// </remarks>
    internal struct TAngleLimit
    {
        /// <summary>
        /// Untere Winkelbegrenzung
        /// </summary>        
        public short LowerDegree;

        /// <summary>
        /// Obere Winkelbegrenzung
        /// </summary>        
        public short UpperDegree;
    }
}
