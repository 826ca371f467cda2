namespace Meltazo.IO.Usb
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// Native request layouts of the USBIO driver that UsbIODevice builds in unmanaged memory.
    /// </summary>
    internal static class UsbDefs
    {
        /// <summary>8 bytes: interface index, alternate setting, maximum transfer size.</summary>
        [StructLayout(LayoutKind.Sequential)]
        internal struct _USBIO_INTERFACE_SETTING
        {
            public ushort InterfaceIndex;
            public ushort AlternateSettingIndex;
            public uint MaximumTransferSize;
        }

        /// <summary>260 bytes: configuration index, interface count, then 32 interface settings.</summary>
        [StructLayout(LayoutKind.Sequential)]
        internal unsafe struct _USBIO_SET_CONFIGURATION
        {
            public ushort ConfigurationIndex;
            public ushort NbOfInterfaces;
            public fixed byte InterfaceList[32 * 8];
        }
    }
}
