using System;

namespace Vallerix.Math.Geometry
{
    /// <summary>
    /// A box that bounds an IFiniteObject; no caller reads its members.
    /// </summary>
    public class Box3d
    {
    }
}
