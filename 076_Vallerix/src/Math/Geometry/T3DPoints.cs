/*
 * A List<T3DPoint>, which the GEL_Sphere wrapper turns into an array.
 */
using System;
namespace Vallerix.Math.Geometry
{
    class T3DPoints : System.Collections.Generic.List<T3DPoint>
    {
    }
}
