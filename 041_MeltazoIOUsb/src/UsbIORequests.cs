/*
 * Holds the USBIO IOCTL codes, the request structures and the marshalling Send that both overloads
 * and ControlPipe use. Send copies the request structure into unmanaged memory, pins the output
 * array, calls a control delegate with both raw buffers, and frees both afterwards. The handle
 * overload binds that delegate to DeviceIOControl.Control on a pipe's own file handle, while
 * ControlPipe supplies its own delegate. BindEndpoint, IsEndpointHalted and ClearEndpointHalt are
 * the per-endpoint requests that the read and write pipes call.
 */
using System;
using System.Runtime.InteropServices;
using Microsoft.Win32.SafeHandles;
using Meltazo.Net.DeviceIO;

namespace Meltazo.IO.Usb
{
    /// <summary>
    /// The USBIO driver requests that the pipes send: IOCTL codes and the marshalling of their
    /// request and answer structures.
    /// </summary>
    internal static class UsbIORequests
    {
        internal const int GetDescriptor = unchecked((int)0x80942006);
        internal const int ClearFeature = unchecked((int)0x80942010);
        internal const int GetStatus = unchecked((int)0x80942014);
        internal const int GetConfiguration = unchecked((int)0x80942018);
        internal const int SetConfiguration = unchecked((int)0x80942024);
        internal const int ClassOrVendorIn = unchecked((int)0x80942032);
        internal const int ClassOrVendorOut = unchecked((int)0x80942035);
        internal const int GetConfigurationInfo = unchecked((int)0x80942050);
        internal const int BindPipe = unchecked((int)0x80942078);

        // USB feature selector ENDPOINT_HALT, and the halt bit of an endpoint's status word.
        internal const int EndpointHalt = 0;
        internal const int HaltedStatus = 1;

        /// <summary>
        /// Sequential layout keeps the fields of these request structures in declared order, so
        /// Marshal.StructureToPtr lays them out in that order.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        internal struct BindRequest
        {
            public byte EndpointAddress;
        }

        [StructLayout(LayoutKind.Sequential)]
        internal struct StatusRequest
        {
            public UsbIORequestRecipient Recipient;
            public ushort Index;
        }

        [StructLayout(LayoutKind.Sequential)]
        internal struct FeatureRequest
        {
            public UsbIORequestRecipient Recipient;
            public ushort FeatureSelector;
            public ushort Index;
        }

        /// <summary>
        /// Sends <paramref name="request"/> as the input buffer and <paramref name="output"/> as
        /// the output buffer; returns the bytes the driver wrote to the output.
        /// </summary>
        internal static int Send(Func<IntPtr, int, IntPtr, int, int> control, object request, byte[] output)
        {
            // A null request sends no input: size 0 and a zero pointer, as GetConfiguration and
            // GetConfigurationInfo use.
            int inSize = request == null ? 0 : Marshal.SizeOf(request);
            IntPtr inBuffer = inSize == 0 ? IntPtr.Zero : Marshal.AllocHGlobal(inSize);
            // A null output still pins an empty array so the finally can free the handle without a
            // check. The driver is then given a zero pointer and length 0.
            GCHandle pinned = GCHandle.Alloc(output ?? new byte[0], GCHandleType.Pinned);
            try
            {
                if (inSize != 0)
                {
                    // fDeleteOld is false because the block was just allocated and holds no
                    // earlier structure to release.
                    Marshal.StructureToPtr(request, inBuffer, false);
                }

                // The delegate's result is the number of bytes the driver wrote, which callers
                // such as GetDescriptor use as a length.
                return control(inBuffer, inSize, output == null ? IntPtr.Zero : pinned.AddrOfPinnedObject(), output == null ? 0 : output.Length);
            }
            finally
            {
                // Both buffers are released even when the control call throws. The pinned handle
                // always exists; the unmanaged block exists only when there was input.
                pinned.Free();
                if (inBuffer != IntPtr.Zero)
                {
                    Marshal.FreeHGlobal(inBuffer);
                }
            }
        }

        internal static int Send(SafeFileHandle handle, int ioControlCode, object request, byte[] output)
        {
            return Send((inBuffer, inSize, outBuffer, outSize) => DeviceIOControl.Control(handle, ioControlCode, inBuffer, inSize, outBuffer, outSize), request, output);
        }

        internal static void BindEndpoint(SafeFileHandle handle, int endpointAddress)
        {
            // The bind request has no output, so the driver gets a zero pointer and length 0.
            Send(handle, BindPipe, new BindRequest { EndpointAddress = (byte)endpointAddress }, null);
        }

        internal static bool IsEndpointHalted(SafeFileHandle handle, int endpointAddress)
        {
            var status = new byte[2];
            Send(handle, GetStatus, new StatusRequest { Recipient = UsbIORequestRecipient.Endpoint, Index = (ushort)endpointAddress }, status);
            // Only bit 0 of the status word is tested. For example, status 0x0003 gives true and
            // 0x0002 gives false.
            return (BitConverter.ToUInt16(status, 0) & HaltedStatus) != 0;
        }

        internal static void ClearEndpointHalt(SafeFileHandle handle, int endpointAddress)
        {
            // Clearing the ENDPOINT_HALT feature on the endpoint lifts its stall.
            Send(handle, ClearFeature, new FeatureRequest { Recipient = UsbIORequestRecipient.Endpoint, FeatureSelector = EndpointHalt, Index = (ushort)endpointAddress }, null);
        }
    }
}
