namespace Meltazo.IO.Usb;

using System.Collections.Generic;
using Meltazo.Net.DeviceIO;

public partial class UsbIOConnector
{
    /// <summary>
    /// Stops the device notifications to this connector and disconnects every device it holds.
    /// </summary>
    private void Destroy()
    {
        DeviceEvents.DeviceAttachedEvent -= this.DeviceAttached;
        DeviceEvents.DeviceDetachedEvent -= this.DeviceDetached;

        List<UsbIODevice> devices;
        lock (this.m_connections)
        {
            devices = new List<UsbIODevice>(this.m_connections.Values);
        }

        foreach (UsbIODevice device in devices)
        {
            this.Disconnect(device);
        }
    }
}
