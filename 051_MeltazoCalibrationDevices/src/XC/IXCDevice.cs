/*
 * Read-only view of an XC unit: identity and version data, calibration certificate fields,
 * connection state and seven SensorReading properties. Changes arrive through the
 * ConnectionStatusChanged and SensorUpdated events, so callers need not poll. ReconnectDevice
 * hands over an IXCProxy, whose Read methods and AwaitNotification cover the same identity,
 * calibration and sensor fields.
 */
using System;
using Meltazo.Calibration.Sensors;

namespace Meltazo.Calibration.Devices.XC
{
    public interface IXCDevice
    {
        // Device Information

        string SerialNumber { get; }

        string Manufacturer { get; }

        string Model { get; }

        Version DeviceRelease { get; }

        Version FirmwareVersion { get; }

        Version PcbVersion { get; }

        Version FpgaVersion { get; }

        // Calibration Data

        DateTime CalibrationDate { get; }

        string CalibrationOrg { get; }

        string CertificateNumber { get; }

        // Operating State

        ConnectionStatus ConnectionStatus { get; }
        event EventHandler<ConnectionStatusChangedEventArgs> ConnectionStatusChanged;

        // Sensors

        SensorReading AirTemperature { get; }
        SensorReading AirPressure { get; }
        SensorReading AirHumidity { get; }
        SensorReading MaterialTemperature1 { get; }
        SensorReading MaterialTemperature2 { get; }
        SensorReading MaterialTemperature3 { get; }
        /// <summary>
        /// The only reading here with no matching DeviceInfo property and no Read method on
        /// IXCProxy.
        /// </summary>
        SensorReading PartialPressureOfWaterVapor { get; }

        event EventHandler<SensorUpdatedEventArgs> SensorUpdated;

        SensorDeviceInfo AirTemperatureDeviceInfo { get; }
        SensorDeviceInfo AirPressureDeviceInfo { get; }
        SensorDeviceInfo MaterialTemperature1DeviceInfo { get; }
        SensorDeviceInfo MaterialTemperature2DeviceInfo { get; }
        SensorDeviceInfo MaterialTemperature3DeviceInfo { get; }
        SensorDeviceInfo AirHumidityDeviceInfo { get; }

        void ReconnectDevice(IXCProxy proxy);
    }
}
