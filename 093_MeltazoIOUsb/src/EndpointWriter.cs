/*
 * Writes buffers to a USB endpoint through the base class's EndpointStream, either synchronously
 * or with the Begin/End pair, and turns IOException failures into USB errors through
 * UsbIOException.ThrowUsbIOError.
 */
namespace Meltazo.IO.Usb;

using System;
using IOException = Meltazo.IO.IOException;
using System.IO;

public class EndpointWriter : EndpointBase
{
    public EndpointWriter(string path, int address) : base(path, address)
    {
    }

    public void Write(byte[] buffer, int offset, int count)
    {
        IOException hresult = null;
        try
        {
            this.EndpointStream.Write(buffer, offset, count);
        }
        catch (IOException exception2)
        {
            hresult = exception2;
            // Recovery runs before the rethrow below. The caller still gets the error, but a
            // stalled or halted endpoint is cleared for the next Write; any other error code is
            // only rethrown.
            switch (UsbIOException.CheckError(hresult.HResult))
            {
                case UsbIOError.StallPid:
                    this.ClearHalt();
                    break;

                case UsbIOError.EndpointHalted:
                    this.ResetPipe();
                    break;

                default:
                    break;
            }
            UsbIOException.ThrowUsbIOError(hresult);
        }
    }

    public IAsyncResult BeginWrite(byte[] buffer, int offset, int count, AsyncCallback userCallback, object state)
    {
        IOException ex;
        IAsyncResult result = null;
        ex = null;
        try
        {
            // Unlike Write, the async pair only translates errors and does no stall or halt
            // recovery.
            result = this.EndpointStream.BeginWrite(buffer, offset, count, userCallback, state);
        }
        catch (IOException exception2)
        {
            ex = exception2;
            UsbIOException.ThrowUsbIOError(ex);
        }
        return result;
    }

    public void EndWrite(IAsyncResult asyncResult)
    {
        IOException ex = null;
        try
        {
            this.EndpointStream.EndWrite(asyncResult);
        }
        catch (IOException exception2)
        {
            ex = exception2;
            UsbIOException.ThrowUsbIOError(ex);
        }
    }
}
