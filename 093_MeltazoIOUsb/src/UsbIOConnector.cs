/*
 * Finds attached devices for one interface GUID, opens them through a creator delegate, and keeps
 * the devices it has claimed in a dictionary keyed by lower-cased device path. Connect walks the
 * paths from DevicePathEnumerator, skips or rejects paths already held, then creates, acquires and
 * adds a device; Disconnect removes, releases and disposes it. Attach and detach notifications
 * from the static DeviceEvents are routed to the held device with the same path, so that device
 * can reopen or close its stream. Dictionary access goes through the Safe* helpers, which lock on
 * the dictionary itself.
 */
#define TRACE

namespace Meltazo.IO.Usb;

using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Threading;
using Meltazo.Net.DeviceIO;

public partial class UsbIOConnector : IDisposable
{
    /// <summary>
    /// Builds a device for a path; the one-argument constructor uses CreateUsbIODevice, and the
    /// other lets the caller supply the delegate.
    /// </summary>
    private UsbIODeviceCreator m_deviceCreator;
    private Guid m_guid;
    /// <summary>
    /// Held devices keyed by device path in invariant lower case, so paths differing only in letter
    /// case share one entry; access is guarded by locking on this instance.
    /// </summary>
    private Dictionary<string, UsbIODevice> m_connections;

    public UsbIOConnector(Guid guid, UsbIODeviceCreator deviceCreator)
    {
        this.m_guid = guid;
        this.Initialise(deviceCreator);
    }

    public UsbIOConnector(Guid guid)
    {
        this.m_guid = guid;
        this.Initialise(new UsbIODeviceCreator(CreateUsbIODevice));
    }

    /// <summary>
    /// Returns the newly acquired device whose serial number matches, or the first openable device
    /// when serialNumber is null or empty, and null when none fits. With a serial number, finding
    /// it already held here, or a UsbIOException while opening any device, throws
    /// InvalidOperationException. Without one, held paths are skipped and errors are only traced.
    /// </summary>
    public UsbIODevice Connect(string serialNumber)
    {
        UsbIODevice device = null;
        IEnumerator<string> enumerator = null;
        bool connected;
        IDisposable disposable;
        UsbIOException exception;
        string deviceSerialNumber;
        string connectedSerialNumber;
        UsbIODevice connectedDevice = null;
        connectedSerialNumber = null;
        deviceSerialNumber = null;
        exception = null;
        device = null;
        enumerator = this.GetAttachedDevices().GetEnumerator();
        connected = false;
        // The loop stops at the first device added to the dictionary; devices created but not kept
        // are disposed in the finally block, which frees their stream and native buffer.
        while (!connected && enumerator.MoveNext())
        {
            try
            {
                try
                {
                    connectedDevice = null;
                    if (this.SafeTryGetValue(enumerator.Current, out connectedDevice))
                    {
                        if ((serialNumber != null) && (serialNumber.Length > 0))
                        {
                            connectedSerialNumber = connectedDevice.GetSerialNumber();
                            if (connectedSerialNumber == serialNumber)
                            {
                                throw new InvalidOperationException();
                            }
                        }
                    }
                    else
                    {
                        device = this.m_deviceCreator(enumerator.Current);
                        deviceSerialNumber = device.GetSerialNumber();
                        // Example: a null or empty serialNumber accepts the first openable path;
                        // serialNumber "A1" passes over a device reporting "B2", which is then
                        // disposed.
                        if (((serialNumber == null) || (serialNumber.Length == 0)) || (deviceSerialNumber == serialNumber))
                        {
                            device.AcquireDevice();
                            // SafeAdd returns false when the path was added meanwhile; connected
                            // then stays false, finally disposes this instance and the search goes
                            // on.
                            connected = this.SafeAdd(enumerator.Current, device);
                            Trace.Write("Connected to : ");
                            Trace.WriteLine(enumerator.Current);
                            // Runs after the add attempt whether or not it succeeded; SafeRemove
                            // calls UnregisterAllDevices once the dictionary becomes empty.
                            DeviceEvents.RegisterDevice(this.m_guid);
                        }
                    }
                }
                catch (UsbIOException exception2)
                {
                    exception = exception2;
                    Trace.WriteLine(exception.Message);
                    if ((serialNumber != null) && (serialNumber.Length > 0))
                    {
                        throw new InvalidOperationException();
                    }
                }
            }
            finally
            {
                if ((!connected && (device != null)) && (disposable = device as IDisposable) != null)
                {
                    disposable.Dispose();
                    device = null;
                }
            }
        }
        return device;
    }

    public UsbIODevice Connect()
    {
        UsbIODevice device = this.Connect(null);
        return device;
    }

