/*
 * A List of TMeasuredPoint under its own type name, with nothing added.
 */
using System;
using System.Collections.Generic;

namespace Vallerix.Math.Geometry
{
    public class TMeasuredPointArray : System.Collections.Generic.List< TMeasuredPoint>
    { }

}
