/*
 * Names one of the three coordinate axes: X, Y or Z.
 */
using System;

namespace Vallerix.Math.Geometry
{
    public enum TAxis
    {
        axX,
        axY,
        axZ
    }
}
