/*
 * Describes a COM event interface with two callbacks, one for a modality change and one for a
 * status change. It also declares two delegate types whose parameter lists match those callbacks,
 * so .NET handlers can be written for them.
 */
namespace Tangram
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [TypeLibType((short) 0x1000), Guid("DD56BB82-A480-499E-BE7C-5718685B3392"), ComImport, InterfaceType((short) 2)]
    public interface ITemperaturesEvents
    {
        [DispId(0xc9), MethodImpl(MethodImplOptions.InternalCall)]
        void OnModalityChanged([In] TemperatureModality Modality);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xca)]
        void OnStatusChanged([In] TemperatureState state);
    }

    [ComVisible(false)]
    public delegate void ITemperaturesEvents_OnModalityChangedEventHandler([In] TemperatureModality Modality);

    [ComVisible(false)]
    public delegate void ITemperaturesEvents_OnStatusChangedEventHandler([In] TemperatureState state);
}
