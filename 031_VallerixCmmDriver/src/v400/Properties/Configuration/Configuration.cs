/*
 * Root of the configuration tree. The constructor builds the version, devices and rotary-axis
 * nodes once, all sharing the given cmc, and the getters hand out those same instances on every
 * call.
 */
using System;
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration
{
    class Configuration : Property
    {
        private Version.Version _version;

        /// <summary>
        /// Starts false. The field is internal, so other code in the assembly can set it, while
        /// IsInSession only reads it.
        /// </summary>
        internal bool _inSession = false;

        private Devices.Devices devices;

        private R.R _rotaryAxis;

        public Configuration(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base(cmc) {
            _version = new Version.Version(cmc);
            devices = new Devices.Devices(cmc);
            _rotaryAxis = new R.R(cmc);
        }

        public Version.Version Version {
            get { return _version; }
        }

        public bool IsInSession {
            get { return _inSession; }
        }

        public Devices.Devices Devices {
            get { return devices; }
        }
 
        public R.R R {
            get { return _rotaryAxis; }
        }
    }
}
