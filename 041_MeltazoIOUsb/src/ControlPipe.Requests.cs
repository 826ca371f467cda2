/*
 * Sends the control pipe's device requests through one private Send, which passes the IOCTL code,
 * the request structure and the output buffer to UsbIORequests.Send, then turns the driver's
 * answer into a typed value. Every call goes through the m_control field, so these requests all
 * share the control handle the class holds. The Int32 results of the descriptor and class or
 * vendor methods are the byte counts the driver wrote. SetConfiguration passes no output buffer at
 * all.
 */
using System;
using System.Runtime.InteropServices;

namespace Meltazo.IO.Usb
{
    /// <summary>
    /// The device requests of the control pipe that carry data: status, descriptors,
    /// configuration and class or vendor requests.
    /// </summary>
    public partial class ControlPipe
    {
        public virtual Int32 GetStatus(UsbIORequestRecipient recipient, Int32 index)
        {
            // The status word is two bytes. BitConverter reads it in the machine's byte order,
            // which is little-endian on x86 and x64, so bytes 01 00 give 1.
            var status = new byte[2];
            Send(UsbIORequests.GetStatus, new UsbIORequests.StatusRequest { Recipient = recipient, Index = (ushort)index }, status);
            return BitConverter.ToUInt16(status, 0);
        }

        public virtual Int32 GetDescriptor(UsbIODescriptorRequest request, Byte[] descriptor)
        {
            return Send(UsbIORequests.GetDescriptor, request, descriptor);
        }

        public virtual UsbIOConfigurationInfo GetConfigurationInfo()
        {
            // The buffer is sized to the marshalled size of UsbIOConfigurationInfo so the driver
            // can fill the whole structure.
            var info = new byte[Marshal.SizeOf(typeof(UsbIOConfigurationInfo))];
            Send(UsbIORequests.GetConfigurationInfo, null, info);
            // Pinning keeps the array from moving while PtrToStructure copies out of it. The
            // finally frees the handle even if the copy throws.
            GCHandle pinned = GCHandle.Alloc(info, GCHandleType.Pinned);
            try
            {
                return (UsbIOConfigurationInfo)Marshal.PtrToStructure(pinned.AddrOfPinnedObject(), typeof(UsbIOConfigurationInfo));
            }
            finally
            {
                pinned.Free();
            }
        }

        public virtual Int32 GetConfiguration()
        {
            var value = new byte[1];
            Send(UsbIORequests.GetConfiguration, null, value);
            // Only the first byte is read; it holds the configuration value.
            return value[0];
        }

        public virtual void SetConfiguration(UsbIOConfigurationRequest request)
        {
            Send(UsbIORequests.SetConfiguration, request, null);
        }

        public virtual Int32 ClassOrVendorInRequest(UsbIOClassOrVendorRequest request, Byte[] buffer)
        {
            return Send(UsbIORequests.ClassOrVendorIn, request, buffer);
        }

        public virtual Int32 ClassOrVendorOutRequest(UsbIOClassOrVendorRequest request, Byte[] buffer)
        {
            return Send(UsbIORequests.ClassOrVendorOut, request, buffer);
        }

        private int Send(int ioControlCode, object request, byte[] output)
        {
            // The lambda captures the IOCTL code, so UsbIORequests.Send does the marshalling and
            // pinning and only calls back for the raw control call.
            return UsbIORequests.Send((inBuffer, inSize, outBuffer, outSize) => m_control.Control(ioControlCode, inBuffer, inSize, outBuffer, outSize), request, output);
        }
    }
}