    /// <summary>
    /// Only a device this connector holds is released and disposed; null or unknown devices are
    /// ignored. ReleaseDevice is skipped on a closed device because Control throws
    /// InvalidOperationException when the stream is null.
    /// </summary>
    public void Disconnect(UsbIODevice device)
    {
        if (device == null)
        {
            return;
        }
        else if (this.SafeRemove(device.DevicePathName))
        {
            if (device.IsOpen)
            {
                device.ReleaseDevice();
            }
            IDisposable disposable = device as IDisposable;
            if (disposable != null)
            {
                disposable.Dispose();
            }
        }
    }

    public IEnumerable<string> GetAttachedDevices()
    {
        IEnumerable<string> attachedDevices = DevicePathEnumerator.GetAttachedDevices(this.m_guid);
        return attachedDevices;
    }

    /// <summary>
    /// Shared by both constructors: checks the creator, creates the dictionary and subscribes to
    /// the static DeviceEvents attach and detach events.
    /// </summary>
    private void Initialise(UsbIODeviceCreator deviceCreator)
    {
        if (deviceCreator == null)
        {
            throw new ArgumentNullException("deviceCreator");
        }
        this.m_deviceCreator = deviceCreator;
        this.m_connections = new Dictionary<string, UsbIODevice>();
        DeviceEvents.DeviceAttachedEvent += new EventHandler<DeviceChangedEventArgs>(this.DeviceAttached);
        DeviceEvents.DeviceDetachedEvent += new EventHandler<DeviceChangedEventArgs>(this.DeviceDetached);
    }

    private static UsbIODevice CreateUsbIODevice(string devicePath)
    {
        UsbIODevice device = new UsbIODevice(devicePath);
        return device;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    private bool SafeTryGetValue(string devPath, out UsbIODevice device)
    {
        bool found;
        string key = null;
        found = false;
        try
        {
            // Lower-casing with the invariant culture gives the same key as SafeAdd and
            // SafeRemove, whatever the current culture.
            key = devPath.ToLower(CultureInfo.InvariantCulture);
            Monitor.Enter(this.m_connections);
            found = this.m_connections.TryGetValue(key, out device);
        }
        finally
        {
            Monitor.Exit(this.m_connections);
        }
        return found;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    private bool SafeAdd(string devPath, UsbIODevice device)
    {
        string key = null;
        if ((device == null) || (devPath == null))
        {
            return false;
        }
        else
        {
            bool wasAdded = false;
            try
            {
                key = devPath.ToLower(CultureInfo.InvariantCulture);
                Monitor.Enter(this.m_connections);
                // A path already present is left as it is and false is returned, so a second
                // Connect racing for the same path cannot replace the held device.
                if (!this.m_connections.ContainsKey(key))
                {
                    this.m_connections.Add(key, device);
                    wasAdded = true;
                }
            }
            finally
            {
                Monitor.Exit(this.m_connections);
            }
            return wasAdded;
        }
    }

    [return: MarshalAs(UnmanagedType.U1)]
    private bool SafeRemove(string key)
    {
        bool result;
        string lowerKey = null;
        if (key == null)
        {
            return false;
        }
        else
        {
            result = false;
            try
            {
                lowerKey = key.ToLower(CultureInfo.InvariantCulture);
                Monitor.Enter(this.m_connections);
                result = this.m_connections.Remove(lowerKey);
                // When the last device is removed, the notifications registered in Connect are
                // dropped.
                if (this.m_connections.Count == 0)
                {
                    DeviceEvents.UnregisterAllDevices();
                }
            }
            finally
            {
                Monitor.Exit(this.m_connections);
            }
            return result;
        }
    }

    /// <summary>
    /// Notifications for paths this connector does not hold are ignored; a held device reopens its
    /// stream and then raises its Attached event.
    /// </summary>
    private void DeviceAttached(object sender, DeviceChangedEventArgs e)
    {
        UsbIODevice device;
        device = null;
        Trace.Write("DeviceAttached: ");
        Trace.WriteLine(e.DeviceName);
        if (this.SafeTryGetValue(e.DeviceName, out device))
        {
            device.OnDeviceAttached();
        }
    }

    /// <summary>
    /// Mirror of DeviceAttached: the held device raises Detached first and then closes its stream.
    /// </summary>
    private void DeviceDetached(object sender, DeviceChangedEventArgs e)
    {
        UsbIODevice device;
        device = null;
        Trace.Write("DeviceDetached: ");
        Trace.WriteLine(e.DeviceName);
        if (this.SafeTryGetValue(e.DeviceName, out device))
        {
            device.OnDeviceDetached();
        }
    }

    /// <summary>
    /// Destroy runs only when disposing is true; a false call does nothing.
    /// </summary>
    protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
        if (disposing)
        {
            this.Destroy();
        }
    }

    public void Dispose()
    {
        this.Dispose(true);
        GC.SuppressFinalize(this);
    }
}
