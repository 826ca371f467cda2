/*
 * Connector that supplies recording proxies. The base keeps the enumerator and pipe factory, and
 * this subclass only adds the event aggregator and overrides proxy creation.
 */
namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    using System.Diagnostics.CodeAnalysis;

    using Microsoft.Practices.Prism.PubSubEvents;

    using Meltazo.Calibration.Devices.XM;
    using Meltazo.IO.Usb;
    using Meltazo.Net.DeviceIO;

    /// <summary>
    /// Specialisation of the XM60 Connector that uses recording proxies.
    /// </summary>
    public class XM60RecordingConnector
        : XM60Connector
    {
        private IEventAggregator m_eventAggregator;

        public XM60RecordingConnector(
            BaseDevicePathEnumerator devicePathEnumerator,
            BasePipeFactory basePipeFactory,
            IEventAggregator eventAggregator)
            : base(devicePathEnumerator, basePipeFactory)
        {
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            m_eventAggregator = eventAggregator;
        }

        /// <summary>
        /// Each proxy gets the same aggregator, so all of them start and stop recording on the same
        /// test events; ownership of the returned proxy passes to the caller.
        /// </summary>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        protected override IXM60Proxy CreateProxy(string path, BasePipeFactory pipeFactory)
        {
            return new XM60RecordingProxy(path, pipeFactory, m_eventAggregator);
        }
    }
}
