/*
 * A List<double> under its own name, adding no members.
 */
using System;
namespace Vallerix.Math.Geometry
{
    class TResult : System.Collections.Generic.List<double>
    {	
    }
}
