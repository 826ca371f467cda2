using System;

namespace Vallerix.Math.Geometry
{
    /// <summary>
    /// A sphere that bounds an IFiniteObject; no caller reads its members.
    /// </summary>
    public class Sphere
    {
    }
}
