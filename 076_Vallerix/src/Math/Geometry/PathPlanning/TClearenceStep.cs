using System;



namespace Vallerix.Math.Geometry.PathPlanning
{
    /// @ingroup GrpGeom
    /// @ingroup GrpGeomComplex
    /// <summary>
    /// Struktur für Freifahrschritte.
    /// </summary>
    public struct TClearenceStep
    {
        /// <summary>
        /// Schritt der zu machen ist.
        /// </summary>        
        public int Step;

        /// <summary>
        /// Rotation zur Fahrt.
        /// </summary>        
        public TRotation Rotation;
    }
}
