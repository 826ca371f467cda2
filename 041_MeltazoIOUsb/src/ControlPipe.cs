/*
 * Wraps one DeviceIOControl opened on a device path and turns each device operation into a single
 * parameterless Control call with its own fixed code. All operations share that one handle, and
 * Dispose closes it, so no operation should be called after disposal.
 */
using System;
using System.Runtime.InteropServices;

using Meltazo.Net.DeviceIO;

namespace Meltazo.IO.Usb
{
    public partial class ControlPipe : IControlPipe
    {
        /// <summary>
        /// These are opaque control codes passed unchanged to Control, and each public method below
        /// sends exactly one of them.
        /// </summary>
        private const int RUSB_ACQUIRE_DEVICE = unchecked((int)0x809420C8);
        private const int RUSB_RELEASE_DEVICE = unchecked((int)0x809420CC);
        private const int RUSB_CYCLE_PORT = unchecked((int)0x80942070);
        private const int RUSB_UNCONFIGURE_DEVICE = unchecked((int)0x80942028);
        private const int RUSB_RESET_DEVICE = unchecked((int)0x80942054);

        /// <summary>
        /// Created once in the constructor and released only through Dispose(true); every operation
        /// goes through this instance.
        /// </summary>
        private DeviceIOControl m_control;

        public ControlPipe(string path)
        {
            m_control = new DeviceIOControl(path);
        }

        private void CloseControl()
        {
            // The field is read into a local and null-checked, so a pipe whose field was never
            // assigned disposes without throwing.
            IDisposable DeviceIOControl = m_control;

            if (DeviceIOControl != null)
            {
                DeviceIOControl.Dispose();
            }
        }

        public virtual void AcquireDevice()
        {
            m_control.Control(RUSB_ACQUIRE_DEVICE);
        }

        public virtual void ReleaseDevice()
        {
            m_control.Control(RUSB_RELEASE_DEVICE);
        }


        public virtual void CyclePort()
        {
            m_control.Control(RUSB_CYCLE_PORT);
        }

        public virtual void UnconfigureDevice()
        {
            m_control.Control(RUSB_UNCONFIGURE_DEVICE);
        }

        public virtual void ResetDevice()
        {
            m_control.Control(RUSB_RESET_DEVICE);
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // Only the public Dispose path passes true; with disposing false nothing is released.
            if (disposing)
            {
                CloseControl();
            }
        }

        // Methods
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
