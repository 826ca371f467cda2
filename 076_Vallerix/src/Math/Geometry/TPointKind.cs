namespace Vallerix.Math.Geometry
{
    /// @ingroup GrpGeom
    /// @ingroup GrpGeomEnum
    public enum TPointKind
    {
        /// <summary>
        /// Keine Information zum Punkt vorhanden.
        /// </summary>
        pkNull,
        /// <summary>
        /// Der Punkt ist größer als 3.3 mm.
        /// </summary>
        pkPos,
        /// <summary>
        /// Der Punkt ist größer als 5 mm.
        /// </summary>
        pkPos5,
        /// <summary>
        /// Der Punkt entsteht nach Antasten.
        /// </summary>
        pkTouch,
        /// <summary>
        /// Der Punkt entsteht nach Antasten aber ohne Verlassen.
        /// </summary>
        pkPreTouch,
        /// <summary>
        /// Der Punkt liegt auf einer Antaststrecke bzw. Antaststreckenebene.
        /// </summary>
        pkScan,
        /// <summary>
        /// Der Punkt resultiert aus einem Scanvorgang.
        /// </summary>
        pkScanPoint
    }


}
