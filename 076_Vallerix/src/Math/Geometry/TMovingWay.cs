using System;

namespace Vallerix.Math.Geometry
{
    /// @ingroup GrpGeom
    public enum TMovingWay
    {
        /// <summary>
        /// im Uhrzeigersinn
        /// </summary>
        mwClockWise,

        /// <summary>
        /// entgegen des Uhrzeigersinnes
        /// </summary>
        mwCounterClockWise
    }
}
