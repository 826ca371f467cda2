/*
 * Root of the driver's property tree: the constructor builds the CAA, CNC, Configuration and Tool
 * branches, each given the same Cmc, and the getters return those stored instances.
 */
using Vallerix.Cmm.Server.Interface.Properties;

namespace Vallerix.Cmm.Driver.v400.Properties
{
    internal class Properties: Property
    {
        private CAA.CAA caa;

        private CNC.CNC cnc;

        private Configuration.Configuration configuration;

        private Tool.Tool tool;

        /// <summary>
        /// Every branch is created eagerly here and its field is never reassigned, so once the root
        /// exists each getter returns the same non-null object every time.
        /// </summary>
        public Properties(Vallerix.Cmm.Driver.Devices.Cmc cmc) : base(cmc)
        {
            caa = new CAA.CAA(cmc);
            cnc = new CNC.CNC(cmc);
            configuration = new Configuration.Configuration(cmc);
            tool = new Tool.Tool(cmc);
        }

        public CAA.CAA CAA
        {
            get
            {
                return caa;
            }
        }

        public CNC.CNC CNC
        {
            get
            {
                return cnc;
            }
        }

        public Configuration.Configuration Configuration
        {
            get
            {
                return configuration;
            }
        }

        public Tool.Tool Tool
        {
            get
            {
                return tool;
            }
        }
    }
}
