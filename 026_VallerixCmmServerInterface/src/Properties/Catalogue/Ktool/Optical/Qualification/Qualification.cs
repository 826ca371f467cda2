/*
 * Extends the general Ktool qualification with a compensation coefficient array of 60 doubles by
 * default. The setter swaps in any array without checking its length.
 */
using Vallerix.Math; 

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Optical.Qualification
{
	public class Qualification : Ktool.Qualification.Qualification
	{
		private double[] _compensationcoefficients = new double[60];

		public Qualification()
		{
		}

		public double[] CompensationCoefficients {
			get { return _compensationcoefficients; }
			set { _compensationcoefficients = value; }
		}
	}
}
