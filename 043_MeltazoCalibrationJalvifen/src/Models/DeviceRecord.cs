/*
 * Records a device's serial number, manufacturer and product; besides the parameterless
 * constructor for EF, one constructor copies from a DeviceInfo, storing its Model as Product.
 */
namespace Meltazo.Calibration.Jalvifen.Models
{
    public class DeviceRecord : Identifiable
    {
        public DeviceRecord() { }

        public DeviceRecord( DeviceInfo deviceInfo )
        {
            Guard.ArgumentNotNull( deviceInfo , "deviceInfo" );

            SerialNumber = deviceInfo.SerialNumber;
            Manufacturer = deviceInfo.Manufacturer;
            Product = deviceInfo.Model;
        }

        public string SerialNumber { get; set; }
        public string Manufacturer { get; set; }
        public string Product { get; set; }
    }
}
