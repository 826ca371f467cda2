using System;

namespace Vallerix.Math.Geometry
{
    /// <summary>
    /// The rotation matrix of Vallerix.Geometry under this namespace's name.
    /// </summary>
    public class Matrix3d : Vallerix.Geometry.Matrix3D
    {
    }
}
