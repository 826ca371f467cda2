/*
 * A List<vector> under its own name, adding no members.
 */
using System;
namespace Vallerix.Math.Geometry
{
    class TBuffer : System.Collections.Generic.List<vector>
    {
    }
}
