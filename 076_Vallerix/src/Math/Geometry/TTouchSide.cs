using System;

namespace Vallerix.Math.Geometry
{
    /// @ingroup GrpGeom
    public enum TTouchSide
    {
        /// <summary>
        /// Ungültige oder nicht definierte Antastseite
        /// </summary>
        tsUndefined,

        /// <summary>
        /// Innere Antastungsseite
        /// </summary>
        tsInside,


        /// <summary>
        /// Äußere Antastungsseite
        /// </summary>
        tsOutside
    }

}
