/*
 * Groups the CAA properties of one Cmc: Status queries the device directly, while tool offset,
 * temperature and configuration are sub-objects built once from the same cmc and returned
 * unchanged by their getters.
 */
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.CAA
{
    class CAA : Property
    {
        private ToolOffset.ToolOffset _tooloffset;
        private Temperature.Temperature _temperature;
        private Configuration.Configuration _configuration;
        public CAA(Vallerix.Cmm.Driver.Devices.Cmc cmc)
            : base(cmc)
        {
            _tooloffset = new ToolOffset.ToolOffset(cmc);
            _temperature = new Temperature.Temperature(cmc);
            _configuration = new Configuration.Configuration(cmc);
        }
        /// <summary>
        /// Status of CAA
        /// </summary>
        public int Status
        {
            get
            {
                // Locking on cmc serializes this device call with the Temperature and ToolOffset
                // accessors, whose read-modify-write sequences lock the same object.
                lock (cmc)
                {
                    return cmc.Controller.Communication.Device.CAAStatus();
                }
            }
        }
        public ToolOffset.ToolOffset ToolOffset
        {
            get
            {
                return _tooloffset;
            }
        }
        public Temperature.Temperature Temperature
        {
            get
            {
                return _temperature;
            }
        }
        public Configuration.Configuration Configuration
        {
            get
            {
                return _configuration;
            }
        }
    }
}
