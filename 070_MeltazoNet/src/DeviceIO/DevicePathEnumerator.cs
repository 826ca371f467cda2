using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Meltazo.Net.DeviceIO
{
    /// <summary>
    /// Lists the device paths of the present devices of a device interface class.
    /// </summary>
    public static class DevicePathEnumerator
    {
        public static IEnumerable<string> GetAttachedDevices(Guid classGuid)
        {
            var paths = new List<string>();
            IntPtr infoSet = UnsafeNativeMethods.SetupDiGetClassDevs(ref classGuid, IntPtr.Zero, IntPtr.Zero, UnsafeNativeMethods.DIGCF_PRESENT | UnsafeNativeMethods.DIGCF_DEVICEINTERFACE);
            if (infoSet == new IntPtr(-1))
            {
                throw new System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error());
            }

            try
            {
                var data = new UnsafeNativeMethods.SP_DEVICE_INTERFACE_DATA();
                data.cbSize = Marshal.SizeOf(data);
                for (int index = 0; UnsafeNativeMethods.SetupDiEnumDeviceInterfaces(infoSet, IntPtr.Zero, ref classGuid, index, ref data); index++)
                {
                    int size;
                    UnsafeNativeMethods.SetupDiGetDeviceInterfaceDetail(infoSet, ref data, IntPtr.Zero, 0, out size, IntPtr.Zero);
                    IntPtr detail = Marshal.AllocHGlobal(size);
                    try
                    {
                        // cbSize of SP_DEVICE_INTERFACE_DETAIL_DATA_W: 8 on 64-bit, 6 on 32-bit.
                        Marshal.WriteInt32(detail, IntPtr.Size == 8 ? 8 : 6);
                        if (UnsafeNativeMethods.SetupDiGetDeviceInterfaceDetail(infoSet, ref data, detail, size, out size, IntPtr.Zero))
                        {
                            paths.Add(Marshal.PtrToStringUni(detail + 4));
                        }
                    }
                    finally
                    {
                        Marshal.FreeHGlobal(detail);
                    }
                }
            }
            finally
            {
                UnsafeNativeMethods.SetupDiDestroyDeviceInfoList(infoSet);
            }

            return paths;
        }
    }
}
