using System;

namespace Vallerix.Math.Geometry.PathPlanning
{
    /// <summary>
    /// Liefert Angaben zur Art der Vermessung, und aus welcher Richtung die Antastungen stattfinden.
    /// </summary>
    public struct TSphereInvestigateMode
    {
        /// <summary>
        /// Die Richtung in welcher die Kugel antastbar sein soll.
        /// </summary>
        public TDirection Direction;


        /// <summary>
        /// Seitenabstand des Vermessungweges.
        /// </summary>
        public double SideDistance;
    }
}
