/*
 * Wraps a sequence of device path names and turns each into an opened UsbTmcDevice, skipping any
 * path whose construction throws UsbIOException. Only one device is held at a time: each MoveNext
 * and Dispose closes the previous device, so Current stays valid only until the next of these
 * calls.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.Contracts;
using System.Diagnostics;

namespace Meltazo.IO.Usb
{
    internal class UsbTmcDeviceEnumerator : IEnumerator<UsbTmcDevice>
    {
        public UsbTmcDeviceEnumerator(IEnumerator<string> enumerator)
        {
            m_enumerator = enumerator;
        }

        private void Cleanup()
        {
            CloseCurrentDevice();
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                Cleanup();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Closes the previous device first, then tries paths in order until one constructs; when
        /// the source runs out it returns false and Current is null. Example: for paths A and B
        /// where A throws, the first call yields B and the second returns false.
        /// </summary>
        public virtual bool MoveNext()
        {
            string devicePathName = null;
            UsbTmcDevice device = null;
            UsbIOException uioex = null;

            CloseCurrentDevice();

            bool retVal = false;

            while (!retVal && m_enumerator.MoveNext())
            {
                try
                {
                    devicePathName = m_enumerator.Current;

                    // A constructor that throws leaves m_device null, because the field is
                    // assigned only after success.
                    device = new UsbTmcDevice(devicePathName);
                    m_device = device;
                    retVal = true;
                }
                catch (UsbIOException ex)
                {
                    uioex = ex;
                    // The message is traced and the loop moves on, so a bad path never ends the
                    // enumeration.
                    Trace.WriteLine(uioex.Message);
                }
            }

            return retVal;
        }

        public virtual UsbTmcDevice Current
        {
            get { return m_device; }
        }

        object IEnumerator.Current
        {
              get { return (object)m_device; }
        }

        public virtual void Reset()
        {
        }

        private void CloseCurrentDevice()
        {
            if (m_device != null)
            {
                ((IDisposable)m_device).Dispose();
                m_device = null;
            }
        }

        System.Collections.Generic.IEnumerator<string> m_enumerator = null;
        UsbTmcDevice m_device = null;
    }
}
