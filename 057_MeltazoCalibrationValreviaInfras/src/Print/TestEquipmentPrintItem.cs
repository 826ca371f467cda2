/*
 * Holds one piece of test equipment's serial number, model and calibration date as strings for a
 * printout; assigning a date to CalibrationDateValue stores it in CalibrationDate already
 * formatted.
 */
using System;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Print
{
    public class TestEquipmentPrintItem
    {
        public string SerialNumber { get; set; }
        public string Model { get; set; }
        public string CalibrationDate { get; set; }
        /// <summary>
        /// Write-only and skipped by XML serialization, so only the formatted string is serialized;
        /// format and culture are read from the settings at the moment of assignment.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public DateTime CalibrationDateValue
        {
            set
            {
                CalibrationDate = value.ToString(
                    SettingsManager.Instance.DateTimeFormat,
                    SettingsManager.Instance.GetCurrentCulture()
                );
            }
        }
    }
}
