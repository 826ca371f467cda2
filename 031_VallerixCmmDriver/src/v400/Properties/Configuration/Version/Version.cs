/*
 * Supplies two version strings. The firmware string comes from cmc.GetSoftwareVersionDate() under
 * a lock on cmc, and the driver string is built from the server interface's Property.version
 * value.
 */
using System;
using Vallerix.Cmm.Driver.Devices;
using Server = Vallerix.Cmm.Server;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Version
{
    class Version : Property
    {
        public Version(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base(cmc) { 
            
        }

        public string Firmware {
            get {
                string version = "";

                lock (cmc)
                {
                    version = cmc.GetSoftwareVersionDate();
                }
                return version;
            }
        }

        public string Driver {
            get
            {
                string version = "";

                lock (cmc)
                {
                    // Prefixes a label, so a stored value "abc" comes back as "Driver: abc", and a
                    // null value yields just "Driver: ".
                    version = "Driver: " + Server.Interface.Property.version;
                }
                return version;
            }
        }
    }
}
