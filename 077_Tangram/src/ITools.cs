/*
 * Declares a COM tools interface whose only member, Save, returns a bool from the COM object.
 */
namespace Tangram
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("4DB3C62B-B620-4C3F-A707-7317D6F3D2D9"), TypeLibType((short) 4160), ComImport]
    public interface ITools
    {
        [DispId(0xcb), MethodImpl(MethodImplOptions.InternalCall)]
        bool Save();
    }
}
