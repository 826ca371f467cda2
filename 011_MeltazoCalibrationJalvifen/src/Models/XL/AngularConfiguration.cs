using Meltazo.IO.ChannelDecorators;
using Meltazo.IO.ChannelFilters;

namespace Meltazo.Calibration.Jalvifen.Models.XL
{
    public class AngularConfiguration : BaseLaserConfiguration
    {
        public AngularConfiguration()
        {
            // Scales angular readings by 1000/30, about 33.33, instead of the default factor of 1.
            OpticalFactor = 1000.0/30.0; // 30mm (15mm radius) arc length (D) for 1 degree (C) of angular motion gives 1000mm/30mm. 
        }
    }
}
