using System;

namespace Vallerix.Math.Geometry
{
    /// @ingroup GrpGeom
    public struct TMeasuredPoint
    {
        /// <summary>
        /// Position des antastenden Kugelmittelpunktes
        /// </summary>
        public TLocation Location;

        /// <summary>
        /// Messrichtung
        /// </summary>
        public TDirection Direction;

        /// <summary>
        /// PointID von Antaststrecke
        /// </summary>
        public int PointID;

        /// <summary>
        /// Zeit wann der Punkt aufgenommen wurde
        /// </summary>
        public double TimeStamp;
    }

}
