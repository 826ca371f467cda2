/*
 * One-byte vendor command codes numbered 1 to 4, in the same order as the methods of
 * IXM60ConfiguratorProxy.
 */
namespace Meltazo.Calibration.Devices.XM.Configurator
{
    public static class VendorSpecificCommandCodes
    {
        public const byte ConnectToReceiver = 0x01;

        public const byte IsReceiverConnected = 0x02;

        public const byte ReadReceiverConfiguration = 0x03;

        public const byte WriteReceiverConfiguration = 0x04;
    }
}
