/*
 * Receives device interface arrival and removal notices on a hidden message-only window that runs
 * its own message loop, and passes them to the attachment and detachment handlers. RegisterDevice
 * registers the window handle with Windows, so the window has to exist first. The ready event lets
 * waiters go on once the window exists or has failed. m_lookup maps each registered class GUID to
 * its notification handle and is changed only under s_regLock.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Meltazo.Net.DeviceIO
{
    /// <summary>
    /// The window half of DeviceEvents: a message-only window on its own thread receives
    /// WM_DEVICECHANGE for the registered interface classes.
    /// </summary>
    public partial class DeviceEvents
    {
        private const uint WM_DEVICECHANGE = 0x0219;
        private const int DBT_DEVICEARRIVAL = 0x8000;
        private const int DBT_DEVICEREMOVECOMPLETE = 0x8004;

        /// <summary>
        /// Keeps the window procedure delegate referenced so the collector can't free it while
        /// Windows still calls it.
        /// </summary>
        private UnsafeNativeMethods.WndProc m_wndProc;

        private DeviceEvents()
        {
            m_lookup = new Dictionary<Guid, IntPtr>();
        }

        /// <summary>
        /// Register for attach and detach events of devices of the interface class guid; a class
        /// registered already is left as it is.
        /// </summary>
        public static void RegisterDevice(Guid guid)
        {
            DeviceEvents events = DeviceEvents.Instance;

            // The lock makes the check and the Add one step, so two threads registering the same
            // GUID register only once.
            lock (s_regLock)
            {
                if (events.m_lookup.ContainsKey(guid))
                {
                    return;
                }

                var filter = new UnsafeNativeMethods.DEV_BROADCAST_DEVICEINTERFACE();
                // dbcc_size must be the struct's size, and the type and class GUID limit the
                // notices to interfaces of this one class.
                filter.dbcc_size = Marshal.SizeOf(filter);
                filter.dbcc_devicetype = UnsafeNativeMethods.DBT_DEVTYP_DEVICEINTERFACE;
                filter.dbcc_classguid = guid;

                IntPtr notificationFilter = UnsafeNativeMethods.RegisterDeviceNotification(events.m_hWnd, ref filter, UnsafeNativeMethods.DEVICE_NOTIFY_WINDOW_HANDLE);
                if (notificationFilter == IntPtr.Zero)
                {
                    throw new System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error());
                }

                events.m_lookup.Add(guid, notificationFilter);
            }
        }

        /// <summary>
        /// Creates the window, signals eventWindowReady and pumps messages until WM_QUIT. The
        /// ready event is set also when the window can't be made, so Instance never waits forever.
        /// </summary>
        private void WindowThreadProc(object state)
        {
            try
            {
                m_wndProc = WindowProc;
                // A fresh GUID in the class name keeps RegisterClass from failing on a name
                // already registered in the process.
                className = "MeltazoDeviceEvents" + Guid.NewGuid().ToString("N");
                var wc = new UnsafeNativeMethods.WNDCLASS { lpfnWndProc = m_wndProc, lpszClassName = className };
                UnsafeNativeMethods.RegisterClass(ref wc);
                m_hWnd = UnsafeNativeMethods.CreateWindowEx(0, className, className, 0, 0, 0, 0, 0, UnsafeNativeMethods.HWND_MESSAGE, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero);
            }
            catch (Exception e)
            {
                System.Diagnostics.Trace.WriteLine(e.Message);
            }
            finally
            {
                eventWindowReady.Set();
            }

            if (m_hWnd == IntPtr.Zero)
            {
                return;
            }

            UnsafeNativeMethods.MSG msg;
            // GetMessage returns 0 on WM_QUIT and -1 on error, and either one ends the loop.
            while (UnsafeNativeMethods.GetMessage(out msg, IntPtr.Zero, 0, 0) > 0)
            {
                UnsafeNativeMethods.DispatchMessage(ref msg);
            }

            UnsafeNativeMethods.DestroyWindow(m_hWnd);
            m_hWnd = IntPtr.Zero;
        }

        private IntPtr WindowProc(IntPtr hWnd, uint msg, IntPtr wParam, IntPtr lParam)
        {
            if (msg == WM_DEVICECHANGE && lParam != IntPtr.Zero)
            {
                int eventType = wParam.ToInt32();
                // Offset 4 is dbch_devicetype in the common broadcast header, checked before the
                // buffer is read as a device interface structure.
                if ((eventType == DBT_DEVICEARRIVAL || eventType == DBT_DEVICEREMOVECOMPLETE)
                    && Marshal.ReadInt32(lParam, 4) == UnsafeNativeMethods.DBT_DEVTYP_DEVICEINTERFACE)
                {
                    var header = (UnsafeNativeMethods.DEV_BROADCAST_DEVICEINTERFACE)Marshal.PtrToStructure(lParam, typeof(UnsafeNativeMethods.DEV_BROADCAST_DEVICEINTERFACE));
                    string name = Marshal.PtrToStringUni(lParam + (int)Marshal.OffsetOf(typeof(UnsafeNativeMethods.DEV_BROADCAST_DEVICEINTERFACE), "dbcc_name"));
                    if (eventType == DBT_DEVICEARRIVAL)
                    {
                        OnDeviceAttachment(header.dbcc_classguid, name);
                    }
                    else
                    {
                        OnDeviceDetachment(header.dbcc_classguid, name);
                    }
                }
            }

            // Every message, including handled device changes, still goes on to DefWindowProc.
            return UnsafeNativeMethods.DefWindowProc(hWnd, msg, wParam, lParam);
        }
    }
}
