/*
 * Scanning qualification that adds machine and compensation coefficient arrays, sixty values each
 * by default, to the measuring qualification. The setters store whatever array is assigned, of any
 * length.
 */
using System.Xml.Serialization;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Scan.Qualification
{
    public class Qualification : Meas.Qualification.Qualification
    {
        private double[] _machinecoefficients = new double[60];

        public double[] MachineCoefficients
        {
            get { return _machinecoefficients; }
            set { _machinecoefficients = value; }
        }

        private double[] _compensationcoefficients = new double[60];

        public double[] CompensationCoefficients
        {
            get { return _compensationcoefficients; }
            set { _compensationcoefficients = value; }
        }

       
    }
}
