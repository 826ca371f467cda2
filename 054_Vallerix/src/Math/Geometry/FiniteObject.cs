using System;


namespace Vallerix.Math.Geometry
{
    /// <summary>
    /// An abstract base class for describing finite objects.
    /// </summary>
    public abstract class FiniteObject
    {
        #region ------Abstract interface------
        #region ----Calculational methods----
        /// <summary>
        /// Being internal and abstract, only this assembly or its friends can implement it.
        /// </summary>
        internal abstract int _PointLocation(Point3d p);
        #endregion
        #endregion
    }
}
