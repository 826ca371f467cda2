using System;

namespace Meltazo.IO.Usb
{
    /// <exclude />
    public interface IControlPipe
    {
        /// <exclude />
        void AcquireDevice();

        /// <exclude />
        void ReleaseDevice();

        /// <exclude />
        void CyclePort();

        /// <exclude />
        Int32 GetStatus(UsbIORequestRecipient recipient, Int32 index);

        /// <exclude />
        Int32 GetDescriptor(UsbIODescriptorRequest request, Byte[] descriptor);

        /// <exclude />
        UsbIOConfigurationInfo GetConfigurationInfo();

        /// <exclude />
        Int32 GetConfiguration();

        /// <exclude />
        void SetConfiguration(UsbIOConfigurationRequest request);

        /// <exclude />
        void UnconfigureDevice();

        /// <exclude />
        void ResetDevice();

        /// <exclude />
        Int32 ClassOrVendorInRequest(UsbIOClassOrVendorRequest request, Byte[] buffer);

        /// <exclude />
        Int32 ClassOrVendorOutRequest(UsbIOClassOrVendorRequest request, Byte[] buffer);
    }
}
