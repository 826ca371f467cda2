/*
 * Reads the machine's battery and AC power status through the Win32 GetSystemPowerStatus call and
 * exposes it through Power. Power keeps a SystemPowerStatus snapshot, refreshes it when
 * SystemEvents reports a power status change, and then forwards every power mode event to its own
 * PowerChanged subscribers. The constructor takes the first snapshot before subscribing, and
 * Dispose or the finalizer removes the subscription from the static SystemEvents event. Win32
 * failures become exceptions carrying the system message text from FormatMessage.
 */
using System;
using Microsoft.Win32;
using System.Runtime.InteropServices;
using System.Text;

namespace Meltazo.IO
{
    /// <summary>
    /// GetSystemPowerStatus fills this struct through out-parameter marshaling, so the field types
    /// and their order decide where each value lands; the struct exposes read-only properties and
    /// equality over five of its six fields.
    /// </summary>
    public struct SystemPowerStatus
    {
        private byte m_acLineStatus;
        private byte m_batteryFlag;
        private byte m_batteryLifePercent;
        private int m_batteryLifetime;
        private int m_batteryFullLifetime;
        /// <summary>
        /// Takes no part in Equals, == or GetHashCode, so two values that differ only here compare
        /// equal.
        /// </summary>
        private byte m_reserved1;

        public byte ACLineStatus
        {
            get { return m_acLineStatus; }
        }

        public byte BatteryFlag
        {
            get { return m_batteryFlag; }
        }
        
        public byte BatteryLifePercent
        {
            get { return m_batteryLifePercent; }
        }

        public int BatteryLifetime
        {
            get { return m_batteryLifetime; }
        }

        public int BatteryFullLifetime
        {
            get { return m_batteryFullLifetime; }
        }

        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            return (obj is SystemPowerStatus) && Equals((SystemPowerStatus)obj);
        }

        public bool Equals(SystemPowerStatus value)
        {
            if (value == null)
            {
                return false;
            }

            return m_acLineStatus == value.m_acLineStatus
                && m_batteryFlag == value.m_batteryFlag
                && m_batteryLifePercent == value.m_batteryLifePercent
                && m_batteryLifetime == value.m_batteryLifetime
                && m_batteryFullLifetime == value.m_batteryFullLifetime;
        }

        public static bool operator ==(SystemPowerStatus obj1, SystemPowerStatus obj2)
        {
            if (ReferenceEquals(obj1, obj2))
            {
                return true;
            }

            if (ReferenceEquals(obj1, null) || ReferenceEquals(obj2, null))
            {
                return false;
            }

            return obj1.m_acLineStatus == obj2.m_acLineStatus
            && obj1.m_batteryFlag == obj2.m_batteryFlag
            && obj1.m_batteryLifePercent == obj2.m_batteryLifePercent
            && obj1.m_batteryLifetime == obj2.m_batteryLifetime
            && obj1.m_batteryFullLifetime == obj2.m_batteryFullLifetime;
        }

        public static bool operator !=(SystemPowerStatus obj1, SystemPowerStatus obj2)
        {
            return !(obj1 == obj2);
        }

