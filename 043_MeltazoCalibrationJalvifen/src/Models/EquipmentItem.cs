/*
 * Pairs a device record with its calibration record as one entry in a test document's
 * EquipmentList.
 */
namespace Meltazo.Calibration.Jalvifen.Models
{
    public class EquipmentItem : Identifiable
    {
        public EquipmentItem() { }

        public DeviceRecord DeviceInfo { get; set; }
        public CalibrationRecord CalibrationInfo { get; set; }
    }
}
