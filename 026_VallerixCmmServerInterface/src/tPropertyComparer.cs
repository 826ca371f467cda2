using System.Collections.Generic;

using Vallerix.Cmm.Driver.Interface.v400;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// Orders properties by name prefix: the longer name is cut to the shorter one's length before
    /// comparing. For example, "Tool" and "ToolA" match on that part, and the shorter name comes
    /// first.
    /// </summary>
    public class tPropertyComparer : IComparer<tProperty>
    {
        public int Compare(tProperty x, tProperty y)
        {
            int result;

            int xlen = x.Name.Length;
            int ylen = y.Name.Length;
            if (xlen == ylen)
            {
                result = x.Name.CompareTo(y.Name);
                if (result == 0)
                {
                    result = x.Type.CompareTo(y.Type);
                }
            }
            else if (xlen > ylen)
            {
                // Names that differ only past the shorter length match here.
                result = x.Name.Substring(0, ylen).CompareTo(y.Name);
                if (result == 0)
                {
                    result = xlen - ylen;
                }
            }
            else
            {
                result = x.Name.CompareTo(y.Name.Substring(0, xlen));
                if (result == 0)
                {
                    result = xlen - ylen;
                }
            }
            return result;
        }
    }
}
