namespace Meltazo.IO.Usb
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// One UsbTmcConnector for each device interface class, shared by everything that connects
    /// to instruments of that class.
    /// </summary>
    public static class UsbTmcConnectorFactory
    {
        private static readonly Dictionary<Guid, UsbTmcConnector> s_connectors = new Dictionary<Guid, UsbTmcConnector>();

        public static UsbTmcConnector GetConnector(Guid guid)
        {
            lock (s_connectors)
            {
                UsbTmcConnector connector;
                if (!s_connectors.TryGetValue(guid, out connector))
                {
                    connector = new UsbTmcConnector(guid);
                    s_connectors.Add(guid, connector);
                }
                return connector;
            }
        }
    }
}
