/*
 * Either ad3D, or a positive or negative coordinate axis direction.
 */
using System;

namespace Vallerix.Math.Geometry
{
    public enum TAxisDirection
    {
        ad3D,
        adXpos,
        adXneg,
        adYpos,
        adYneg,
        adZpos,
        adZneg,
    }


}
