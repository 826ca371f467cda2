/*
 * Wraps an IControlPipe for one device path and exposes device-level operations on top of it. Most
 * methods forward straight to the pipe. AcquireDevice and ReleaseDevice swallow IOException. The
 * string getters read the device descriptor, take the first language ID from string descriptor 0,
 * and then fetch the string in that language. A configuration request built once in the
 * constructor is reused by SetConfiguration. Dispose disposes the pipe when it is disposable, so
 * this instance owns the pipe.
 */
using System;
using System.IO;

namespace Meltazo.IO.Usb
{
    /// <exclude />
    public partial class UsbIOInterface : IDisposable
    {
        /// <summary>
        /// Must not be null, because every member except DevicePathName and Dispose dereferences
        /// it.
        /// </summary>
        IControlPipe m_pipe;
        String m_path;

        /// <summary>
        /// SetConfiguration changes only ConfigurationIndex on this request, so NbOfInterfaces
        /// keeps the zero set in the constructor on every call.
        /// </summary>
        UsbIOConfigurationRequest m_config;

        /// <exclude />
        public UsbIOInterface(String path, IControlPipe pipe)
        {
            m_pipe = pipe;
            m_path = path;

            UsbIOConfigurationRequest request = new UsbIOConfigurationRequest(UsbIOConfigurationRequest.MaxInterfaces);

            m_config = request;
            m_config.NbOfInterfaces = 0;
            m_config.ConfigurationIndex = 0;
        }

        private void DisposeManagedResources()
        {
            // The pipe is disposed only when it implements IDisposable. It counts as owned here,
            // so callers must not keep using it after Dispose.
            IDisposable disposable = m_pipe as IDisposable;
            if (disposable != null)
            {
                disposable.Dispose();
            }
        }

        /// <exclude />
        public Boolean AcquireDevice()
        {
            // Returns false instead of throwing when the pipe raises IOException; any other
            // exception type still propagates.
            Boolean ok = false;

            try
            {
                m_pipe.AcquireDevice();
                ok = true;
            }
            catch (IOException)
            {
            }

            return ok;
        }

        /// <exclude />
        public void ReleaseDevice()
        {
            // An IOException here is ignored and nothing is returned, so a failed release cannot
            // be seen by the caller.
            try
            {
                m_pipe.ReleaseDevice();
            }
            catch (IOException)
            {
            }
        }

        /// <exclude />
        public void CyclePort()
        {
            m_pipe.CyclePort();
        }

        /// <exclude />
        public Int32 GetConfiguration()
        {
            return m_pipe.GetConfiguration();
        }

        /// <exclude />
        public void SetConfiguration(Int32 value)
        {
            // In the default unchecked context this cast truncates without a range check: 1 stays
            // 1, 65537 becomes 1 and -1 becomes 65535.
            m_config.ConfigurationIndex = (UInt16)value;
            m_pipe.SetConfiguration(m_config);
        }

        /// <exclude />
        public void UnconfigureDevice()
        {
            m_pipe.UnconfigureDevice();
        }

        /// <exclude />
        public void ResetDevice()
        {
            m_pipe.ResetDevice();
        }

        /// <exclude />
        public String GetSerialNumber()
        {
            UsbDeviceDescriptor descriptor = GetDeviceDescriptor();

            // An index of zero means the device has no such string, so no string request is made
            // and the result is empty.
            if (descriptor.iSerialNumber == 0)
                return String.Empty;

            Int32 index = descriptor.iSerialNumber;
            Int32 languageId = GetLanguageId(0);

            // A language ID of zero gives an empty string instead of a string request.
            return (languageId > 0)
                ? GetString(index, languageId)
                : String.Empty;
        }

        /// <exclude />
        public String GetProduct()
        {
            UsbDeviceDescriptor descriptor = GetDeviceDescriptor();

            if (descriptor.iProduct == 0)
                return String.Empty;

            Int32 index = descriptor.iProduct;
            Int32 languageId = GetLanguageId(0);

            return (languageId > 0)
                ? GetString(index, languageId)
                : String.Empty;
        }

        /// <exclude />
        public String GetManufacturer()
        {
            UsbDeviceDescriptor descriptor = GetDeviceDescriptor();

            if (descriptor.iManufacturer == 0)
                return String.Empty;

            Int32 index = descriptor.iManufacturer;
            Int32 languageId = GetLanguageId(0);

            return (languageId > 0)
                ? GetString(index, languageId)
                : String.Empty;
        }

        /// <exclude />
        public String GetString(Int32 index)
        {
            Int32 languageId = GetLanguageId(0);

            return (languageId > 0)
                ? GetString(index, languageId)
                : String.Empty;
        }


        /// <exclude />
        public Int32 ClassOrVendorOutRequest(UsbIOClassOrVendorRequest request, Byte[] buffer)
        {
            return m_pipe.ClassOrVendorOutRequest(request, buffer);
        }

        /// <exclude />
        public Int32 ClassOrVendorInRequest(UsbIOClassOrVendorRequest request, Byte[] buffer)
        {
            return m_pipe.ClassOrVendorInRequest(request, buffer);
        }

        /// <exclude />
        public String DevicePathName
        {
            get { return m_path; }
        }

        /// <summary>
        /// Reads only the first four bytes of string descriptor 0: byte 0 is the length, byte 1 the
        /// type, and bytes 2 and 3 the first supported language ID.
        /// </summary>
        private Int32 GetLanguageId(Int32 index)
        {
            Byte[] languageDescriptor = new Byte[4];

            UsbIODescriptorRequest request = new UsbIODescriptorRequest();
            request.Recipient       = UsbIORequestRecipient.Device;
            // The string descriptor at index 0 lists the supported language IDs.
            request.DescriptorType  = StringDescriptorType;
            request.DescriptorIndex = 0;
            request.LanguageId      = 0;

            // Any count other than exactly 4 throws InvalidDataException. So GetSerialNumber,
            // GetProduct, GetManufacturer and GetString(Int32) throw, rather than return an empty
            // string, when this read comes up short.
            if (m_pipe.GetDescriptor(request, languageDescriptor) != 4)
                throw new InvalidDataException();

            // BitConverter uses machine byte order, which on little-endian hosts matches USB's
            // little-endian field order. Example: the bytes 04 03 09 04 give 0x0409.
            return BitConverter.ToUInt16(languageDescriptor, 2);
        }

        /// <exclude />
        protected virtual void Dispose(Boolean disposing)
        {
            if (disposing)
            {
                DisposeManagedResources();
            }
        }

        /// <exclude />
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
