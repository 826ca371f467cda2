/*
 * Lets a caller override a temperature probe's value with one double, forwarded by the runtime to
 * the COM object.
 */
namespace Tangram
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("78E959E1-D1B9-4972-8BBD-BA34A157CD4C"), TypeLibType((short) 4160), ComImport]
    public interface ITemperatureProbe
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcd)]
        void OverrideValue([In] double Value);
    }
}