        public override int GetHashCode()
        {
            // Bytes widen to int before the XOR, so the three status bytes only affect the low
            // eight bits while the two lifetimes cover the full range; values that Equals treats
            // as equal always hash alike, since both use the same five fields.
            return (int)(m_acLineStatus ^ m_batteryFlag ^ m_batteryLifePercent ^ m_batteryLifetime ^ m_batteryFullLifetime);
        }
    }

    public class Power : IDisposable
    {
        private static class UnsafeNativeMethods
        {
            const int FORMAT_MESSAGE_ARGUMENT_ARRAY = 0x00002000;
            const int FORMAT_MESSAGE_FROM_SYSTEM = 0x00001000;
            const int FORMAT_MESSAGE_FROM_HMODULE = 0x00000800;
            const int FORMAT_MESSAGE_FROM_STRING = 0x00000400;
            const int FORMAT_MESSAGE_IGNORE_INSERTS = 0x00000200;
            const int FORMAT_MESSAGE_ALLOCATE_BUFFER = 0x00000100;

            [DllImport("Kernel32.DLL", EntryPoint = "SetThreadExecutionState", SetLastError = true, CharSet = CharSet.Auto)]
            public static extern ExecutionStates SetThreadExecutionState(ExecutionStates state);

            [DllImport("Kernel32.DLL", EntryPoint = "GetSystemPowerStatus", SetLastError = true, CharSet = CharSet.Auto)]
            [return: MarshalAs(UnmanagedType.U1)]
            public static extern bool GetSystemPowerStatus(out SystemPowerStatus SystemPowerStatus);

            [DllImport("kernel32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = false)]
            public static extern int FormatMessage(int dwFlags,
                                                     IntPtr lpSource,
                                                     int dwMessageId,
                                                     int dwLanguageId,
                                                     StringBuilder lpBuffer,
                                                     int nSize,
                                                     IntPtr va_list_arguments);

            /// <summary>
            /// Turns a Win32 error code into its system message text in a 512-character buffer,
            /// with language id 0 letting FormatMessage choose the language; when FormatMessage
            /// returns 0 the text becomes, for code 5, UnknownError_Num 5.
            /// </summary>
            public static string GetMessage(int errorCode)
            {
                StringBuilder lpMsgBuf = new StringBuilder(512);

                if (FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM | FORMAT_MESSAGE_ARGUMENT_ARRAY | FORMAT_MESSAGE_IGNORE_INSERTS, IntPtr.Zero, errorCode, 0, lpMsgBuf, lpMsgBuf.Capacity, IntPtr.Zero) == 0)
                {
                    lpMsgBuf.AppendFormat("UnknownError_Num {0}", errorCode);
                }
                return lpMsgBuf.ToString();
            }

        }

        private SystemPowerStatus m_powerStatus;
        private bool disposed;

        /// <summary>
        /// Like the other status properties, this reads the stored snapshot, which changes only
        /// when a StatusChange event triggers a refresh, not on each read.
        /// </summary>
        public byte BatteryLifeLeftPercent
        {
            get { return m_powerStatus.BatteryLifePercent; }
        }

        public int BatteryLifetimeLeft
        {
            // Remaining seconds as reported, for example 5400. An unknown value is reported as -1.
            get { return m_powerStatus.BatteryLifetime; }
        }

        /// <summary>
        /// True only when ACLineStatus is 0; any other value, such as 1 or 255, reads as not on
        /// battery.
        /// </summary>
        public bool RunningOnBattery
        {
            get
            {
                if (m_powerStatus.ACLineStatus == 0)
                {
                    return true;
                }
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// BatteryFlag 255 maps to BatteryLevels.Unknown; any other byte is cast straight to the
        /// enum, so a value with no named member still comes back as that number.
        /// </summary>
        public BatteryLevels BatteryState
        {
            get 
            {
                BatteryLevels batteryStatus = BatteryLevels.Unknown;
                if (m_powerStatus.BatteryFlag != 255)
                {
                    batteryStatus = (BatteryLevels)m_powerStatus.BatteryFlag;
                }
                return batteryStatus;
            }
        }

        public event EventHandler<PowerModeChangedEventArgs> PowerChanged;

        /// <summary>
        /// The snapshot is taken before subscribing, so if GetPowerStatus throws, construction
        /// fails without leaving a handler attached to the static SystemEvents event.
        /// </summary>
        public Power()
        {
            m_powerStatus = new SystemPowerStatus();
            GetPowerStatus();

            SystemEvents.PowerModeChanged += SystemEvents_PowerModeChanged;
        }

        /// <summary>
        /// Only StatusChange refreshes the snapshot; other modes are passed on as received. A
        /// refresh failure throws here, before subscribers are told.
        /// </summary>
        private void SystemEvents_PowerModeChanged(object sender, PowerModeChangedEventArgs e)
        {
            if (e.Mode == PowerModes.StatusChange)
            {
                GetPowerStatus();
            }

            OnPowerChanged(e);
        }
        
        ~Power()
        {
            // Do not re-create Dispose clean-up code here.
            Dispose(false);
        }

        /// <summary>
        /// The static SystemEvents event holds a delegate to this instance and so keeps it
        /// reachable; the finalizer cannot run while it is subscribed, which leaves Dispose as the
        /// way to detach it.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool disposing)
        {
            // Check to see if Dispose has already been called.
            if (!this.disposed)
            {
                // Detach the event and delete it from the list.
                SystemEvents.PowerModeChanged -= this.SystemEvents_PowerModeChanged;
            }
            disposed = true;
        }

        /// <summary>
        /// Passes the requested state to the OS and returns what the native call returned; a result
        /// of 0 is treated as failure and raised as an ArgumentException naming state, with the
        /// system message for the last error.
        /// </summary>
        public static ExecutionStates SetThreadExecutionState( ExecutionStates state )
        {
            ExecutionStates result = UnsafeNativeMethods.SetThreadExecutionState(state);
            if (result == 0)
            {
                throw new ArgumentException(UnsafeNativeMethods.GetMessage(Marshal.GetLastWin32Error()), "state");
            }
            return result;
        }

        private void GetPowerStatus()
        {
            // The native call writes straight into m_powerStatus, and the last error is read
            // immediately afterwards so that no later call can overwrite it.
            bool success = UnsafeNativeMethods.GetSystemPowerStatus( out m_powerStatus);
            int error = Marshal.GetLastWin32Error();
            if (!success)
            {
                throw new InvalidOperationException(UnsafeNativeMethods.GetMessage(error));
            }
        }

        private void OnPowerChanged(PowerModeChangedEventArgs e)
        {
            if (null != PowerChanged)
            {
                PowerChanged(this, e);
            }
        }
    }
}
