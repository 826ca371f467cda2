/*
 * Passes one double to OverrideValues on a COM temperature probe list in a single forwarded call.
 */
namespace Tangram
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [TypeLibType((short) 4160), Guid("05A2E924-8553-4A26-9FCB-8079CF55ECF0"), ComImport]
    public interface ITemperatureProbeList
    {
        [DispId(0xcc), MethodImpl(MethodImplOptions.InternalCall)]
        void OverrideValues([In] double Value);
    }
}
