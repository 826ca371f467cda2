using System;
using System.Runtime.InteropServices;

namespace Vallerix.Cmm.Server
{
    /// <summary>
    /// Base of the classes the COM host serves. Without COM nothing holds references from outside,
    /// so an instance lives as long as the window keeps it.
    /// </summary>
    [ComVisible(false)]
    public class ReferenceCountedObject
    {
    }
}
