// Stand-in for the Windows device-interface list: the device paths of the stand-in instruments
// that are plugged in, by driver interface GUID, with attach and detach events.
using System;
using System.Collections.Generic;
using System.Linq;
using Meltazo.Net.DeviceIO;

namespace LaserInstruments
{
    public class DevicePaths : BaseDevicePathEnumerator
    {
        private readonly List<KeyValuePair<Guid, string>> m_paths = new List<KeyValuePair<Guid, string>>();

        public void Attach(Guid guid, string path)
        {
            lock (m_paths) m_paths.Add(new KeyValuePair<Guid, string>(guid, path));
            OnDeviceAttached(new DeviceChangedEventArgs(guid, path));
        }

        public void Detach(Guid guid, string path)
        {
            lock (m_paths) m_paths.RemoveAll(p => p.Key == guid && p.Value == path);
            OnDeviceDetached(new DeviceChangedEventArgs(guid, path));
        }

        public override void RegisterDevice(Guid guid)
        {
        }

        public override void UnregisterDevice(Guid guid)
        {
        }

        public override IEnumerable<string> GetAttachedDevices(Guid classGuid)
        {
            lock (m_paths) return m_paths.Where(p => p.Key == classGuid).Select(p => p.Value).ToList();
        }
    }
}
