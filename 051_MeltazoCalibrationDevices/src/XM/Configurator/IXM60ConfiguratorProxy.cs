using System.Threading.Tasks;
using Meltazo.Calibration.Devices.XM;

namespace Meltazo.Calibration.Devices.XM.Configurator
{
    /// <summary>
    /// Bluetooth pairing and receiver configuration for an XM unit.
    /// </summary>
    public interface IXM60ConfiguratorProxy
    {
        /// <summary>
        /// Get the Bluetooth device associated with the current proxy.
        /// </summary>
        string PairedAddress { get; }

        /// <summary>
        /// Connect to the receiver.
        /// <param name="address">The Bluetooth address of the receiver.</param>
        /// </summary>
        void ConnectToReceiver(string address);

        /// <summary>
        /// Determine whether a connection to the receiver exists.
        /// </summary>
        bool IsReceiverConnected();

        /// <summary>
        /// Determine the Bluetooth address of the receiver identified by the specified serial number.
        /// </summary>
        Task<string> DiscoverAddressOfReceiver(string serialNumber);

        ReceiverConfiguration ReadReceiverConfiguration();

        /// <summary>
        /// Returns an int, whose meaning is not stated here.
        /// </summary>
        int WriteReceiverConfiguration(ReceiverConfiguration configuration);
    }
}
