/*
 * Holds a sensor's decoded identity and calibration data; the due date is always one year after
 * the calibration date.
 */
using System;

namespace Meltazo.Calibration.Devices.XC
{
    public class SensorDeviceInfo
    {
        public DateTime CalibrationDate { get; set; }
        public DateTime CalibrationDueDate => CalibrationDate.AddYears(1);
        public int Version { get; set; }
        public string SerialNumber { get; set; }
    }
}
