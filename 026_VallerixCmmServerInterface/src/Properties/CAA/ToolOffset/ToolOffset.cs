/*
 * Holds three doubles, X, Y and Z, that start at zero and are read through getters; the class
 * defines no setters.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.CAA.ToolOffset
{	
	public class ToolOffset : Property
	{
		private double x;
		private double y;
		private double z;
		
		public ToolOffset()
		{
		}
		
		public double X {
			get { return x; }
		}

		public double Y {
			get { return y; }
		}

		public double Z {
			get { return z; }
		}
	}
}
